' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: symbol tables and records): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>Table of named records (case-insensitive names, in order of adding); enumerates the ids of records not erased.</summary>
    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable

        Private m_ids As New List(Of ObjectId)

        Friend ReadOnly Property RecordIds As List(Of ObjectId)
            Get
                Return m_ids
            End Get
        End Property

        Friend Function Find(ByVal name As String, ByVal includingErased As Boolean) As ObjectId
            If name Is Nothing Then Return ObjectId.Null
            For Each rid In m_ids
                Dim r = TryCast(rid.Target, SymbolTableRecord)
                If r IsNot Nothing AndAlso (includingErased OrElse Not r.IsErased) AndAlso String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase) Then Return rid
            Next
            Return ObjectId.Null
        End Function

        Public Function Has(ByVal key As String) As Boolean
            Return Not Find(key, False).IsNull
        End Function

        Default Public ReadOnly Property Item(ByVal key As String) As ObjectId
            Get
                Dim id = Find(key, False)
                If id.IsNull Then Throw New Exception(ErrorStatus.KeyNotFound)
                Return id
            End Get
        End Property

        Public Function Add(ByVal value As SymbolTableRecord) As ObjectId
            If value Is Nothing Then Throw New Exception(ErrorStatus.NullObjectId)
            If value.Database IsNot Nothing Then Throw New Exception(ErrorStatus.AlreadyInDb)
            If Database Is Nothing Then Throw New Exception(ErrorStatus.NotInDatabase)
            SymbolUtilityServices.ValidateSymbolName(value.Name, False)
            If Has(value.Name) Then Throw New Exception(ErrorStatus.DuplicateRecordName)
            AssertWriteEnabled()
            Dim id = Database.AddObject(value, Me.ObjectId, 0)
            m_ids.Add(id)
            Return id
        End Function

        Friend Sub AddRead(ByVal id As ObjectId)
            If Not m_ids.Contains(id) Then m_ids.Add(id)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_ids.Where(Function(i) Not i.IsErased).ToList().GetEnumerator()
        End Function

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            w.Write(70, m_ids.Count)
        End Sub

    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject

        Private m_name As String = ""
        Private m_flags As Integer

        Public Property Name As String
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
                If Database IsNot Nothing Then
                    SymbolUtilityServices.ValidateSymbolName(value, False)
                    Dim t = TryCast(OwnerId.Target, SymbolTable)
                    If t IsNot Nothing Then
                        Dim other = t.Find(value, False)
                        If Not other.IsNull AndAlso other <> Me.ObjectId Then Throw New Exception(ErrorStatus.DuplicateRecordName)
                    End If
                End If
                AssertWriteEnabled()
                m_name = value
            End Set
        End Property

        Friend Property Flags As Integer
            Get
                Return m_flags
            End Get
            Set(ByVal value As Integer)
                AssertWriteEnabled()
                m_flags = value
            End Set
        End Property

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            w.Write(2, m_name)
            w.Write(70, m_flags)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 2 : m_name = value
                Case 70 : m_flags = DxfWriter.ToInt(value)
            End Select
        End Sub

    End Class

    <DxfClass("TABLE", "AcDbBlockTable")> Public NotInheritable Class BlockTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    <DxfClass("TABLE", "AcDbLayerTable")> Public NotInheritable Class LayerTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    <DxfClass("TABLE", "AcDbTextStyleTable")> Public NotInheritable Class TextStyleTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    <DxfClass("TABLE", "AcDbDimStyleTable")> Public NotInheritable Class DimStyleTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    <DxfClass("TABLE", "AcDbLinetypeTable")> Public NotInheritable Class LinetypeTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    <DxfClass("TABLE", "AcDbRegAppTable")> Public NotInheritable Class RegAppTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    <DxfClass("TABLE", "AcDbUCSTable")> Public NotInheritable Class UcsTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    <DxfClass("TABLE", "AcDbViewTable")> Public NotInheritable Class ViewTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    <DxfClass("TABLE", "AcDbViewportTable")> Public NotInheritable Class ViewportTable
        Inherits SymbolTable
        Friend Sub New()
        End Sub
    End Class

    ''' <summary>Block definition: its entities in drawing order; enumerates ids of entities not erased.</summary>
    <DxfClass("BLOCK_RECORD")> Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable

        Public Const ModelSpace As String = "*Model_Space"
        Public Const PaperSpace As String = "*Paper_Space"

        Private m_entities As New List(Of ObjectId)
        Private m_origin As Geometry.Point3d
        Private m_comments As String = ""
        Private m_layoutId As ObjectId
        Private m_units As UnitsValue = UnitsValue.Undefined

        Public Sub New()
        End Sub

        ''' <summary>Insertion units of the block (INSUNITS of the definition).</summary>
        Public Property Units As UnitsValue
            Get
                Return m_units
            End Get
            Set(ByVal value As UnitsValue)
                AssertWriteEnabled()
                m_units = value
            End Set
        End Property

        ''' <summary>The block's draw order table, made on first use.</summary>
        Public ReadOnly Property DrawOrderTableId As ObjectId
            Get
                If Database Is Nothing Then Throw New Exception(ErrorStatus.NotInDatabase)
                Return Database.DrawOrderTableOf(Me)
            End Get
        End Property

        Friend ReadOnly Property EntityIds As List(Of ObjectId)
            Get
                Return m_entities
            End Get
        End Property

        Public Function AppendEntity(ByVal entity As Entity) As ObjectId
            If entity Is Nothing Then Throw New Exception(ErrorStatus.NullObjectId)
            If entity.Database IsNot Nothing Then Throw New Exception(ErrorStatus.AlreadyInDb)
            If Database Is Nothing Then Throw New Exception(ErrorStatus.NotInDatabase)
            AssertWriteEnabled()
            Dim id = Database.AddObject(entity, Me.ObjectId, 0)
            entity.ResolveDefaults()
            m_entities.Add(id)
            Return id
        End Function

        Friend Sub AddRead(ByVal id As ObjectId)
            If Not m_entities.Contains(id) Then m_entities.Add(id)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_entities.Where(Function(i) Not i.IsErased).ToList().GetEnumerator()
        End Function

        Public Property Origin As Geometry.Point3d
            Get
                Return m_origin
            End Get
            Set(ByVal value As Geometry.Point3d)
                AssertWriteEnabled()
                m_origin = value
            End Set
        End Property

        Public Property Comments As String
            Get
                Return m_comments
            End Get
            Set(ByVal value As String)
                AssertWriteEnabled()
                m_comments = value
            End Set
        End Property

        Public ReadOnly Property IsLayout As Boolean
            Get
                Return Name.StartsWith(ModelSpace, StringComparison.OrdinalIgnoreCase) OrElse Name.StartsWith(PaperSpace, StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Public Property LayoutId As ObjectId
            Get
                Return m_layoutId
            End Get
            Set(ByVal value As ObjectId)
                AssertWriteEnabled()
                m_layoutId = value
            End Set
        End Property

        Public ReadOnly Property HasAttributeDefinitions As Boolean
            Get
                For Each eid In m_entities
                    If Not eid.IsErased AndAlso eid.ObjectClass IsNot Nothing AndAlso eid.ObjectClass.DxfName = "ATTDEF" Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>Ids of the block references (INSERT) of this definition, anywhere in the database.</summary>
        Public Function GetBlockReferenceIds(ByVal directOnly As Boolean, ByVal includeErased As Boolean) As ObjectIdCollection
            ' directOnly is ignored, so only INSERTs that point straight at this definition are
            ' collected. In AutoCAD, passing False also returns references nested inside other
            ' blocks that in turn reference this one.
            Dim r As New ObjectIdCollection()
            Dim db = Database
            If db Is Nothing Then Return r
            For Each o In db.AllObjects()
                If o.GetRXClass().DxfName <> "INSERT" OrElse (o.IsErased AndAlso Not includeErased) Then Continue For
                Dim owner = TryCast(o.OwnerId.Target, BlockTableRecord)
                If owner Is Nothing Then Continue For
                Dim ref As Object = o
                If CType(ref.BlockTableRecord, ObjectId) = Me.ObjectId Then r.Add(o.ObjectId)
            Next
            Return r
        End Function

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(340, m_layoutId)
            w.Write(270, CInt(m_units))
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 340 : m_layoutId = DxfId(value)
                Case 270 : m_units = CType(DxfWriter.ToInt(value), UnitsValue)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        ' the BLOCK entity of the BLOCKS section carries origin and comments
        Friend Sub DxfOutBlockHeader(ByVal w As DxfWriter)
            w.Write(2, Name)
            w.Write(70, Flags)
            w.Write(10, m_origin)
            w.Write(3, Name)
            If m_comments <> "" Then w.Write(4, m_comments)
        End Sub

        Friend Sub DxfInBlockHeader(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 2 : If Name = "" Then DxfIn(2, value)
                Case 70 : DxfIn(70, value)
                Case 10, 20, 30 : m_origin = DxfCoord(m_origin, code, DxfWriter.ToDouble(value))
                Case 4 : m_comments = value
            End Select
        End Sub

    End Class

    <DxfClass("LAYER")> Public Class LayerTableRecord
        Inherits SymbolTableRecord

        Private m_color As Colors.Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7)
        Private m_linetypeId As ObjectId
        Private m_lineWeight As LineWeight = LineWeight.ByLineWeightDefault
        Private m_plottable As Boolean = True
        Private m_off As Boolean
        Private m_description As String = ""
        Private m_vpVisibilityDefault As Boolean

        Public Sub New()
        End Sub

        ''' <summary>Frozen in new viewports (VPVISDFLT).</summary>
        Public Property ViewportVisibilityDefault As Boolean
            Get
                Return m_vpVisibilityDefault
            End Get
            Set(ByVal value As Boolean)
                AssertWriteEnabled()
                m_vpVisibilityDefault = value
            End Set
        End Property

        Public Property Color As Colors.Color
            Get
                Return m_color
            End Get
            Set(ByVal value As Colors.Color)
                AssertWriteEnabled()
                m_color = value
            End Set
        End Property

        Public Property LinetypeObjectId As ObjectId
            Get
                If m_linetypeId.IsNull AndAlso Database IsNot Nothing Then Return Database.ContinuousLinetype
                Return m_linetypeId
            End Get
            Set(ByVal value As ObjectId)
                AssertWriteEnabled()
                m_linetypeId = value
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

        Public Property IsFrozen As Boolean
            Get
                Return (Flags And 1) <> 0
            End Get
            Set(ByVal value As Boolean)
                Flags = If(value, Flags Or 1, Flags And Not 1)
            End Set
        End Property

        Public Property IsOff As Boolean
            Get
                Return m_off
            End Get
            Set(ByVal value As Boolean)
                AssertWriteEnabled()
                m_off = value
            End Set
        End Property

        Public Property IsPlottable As Boolean
            Get
                Return m_plottable
            End Get
            Set(ByVal value As Boolean)
                AssertWriteEnabled()
                m_plottable = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return m_description
            End Get
            Set(ByVal value As String)
                AssertWriteEnabled()
                m_description = value
            End Set
        End Property

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(62, If(m_off, -1, 1) * Math.Max(1, CInt(m_color.ColorIndex)))
            If m_color.ColorMethod = Colors.ColorMethod.ByColor Then w.Write(420, m_color.ColorValue.ToArgb() And &HFFFFFF)
            Dim lt = TryCast(LinetypeObjectId.Target, LinetypeTableRecord)
            w.Write(6, If(lt Is Nothing, "Continuous", lt.Name))
            w.Write(290, m_plottable)
            w.Write(370, CInt(m_lineWeight))
            If m_description <> "" Then w.Write(4, m_description)
            If m_vpVisibilityDefault Then w.Write(71, 1)
        End Sub

        Private m_linetypeName As String

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 62
                    Dim i = DxfWriter.ToInt(value)
                    m_off = i < 0
                    m_color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, CShort(Math.Abs(i)))
                Case 420
                    Dim rgb = DxfWriter.ToInt(value)
                    m_color = Colors.Color.FromRgb(CByte((rgb >> 16) And 255), CByte((rgb >> 8) And 255), CByte(rgb And 255))
                Case 6 : m_linetypeName = value
                Case 290 : m_plottable = DxfWriter.ToInt(value) <> 0
                Case 370 : m_lineWeight = CType(DxfWriter.ToInt(value), LineWeight)
                Case 4 : m_description = value
                Case 71 : m_vpVisibilityDefault = DxfWriter.ToInt(value) <> 0
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

        Protected Friend Overrides Sub DxfInDone()
            If m_linetypeName IsNot Nothing AndAlso Database IsNot Nothing Then
                m_linetypeId = Database.LinetypeTableInternal.Find(m_linetypeName, False)
            End If
            m_linetypeName = Nothing
        End Sub

    End Class

    <DxfClass("STYLE", "AcDbTextStyleTableRecord")> Public Class TextStyleTableRecord
        Inherits SymbolTableRecord

        Private m_fileName As String = "txt"
        Private m_bigFontFileName As String = ""
        Private m_textSize As Double
        Private m_xScale As Double = 1
        Private m_obliquingAngle As Double

        Public Sub New()
        End Sub

        Public Property FileName As String
            Get
                Return m_fileName
            End Get
            Set(ByVal value As String)
                AssertWriteEnabled()
                m_fileName = value
            End Set
        End Property

        Public Property XScale As Double
            Get
                Return m_xScale
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_xScale = value
            End Set
        End Property

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(40, m_textSize)
            w.Write(41, m_xScale)
            w.Write(50, m_obliquingAngle * 180 / Math.PI)
            w.Write(3, m_fileName)
            w.Write(4, m_bigFontFileName)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 40 : m_textSize = DxfWriter.ToDouble(value)
                Case 41 : m_xScale = DxfWriter.ToDouble(value)
                Case 50 : m_obliquingAngle = DxfWriter.ToDouble(value) * Math.PI / 180
                Case 3 : m_fileName = value
                Case 4 : m_bigFontFileName = value
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

    End Class

    <DxfClass("LTYPE", "AcDbLinetypeTableRecord")> Public Class LinetypeTableRecord
        Inherits SymbolTableRecord

        Private m_comments As String = ""
        Private m_patternLength As Double
        Private m_dashes As New List(Of Double)

        Public Sub New()
        End Sub

        Public Property Comments As String
            Get
                Return m_comments
            End Get
            Set(ByVal value As String)
                AssertWriteEnabled()
                m_comments = value
            End Set
        End Property

        Public Property AsciiDescription As String
            Get
                Return m_comments
            End Get
            Set(ByVal value As String)
                Comments = value
            End Set
        End Property

        Public Property PatternLength As Double
            Get
                Return m_patternLength
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_patternLength = value
            End Set
        End Property

        Public Property NumDashes As Integer
            Get
                Return m_dashes.Count
            End Get
            Set(ByVal value As Integer)
                AssertWriteEnabled()
                While m_dashes.Count < value
                    m_dashes.Add(0)
                End While
                If m_dashes.Count > value Then m_dashes.RemoveRange(value, m_dashes.Count - value)
            End Set
        End Property

        Public Sub SetDashLengthAt(ByVal index As Integer, ByVal value As Double)
            AssertWriteEnabled()
            m_dashes(index) = value
        End Sub

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(3, m_comments)
            w.Write(72, 65)
            w.Write(73, m_dashes.Count)
            w.Write(40, m_patternLength)
            For Each d In m_dashes
                w.Write(49, d)
            Next
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 3 : m_comments = value
                Case 40 : m_patternLength = DxfWriter.ToDouble(value)
                Case 49 : m_dashes.Add(DxfWriter.ToDouble(value))
                Case 72, 73
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

    End Class

    <DxfClass("APPID", "AcDbRegAppTableRecord")> Public Class RegAppTableRecord
        Inherits SymbolTableRecord
        Public Sub New()
        End Sub
    End Class

    <DxfClass("UCS", "AcDbUCSTableRecord")> Public Class UcsTableRecord
        Inherits SymbolTableRecord

        Private m_origin As Geometry.Point3d
        Private m_xAxis As Geometry.Vector3d = New Geometry.Vector3d(1, 0, 0)
        Private m_yAxis As Geometry.Vector3d = New Geometry.Vector3d(0, 1, 0)

        Public Sub New()
        End Sub

        Public Property Origin As Geometry.Point3d
            Get
                Return m_origin
            End Get
            Set(ByVal value As Geometry.Point3d)
                AssertWriteEnabled()
                m_origin = value
            End Set
        End Property

        Public Property XAxis As Geometry.Vector3d
            Get
                Return m_xAxis
            End Get
            Set(ByVal value As Geometry.Vector3d)
                AssertWriteEnabled()
                m_xAxis = value
            End Set
        End Property

        Public Property YAxis As Geometry.Vector3d
            Get
                Return m_yAxis
            End Get
            Set(ByVal value As Geometry.Vector3d)
                AssertWriteEnabled()
                m_yAxis = value
            End Set
        End Property

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(10, m_origin)
            w.Write(11, m_xAxis)
            w.Write(12, m_yAxis)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim v = DxfWriter.ToDouble(value)
            Select Case code
                Case 10, 20, 30 : m_origin = DxfCoord(m_origin, code, v)
                Case 11, 21, 31 : m_xAxis = DxfCoord(m_xAxis, code, v)
                Case 12, 22, 32 : m_yAxis = DxfCoord(m_yAxis, code, v)
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub

    End Class

    ''' <summary>A view: centre and size on the view plane, direction from the target, twist.</summary>
    <DxfClass("VIEW", "AcDbViewTableRecord")> Public Class ViewTableRecord
        Inherits SymbolTableRecord

        Private m_center As Geometry.Point2d
        Private m_height As Double = 1
        Private m_width As Double = 1
        Private m_direction As New Geometry.Vector3d(0, 0, 1)
        Private m_target As Geometry.Point3d
        Private m_twist As Double

        Public Sub New()
        End Sub

        Public Property CenterPoint As Geometry.Point2d
            Get
                Return m_center
            End Get
            Set(ByVal value As Geometry.Point2d)
                AssertWriteEnabled()
                m_center = value
            End Set
        End Property

        Public Property Height As Double
            Get
                Return m_height
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_height = value
            End Set
        End Property

        Public Property Width As Double
            Get
                Return m_width
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_width = value
            End Set
        End Property

        Public Property ViewDirection As Geometry.Vector3d
            Get
                Return m_direction
            End Get
            Set(ByVal value As Geometry.Vector3d)
                AssertWriteEnabled()
                m_direction = value
            End Set
        End Property

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(40, m_height)
            w.Write(10, m_center)
            w.Write(41, m_width)
            w.Write(11, m_direction)
            w.Write(12, m_target)
            w.Write(50, m_twist * 180 / Math.PI)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Dim v = DxfWriter.ToDouble(value)
            Select Case code
                Case 40 : m_height = v
                Case 41 : m_width = v
                Case 10 : m_center = New Geometry.Point2d(v, m_center.Y)
                Case 20 : m_center = New Geometry.Point2d(m_center.X, v)
                Case 11, 21, 31 : m_direction = DxfCoord(m_direction, code, v)
                Case 12, 22, 32 : m_target = DxfCoord(m_target, code, v)
                Case 50 : m_twist = v * Math.PI / 180
                Case Else : MyBase.DxfIn(code, value)
            End Select
        End Sub
    End Class

    ''' <summary>
    ''' In this stub the record has only the name and flags of its base class. AutoCAD's
    ''' ViewportTableRecord also holds the viewport's centre, height, width, view direction and grid
    ''' and snap settings.
    ''' </summary>
    <DxfClass("VPORT", "AcDbViewportTableRecord")> Public Class ViewportTableRecord
        Inherits SymbolTableRecord
        Public Sub New()
        End Sub
    End Class

    ''' <summary>Dimension style: the DIMxxx values the plug-in sets, kept by DXF code.</summary>
    <DxfClass("DIMSTYLE")> Public Class DimStyleTableRecord
        Inherits SymbolTableRecord

        ''' <summary>
        ''' Only DIMSCALE (DXF code 40) is kept here, and every other code goes to the base record.
        ''' AutoCAD's DimStyleTableRecord holds every DIMxxx variable as its own property.
        ''' </summary>
        Private m_dimscale As Double = 1

        Public Sub New()
        End Sub

        Public Property Dimscale As Double
            Get
                Return m_dimscale
            End Get
            Set(ByVal value As Double)
                AssertWriteEnabled()
                m_dimscale = value
            End Set
        End Property

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            MyBase.DxfOut(w)
            w.Write(40, m_dimscale)
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            If code = 40 Then m_dimscale = DxfWriter.ToDouble(value) Else MyBase.DxfIn(code, value)
        End Sub

    End Class

End Namespace
