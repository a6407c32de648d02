' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: BlockReference and its AttributeCollection): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>Insert of a block definition: position, rotation (about Normal), scale factors; owns its attributes.</summary>
    <DxfClass("INSERT")> Public Class BlockReference
        Inherits Entity

        Private m_blockId As ObjectId
        Private m_blockName As String
        Private m_position As Point3d
        Private m_rotation As Double
        Private m_scale As New Scale3d(1, 1, 1)
        Private m_normal As Vector3d = Vector3d.ZAxis
        Friend m_attributes As New List(Of AttributeReference)

        Friend Sub New()
        End Sub

        Public Sub New(ByVal position As Point3d, ByVal blockTableRecord As ObjectId)
            m_position = position
            m_blockId = blockTableRecord
        End Sub

        ''' <summary>The block definition (a name read from DXF is looked up on first use).</summary>
        Public Property BlockTableRecord As ObjectId
            Get
                If m_blockId.IsNull AndAlso m_blockName IsNot Nothing AndAlso Database IsNot Nothing Then
                    ' A block name read from DXF stays unresolved in this stub, so the property
                    ' returns ObjectId.Null until the reference has a database and the name is
                    ' found there. AutoCAD resolves the block table record while it reads the
                    ' file.
                    m_blockId = EntTables.IdOf(Database.BlockTableId, m_blockName)
                End If
                Return m_blockId
            End Get
            Set(ByVal value As ObjectId)
                AssertWriteEnabled()
                m_blockId = value
                m_blockName = Nothing
            End Set
        End Property

        Friend ReadOnly Property Definition As BlockTableRecord
            Get
                Return TryCast(BlockTableRecord.Target, BlockTableRecord)
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Dim d = Definition
                Return If(d Is Nothing, If(m_blockName, ""), d.Name)
            End Get
        End Property

        Public Property Position As Point3d
            Get
                Return m_position
            End Get
            Set(ByVal value As Point3d)
                AssertWriteEnabled()
                m_position = value
            End Set
        End Property

        Public Property Rotation As Double
            Get
                Return m_rotation
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_rotation = value
            End Set
        End Property

        Public Property ScaleFactors As Scale3d
            Get
                Return m_scale
            End Get
            Set(ByVal value As Scale3d)
                If value.X = 0 OrElse value.Y = 0 OrElse value.Z = 0 Then Throw New Exception(ErrorStatus.InvalidInput)
                AssertWriteEnabled()
                m_scale = value
            End Set
        End Property

        Public Property Normal As Vector3d
            Get
                Return m_normal
            End Get
            Set(ByVal value As Vector3d)
                AssertWriteEnabled()
                m_normal = value.GetNormal()
            End Set
        End Property

        ''' <summary>Block coordinates (relative to the definition's origin) to WCS: scale, rotate about the normal, move.</summary>
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Dim xd = SegMath.OcsDir(m_rotation, m_normal)
                Dim yd = m_normal.CrossProduct(xd).GetNormal()
                Dim d = Definition
                Dim origin = If(d Is Nothing, Point3d.Origin, d.Origin)
                Return Matrix3d.AlignCoordinateSystem(origin, Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis,
                                                      m_position, xd * m_scale.X, yd * m_scale.Y, m_normal * m_scale.Z)
            End Get
        End Property

        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Me)
            End Get
        End Property

        ''' <summary>The definition's entities (attribute definitions included), placed by the block transform.</summary>
        Friend Overrides Function ExplodeCore() As List(Of Entity)
            Dim r As New List(Of Entity)
            Dim d = Definition
            If d Is Nothing Then Return r
            Dim m = BlockTransform
            For Each id As ObjectId In d
                Dim e = TryCast(id.Target, Entity)
                If e Is Nothing OrElse e.IsErased Then Continue For
                Dim c = DirectCast(e.Clone(), Entity)
                c.TransformCore(m)
                r.Add(c)
            Next
            Return r
        End Function

        ''' <summary>Entities of the definition (without attribute definitions) plus the visible attributes.</summary>
        Protected Friend Overrides Function ExtentPoints() As List(Of Point3d)
            Dim pts As New List(Of Point3d)
            For Each e In ExplodeCore()
                If TypeOf e Is AttributeDefinition Then Continue For
                Dim p = e.ExtentPoints()
                If p IsNot Nothing Then pts.AddRange(p)
            Next
            For Each a In m_attributes
                If a.IsErased OrElse a.Invisible Then Continue For
                Dim p = a.ExtentPoints()
                If p IsNot Nothing Then pts.AddRange(p)
            Next
            If pts.Count = 0 Then pts.Add(m_position)
            Return pts
        End Function

        Friend Overrides Function OutlineSegs() As List(Of Seg)
            Dim r As New List(Of Seg)
            For Each e In ExplodeCore()
                If TypeOf e Is AttributeDefinition Then Continue For
                r.AddRange(e.OutlineSegs())
            Next
            Return r
        End Function

        Friend Overrides Sub TransformCore(ByVal m As Matrix3d)
            Dim xd = SegMath.OcsDir(m_rotation, m_normal)
            Dim yd = m_normal.CrossProduct(xd).GetNormal()
            Dim x2 = xd.TransformBy(m), y2 = yd.TransformBy(m), z2 = m_normal.TransformBy(m)
            Dim n2 = x2.CrossProduct(y2)
            If n2.Length < 0.000000000001 Then Throw New Exception(ErrorStatus.InvalidInput)
            n2 = n2.GetNormal()
            ' a mirroring transform turns into a negative X scale
            Dim sz = If(z2.DotProduct(n2) < 0, -1.0, 1.0)
            m_position = m_position.TransformBy(m)
            m_normal = n2
            m_rotation = SegMath.OcsAngle2Pi(x2, n2)
            m_scale = New Scale3d(m_scale.X * x2.Length, m_scale.Y * y2.Length, m_scale.Z * z2.Length * sz)
            For Each a In m_attributes
                a.AssertWriteEnabled()
                a.TransformCore(m)
            Next
        End Sub

        Public Overrides Sub GetStretchPoints(ByVal stretchPoints As Point3dCollection)
            stretchPoints.Add(m_position)
        End Sub

        Public Overrides Sub [Erase](ByVal erasing As Boolean)
            MyBase.Erase(erasing)
            For Each a In m_attributes
                If a.Database IsNot Nothing AndAlso a.IsErased <> erasing Then a.Erase(erasing)
            Next
        End Sub

        Public Overrides Function Clone() As Object
            Dim def = BlockTableRecord ' resolves a definition name read from DXF while the database is known
            Dim c = DirectCast(MyBase.Clone(), BlockReference)
            c.m_attributes = m_attributes.Select(Function(a) DirectCast(a.Clone(), AttributeReference)).ToList()
            Return c
        End Function

        Friend Function AttributeIds() As List(Of ObjectId)
            AddOwned(m_attributes)
            Return m_attributes.Where(Function(a) Not a.IsErased).Select(Function(a) a.ObjectId).ToList()
        End Function

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(100, "AcDbBlockReference")
            w.Write(2, Name)
            w.Write(10, SegMath.WcsToOcs(m_position, m_normal))
            If m_scale.X <> 1 Then w.Write(41, m_scale.X)
            If m_scale.Y <> 1 Then w.Write(42, m_scale.Y)
            If m_scale.Z <> 1 Then w.Write(43, m_scale.Z)
            If m_rotation <> 0 Then w.Write(50, m_rotation * 180 / Math.PI)
            If m_normal <> Vector3d.ZAxis Then w.Write(210, m_normal)
        End Sub

        Private m_ocsPos As Point3d

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim d = DxfWriter.ToDouble(value)
            Select Case code
                Case 2 : m_blockName = value : m_blockId = ObjectId.Null
                Case 10, 20, 30 : m_ocsPos = DxfCoord(m_ocsPos, code, d)
                Case 41 : m_scale = New Scale3d(d, m_scale.Y, m_scale.Z)
                Case 42 : m_scale = New Scale3d(m_scale.X, d, m_scale.Z)
                Case 43 : m_scale = New Scale3d(m_scale.X, m_scale.Y, d)
                Case 50 : m_rotation = d * Math.PI / 180
                ' This stub drops group 66, the DXF attributes-follow flag, instead of passing it
                ' to the base class, and this DxfOut never writes it. In DXF, a value of 1 means
                ' ATTRIB entities follow the INSERT, ending with a SEQEND.
                Case 66
                Case 210, 220, 230 : m_normal = DxfCoord(m_normal, code, d)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        Protected Friend Overrides Sub DxfInDone()
            MyBase.DxfInDone()
            m_normal = m_normal.GetNormal()
            m_position = SegMath.OcsToWcs(m_ocsPos.X, m_ocsPos.Y, m_ocsPos.Z, m_normal)
        End Sub

        Friend Overrides Function DxfSubObjects() As IEnumerable(Of DBObject)
            Return AttributeIds().Select(Function(id) id.Target).Where(Function(o) o IsNot Nothing).ToList()
        End Function

        Friend Overrides Sub DxfAddSubObject(ByVal o As DBObject)
            Dim a = TryCast(o, AttributeReference)
            If a IsNot Nothing Then m_attributes.Add(a)
        End Sub

    End Class

    ''' <summary>The attributes of a block reference, as ids (attributes join the reference's database on first use).</summary>
    Public Class AttributeCollection
        Implements IEnumerable

        Private ReadOnly m_owner As BlockReference

        Friend Sub New(ByVal owner As BlockReference)
            m_owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_owner.AttributeIds().Count
            End Get
        End Property

        ''' <summary>Puts an attribute into the reference (and into its database).</summary>
        Public Function AppendAttribute(ByVal attributeToAdd As AttributeReference) As ObjectId
            If attributeToAdd Is Nothing Then Throw New Exception(ErrorStatus.NullObjectId)
            If attributeToAdd.Database IsNot Nothing Then Throw New Exception(ErrorStatus.AlreadyInDb)
            m_owner.AssertWriteEnabled()
            m_owner.m_attributes.Add(attributeToAdd)
            If m_owner.Database IsNot Nothing Then Return m_owner.Database.AddObject(attributeToAdd, m_owner.ObjectId, 0)
            Return ObjectId.Null
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_owner.AttributeIds().GetEnumerator()
        End Function

    End Class

End Namespace
