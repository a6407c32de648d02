' Stand-in for Autodesk Civil 3D (.NET API, Autodesk.Civil.ApplicationServices / DatabaseServices: document settings, styles,
' alignments, profiles, profile views, sample lines, sections, section views): only what the plug-in calls, working in memory;
' the document settings (CivilDocument) are kept in the drawing.
' Each object's class name is its COM object name (AeccDbAlignment, AeccDbVAlignment, ...).
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.Civil.ApplicationServices

    ''' <summary>Civil data of one drawing: drawing scale and the style names per style kind, kept in the Xrecord
    ''' AECC_DRAWING_SETTINGS of the named objects dictionary (scale 40, then kind 1 and name 3 of each style added), so
    ''' they are saved with the drawing.</summary>
    Public NotInheritable Class CivilDocument
        Private Const cKey As String = "AECC_DRAWING_SETTINGS"
        Private ReadOnly m_db As Database

        Private Sub New(ByVal db As Database)
            m_db = db
        End Sub

        Public Shared Function GetCivilDocument(ByVal db As Database) As CivilDocument
            Return New CivilDocument(db)
        End Function

        Private Function Values() As List(Of TypedValue)
            Using tr As Transaction = m_db.TransactionManager.StartOpenCloseTransaction()
                Dim nod = CType(tr.GetObject(m_db.NamedObjectsDictionaryId, OpenMode.ForRead), DBDictionary)
                If Not nod.Contains(cKey) Then Return New List(Of TypedValue) From {New TypedValue(40, 1000.0)}
                Return CType(tr.GetObject(nod.GetAt(cKey), OpenMode.ForRead), Xrecord).Data.AsArray().ToList()
            End Using
        End Function

        Private Sub Store(ByVal v As List(Of TypedValue))
            Using tr As Transaction = m_db.TransactionManager.StartOpenCloseTransaction()
                Dim xr As New Xrecord()
                CType(tr.GetObject(m_db.NamedObjectsDictionaryId, OpenMode.ForWrite), DBDictionary).SetAt(cKey, xr)
                tr.AddNewlyCreatedDBObject(xr, True)
                xr.Data = New ResultBuffer(v.ToArray())
                tr.Commit()
            End Using
        End Sub

        Public Property DrawingScale As Double
            Get
                Return CDbl(Values()(0).Value)
            End Get
            Set(ByVal value As Double)
                Dim v = Values()
                v(0) = New TypedValue(40, value)
                Store(v)
            End Set
        End Property

        ''' <summary>Style names of a kind ("Alignment", "Profile", "ProfileView", "SampleLine", "SectionView"), "Standard" first.</summary>
        Public Function StyleNames(ByVal kind As String) As List(Of String)
            Dim v = Values()
            Return {"Standard"}.Concat(Enumerable.Range(0, (v.Count - 1) \ 2).Where(Function(i) String.Equals(CStr(v(2 * i + 1).Value), kind, StringComparison.OrdinalIgnoreCase)).Select(Function(i) CStr(v(2 * i + 2).Value))).ToList()
        End Function

        Public Sub AddStyle(ByVal kind As String, ByVal name As String)
            Dim v = Values()
            v.Add(New TypedValue(1, kind)) : v.Add(New TypedValue(3, name))
            Store(v)
        End Sub
    End Class

End Namespace

