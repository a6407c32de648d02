' Inserts the block named by an HMapBlock into the drawing on that block's layer. It first gives
' AutoCAD focus, then simulates an insert of the block's drawing file.
#Region "Imports"

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Imports IISHMessaging = TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.HMap.HMapObjects

#End Region

Partial Public Class HMapClassesAG

    Partial Public Class AGPunkt
        Inherits HMapClassesAG.HMapClassBaseAG

        Partial Public Class AGPunktDetail_selectedObject : Inherits HMapObjects.HMapBlock

            ''' <summary>Anwendung starten</summary>
            Public Overloads Shared Function startCommand(ByRef HMapBlockObj As HMapBlock) As Boolean
                Dim bRet As Boolean = True

                Dim pBlock As HMapBlock = HMapBlockObj
                Dim sLayer As String = pBlock.LayerName
                Dim sBlock As String = pBlock.BlockName

                ' Ensures a file name: "Baum" becomes "Baum.DWG", while "baum.dwg" stays as is
                ' because the check is made on the upper-cased name.
                If sBlock.ToUpper.EndsWith(".DWG") = False Then sBlock += ".DWG"
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                AppGlobal.AcadInsertSimulate(sBlock, False, Nothing, True, sLayer)

                ' bRet is never changed, so the result is always True.
                Return bRet
            End Function

        End Class

    End Class

End Class
    
