' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: Database header variables and events): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' The stub lists only the first eight unit values. AutoCAD's UnitsValue goes on past
    ''' Kilometers with further units such as microinches and yards, which have no named member
    ''' here.
    ''' </summary>
    Public Enum UnitsValue
        Undefined = 0
        Inches = 1
        Feet = 2
        Miles = 3
        Millimeters = 4
        Centimeters = 5
        Meters = 6
        Kilometers = 7
    End Enum

    Public Class ObjectEventArgs
        Inherits EventArgs

        Private ReadOnly m_obj As DBObject

        Friend Sub New(ByVal obj As DBObject)
            m_obj = obj
        End Sub

        Public ReadOnly Property DBObject As DBObject
            Get
                Return m_obj
            End Get
        End Property
    End Class

    Public Delegate Sub ObjectEventHandler(ByVal sender As Object, ByVal e As ObjectEventArgs)

    Partial Public Class Database

        ' header variables (written to / read from the HEADER section by name)
        Private m_clayer As ObjectId
        Private m_celtype As ObjectId
        Private m_textstyle As ObjectId
        Private m_cannoscale As String = "1:1"
        Private m_insunits As UnitsValue = UnitsValue.Millimeters
        Private m_dimscale As Double = 1
        Private m_angbase As Double
        Private m_ucsxdir As New Geometry.Vector3d(1, 0, 0)
        Private m_filename As String = ""

        ' a variable naming a record (of type T) of this drawing
        Private Sub SetRecordVar(Of T As SymbolTableRecord)(ByRef field As ObjectId, ByVal value As ObjectId)
            If Not (TypeOf value.Target Is T) OrElse value.Database IsNot Me Then Throw New Exception(ErrorStatus.InvalidInput)
            field = value
        End Sub

        ''' <summary>Raised for every object changed in a transaction, when the outermost transaction commits.</summary>
        Public Event ObjectModified As ObjectEventHandler

        Friend Sub RaiseObjectModified(ByVal obj As DBObject)
            RaiseEvent ObjectModified(Me, New ObjectEventArgs(obj))
        End Sub

        ''' <summary>Full name of the file read or last saved ("" for a new drawing).</summary>
        Public ReadOnly Property Filename As String
            Get
                Return m_filename
            End Get
        End Property

        Public Property Clayer As ObjectId
            Get
                If m_clayer.IsNull OrElse m_clayer.IsErased Then Return LayerTableInternal.Find("0", False)
                Return m_clayer
            End Get
            Set(ByVal value As ObjectId)
                SetRecordVar(Of LayerTableRecord)(m_clayer, value)
            End Set
        End Property

        Public Property Celtype As ObjectId
            Get
                If m_celtype.IsNull OrElse m_celtype.IsErased Then Return ByLayerLinetype
                Return m_celtype
            End Get
            Set(ByVal value As ObjectId)
                SetRecordVar(Of LinetypeTableRecord)(m_celtype, value)
            End Set
        End Property

        Public Property Textstyle As ObjectId
            Get
                If m_textstyle.IsNull OrElse m_textstyle.IsErased Then Return DirectCast(m_textStyleTableId.Target, SymbolTable).Find("Standard", False)
                Return m_textstyle
            End Get
            Set(ByVal value As ObjectId)
                SetRecordVar(Of TextStyleTableRecord)(m_textstyle, value)
            End Set
        End Property

        ''' <summary>Current annotation scale (CANNOSCALE), one of the scales of ObjectContextManager "ACDB_ANNOTATIONSCALES".</summary>
        Public Property Cannoscale As AnnotationScale
            Get
                Dim coll = ObjectContextManager.GetContextCollection(AnnotationScale.CollectionKey)
                Dim s = TryCast(coll.GetContext(m_cannoscale), AnnotationScale)
                If s Is Nothing Then s = coll.Scales().FirstOrDefault()
                Return s
            End Get
            Set(ByVal value As AnnotationScale)
                If value Is Nothing Then Throw New Exception(ErrorStatus.NullObjectId)
                Dim coll = ObjectContextManager.GetContextCollection(AnnotationScale.CollectionKey)
                If Not coll.HasContext(value.Name) Then Throw New Exception(ErrorStatus.KeyNotFound)
                m_cannoscale = value.Name
            End Set
        End Property

        Public Property Insunits As UnitsValue
            Get
                Return m_insunits
            End Get
            Set(ByVal value As UnitsValue)
                m_insunits = value
            End Set
        End Property

        Public Property Dimscale As Double
            Get
                Return m_dimscale
            End Get
            Set(ByVal value As Double)
                If value < 0 Then Throw New Exception(ErrorStatus.InvalidInput)
                m_dimscale = value
            End Set
        End Property

        Public Property Angbase As Double
            Get
                Return m_angbase
            End Get
            Set(ByVal value As Double)
                m_angbase = value
            End Set
        End Property

        ''' <summary>X direction of the current UCS (the stand-in's drawings keep the world UCS).</summary>
        Public ReadOnly Property Ucsxdir As Geometry.Vector3d
            Get
                Return m_ucsxdir
            End Get
        End Property

        ''' <summary>The space being drawn in: the block of the current layout (model space for "Model").</summary>
        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                Dim l = FindLayout(CurrentLayoutName)
                If l Is Nothing OrElse l.BlockTableRecordId.IsErased Then Return SymbolUtilityServices.GetBlockModelSpaceId(Me)
                Return l.BlockTableRecordId
            End Get
        End Property

        ''' <summary>Dictionary of groups ("ACAD_GROUP" in the named objects dictionary).</summary>
        Public ReadOnly Property GroupDictionaryId As ObjectId
            Get
                Return NamedDictionary("ACAD_GROUP")
            End Get
        End Property

        ''' <summary>The named objects dictionary's entry, made when missing (as the drawing's standard dictionaries are).</summary>
        Friend Function NamedDictionary(ByVal key As String) As ObjectId
            Dim nod = NamedObjects
            If nod.Contains(key) Then Return nod.GetAt(key)
            Dim d As New DBDictionary()
            nod.AssertWriteEnabled()
            Dim id = AddObject(d, nod.ObjectId, 0)
            nod.AddRead(key, id)
            Return id
        End Function

        ''' <summary>Undo recording switch: nothing to switch, the stand-in's undo is the transactions'.</summary>
        Public Sub DisableUndoRecording(ByVal disable As Boolean)
        End Sub

        ' ---- HEADER section ----

        Friend Sub DxfOutHeader(ByVal w As DxfWriter)
            ' Only these nine header variables are written, and $ACADVER is always the same
            ' whatever DwgVersion DxfOut or SaveAs was given. AutoCAD's DXFOUT writes the full
            ' header in the requested version.
            w.Write(9, "$ACADVER") : w.Write(1, "AC1032")
            w.Write(9, "$HANDSEED") : w.Write(5, Handseed)
            w.Write(9, "$CLAYER") : w.Write(8, RecordName(Clayer))
            w.Write(9, "$CELTYPE") : w.Write(6, RecordName(Celtype))
            w.Write(9, "$TEXTSTYLE") : w.Write(7, RecordName(Textstyle))
            w.Write(9, "$CANNOSCALE") : w.Write(1, m_cannoscale)
            w.Write(9, "$INSUNITS") : w.Write(70, CInt(m_insunits))
            w.Write(9, "$DIMSCALE") : w.Write(40, m_dimscale)
            w.Write(9, "$ANGBASE") : w.Write(50, m_angbase * 180 / Math.PI)
        End Sub

        Private Function RecordName(ByVal id As ObjectId) As String
            Dim r = TryCast(id.Target, SymbolTableRecord)
            Return If(r Is Nothing, "", r.Name)
        End Function

        ''' <summary>One header variable read back (after the tables, so names resolve).</summary>
        Friend Sub DxfInHeader(ByVal name As String, ByVal code As Integer, ByVal value As String)
            ' Header variables not named here are skipped when read. AutoCAD's DXFIN restores the
            ' whole header.
            Select Case name.ToUpperInvariant()
                Case "$CLAYER" : m_clayer = LayerTableInternal.Find(value, False)
                Case "$CELTYPE" : m_celtype = LinetypeTableInternal.Find(value, False)
                Case "$TEXTSTYLE" : m_textstyle = DirectCast(m_textStyleTableId.Target, SymbolTable).Find(value, False)
                Case "$CANNOSCALE" : m_cannoscale = value
                Case "$INSUNITS" : m_insunits = CType(DxfWriter.ToInt(value), UnitsValue)
                Case "$DIMSCALE" : m_dimscale = DxfWriter.ToDouble(value)
                Case "$ANGBASE" : m_angbase = DxfWriter.ToDouble(value) * Math.PI / 180
            End Select
        End Sub

    End Class

End Namespace
