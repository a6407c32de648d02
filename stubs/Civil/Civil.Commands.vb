' Stand-in for Autodesk Civil 3D (its own commands that the plug-in starts: profile from surface, profile view, sample lines,
' section views): only what the plug-in calls, working in memory. The host loads these commands like a plug-in's.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices

Namespace Autodesk.Civil.ApplicationServices

    Public NotInheritable Class CivilCommands

        Private Sub New()
        End Sub

        Private Shared Function Doc() As Document
            Return Application.DocumentManager.MdiActiveDocument
        End Function

        Private Shared Function PickOf(Of T As DBObject)(ByVal prompt As String) As ObjectId
            Dim opts As New PromptEntityOptions(vbCr & prompt)
            opts.SetRejectMessage(vbCr & "Falscher Objekttyp")
            opts.AddAllowedClass(GetType(T), False)
            Dim res As PromptEntityResult = Doc().Editor.GetEntity(opts)
            Return If(res.Status = PromptStatus.OK, res.ObjectId, ObjectId.Null)
        End Function

        Private Shared Function AllOf(Of T As DBObject)(ByVal tr As Transaction, ByVal db As Database) As List(Of ObjectId)
            Dim ids As New List(Of ObjectId)
            For Each id As ObjectId In CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead), BlockTableRecord)
                If Not id.IsErased AndAlso TypeOf tr.GetObject(id, OpenMode.ForRead) Is T Then ids.Add(id)
            Next
            Return ids
        End Function

        ''' <summary>The only surface of the drawing, else the one picked.</summary>
        Private Shared Function SurfaceId(ByVal tr As Transaction, ByVal db As Database) As ObjectId
            Dim all As List(Of ObjectId) = AllOf(Of TinSurface)(tr, db)
            If all.Count = 0 Then
                Doc().Editor.WriteMessage(vbLf & "Keine Oberfläche (DGM) in der Zeichnung")
                Return ObjectId.Null
            End If
            If all.Count = 1 Then Return all(0)
            Return PickOf(Of TinSurface)("Oberfläche wählen: ")
        End Function

        ''' <summary>Profile (Längsschnitt) of an alignment from a surface: the surface's heights along the alignment.</summary>
        <CommandMethod("CreateProfileFromSurface")>
        Public Shared Sub CreateProfileFromSurface()
            Dim d As Document = Doc()
            ' Civil 3D's command opens a dialog for choosing the alignment, surfaces and styles.
            ' This stub instead asks for one alignment pick and takes the only surface or a picked
            ' one, with no further options.
            Dim alId As ObjectId = PickOf(Of Alignment)("Achse (Alignment) wählen: ")
            If alId.IsNull Then Return
            Using tr As Transaction = d.Database.TransactionManager.StartTransaction()
                Dim sid As ObjectId = SurfaceId(tr, d.Database)
                If sid.IsNull Then Return
                Dim al As Alignment = CType(tr.GetObject(alId, OpenMode.ForRead), Alignment)
                Dim surf As TinSurface = CType(tr.GetObject(sid, OpenMode.ForRead), TinSurface)
                Dim sta As New List(Of Double), elev As New List(Of Double)
                Dim start As Double = 0
                For i As Integer = 1 To al.Vertices.Count - 1
                    Dim a As Point3d = al.Vertices(i - 1), b As Point3d = al.Vertices(i)
                    For Each p As Point3d In surf.SampleElevations(a, b)
                        Dim s As Double = start + New Point2d(a.X, a.Y).GetDistanceTo(New Point2d(p.X, p.Y))
                        If sta.Count = 0 OrElse s > sta(sta.Count - 1) + 0.000001 Then sta.Add(s) : elev.Add(p.Z)
                    Next
                    start += a.DistanceTo(b)
                Next
                If sta.Count < 2 Then
                    d.Editor.WriteMessage(vbLf & "Achse liegt nicht auf der Oberfläche")
                    Return
                End If
                Dim pr As New AeccDbVAlignment With {.Name = al.Name & " - " & surf.Name}
                pr.m_alignmentId = alId : pr.m_surfaceId = sid
                pr.m_stations = sta.ToArray() : pr.m_elevations = elev.ToArray()
                Feature.AddToModelSpace(tr, d.Database, pr)
                tr.Commit()
                d.Editor.WriteMessage(vbLf & "Längsschnitt '" & pr.Name & "' erstellt (" & sta.Count & " Punkte)")
            End Using
        End Sub

        ''' <summary>Profile view (Höhenplan) of an alignment at a point.</summary>
        <CommandMethod("CreateProfileView")>
        Public Shared Sub CreateProfileView()
            Dim d As Document = Doc()
            Dim alId As ObjectId = PickOf(Of Alignment)("Achse (Alignment) wählen: ")
            If alId.IsNull Then Return
            ' Civil 3D runs a profile view wizard here. This stub only asks for an insertion point
            ' and creates the view with no other settings.
            Dim pr As PromptPointResult = d.Editor.GetPoint(vbCr & "Einfügepunkt des Höhenplans: ")
            If pr.Status <> PromptStatus.OK Then Return
            Using tr As Transaction = d.Database.TransactionManager.StartTransaction()
                Dim n As Integer = AllOf(Of ProfileView)(tr, d.Database).Count + 1
                Dim pv As New AeccDbGraphProfile With {.Name = "Höhenplan - (" & n & ")"}
                pv.m_alignmentId = alId : pv.m_location = pr.Value
                Feature.AddToModelSpace(tr, d.Database, pv)
                tr.Commit()
            End Using
        End Sub

        ''' <summary>Sample lines along an alignment (interval, widths left/right), with one section per surface each.</summary>
        <CommandMethod("CreateSampleLines")>
        Public Shared Sub CreateSampleLines()
            Dim d As Document = Doc()
            Dim alId As ObjectId = PickOf(Of Alignment)("Achse (Alignment) wählen: ")
            If alId.IsNull Then Return
            Dim vals(2) As Double
            Dim prompts() As String = {"Abstand der Querprofillinien: ", "Breite links: ", "Breite rechts: "}
            For i As Integer = 0 To 2
                ' Civil 3D uses a sample line group dialog and toolbar instead. This stub asks for
                ' the interval and the left and right widths, each defaulting to 10, and samples
                ' every surface in the drawing rather than chosen sources.
                Dim o As New PromptDistanceOptions(vbCr & prompts(i)) With {.AllowNegative = False, .AllowZero = False, .UseDefaultValue = True, .DefaultValue = 10}
                Dim r As PromptDoubleResult = d.Editor.GetDistance(o)
                If r.Status <> PromptStatus.OK Then Return
                vals(i) = r.Value
            Next
            Using tr As Transaction = d.Database.TransactionManager.StartTransaction()
                Dim al As Alignment = CType(tr.GetObject(alId, OpenMode.ForRead), Alignment)
                Dim surfaces As List(Of ObjectId) = AllOf(Of TinSurface)(tr, d.Database)
                Dim n As Integer = 0
                Dim sta As Double = 0
                While sta <= al.Length + 0.000001
                    n += 1
                    Dim sl As New AeccDbSampleLine With {.Name = "QP-" & n}
                    sl.m_alignmentId = alId : sl.m_station = sta : sl.m_left = vals(1) : sl.m_right = vals(2)
                    Dim slId As ObjectId = Feature.AddToModelSpace(tr, d.Database, sl)
                    Dim lx, ly, rx, ry As Double
                    al.PointLocation(sta, -vals(1), lx, ly)
                    al.PointLocation(sta, vals(2), rx, ry)
                    For Each sid As ObjectId In surfaces
                        Dim surf As TinSurface = CType(tr.GetObject(sid, OpenMode.ForRead), TinSurface)
                        Dim offs As New List(Of Double), elev As New List(Of Double)
                        For Each p As Point3d In surf.SampleElevations(New Point3d(lx, ly, 0), New Point3d(rx, ry, 0))
                            offs.Add(New Point2d(lx, ly).GetDistanceTo(New Point2d(p.X, p.Y)) - vals(1)) : elev.Add(p.Z)
                        Next
                        Dim sec As New AeccDbSection With {.Name = sl.Name & " - " & surf.Name}
                        sec.m_sampleLineId = slId : sec.m_surfaceId = sid
                        sec.m_offsets = offs.ToArray() : sec.m_elevations = elev.ToArray()
                        Feature.AddToModelSpace(tr, d.Database, sec)
                    Next
                    sta += vals(0)
                End While
                tr.Commit()
                d.Editor.WriteMessage(vbLf & n & " Querprofillinien erstellt")
            End Using
        End Sub

        ''' <summary>One section view (Querprofilplan) per sample line of an alignment, side by side from a point.</summary>
        <CommandMethod("CreateMultipleSectionView")>
        Public Shared Sub CreateMultipleSectionView()
            Dim d As Document = Doc()
            Dim alId As ObjectId = PickOf(Of Alignment)("Achse (Alignment) wählen: ")
            If alId.IsNull Then Return
            ' Civil 3D shows a wizard with group and plot options. This stub only asks for a point
            ' and puts the n-th view (left width + right width + 10) × n to the right of it, using
            ' that sample line's own widths.
            Dim pr As PromptPointResult = d.Editor.GetPoint(vbCr & "Einfügepunkt der Querprofilpläne: ")
            If pr.Status <> PromptStatus.OK Then Return
            Using tr As Transaction = d.Database.TransactionManager.StartTransaction()
                Dim n As Integer = 0
                For Each slId As ObjectId In AllOf(Of SampleLine)(tr, d.Database)
                    Dim sl As SampleLine = CType(tr.GetObject(slId, OpenMode.ForRead), SampleLine)
                    If sl.AlignmentId <> alId Then Continue For
                    Dim sv As New AeccDbGraphCrossSection With {.Name = sl.Name}
                    sv.m_sampleLineId = slId
                    sv.m_location = pr.Value + New Vector3d((sl.m_left + sl.m_right + 10) * n, 0, 0)
                    Feature.AddToModelSpace(tr, d.Database, sv)
                    n += 1
                Next
                tr.Commit()
                If n = 0 Then d.Editor.WriteMessage(vbLf & "Die Achse hat keine Querprofillinien") Else d.Editor.WriteMessage(vbLf & n & " Querprofilpläne erstellt")
            End Using
        End Sub

    End Class

End Namespace
