' Host side of the AutoCAD stand-in (not AutoCAD API): AutoCAD's drawing commands that the plug-in sends through the
' command line (LINE, PLINE, CIRCLE, ARC, ZOOM, MOVE; registered with -INSERT/-LAYER in AcBuiltInCommands.vb), their
' prompts reading the points from the command line; and a command text run at once (AcadDocument.SendCommand).
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.Internal

    Partial Public NotInheritable Class CommandLine

        ''' <summary>Runs the command text at once, as AutoCAD's SendCommand does: its commands one after the other, each
        ''' reading its input from the lines of the text that follow it (CR/LF act as Enter).</summary>
        Friend Shared Sub ExecuteText(ByVal text As String)
            Dim before As Integer
            SyncLock s_lock
                before = s_front.Count
            End SyncLock
            PushFront(text)
            Do
                Dim line As String
                SyncLock s_lock
                    If s_front.Count <= before Then Exit Do
                    line = s_front(0)
                    s_front.RemoveAt(0)
                End SyncLock
                Execute(line)
            Loop
        End Sub

        Private Shared Function Ed() As Editor
            Return Core.Application.DocumentManager.MdiActiveDocument.Editor
        End Function

        ''' <summary>Adds the entities to model space of the active drawing (current layer and the other defaults), outside the
        ''' plug-in's transactions as AutoCAD's own commands do.</summary>
        Private Shared Sub AddToModel(ByVal ents As IEnumerable(Of Entity))
            Dim db As Database = Core.Application.DocumentManager.MdiActiveDocument.Database
            OutsideTransactions(db, Sub()
                                        Using tr As Transaction = db.TransactionManager.StartTransaction()
                                            Dim ms As BlockTableRecord = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
                                            For Each e As Entity In ents
                                                e.SetDatabaseDefaults(db)
                                                ms.AppendEntity(e)
                                                tr.AddNewlyCreatedDBObject(e, True)
                                            Next
                                            tr.Commit()
                                        End Using
                                    End Sub)
        End Sub

        ''' <summary>Next point; Nothing on an empty answer (or cancel).</summary>
        Private Shared Function NextPoint(ByVal prompt As String, Optional ByVal keywords As String = Nothing) As PromptPointResult
            Dim o As New PromptPointOptions(prompt) With {.AllowNone = True}
            If keywords IsNot Nothing Then
                For Each k As String In keywords.Split(" "c)
                    o.Keywords.Add(k)
                Next
            End If
            Return Ed().GetPoint(o)
        End Function

        ''' <summary>LINE: a line between each two points given one after the other.</summary>
        Private Shared Sub AcLine()
            Dim p As PromptPointResult = NextPoint(vbLf & "Specify first point: ")
            If p.Status <> PromptStatus.OK Then Return
            Dim last As Point3d = p.Value
            Do
                p = NextPoint(vbLf & "Specify next point: ")
                If p.Status <> PromptStatus.OK Then Return
                AddToModel({New Line(last, p.Value)})
                last = p.Value
            Loop
        End Sub

        ''' <summary>PLINE: a polyline through the points; Close closes it.</summary>
        Private Shared Sub AcPline()
            Dim pts As New List(Of Point3d)
            Dim closed As Boolean = False
            Do
                Dim p As PromptPointResult = NextPoint(vbLf & If(pts.Count = 0, "Specify start point: ", "Specify next point or [Close]: "), If(pts.Count > 1, "Close", Nothing))
                If p.Status = PromptStatus.Keyword Then closed = True : Exit Do
                If p.Status <> PromptStatus.OK Then Exit Do
                pts.Add(p.Value)
            Loop
            If pts.Count < 2 Then Return
            Dim pl As New Polyline()
            For i As Integer = 0 To pts.Count - 1
                pl.AddVertexAt(i, New Point2d(pts(i).X, pts(i).Y), 0, 0, 0)
            Next
            pl.Closed = closed
            AddToModel({pl})
        End Sub

        ''' <summary>CIRCLE: centre and radius.</summary>
        Private Shared Sub AcCircle()
            Dim c As PromptPointResult = NextPoint(vbLf & "Specify center point for circle: ")
            If c.Status <> PromptStatus.OK Then Return
            Dim r As PromptDoubleResult = Ed().GetDistance(New PromptDistanceOptions(vbLf & "Specify radius of circle: ") With {.BasePoint = c.Value, .UseBasePoint = True})
            If r.Status <> PromptStatus.OK OrElse r.Value <= 0 Then Return
            AddToModel({New Circle(c.Value, Vector3d.ZAxis, r.Value)})
        End Sub

        ''' <summary>ARC: through start point, second point and end point.</summary>
        Private Shared Sub AcArc()
            Dim p(2) As Point3d
            Dim prompts As String() = {"Specify start point of arc: ", "Specify second point of arc: ", "Specify end point of arc: "}
            For i As Integer = 0 To 2
                Dim r As PromptPointResult = NextPoint(vbLf & prompts(i))
                If r.Status <> PromptStatus.OK Then Return
                p(i) = r.Value
            Next
            ' Centre: where the perpendicular bisectors of start-second and second-end meet.
            Dim ax As Double = p(0).X, ay As Double = p(0).Y, bx As Double = p(1).X, by As Double = p(1).Y, cx As Double = p(2).X, cy As Double = p(2).Y
            Dim d As Double = 2 * (ax * (by - cy) + bx * (cy - ay) + cx * (ay - by))
            If Math.Abs(d) < 0.000000001 Then Write(vbLf & "Points are collinear." & vbLf) : Return
            Dim ux As Double = ((ax * ax + ay * ay) * (by - cy) + (bx * bx + by * by) * (cy - ay) + (cx * cx + cy * cy) * (ay - by)) / d
            Dim uy As Double = ((ax * ax + ay * ay) * (cx - bx) + (bx * bx + by * by) * (ax - cx) + (cx * cx + cy * cy) * (bx - ax)) / d
            Dim radius As Double = Math.Sqrt((ax - ux) ^ 2 + (ay - uy) ^ 2)
            Dim a0 As Double = Math.Atan2(ay - uy, ax - ux), a2 As Double = Math.Atan2(cy - uy, cx - ux)
            ' Counter-clockwise unless the second point lies on the clockwise side.
            If d < 0 Then Dim t As Double = a0 : a0 = a2 : a2 = t
            AddToModel({New Arc(New Point3d(ux, uy, p(0).Z), radius, a0, a2)})
        End Sub

        ''' <summary>ZOOM: _Object fits the view to the extents of the selected objects.</summary>
        Private Shared Sub AcZoom()
            Dim a As String = ReadLine(vbLf & "Specify corner of window, enter a scale factor (nX or nXP), or [All/Center/Dynamic/Extents/Previous/Scale/Window/Object] <real time>: ", False)
            If a Is Nothing OrElse Not a.Trim().TrimStart("_"c).ToUpperInvariant().StartsWith("O") Then Return
            Dim sel As PromptSelectionResult = Ed().GetSelection()
            If sel.Status <> PromptStatus.OK Then Return
            Dim boxes As New List(Of Extents3d)
            WithEntities(sel.Value.GetObjectIds(), OpenMode.ForRead, Sub(e) boxes.Add(e.GeometricExtents))
            Dim ext As Extents3d = boxes(0)
            For Each x As Extents3d In boxes
                ext.AddExtents(x)
            Next
            Ed().SetCurrentView(New ViewTableRecord With {.CenterPoint = New Point2d((ext.MinPoint.X + ext.MaxPoint.X) / 2, (ext.MinPoint.Y + ext.MaxPoint.Y) / 2),
                                                         .Height = ext.MaxPoint.Y - ext.MinPoint.Y, .Width = ext.MaxPoint.X - ext.MinPoint.X})
        End Sub

        ''' <summary>MOVE: the selected objects are moved by the distance from the base point to the second point.</summary>
        Private Shared Sub AcMove()
            Dim sel As PromptSelectionResult = Ed().GetSelection()
            If sel.Status <> PromptStatus.OK Then Return
            Dim b As PromptPointResult = NextPoint(vbLf & "Specify base point: ")
            If b.Status <> PromptStatus.OK Then Return
            Dim p As PromptPointResult = Ed().GetPoint(New PromptPointOptions(vbLf & "Specify second point: ") With {.BasePoint = b.Value, .UseBasePoint = True})
            If p.Status <> PromptStatus.OK Then Return
            WithEntities(sel.Value.GetObjectIds(), OpenMode.ForWrite, Sub(e) e.TransformBy(Matrix3d.Displacement(p.Value - b.Value)))
        End Sub

        ''' <summary>Does the action on each of the entities, outside the plug-in's transactions.</summary>
        Private Shared Sub WithEntities(ByVal ids As ObjectId(), ByVal mode As OpenMode, ByVal action As Action(Of Entity))
            Dim db As Database = Core.Application.DocumentManager.MdiActiveDocument.Database
            OutsideTransactions(db, Sub()
                                        Using tr As Transaction = db.TransactionManager.StartTransaction()
                                            For Each id As ObjectId In ids
                                                action(CType(tr.GetObject(id, mode), Entity))
                                            Next
                                            tr.Commit()
                                        End Using
                                    End Sub)
        End Sub

    End Class

End Namespace
