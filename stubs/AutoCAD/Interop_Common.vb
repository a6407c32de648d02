' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Interop.Common): only what the plug-in calls, working in memory.
' No COM exists here: each object wraps a database object by its ObjectId and reads/writes it in its own
' open-close transaction, as a COM call does. Points go in and out as Double arrays {x, y, z}.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop

Namespace Autodesk.AutoCAD.Interop.Common

    Public Enum AcActiveSpace
        acPaperSpace = 0
        acModelSpace = 1
    End Enum

    Public Enum AcCoordinateSystem
        acWorld = 0
        acUCS = 1
    End Enum

    ''' <summary>Hands out the COM object of a database object (DBObject.AcadObject).</summary>
    Friend Module AcadObjectFactory
        Friend Function ForObject(ByVal obj As DBObject) As Object
            If obj Is Nothing OrElse obj.ObjectId.IsNull Then Throw New InvalidOperationException("The object is not in a database.")
            If TypeOf obj Is BlockReference Then Return New AcadBlockReference(obj.ObjectId)
            If TypeOf obj Is Polyline3d Then Return New Acad3DPolyline(obj.ObjectId)
            If TypeOf obj Is Dimension Then Return New AcadDimension(obj.ObjectId)
            If TypeOf obj Is Entity Then Return New AcadEntity(obj.ObjectId)
            If TypeOf obj Is LayerTableRecord Then Return New AcadLayer(obj.ObjectId)
            If TypeOf obj Is DimStyleTableRecord Then Return New AcadDimStyle(obj.ObjectId)
            If TypeOf obj Is UcsTableRecord Then Return New AcadUCS(obj.ObjectId)
            If TypeOf obj Is BlockTableRecord AndAlso CType(obj, BlockTableRecord).Name.Equals(BlockTableRecord.ModelSpace, StringComparison.OrdinalIgnoreCase) Then Return New AcadModelSpace(obj.ObjectId)
            Return New AcadObject(obj.ObjectId)
        End Function

        Friend Function ForObjectId(ByVal id As ObjectId) As Object
            Using tr As Transaction = id.Database.TransactionManager.StartOpenCloseTransaction()
                Dim res As Object = ForObject(tr.GetObject(id, OpenMode.ForRead))
                tr.Commit()
                Return res
            End Using
        End Function

        ''' <summary>Id of the record of the name in a symbol table; throws when there is none.</summary>
        Friend Function RecordId(ByVal db As Database, ByVal tableId As ObjectId, ByVal name As String, ByVal what As String) As ObjectId
            Using tr As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                Dim table As SymbolTable = CType(tr.GetObject(tableId, OpenMode.ForRead), SymbolTable)
                If Not table.Has(name) Then Throw New ArgumentException("Unknown " & what & " " & name)
                Dim id As ObjectId = table(name)
                tr.Commit()
                Return id
            End Using
        End Function

        ''' <summary>Ids of the objects of a block or table that are not erased.</summary>
        Friend Function LiveIds(ByVal db As Database, ByVal ownerId As ObjectId) As List(Of ObjectId)
            Using tr As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                Dim res As New List(Of ObjectId)
                For Each id As ObjectId In CType(tr.GetObject(ownerId, OpenMode.ForRead), IEnumerable)
                    If Not id.IsErased Then res.Add(id)
                Next
                tr.Commit()
                Return res
            End Using
        End Function
    End Module

    ''' <summary>Base of the wrappers: the wrapped object's id and open-close access to it.</summary>
    Public Class AcadObject
        Friend ReadOnly ObjectId As ObjectId

        Friend Sub New(ByVal id As ObjectId)
            ObjectId = id
        End Sub

        Friend Function Read(Of T As DBObject, R)(ByVal f As Func(Of T, R)) As R
            Using tr As Transaction = ObjectId.Database.TransactionManager.StartOpenCloseTransaction()
                Dim res As R = f(CType(tr.GetObject(ObjectId, OpenMode.ForRead), T))
                tr.Commit()
                Return res
            End Using
        End Function

        Friend Sub Write(Of T As DBObject)(ByVal action As Action(Of T))
            Using tr As Transaction = ObjectId.Database.TransactionManager.StartOpenCloseTransaction()
                action(CType(tr.GetObject(ObjectId, OpenMode.ForWrite), T))
                tr.Commit()
            End Using
        End Sub

        ''' <summary>Handle as hex text, e.g. "2A3".</summary>
        Public ReadOnly Property Handle As String
            Get
                Return ObjectId.Handle.ToString()
            End Get
        End Property

        ''' <summary>Class name of the object, e.g. "AcDbPolyline".</summary>
        Public ReadOnly Property ObjectName As String
            Get
                Return ObjectId.ObjectClass.Name
            End Get
        End Property

        ''' <summary>Replaces the XData of each application named (type 1001) with the values that follow its name;
        ''' application names not yet registered in the drawing are registered first, as through COM.</summary>
        Public Sub SetXData(ByVal XDataType As Object, ByVal XDataValue As Object)
            Dim types As Array = CType(XDataType, Array), values As Array = CType(XDataValue, Array)
            Dim rb As New ResultBuffer
            Dim db As Database = ObjectId.Database
            For i As Integer = 0 To types.Length - 1
                Dim v As Object = values.GetValue(i)
                If TypeOf v Is Double() Then v = ComPoint.ToPoint(v)
                Dim code As Short = CShort(types.GetValue(i))
                If code = DxfCode.ExtendedDataRegAppName Then
                    Using tr As Transaction = db.TransactionManager.StartOpenCloseTransaction()
                        Dim rat As RegAppTable = CType(tr.GetObject(db.RegAppTableId, OpenMode.ForRead), RegAppTable)
                        If Not rat.Has(CStr(v)) Then
                            rat.UpgradeOpen()
                            Dim rec As New RegAppTableRecord With {.Name = CStr(v)}
                            rat.Add(rec)
                            tr.AddNewlyCreatedDBObject(rec, True)
                        End If
                        tr.Commit()
                    End Using
                End If
                rb.Add(New TypedValue(code, v))
            Next
            Write(Of DBObject)(Sub(o) o.XData = rb)
        End Sub
    End Class

    Public Class IAcadEntity
        Inherits AcadObject

        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub

        ''' <summary>Shows the entity highlighted (True) or normal (False).</summary>
        Public Sub Highlight(ByVal HighlightFlag As Boolean)
            Read(Of Entity, Boolean)(Function(e)
                                         If HighlightFlag Then e.Highlight() Else e.Unhighlight()
                                         Return True
                                     End Function)
        End Sub
    End Class

    Public Class AcadEntity
        Inherits IAcadEntity

        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub

        ''' <summary>Offsets a curve by the distance (the sign picks the side, as Curve.GetOffsetCurves does); the new
        ''' curves go into the same space and come back as an array of COM objects.</summary>
        Public Function Offset(ByVal Distance As Double) As Object
            Dim res As New List(Of Object)
            Using tr As Transaction = ObjectId.Database.TransactionManager.StartOpenCloseTransaction()
                Dim crv As Curve = TryCast(tr.GetObject(ObjectId, OpenMode.ForRead), Curve)
                If crv Is Nothing Then Throw New InvalidOperationException("Only curves can be offset.")
                Dim owner As BlockTableRecord = CType(tr.GetObject(crv.OwnerId, OpenMode.ForWrite), BlockTableRecord)
                Dim ids As New List(Of ObjectId)
                For Each o As DBObject In crv.GetOffsetCurves(Distance)
                    ids.Add(owner.AppendEntity(CType(o, Entity)))
                    tr.AddNewlyCreatedDBObject(o, True)
                Next
                tr.Commit()
                For Each id As ObjectId In ids
                    res.Add(New AcadEntity(id))
                Next
            End Using
            Return res.ToArray()
        End Function
    End Class

    Public NotInheritable Class AcadBlockReference
        Inherits AcadEntity

        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Read(Of BlockReference, String)(Function(b) b.Name)
            End Get
        End Property

        Public Property InsertionPoint As Object
            Get
                Return ComPoint.ToArray(Read(Of BlockReference, Point3d)(Function(b) b.Position))
            End Get
            Set(ByVal value As Object)
                Dim p As Point3d = ComPoint.ToPoint(value)
                Write(Of BlockReference)(Sub(b) b.Position = p)
            End Set
        End Property

        ''' <summary>Rotation in radians.</summary>
        Public Property Rotation As Double
            Get
                Return Read(Of BlockReference, Double)(Function(b) b.Rotation)
            End Get
            Set(ByVal value As Double)
                Write(Of BlockReference)(Sub(b) b.Rotation = value)
            End Set
        End Property

        Public ReadOnly Property XScaleFactor As Double
            Get
                Return Read(Of BlockReference, Double)(Function(b) b.ScaleFactors.X)
            End Get
        End Property

        ''' <summary>Scales the block reference by the factor about the base point.</summary>
        Public Sub ScaleEntity(ByVal BasePoint As Object, ByVal ScaleFactor As Double)
            Dim m As Matrix3d = Matrix3d.Scaling(ScaleFactor, ComPoint.ToPoint(BasePoint))
            Write(Of BlockReference)(Sub(b) b.TransformBy(m))
        End Sub
    End Class

    Public NotInheritable Class Acad3DPolyline
        Inherits AcadEntity

        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub

        ''' <summary>Replaces the vertices by the points of one array x1, y1, z1, x2, y2, z2, ….</summary>
        Public WriteOnly Property Coordinates As Object
            Set(ByVal value As Object)
                Dim pts As Point3dCollection = ComPoint.ToPoints(value)
                Write(Of Polyline3d)(Sub(p) p.SetVertices(pts))
            End Set
        End Property

        ''' <summary>Redraws the entity (the stand-in draws nothing; the data are always current).</summary>
        Public Sub Update()
        End Sub
    End Class

    Public NotInheritable Class AcadDimension
        Inherits AcadEntity

        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub

        ''' <summary>Name of the dimension style; setting it to a missing style throws.</summary>
        Public Property StyleName As String
            Get
                Return Read(Of Dimension, String)(Function(d) d.DimensionStyleName)
            End Get
            Set(ByVal value As String)
                Write(Of Dimension)(Sub(d) d.DimensionStyle = RecordId(d.Database, d.Database.DimStyleTableId, value, "dimension style"))
            End Set
        End Property

        ''' <summary>Overall scale of the dimension (DIMSCALE override).</summary>
        Public Property ScaleFactor As Double
            Get
                Return Read(Of Dimension, Double)(Function(d) d.Dimscale)
            End Get
            Set(ByVal value As Double)
                Write(Of Dimension)(Sub(d) d.Dimscale = value)
            End Set
        End Property
    End Class

    Public NotInheritable Class AcadModelSpace
        Inherits AcadObject

        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub

        Private Function EntityIds() As List(Of ObjectId)
            Return LiveIds(ObjectId.Database, ObjectId)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return EntityIds().Count
            End Get
        End Property

        ''' <summary>The entity at the index (0 = first drawn).</summary>
        Public Function Item(ByVal Index As Object) As AcadEntity
            Return CType(AcadObjectFactory.ForObjectId(EntityIds()(CInt(Index))), AcadEntity)
        End Function

        ''' <summary>New 3D polyline through the points x1, y1, z1, x2, y2, z2, … on the current layer.</summary>
        Public Function Add3DPoly(ByVal PointsArray As Object) As Acad3DPolyline
            Dim pts As Point3dCollection = ComPoint.ToPoints(PointsArray)
            Dim newId As ObjectId
            Using tr As Transaction = ObjectId.Database.TransactionManager.StartOpenCloseTransaction()
                Dim btr As BlockTableRecord = CType(tr.GetObject(ObjectId, OpenMode.ForWrite), BlockTableRecord)
                Dim pl As New Polyline3d(Poly3dType.SimplePoly, pts, False)
                pl.SetDatabaseDefaults(ObjectId.Database)
                newId = btr.AppendEntity(pl)
                tr.AddNewlyCreatedDBObject(pl, True)
                tr.Commit()
            End Using
            Return New Acad3DPolyline(newId)
        End Function
    End Class

    Public Class IAcadLayer
        Inherits AcadObject

        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Read(Of LayerTableRecord, String)(Function(l) l.Name)
            End Get
        End Property
    End Class

    Public NotInheritable Class AcadLayer
        Inherits IAcadLayer

        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub
    End Class

    Public Class IAcadLayers
        Private ReadOnly m_db As Database

        Friend Sub New(ByVal db As Database)
            m_db = db
        End Sub

        ''' <summary>The layer of the name; throws when there is none.</summary>
        Public Function Item(ByVal Index As Object) As AcadLayer
            Return New AcadLayer(RecordId(m_db, m_db.LayerTableId, CStr(Index), "layer"))
        End Function
    End Class

    Public NotInheritable Class AcadDimStyle
        Inherits AcadObject

        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub
    End Class

    Public NotInheritable Class AcadDimStyles
        Private ReadOnly m_db As Database

        Friend Sub New(ByVal db As Database)
            m_db = db
        End Sub

        ''' <summary>The dimension style of the name; throws when there is none.</summary>
        Public Function Item(ByVal Index As Object) As AcadDimStyle
            Return New AcadDimStyle(RecordId(m_db, m_db.DimStyleTableId, CStr(Index), "dimension style"))
        End Function
    End Class

    ''' <summary>A saved user coordinate system: a record of the drawing's UCS table (origin and axes in WCS).</summary>
    Public NotInheritable Class AcadUCS
        Inherits AcadObject

        Friend Sub New(ByVal id As ObjectId)
            MyBase.New(id)
        End Sub

        Public WriteOnly Property Origin As Object
            Set(ByVal value As Object)
                Dim p As Point3d = ComPoint.ToPoint(value)
                Write(Of UcsTableRecord)(Sub(u) u.Origin = p)
            End Set
        End Property

        ''' <summary>X direction (a unit vector given as a point {x, y, z}).</summary>
        Public WriteOnly Property XVector As Object
            Set(ByVal value As Object)
                Dim v As Vector3d = ComPoint.ToVector(value).GetNormal()
                Write(Of UcsTableRecord)(Sub(u) u.XAxis = v)
            End Set
        End Property

        Public WriteOnly Property YVector As Object
            Set(ByVal value As Object)
                Dim v As Vector3d = ComPoint.ToVector(value).GetNormal()
                Write(Of UcsTableRecord)(Sub(u) u.YAxis = v)
            End Set
        End Property

        ''' <summary>UCS → WCS matrix (as Editor.CurrentUserCoordinateSystem).</summary>
        Friend ReadOnly Property Matrix As Matrix3d
            Get
                Return Read(Of UcsTableRecord, Matrix3d)(Function(u) Matrix3d.AlignCoordinateSystem(
                    Point3d.Origin, Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis,
                    u.Origin, u.XAxis, u.YAxis, u.XAxis.CrossProduct(u.YAxis).GetNormal()))
            End Get
        End Property

        ''' <summary>True when the matrix (UCS → WCS) has this origin and these axes.</summary>
        Friend Function Matches(ByVal m As Matrix3d) As Boolean
            Dim cs As CoordinateSystem3d = m.CoordinateSystem3d
            Return Read(Of UcsTableRecord, Boolean)(Function(u) cs.Origin.IsEqualTo(u.Origin) AndAlso
                (cs.Xaxis - u.XAxis.GetNormal()).Length < 0.000000001 AndAlso (cs.Yaxis - u.YAxis.GetNormal()).Length < 0.000000001)
        End Function
    End Class

    ''' <summary>The saved UCSs of a drawing (its UCS table).</summary>
    Public NotInheritable Class AcadUCSs
        Private ReadOnly m_db As Database

        Friend Sub New(ByVal db As Database)
            m_db = db
        End Sub

        Private Function Ids() As List(Of ObjectId)
            Return LiveIds(m_db, m_db.UcsTableId)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Ids().Count
            End Get
        End Property

        ''' <summary>By index (0-based).</summary>
        Public Function Item(ByVal Index As Object) As AcadUCS
            Return New AcadUCS(Ids()(CInt(Index)))
        End Function

        ''' <summary>Saves a UCS through the origin with the X and Y axes towards the two points (WCS); an existing UCS
        ''' of the name is redefined.</summary>
        Public Function Add(ByVal Origin As Object, ByVal XAxisPoint As Object, ByVal YAxisPoint As Object, ByVal Name As String) As AcadUCS
            Dim o As Point3d = ComPoint.ToPoint(Origin)
            Dim x As Vector3d = o.GetVectorTo(ComPoint.ToPoint(XAxisPoint)).GetNormal()
            Dim y As Vector3d = o.GetVectorTo(ComPoint.ToPoint(YAxisPoint)).GetNormal()
            Dim id As ObjectId
            Using tr As Transaction = m_db.TransactionManager.StartOpenCloseTransaction()
                Dim ut As UcsTable = CType(tr.GetObject(m_db.UcsTableId, OpenMode.ForRead), UcsTable)
                Dim rec As UcsTableRecord
                If ut.Has(Name) Then
                    rec = CType(tr.GetObject(ut(Name), OpenMode.ForWrite), UcsTableRecord)
                Else
                    rec = New UcsTableRecord With {.Name = Name}
                    ut.UpgradeOpen()
                    ut.Add(rec)
                    tr.AddNewlyCreatedDBObject(rec, True)
                End If
                rec.Origin = o : rec.XAxis = x : rec.YAxis = y
                id = rec.ObjectId
                tr.Commit()
            End Using
            Return New AcadUCS(id)
        End Function
    End Class

    Public NotInheritable Class AcadUtility
        Private ReadOnly m_owner As Interop.IAcadDocument

        Friend Sub New(ByVal owner As Interop.IAcadDocument)
            m_owner = owner
        End Sub

        ''' <summary>Angle of the line from Point1 to Point2 against the WCS X axis, counterclockwise, in radians.</summary>
        Public Function AngleFromXAxis(ByVal Point1 As Object, ByVal Point2 As Object) As Double
            Dim v As Vector3d = ComPoint.ToPoint(Point1).GetVectorTo(ComPoint.ToPoint(Point2))
            Return New Vector2d(v.X, v.Y).Angle
        End Function

        ''' <summary>Translates a point (or, with Disp ≠ 0, a displacement) between WCS and the current UCS.</summary>
        Public Function TranslateCoordinates(ByVal Point As Object, ByVal FromCoordSystem As AcCoordinateSystem, ByVal ToCoordSystem As AcCoordinateSystem, ByVal Disp As Integer) As Object
            Dim ucs As Matrix3d = m_owner.Document.Editor.CurrentUserCoordinateSystem
            Dim m As Matrix3d = Matrix3d.Identity
            If FromCoordSystem = AcCoordinateSystem.acUCS Then m = ucs
            If ToCoordSystem = AcCoordinateSystem.acUCS Then m = ucs.Inverse() * m
            Dim p As Point3d = ComPoint.ToPoint(Point)
            If Disp <> 0 Then Return ComPoint.ToArray(Point3d.Origin + p.GetAsVector().TransformBy(m))
            Return ComPoint.ToArray(p.TransformBy(m))
        End Function
    End Class

End Namespace
