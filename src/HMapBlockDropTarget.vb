' Accepts drag-and-drop of block items onto the drawing: a dropped Type2Block is inserted through
' AcadInsertSimulate at the world point under the drop position.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIOAcC = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn

Public Class HMapBlockDropTarget
    Inherits Autodesk.AutoCAD.Windows.DropTarget

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Drops carrying other data are ignored, and any exception is swallowed silently.
    ''' </summary>
    Public Overrides Sub OnDrop(ByVal e As System.Windows.Forms.DragEventArgs)
        Try
            Dim bricon As Type2Block = CType(e.Data.GetData(GetType(Type2Block)), Type2Block)
            If bricon IsNot Nothing Then
                Dim pt As Point3d = TORTERIOAcC.getWorldCoordsFromScreenCoords(e.X, e.Y)
                Call AppGlobal.AcadInsertSimulate(bricon.BlockFullName, True, pt, False, "")
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
