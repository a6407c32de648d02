' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: Entity, Extents3d, entity enums): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Colors
Imports AcColor = Autodesk.AutoCAD.Colors.Color
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum LineWeight
        ByLineWeightDefault = -3
        ByBlock = -2
        ByLayer = -1
        LineWeight000 = 0
        LineWeight005 = 5
        LineWeight009 = 9
        LineWeight013 = 13
        LineWeight015 = 15
        LineWeight018 = 18
        LineWeight020 = 20
        LineWeight025 = 25
        LineWeight030 = 30
        LineWeight035 = 35
        LineWeight040 = 40
        LineWeight050 = 50
        LineWeight053 = 53
        LineWeight060 = 60
        LineWeight070 = 70
        LineWeight080 = 80
        LineWeight090 = 90
        LineWeight100 = 100
        LineWeight106 = 106
        LineWeight120 = 120
        LineWeight140 = 140
        LineWeight158 = 158
        LineWeight200 = 200
        LineWeight211 = 211
    End Enum

    Public Enum Intersect
        OnBothOperands = 0
        ExtendThis = 1
        ExtendArgument = 2
        ExtendBoth = 3
    End Enum

    ''' <summary>Axis-aligned box. As in AutoCAD, a default (New Extents3d) box is the point (0,0,0).</summary>
    Public Structure Extents3d
        Private m_min, m_max As Point3d

        Public Sub New(ByVal min As Point3d, ByVal max As Point3d)
            m_min = min : m_max = max
        End Sub

        Public ReadOnly Property MinPoint As Point3d
            Get
                Return m_min
            End Get
        End Property

        Public ReadOnly Property MaxPoint As Point3d
            Get
                Return m_max
            End Get
        End Property

        Public Sub AddPoint(ByVal pt As Point3d)
            m_min = New Point3d(Math.Min(m_min.X, pt.X), Math.Min(m_min.Y, pt.Y), Math.Min(m_min.Z, pt.Z))
            m_max = New Point3d(Math.Max(m_max.X, pt.X), Math.Max(m_max.Y, pt.Y), Math.Max(m_max.Z, pt.Z))
        End Sub

        Public Sub AddExtents(ByVal src As Extents3d)
            AddPoint(src.m_min)
            AddPoint(src.m_max)
        End Sub

        Public Overrides Function ToString() As String
            Return "(" & m_min.ToString() & "," & m_max.ToString() & ")"
        End Function
    End Structure

    ''' <summary>Base of all drawable objects: layer, colour, linetype, lineweight, visibility and the geometry hooks.</summary>
    Public MustInherit Class Entity
        Inherits DBObject

        ' Nothing = not set: the database's current layer / linetype once the entity is in a database (as AutoCAD does on append)
        Private m_layer As String
        Private m_linetype As String
        Private m_colorIndex As Short = 256
        Private m_trueColor As Integer = -1
        Private m_ltScale As Double = 1.0
        Private m_lineWeight As LineWeight = LineWeight.ByLayer
        Private m_visible As Boolean = True

        Protected Sub New()
        End Sub

        ''' <summary>Database used to resolve names: the entity's own, else the working database.</summary>
        Friend ReadOnly Property NameDb As Database
            Get
                Return If(Me.Database, HostApplicationServices.WorkingDatabase)
            End Get
        End Property

        ''' <summary>Gives properties not set yet the database's current values (AutoCAD does so when the entity is appended).</summary>
        Friend Sub ResolveDefaults()
            Dim db = Me.Database
            If db Is Nothing Then Return
            If m_layer Is Nothing Then m_layer = CurrentName(db.Clayer, "0")
            If m_linetype Is Nothing Then m_linetype = CurrentName(db.Celtype, "BYLAYER")
            ResolveMoreDefaults(db)
        End Sub

        Friend Overridable Sub ResolveMoreDefaults(ByVal db As Database)
        End Sub

        Friend Shared Function CurrentName(ByVal recordId As ObjectId, ByVal fallback As String) As String
            Dim r = TryCast(recordId.Target, SymbolTableRecord)
            Return If(r Is Nothing, fallback, r.Name)
        End Function

        Private ReadOnly Property LayerName As String
            Get
                ResolveDefaults()
                If m_layer IsNot Nothing Then Return m_layer
                Return If(NameDb Is Nothing, "0", CurrentName(NameDb.Clayer, "0"))
            End Get
        End Property

        Private ReadOnly Property LinetypeName As String
            Get
                ResolveDefaults()
                If m_linetype IsNot Nothing Then Return m_linetype
                Return If(NameDb Is Nothing, "BYLAYER", CurrentName(NameDb.Celtype, "BYLAYER"))
            End Get
        End Property

        ''' <summary>For a name setter: the name as the table (of the entity's database) spells it; KeyNotFound when missing there.</summary>
        Friend Function CheckedName(ByVal tableId As ObjectId?, ByVal value As String) As String
            Dim t = If(tableId, ObjectId.Null)
            If Not EntTables.Has(t, value) Then Throw New Exception(ErrorStatus.KeyNotFound)
            AssertWriteEnabled()
            Return EntTables.TableName(t, value)
        End Function

        ''' <summary>For an id setter: the name of the symbol table record; InvalidInput when the id is none.</summary>
        Friend Function RecordName(ByVal value As ObjectId) As String
            Dim r = TryCast(value.Target, SymbolTableRecord)
            If r Is Nothing Then Throw New Exception(ErrorStatus.InvalidInput)
            AssertWriteEnabled()
            Return r.Name
        End Function

        Public Property Layer As String
            Get
                Return LayerName
            End Get
            Set(ByVal value As String)
                m_layer = CheckedName(NameDb?.LayerTableId, value)
            End Set
        End Property

        Public Property LayerId As ObjectId
            Get
                Return EntTables.IdOf(If(NameDb?.LayerTableId, ObjectId.Null), LayerName)
            End Get
            Set(ByVal value As ObjectId)
                m_layer = RecordName(value)
            End Set
        End Property

        Public Property Linetype As String
            Get
                Return LinetypeName
            End Get
            Set(ByVal value As String)
                m_linetype = CheckedName(NameDb?.LinetypeTableId, value)
            End Set
        End Property

        Public Property LinetypeId As ObjectId
            Get
                Return EntTables.IdOf(If(NameDb?.LinetypeTableId, ObjectId.Null), LinetypeName)
            End Get
            Set(ByVal value As ObjectId)
                m_linetype = RecordName(value)
            End Set
        End Property

        Public Property Color As Color
            Get
                If m_trueColor >= 0 Then Return AcColor.FromRgb(CByte((m_trueColor >> 16) And 255), CByte((m_trueColor >> 8) And 255), CByte(m_trueColor And 255))
                If m_colorIndex = 256 Then Return AcColor.FromColorIndex(ColorMethod.ByLayer, 256)
                If m_colorIndex = 0 Then Return AcColor.FromColorIndex(ColorMethod.ByBlock, 0)
                Return AcColor.FromColorIndex(ColorMethod.ByAci, m_colorIndex)
            End Get
            Set(ByVal value As Color)
                If value Is Nothing Then Throw New Exception(ErrorStatus.InvalidInput)
                AssertWriteEnabled()
                If value.ColorMethod = ColorMethod.ByColor Then
                    Dim c = value.ColorValue
                    m_trueColor = (CInt(c.R) << 16) Or (CInt(c.G) << 8) Or c.B
                    m_colorIndex = NearestAci(c)
                Else
                    m_trueColor = -1
                    m_colorIndex = value.ColorIndex
                End If
            End Set
        End Property

        Public Property ColorIndex As Integer
            Get
                Return m_colorIndex
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value > 256 Then Throw New Exception(ErrorStatus.InvalidInput)
                AssertWriteEnabled()
                m_colorIndex = CShort(value)
                m_trueColor = -1
            End Set
        End Property

        Private Shared Function NearestAci(ByVal c As System.Drawing.Color) As Short
            Dim best As Short = 7, bestD As Integer = Integer.MaxValue
            For i As Short = 1 To 255
                Dim a = AcColor.FromColorIndex(ColorMethod.ByAci, i).ColorValue
                Dim d = (CInt(a.R) - c.R) ^ 2 + (CInt(a.G) - c.G) ^ 2 + (CInt(a.B) - c.B) ^ 2
                If d < bestD Then bestD = CInt(d) : best = i
            Next
            Return best
        End Function

        Public Property LinetypeScale As Double
            Get
                Return m_ltScale
            End Get
            Set(ByVal value As Double)
                If value <= 0 Then Throw New Exception(ErrorStatus.InvalidInput)
                AssertWriteEnabled()
                m_ltScale = value
            End Set
        End Property

        Public Property LineWeight As LineWeight
            Get
                Return m_lineWeight
            End Get
            Set(ByVal value As LineWeight)
                AssertWriteEnabled()
                m_lineWeight = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_visible
            End Get
            Set(ByVal value As Boolean)
                AssertWriteEnabled()
                m_visible = value
            End Set
        End Property

        ''' <summary>The block table record that owns the entity.</summary>
        Public ReadOnly Property BlockId As ObjectId
            Get
                Return OwnerId
            End Get
        End Property

        Public Sub SetDatabaseDefaults()
            SetDatabaseDefaults(NameDb)
        End Sub

        ''' <summary>Current layer and linetype (texts: style) of the database.</summary>
        Public Sub SetDatabaseDefaults(ByVal db As Database)
            If db Is Nothing Then Return
            AssertWriteEnabled()
            m_layer = CurrentName(db.Clayer, "0")
            m_linetype = CurrentName(db.Celtype, "BYLAYER")
            ResolveMoreDefaults(db)
        End Sub

        ''' <summary>Takes layer, colour, linetype, linetype scale, lineweight and visibility of another entity.</summary>
        Public Sub SetPropertiesFrom(ByVal entity As Entity)
            AssertWriteEnabled()
            m_layer = entity.m_layer
            m_linetype = entity.m_linetype
            m_colorIndex = entity.m_colorIndex
            m_trueColor = entity.m_trueColor
            m_ltScale = entity.m_ltScale
            m_lineWeight = entity.m_lineWeight
            m_visible = entity.m_visible
        End Sub

        ''' <summary>Asks for a redraw: nothing is shown here.</summary>
        Public Sub Draw()
        End Sub

        ''' <summary>
        ''' Highlight and Unhighlight do nothing in this stub, unlike AutoCAD, where they turn the
        ''' entity's highlighting in the drawing window on and off.
        ''' </summary>
        Public Sub Highlight()
        End Sub

        Public Sub Unhighlight()
        End Sub

        ' ---- geometry ----

        Public ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim pts = ExtentPoints()
                If pts Is Nothing OrElse pts.Count = 0 Then Throw New Exception(ErrorStatus.InvalidExtents)
                Dim e As New Extents3d(pts(0), pts(0))
                For Each p In pts
                    e.AddPoint(p)
                Next
                Return e
            End Get
        End Property

        ''' <summary>Points whose box is the extents (extreme points of arcs included).</summary>
        Protected Friend Overridable Function ExtentPoints() As List(Of Point3d)
            Return Nothing
        End Function

        Public Sub TransformBy(ByVal transform As Matrix3d)
            AssertWriteEnabled()
            TransformCore(transform)
        End Sub

        Friend Overridable Sub TransformCore(ByVal m As Matrix3d)
            Throw New Exception(ErrorStatus.NotApplicable)
        End Sub

        Public Function GetTransformedCopy(ByVal transform As Matrix3d) As Entity
            Dim c = DirectCast(Me.Clone(), Entity)
            c.TransformCore(transform)
            Return c
        End Function

        ''' <summary>Simpler entities making up this one (not in the database).</summary>
        Public Sub Explode(ByVal entitySet As DBObjectCollection)
            For Each e In ExplodeCore()
                entitySet.Add(e)
            Next
        End Sub

        Friend Overridable Function ExplodeCore() As List(Of Entity)
            Throw New Exception(ErrorStatus.NotApplicable)
        End Function

        ''' <summary>Puts owned entities (vertices, attributes) not in a database yet into this entity's (if it has one).</summary>
        Friend Sub AddOwned(ByVal owned As IEnumerable(Of Entity))
            Dim db = Me.Database
            For Each e In owned
                If e.Database Is Nothing AndAlso db IsNot Nothing Then db.AddObject(e, Me.ObjectId, 0)
            Next
        End Sub

        ''' <summary>Entities for segments: lines and arcs with this entity's properties.</summary>
        Friend Function SegEntities(ByVal segs As List(Of Seg)) As List(Of Entity)
            Dim r As New List(Of Entity)
            For Each s In segs
                Dim e As Entity = If(s.IsArc, CType(Arc.FromSeg(s), Entity), New Line(s.P0, s.P1))
                e.SetPropertiesFrom(Me)
                r.Add(e)
            Next
            Return r
        End Function

        Public Overridable Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
        End Sub

        ''' <summary>Segments (lines and arcs) of the entity's outline, used for intersections.</summary>
        Friend Overridable Function OutlineSegs() As List(Of Seg)
            Dim r As New List(Of Seg)
            Try
                For Each e In ExplodeCore()
                    r.AddRange(e.OutlineSegs())
                Next
            Catch ex As System.Exception
            End Try
            Return r
        End Function

        Public Sub IntersectWith(ByVal entityPointer As Entity, ByVal intersectType As Intersect, ByVal points As Point3dCollection, ByVal thisGraphicSystemMarker As IntPtr, ByVal otherGraphicSystemMarker As IntPtr)
            ' Both graphic-system markers are ignored here, so the whole outline is always
            ' intersected; AutoCAD can use nonzero markers to limit the test to subentities.
            IntersectCore(entityPointer, intersectType, Nothing, points)
        End Sub

        ''' <summary>Intersections of both entities projected onto a plane (points on this entity).</summary>
        Public Sub IntersectWith(ByVal entityPointer As Entity, ByVal intersectType As Intersect, ByVal projectionPlane As Plane, ByVal points As Point3dCollection, ByVal thisGraphicSystemMarker As IntPtr, ByVal otherGraphicSystemMarker As IntPtr)
            IntersectCore(entityPointer, intersectType, projectionPlane, points)
        End Sub

        Private Sub IntersectCore(ByVal other As Entity, ByVal kind As Intersect, ByVal pl As Plane, ByVal points As Point3dCollection)
            If other Is Nothing OrElse points Is Nothing Then Throw New Exception(ErrorStatus.InvalidInput)
            Dim a = OutlineSegs(), b = other.OutlineSegs()
            Dim extA = (kind = Intersect.ExtendThis OrElse kind = Intersect.ExtendBoth)
            Dim extB = (kind = Intersect.ExtendArgument OrElse kind = Intersect.ExtendBoth)
            For Each p In SegMath.Intersections(a, b, extA, extB, If(pl Is Nothing, Vector3d.ZAxis, pl.Normal), pl Is Nothing)
                Dim dup = False
                For Each q In points
                    If q.DistanceTo(p) < 0.000000001 Then dup = True : Exit For
                Next
                If Not dup Then points.Add(p)
            Next
        End Sub

        ' ---- DXF ----

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            w.Write(100, "AcDbEntity")
            w.Write(8, LayerName)
            If Not String.Equals(LinetypeName, "BYLAYER", StringComparison.OrdinalIgnoreCase) Then w.Write(6, LinetypeName)
            If m_colorIndex <> 256 OrElse m_trueColor >= 0 Then w.Write(62, CInt(m_colorIndex))
            If m_trueColor >= 0 Then w.Write(420, m_trueColor)
            If m_lineWeight <> LineWeight.ByLayer Then w.Write(370, CInt(m_lineWeight))
            If m_ltScale <> 1.0 Then w.Write(48, m_ltScale)
            If Not m_visible Then w.Write(60, 1)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 8 : m_layer = value
                Case 6 : m_linetype = value
                Case 62 : m_colorIndex = CShort(Math.Abs(DxfWriter.ToInt(value)))
                Case 420 : m_trueColor = DxfWriter.ToInt(value)
                Case 370 : m_lineWeight = CType(DxfWriter.ToInt(value), LineWeight)
                Case 48 : m_ltScale = DxfWriter.ToDouble(value)
                Case 60 : m_visible = (DxfWriter.ToInt(value) = 0)
            End Select
        End Sub


        ''' <summary>Codes a file left out take AutoCAD's DXF defaults (layer 0, linetype BYLAYER).</summary>
        Protected Friend Overrides Sub DxfInDone()
            If m_layer Is Nothing Then m_layer = "0"
            If m_linetype Is Nothing Then m_linetype = "BYLAYER"
        End Sub

    End Class

    ''' <summary>Name/id look-ups in the symbol tables for entities, which keep names (as DXF does).</summary>
    Friend Module EntTables

        Friend Function Has(ByVal tableId As ObjectId, ByVal name As String) As Boolean
            Dim t = TryCast(tableId.Target, SymbolTable)
            If t Is Nothing OrElse String.IsNullOrEmpty(name) Then Return t Is Nothing
            Return t.Has(name)
        End Function

        Friend Function IdOf(ByVal tableId As ObjectId, ByVal name As String) As ObjectId
            Dim t = TryCast(tableId.Target, SymbolTable)
            If t Is Nothing OrElse String.IsNullOrEmpty(name) OrElse Not t.Has(name) Then Return ObjectId.Null
            Return t(name)
        End Function

        ''' <summary>The name as the table spells it (look-ups ignore case).</summary>
        Friend Function TableName(ByVal tableId As ObjectId, ByVal name As String) As String
            Dim r = TryCast(IdOf(tableId, name).Target, SymbolTableRecord)
            Return If(r Is Nothing, name, r.Name)
        End Function

    End Module

End Namespace
