' Replaces the maker's library TORTERIO.TORTERIOAcadTextLesbar (not available): only what the plug-in calls.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

Namespace TORTERIO.TORTERIOAcadTextLesbar

    ''' <summary>Turns texts and block attributes so that they read upright in the current view ("planlesbar").</summary>
    Public Module TextLesbarTools

        ''' <summary>Reads the rules for block attributes: lines "BLOCKNAME;0|1" (name pattern with * and ?;
        ''' 1 = turn the attributes of such blocks, 0 = leave them); lines starting with ';' or "'" are comments.
        ''' Blocks without a rule (or without a file) get their attributes turned.</summary>
        Private Function readRules(ByVal configFile As String) As List(Of KeyValuePair(Of String, Boolean))
            Dim rules As New List(Of KeyValuePair(Of String, Boolean))
            If String.IsNullOrEmpty(configFile) OrElse Not IO.File.Exists(configFile) Then Return rules
            For Each raw As String In IO.File.ReadAllLines(configFile)
                Dim line As String = raw.Trim
                If line = "" OrElse line.StartsWith(";") OrElse line.StartsWith("'") Then Continue For
                Dim parts() As String = line.Split(";"c)
                rules.Add(New KeyValuePair(Of String, Boolean)(parts(0).Trim.ToUpper, parts.Length < 2 OrElse parts(1).Trim <> "0"))
            Next
            Return rules
        End Function

        ''' <summary>True if a text at this rotation (radians) reads upside down in a view turned by twist:
        ''' reading angle in (90°, 270°].</summary>
        Private Function isUpsideDown(ByVal rotation As Double, ByVal twist As Double) As Boolean
            Dim deg As Double = ((rotation + twist) * 180 / Math.PI) Mod 360
            If deg < 0 Then deg += 360
            Return deg > 90.000001 AndAlso deg <= 270.000001
        End Function

        ''' <summary>Rotation + 180°, normalised to 0…2π.</summary>
        Private Function turned(ByVal rotation As Double) As Double
            Dim r As Double = (rotation + Math.PI) Mod (2 * Math.PI)
            Return If(r < 0, r + 2 * Math.PI, r)
        End Function

        ''' <summary>Turns a text by 180° about its own position point; justification and position point are kept.</summary>
        Private Function turnText(ByVal ent As Entity, ByVal twist As Double) As Boolean
            If TypeOf ent Is MText Then
                Dim mt As MText = CType(ent, MText)
                If Not isUpsideDown(mt.Rotation, twist) Then Return False
                mt.UpgradeOpen()
                mt.Rotation = turned(mt.Rotation)
                Return True
            End If
            Dim txt As DBText = TryCast(ent, DBText)
            If txt Is Nothing OrElse Not isUpsideDown(txt.Rotation, twist) Then Return False
            txt.UpgradeOpen()
            Dim pos As Autodesk.AutoCAD.Geometry.Point3d = TORTERIOAcTools.getTextPositionPoint(txt)
            txt.Rotation = turned(txt.Rotation)
            TORTERIOAcTools.setPositionPoint(txt, pos)
            Return True
        End Function

        ''' <summary>Command core: selectAll = every text/MText/block of the model space, otherwise the user selects;
        ''' quiet = no summary on the command line. Attributes follow the rules of the config file.</summary>
        Public Sub TextLesbar(ByVal configFile As String, Optional ByVal selectAll As Boolean = False, Optional ByVal quiet As Boolean = False)
            Dim doc As Document = acApp.DocumentManager.MdiActiveDocument
            If doc Is Nothing Then Return
            Dim rules As List(Of KeyValuePair(Of String, Boolean)) = readRules(configFile)
            Dim ss As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(doc.Editor, "TEXT,MTEXT,INSERT", "*", True, Not selectAll, vbLf & "Texte/Blöcke für TextLesbar wählen: ")
            If ss Is Nothing Then Return
            Dim twist As Double = CDbl(acApp.GetSystemVariable("VIEWTWIST"))
            Dim count As Integer = 0
            Using lk As DocumentLock = doc.LockDocument()
                Using tr As Transaction = doc.TransactionManager.StartTransaction()
                    For Each id As ObjectId In ss.GetObjectIds
                        Dim ent As Entity = CType(tr.GetObject(id, OpenMode.ForRead), Entity)
                        If TypeOf ent Is BlockReference Then
                            Dim br As BlockReference = CType(ent, BlockReference)
                            Dim name As String = TORTERIOAcTools.getBlockName(tr, br, True).ToUpper
                            Dim rule = rules.FirstOrDefault(Function(r) name Like r.Key)
                            If rule.Key IsNot Nothing AndAlso Not rule.Value Then Continue For
                            For Each attId As ObjectId In br.AttributeCollection
                                If turnText(CType(tr.GetObject(attId, OpenMode.ForRead), Entity), twist) Then count += 1
                            Next
                        ElseIf turnText(ent, twist) Then
                            count += 1
                        End If
                    Next
                    tr.Commit()
                End Using
            End Using
            If Not quiet Then TORTERIOAcConn.AcSendMessage(vbLf & count & " Texte/Attribute gedreht")
        End Sub

    End Module

End Namespace