Namespace Autodesk.Civil.DatabaseServices

    ''' <summary>Base of the named, styled Civil objects.</summary>
    Public MustInherit Class Feature
        Inherits Entity

        Private m_name As String = ""
        Private m_styleName As String = "Standard"

        Friend Sub New()
        End Sub

        Protected Sub Changing()
            If Not ObjectId.IsNull Then Layer = Layer
        End Sub

        Public Property Name As String
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
                Changing()
                m_name = If(value, "")
            End Set
        End Property

        Public Property StyleName As String
            Get
                Return m_styleName
            End Get
            Set(ByVal value As String)
                Changing()
                m_styleName = If(value, "")
            End Set
        End Property

        ' Drawing file (DXF): name 1, style 3; each kind adds its own codes.
        Protected Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(1, m_name)
            w.Write(3, m_styleName)
        End Sub

        Protected Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 1 : m_name = value
                Case 3 : m_styleName = value
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        ''' <summary>For DxfIn: a list of doubles read one value after another.</summary>
        Friend Shared Function Append(ByVal values As Double(), ByVal value As String) As Double()
            Return values.Concat({DxfWriter.ToDouble(value)}).ToArray()
        End Function

        ''' <summary>Adds a feature or surface to model space; returns its id.</summary>
        Friend Shared Function AddToModelSpace(ByVal tr As Transaction, ByVal db As Database, ByVal e As Entity) As ObjectId
            Dim ms As BlockTableRecord = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForWrite), BlockTableRecord)
            Dim id As ObjectId = ms.AppendEntity(e)
            tr.AddNewlyCreatedDBObject(e, True)
            Return id
        End Function

        Friend Shared Function AddToModelSpace(ByVal db As Database, ByVal e As Entity) As ObjectId
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim id As ObjectId = AddToModelSpace(tr, db, e)
                tr.Commit()
                Return id
            End Using
        End Function
    End Class

    Public MustInherit Class Alignment
        Inherits Feature

        Private m_labelSetName As String = "Standard"
        Private m_vertices As New List(Of Point3d)

        ''' <summary>Plan vertices of the alignment (from the polyline it was made of).</summary>
        Public ReadOnly Property Vertices As IList(Of Point3d)
            Get
                Return m_vertices.AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Dim l As Double = 0
                For i As Integer = 1 To m_vertices.Count - 1
                    l += m_vertices(i - 1).DistanceTo(m_vertices(i))
                Next
                Return l
            End Get
        End Property

        ''' <summary>Plan position at a station (from the start) and an offset (positive = right of the direction).</summary>
        Public Sub PointLocation(ByVal station As Double, ByVal offset As Double, ByRef easting As Double, ByRef northing As Double)
            ' Stations here count from 0 along straight segments between the stored vertices, with
            ' no starting station; a negative station is clamped to the start and a station past
            ' the end continues along the last segment. Civil 3D throws instead for a station
            ' outside the alignment's range.
            If m_vertices.Count < 2 Then Throw New InvalidOperationException("Alignment without geometry")
            Dim rest As Double = Math.Max(0, station)
            For i As Integer = 1 To m_vertices.Count - 1
                Dim a As Point3d = m_vertices(i - 1), b As Point3d = m_vertices(i)
                Dim len As Double = a.DistanceTo(b)
                If rest <= len OrElse i = m_vertices.Count - 1 Then
                    Dim dir As Vector3d = (b - a).GetNormal()
                    Dim p As Point3d = a + dir * Math.Min(rest, len)
                    easting = p.X + dir.Y * offset
                    northing = p.Y - dir.X * offset
                    Return
                End If
                rest -= len
            Next
        End Sub

        Protected Overrides Function ExtentPoints() As List(Of Point3d)
            Return m_vertices.ToList()
        End Function

        Protected Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(4, m_labelSetName)
            For Each p In m_vertices
                w.Write(10, p)
            Next
        End Sub

        Protected Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 4 : m_labelSetName = value
                Case 10 : m_vertices.Add(New Point3d(DxfWriter.ToDouble(value), 0, 0))
                Case 20 : m_vertices(m_vertices.Count - 1) = New Point3d(m_vertices(m_vertices.Count - 1).X, DxfWriter.ToDouble(value), 0)
                Case 30
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        ''' <summary>New alignment along a polyline (its vertices in plan), in model space.</summary>
        Public Shared Function Create(ByVal db As Database, ByVal name As String, ByVal polylineId As ObjectId, ByVal styleName As String, ByVal labelSetName As String) As ObjectId
            Dim a As New AeccDbAlignment With {.Name = name, .StyleName = styleName, .m_labelSetName = If(labelSetName, "")}
            Using tr As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                Dim crv As Curve = CType(tr.GetObject(polylineId, OpenMode.ForRead), Curve)
                ' Only the points at whole-number polyline parameters are taken, so an arc of the
                ' polyline becomes a straight chord here. A Civil 3D alignment made from a
                ' polyline keeps arcs as curve entities, so Length and PointLocation differ from
                ' Civil 3D wherever the polyline had arcs.
                For i As Integer = 0 To CInt(Math.Round(crv.EndParam))
                    Dim p As Point3d = crv.GetPointAtParameter(Math.Min(i, crv.EndParam))
                    a.m_vertices.Add(New Point3d(p.X, p.Y, 0))
                Next
                tr.Commit()
            End Using
            Return AddToModelSpace(db, a)
        End Function
    End Class

    <DxfClass("AECC_ALIGNMENT", "AeccDbAlignment")> Public NotInheritable Class AeccDbAlignment
        Inherits Alignment
    End Class

    ''' <summary>Vertical alignment (Längsschnitt).</summary>
    Public MustInherit Class Profile
        Inherits Feature

        Friend m_alignmentId, m_surfaceId As ObjectId
        Friend m_stations As Double() = {}
        Friend m_elevations As Double() = {}

        Protected Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(340, m_alignmentId)
            w.Write(341, m_surfaceId)
            For i As Integer = 0 To m_stations.Length - 1
                w.Write(40, m_stations(i))
                w.Write(41, m_elevations(i))
            Next
        End Sub

        Protected Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 340 : m_alignmentId = DxfId(value)
                Case 341 : m_surfaceId = DxfId(value)
                Case 40 : m_stations = Append(m_stations, value)
                Case 41 : m_elevations = Append(m_elevations, value)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        ''' <summary>Elevation at a station, linear between the sampled points.</summary>
        Public Function ElevationAt(ByVal station As Double) As Double
            For i As Integer = 1 To m_stations.Length - 1
                If station <= m_stations(i) Then
                    Dim u As Double = If(m_stations(i) = m_stations(i - 1), 0, (station - m_stations(i - 1)) / (m_stations(i) - m_stations(i - 1)))
                    Return m_elevations(i - 1) + (m_elevations(i) - m_elevations(i - 1)) * u
                End If
            Next
            Throw New ArgumentOutOfRangeException(NameOf(station))
        End Function
    End Class

    <DxfClass("AECC_PROFILE", "AeccDbVAlignment")> Public NotInheritable Class AeccDbVAlignment
        Inherits Profile
    End Class

    ''' <summary>Profile view (Höhenplan).</summary>
    Public MustInherit Class ProfileView
        Inherits Feature

        Friend m_alignmentId As ObjectId
        Friend m_location As Point3d

        Protected Overrides Function ExtentPoints() As List(Of Point3d)
            Return New List(Of Point3d) From {m_location}
        End Function

        Protected Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(340, m_alignmentId)
            w.Write(10, m_location)
        End Sub

        Protected Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d As Double = DxfWriter.ToDouble(value)
            Select Case code
                Case 340 : m_alignmentId = DxfId(value)
                Case 10 : m_location = New Point3d(d, m_location.Y, m_location.Z)
                Case 20 : m_location = New Point3d(m_location.X, d, m_location.Z)
                Case 30 : m_location = New Point3d(m_location.X, m_location.Y, d)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub
    End Class

    <DxfClass("AECC_PROFILE_VIEW", "AeccDbGraphProfile")> Public NotInheritable Class AeccDbGraphProfile
        Inherits ProfileView
    End Class

    Public MustInherit Class SampleLine
        Inherits Feature

        Friend m_alignmentId As ObjectId
        Friend m_station, m_left, m_right As Double

        Public ReadOnly Property AlignmentId As ObjectId
            Get
                Return m_alignmentId
            End Get
        End Property

        Public ReadOnly Property Station As Double
            Get
                Return m_station
            End Get
        End Property

        Protected Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(340, m_alignmentId)
            w.Write(40, m_station)
            w.Write(41, m_left)
            w.Write(42, m_right)
        End Sub

        Protected Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 340 : m_alignmentId = DxfId(value)
                Case 40 : m_station = DxfWriter.ToDouble(value)
                Case 41 : m_left = DxfWriter.ToDouble(value)
                Case 42 : m_right = DxfWriter.ToDouble(value)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub
    End Class

    <DxfClass("AECC_SAMPLE_LINE", "AeccDbSampleLine")> Public NotInheritable Class AeccDbSampleLine
        Inherits SampleLine
    End Class

    ''' <summary>Section line of a sample line (Querprofillinie), with its label style.</summary>
    Public MustInherit Class Section
        Inherits Feature

        Private m_labelStyleName As String = "Standard"
        Friend m_sampleLineId, m_surfaceId As ObjectId
        ''' <summary>Offsets (negative = left) and elevations of the section.</summary>
        Friend m_offsets As Double() = {}
        Friend m_elevations As Double() = {}

        Public Property LabelStyleName As String
            Get
                Return m_labelStyleName
            End Get
            Set(ByVal value As String)
                Changing()
                m_labelStyleName = If(value, "")
            End Set
        End Property

        Protected Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(4, m_labelStyleName)
            w.Write(340, m_sampleLineId)
            w.Write(341, m_surfaceId)
            For i As Integer = 0 To m_offsets.Length - 1
                w.Write(40, m_offsets(i))
                w.Write(41, m_elevations(i))
            Next
        End Sub

        Protected Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 4 : m_labelStyleName = value
                Case 340 : m_sampleLineId = DxfId(value)
                Case 341 : m_surfaceId = DxfId(value)
                Case 40 : m_offsets = Append(m_offsets, value)
                Case 41 : m_elevations = Append(m_elevations, value)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub
    End Class

    <DxfClass("AECC_SECTION", "AeccDbSection")> Public NotInheritable Class AeccDbSection
        Inherits Section
    End Class

    ''' <summary>Section view (Querprofilplan): vertical exaggeration and axis tick intervals.</summary>
    Public MustInherit Class SectionView
        Inherits Feature

        Private m_vals As Double() = {1, 1, 0.5, 10, 5}
        Friend m_sampleLineId As ObjectId
        Friend m_location As Point3d

        Private Function GetV(ByVal i As Integer) As Double
            Return m_vals(i)
        End Function

        Private Sub SetV(ByVal i As Integer, ByVal v As Double)
            Changing()
            Dim c As Double() = CType(m_vals.Clone(), Double())
            c(i) = v
            m_vals = c
        End Sub

        Public Property VerticalExaggeration As Double
            Get
                Return GetV(0)
            End Get
            Set(ByVal value As Double)
                SetV(0, value)
            End Set
        End Property

        Public Property LeftAxisMajorInterval As Double
            Get
                Return GetV(1)
            End Get
            Set(ByVal value As Double)
                SetV(1, value)
            End Set
        End Property

        Public Property LeftAxisMinorInterval As Double
            Get
                Return GetV(2)
            End Get
            Set(ByVal value As Double)
                SetV(2, value)
            End Set
        End Property

        Public Property BottomAxisMajorInterval As Double
            Get
                Return GetV(3)
            End Get
            Set(ByVal value As Double)
                SetV(3, value)
            End Set
        End Property

        Public Property BottomAxisMinorInterval As Double
            Get
                Return GetV(4)
            End Get
            Set(ByVal value As Double)
                SetV(4, value)
            End Set
        End Property

        Protected Overrides Function ExtentPoints() As List(Of Point3d)
            Return New List(Of Point3d) From {m_location}
        End Function

        ' exaggeration and axis intervals 40..44
        Protected Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(340, m_sampleLineId)
            w.Write(10, m_location)
            For i As Integer = 0 To 4
                w.Write(40 + i, m_vals(i))
            Next
        End Sub

        Protected Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d As Double = DxfWriter.ToDouble(value)
            Select Case code
                Case 340 : m_sampleLineId = DxfId(value)
                Case 10 : m_location = New Point3d(d, m_location.Y, m_location.Z)
                Case 20 : m_location = New Point3d(m_location.X, d, m_location.Z)
                Case 30 : m_location = New Point3d(m_location.X, m_location.Y, d)
                Case 40 To 44
                    Dim c As Double() = CType(m_vals.Clone(), Double())
                    c(code - 40) = d
                    m_vals = c
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub
    End Class

    <DxfClass("AECC_SECTION_VIEW", "AeccDbGraphCrossSection")> Public NotInheritable Class AeccDbGraphCrossSection
        Inherits SectionView
    End Class

End Namespace
