' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: Database, collections, dictionaries): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>A drawing in memory: handle table, symbol tables, named objects dictionary, header variables.</summary>
    Partial Public Class Database
        Inherits DisposableWrapper

        Private ReadOnly m_slots As New Dictionary(Of Long, IdSlot)
        Private m_nextHandle As Long = 1
        Friend ReadOnly Transactions As New List(Of Transaction)
        Private ReadOnly m_tm As TransactionManager

        Friend m_blockTableId, m_layerTableId, m_textStyleTableId, m_dimStyleTableId, m_linetypeTableId As ObjectId
        Friend m_regAppTableId, m_ucsTableId, m_viewTableId, m_viewportTableId, m_namedObjectsId As ObjectId

        ''' <summary>
        ''' The noDocument argument is ignored in this stub, whereas in AutoCAD it decides whether
        ''' the new database is tied to the current document.
        ''' </summary>
        Public Sub New(ByVal buildDefaultDrawing As Boolean, ByVal noDocument As Boolean)
            m_tm = New TransactionManager(Me)
            If buildDefaultDrawing Then
                EnsureStructure()
                EnsureDefaultRecords()
            End If
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return m_tm
            End Get
        End Property

        ' ---- handle table ----

        ''' <summary>Puts a new object into the database under owner (handle 0: the next free one).</summary>
        Friend Function AddObject(ByVal obj As DBObject, ByVal owner As ObjectId, ByVal handle As Long) As ObjectId
            If handle = 0 Then handle = m_nextHandle
            Dim slot As IdSlot = Nothing
            If Not m_slots.TryGetValue(handle, slot) Then
                slot = New IdSlot(Me, handle)
                m_slots(handle) = slot
            ElseIf slot.Obj IsNot Nothing Then
                Throw New Exception(ErrorStatus.DuplicateKey)
            End If
            If handle >= m_nextHandle Then m_nextHandle = handle + 1
            slot.Obj = obj
            obj.m_slot = slot
            obj.SetOwner(owner)
            Dim top = m_tm.TopTransaction
            If top IsNot Nothing Then top.NoteCreated(obj)
            Return New ObjectId(slot)
        End Function

        ''' <summary>Takes an object out (aborted creation): its id no longer resolves.</summary>
        Friend Sub RemoveObject(ByVal obj As DBObject)
            If obj.m_slot Is Nothing OrElse obj.m_slot.Db IsNot Me Then Return
            obj.m_slot.Obj = Nothing
            obj.m_slot = Nothing
        End Sub

        Friend Function AllObjects() As List(Of DBObject)
            Return m_slots.Values.Where(Function(s) s.Obj IsNot Nothing).OrderBy(Function(s) s.Handle).Select(Function(s) s.Obj).ToList()
        End Function

        Public Function GetObjectId(ByVal createIfNotFound As Boolean, ByVal objHandle As Handle, ByVal identifier As Integer) As ObjectId
            Dim slot As IdSlot = Nothing
            If m_slots.TryGetValue(objHandle.Value, slot) Then Return New ObjectId(slot)
            If Not createIfNotFound OrElse objHandle.Value <= 0 Then Throw New Exception(ErrorStatus.KeyNotFound)
            slot = New IdSlot(Me, objHandle.Value)
            m_slots(objHandle.Value) = slot
            If objHandle.Value >= m_nextHandle Then m_nextHandle = objHandle.Value + 1
            Return New ObjectId(slot)
        End Function

        Public Function TryGetObjectId(ByVal objHandle As Handle, ByRef id As ObjectId) As Boolean
            Dim slot As IdSlot = Nothing
            If m_slots.TryGetValue(objHandle.Value, slot) AndAlso slot.Obj IsNot Nothing Then
                id = New ObjectId(slot)
                Return True
            End If
            id = ObjectId.Null
            Return False
        End Function

        Public ReadOnly Property Handseed As Handle
            Get
                Return New Handle(m_nextHandle)
            End Get
        End Property

        ' ---- tables ----

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return m_blockTableId
            End Get
        End Property

        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return m_layerTableId
            End Get
        End Property

        Public ReadOnly Property TextStyleTableId As ObjectId
            Get
                Return m_textStyleTableId
            End Get
        End Property

        Public ReadOnly Property DimStyleTableId As ObjectId
            Get
                Return m_dimStyleTableId
            End Get
        End Property

        Public ReadOnly Property LinetypeTableId As ObjectId
            Get
                Return m_linetypeTableId
            End Get
        End Property

        Public ReadOnly Property RegAppTableId As ObjectId
            Get
                Return m_regAppTableId
            End Get
        End Property

        Public ReadOnly Property UcsTableId As ObjectId
            Get
                Return m_ucsTableId
            End Get
        End Property

        Public ReadOnly Property ViewTableId As ObjectId
            Get
                Return m_viewTableId
            End Get
        End Property

        Public ReadOnly Property ViewportTableId As ObjectId
            Get
                Return m_viewportTableId
            End Get
        End Property

        Public ReadOnly Property NamedObjectsDictionaryId As ObjectId
            Get
                Return m_namedObjectsId
            End Get
        End Property

        Friend ReadOnly Property BlockTableInternal As BlockTable
            Get
                Return DirectCast(m_blockTableId.Target, BlockTable)
            End Get
        End Property

        Friend ReadOnly Property LayerTableInternal As LayerTable
            Get
                Return DirectCast(m_layerTableId.Target, LayerTable)
            End Get
        End Property

        Friend ReadOnly Property LinetypeTableInternal As LinetypeTable
            Get
                Return DirectCast(m_linetypeTableId.Target, LinetypeTable)
            End Get
        End Property

        Friend ReadOnly Property RegAppTableInternal As RegAppTable
            Get
                Return DirectCast(m_regAppTableId.Target, RegAppTable)
            End Get
        End Property

        Friend ReadOnly Property NamedObjects As DBDictionary
            Get
                Return DirectCast(m_namedObjectsId.Target, DBDictionary)
            End Get
        End Property

        Public ReadOnly Property ContinuousLinetype As ObjectId
            Get
                Return LinetypeTableInternal.Find("Continuous", False)
            End Get
        End Property

        Public ReadOnly Property ByLayerLinetype As ObjectId
            Get
                Return LinetypeTableInternal.Find("ByLayer", False)
            End Get
        End Property

        ' ---- default drawing ----

        ''' <summary>Tables and named objects dictionary (made when missing, e.g. after reading a hand-written file).</summary>
        Friend Sub EnsureStructure()
            If m_blockTableId.IsNull Then m_blockTableId = AddObject(New BlockTable(), ObjectId.Null, 0)
            If m_layerTableId.IsNull Then m_layerTableId = AddObject(New LayerTable(), ObjectId.Null, 0)
            If m_textStyleTableId.IsNull Then m_textStyleTableId = AddObject(New TextStyleTable(), ObjectId.Null, 0)
            If m_dimStyleTableId.IsNull Then m_dimStyleTableId = AddObject(New DimStyleTable(), ObjectId.Null, 0)
            If m_linetypeTableId.IsNull Then m_linetypeTableId = AddObject(New LinetypeTable(), ObjectId.Null, 0)
            If m_regAppTableId.IsNull Then m_regAppTableId = AddObject(New RegAppTable(), ObjectId.Null, 0)
            If m_ucsTableId.IsNull Then m_ucsTableId = AddObject(New UcsTable(), ObjectId.Null, 0)
            If m_viewTableId.IsNull Then m_viewTableId = AddObject(New ViewTable(), ObjectId.Null, 0)
            If m_viewportTableId.IsNull Then m_viewportTableId = AddObject(New ViewportTable(), ObjectId.Null, 0)
            If m_namedObjectsId.IsNull Then m_namedObjectsId = AddObject(New DBDictionary(), ObjectId.Null, 0)
        End Sub

        ''' <summary>The table's record of that name; r, named so, is added when there is none.</summary>
        Friend Function AddRecord(ByVal table As ObjectId, ByVal r As SymbolTableRecord, ByVal name As String) As ObjectId
            Dim t = DirectCast(table.Target, SymbolTable)
            Dim id = t.Find(name, False)
            If Not id.IsNull Then Return id
            r.DxfIn(2, name)
            id = AddObject(r, table, 0)
            t.RecordIds.Add(id)
            Return id
        End Function

        ''' <summary>The records every drawing has: *Model_Space, *Paper_Space, layer 0, linetypes ByBlock/ByLayer/Continuous,
        ''' text and dimension style Standard, reg app ACAD.</summary>
        Friend Sub EnsureDefaultRecords()
            AddRecord(m_blockTableId, New BlockTableRecord(), BlockTableRecord.ModelSpace)
            AddRecord(m_blockTableId, New BlockTableRecord(), BlockTableRecord.PaperSpace)
            AddRecord(m_linetypeTableId, New LinetypeTableRecord(), "ByBlock")
            AddRecord(m_linetypeTableId, New LinetypeTableRecord(), "ByLayer")
            Dim cont = AddRecord(m_linetypeTableId, New LinetypeTableRecord(), "Continuous")
            DirectCast(cont.Target, LinetypeTableRecord).DxfIn(3, "Solid line")
            AddRecord(m_layerTableId, New LayerTableRecord(), "0")
            AddRecord(m_textStyleTableId, New TextStyleTableRecord(), "Standard")
            AddRecord(m_dimStyleTableId, New DimStyleTableRecord(), "Standard")
            AddRecord(m_regAppTableId, New RegAppTableRecord(), "ACAD")
            AddRecord(m_viewportTableId, New ViewportTableRecord(), "*Active")
            EnsureLayouts()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            For Each t In Transactions.ToArray()
                t.Abort()
            Next
        End Sub

    End Class

    Public Structure DBDictionaryEntry
        Private ReadOnly m_key As String
        Private ReadOnly m_value As ObjectId

        Public Sub New(ByVal key As String, ByVal value As ObjectId)
            m_key = key
            m_value = value
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return m_key
            End Get
        End Property

        Public ReadOnly Property Value As ObjectId
            Get
                Return m_value
            End Get
        End Property
    End Structure

    ''' <summary>Walks the entries of a dictionary as they were when the enumeration began.</summary>
    Public NotInheritable Class DbDictionaryEnumerator
        Implements IEnumerator

        Private ReadOnly m_entries As List(Of DBDictionaryEntry)
        Private m_index As Integer = -1

        Friend Sub New(ByVal entries As List(Of DBDictionaryEntry))
            m_entries = entries
        End Sub

        Public ReadOnly Property Current As DBDictionaryEntry
            Get
                If m_index < 0 OrElse m_index >= m_entries.Count Then Throw New InvalidOperationException()
                Return m_entries(m_index)
            End Get
        End Property

        Private ReadOnly Property IEnumerator_Current As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            If m_index < m_entries.Count Then m_index += 1
            Return m_index < m_entries.Count
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            m_index = -1
        End Sub
    End Class

    ''' <summary>Named entries (case-insensitive keys) owning their objects; enumerates DBDictionaryEntry of objects not erased.</summary>
    <DxfClass("DICTIONARY", "AcDbDictionary")> Public Class DBDictionary
        Inherits DBObject
        Implements IEnumerable

        Private m_keys As New List(Of String)
        Private m_ids As New List(Of ObjectId)

        Public Sub New()
        End Sub

        Private Function IndexOfKey(ByVal key As String) As Integer
            For i = 0 To m_keys.Count - 1
                If String.Equals(m_keys(i), key, StringComparison.OrdinalIgnoreCase) AndAlso Not m_ids(i).IsErased Then Return i
            Next
            Return -1
        End Function

        Public Function Contains(ByVal entryName As String) As Boolean
            Return IndexOfKey(entryName) >= 0
        End Function

        Public Function GetAt(ByVal entryName As String) As ObjectId
            Dim i = IndexOfKey(entryName)
            If i < 0 Then Throw New Exception(ErrorStatus.KeyNotFound)
            Return m_ids(i)
        End Function

        Default Public ReadOnly Property Item(ByVal entryName As String) As ObjectId
            Get
                Return GetAt(entryName)
            End Get
        End Property

        ''' <summary>Adds (or replaces) the entry; an object not yet in the database is added to it.</summary>
        Public Function SetAt(ByVal searchKey As String, ByVal newValue As DBObject) As ObjectId
            If String.IsNullOrEmpty(searchKey) Then Throw New Exception(ErrorStatus.InvalidKey)
            If Database Is Nothing Then Throw New Exception(ErrorStatus.NotInDatabase)
            AssertWriteEnabled()
            Dim id = newValue.ObjectId
            If newValue.Database Is Nothing Then
                id = Database.AddObject(newValue, Me.ObjectId, 0)
            Else
                newValue.AssertWriteEnabled()
                newValue.SetOwner(Me.ObjectId)
            End If
            Dim i = IndexOfKey(searchKey)
            If i >= 0 Then
                Dim old = m_ids(i).Target
                If old IsNot Nothing AndAlso old IsNot newValue Then old.Erase()
                m_ids(i) = id
            Else
                m_keys.Add(searchKey)
                m_ids.Add(id)
            End If
            Return id
        End Function

        Friend Sub AddRead(ByVal key As String, ByVal id As ObjectId)
            m_keys.Add(key)
            m_ids.Add(id)
        End Sub

        Public Function Remove(ByVal key As String) As ObjectId
            Dim i = IndexOfKey(key)
            If i < 0 Then Throw New Exception(ErrorStatus.KeyNotFound)
            AssertWriteEnabled()
            Dim id = m_ids(i)
            m_keys.RemoveAt(i)
            m_ids.RemoveAt(i)
            Return id
        End Function

        Public Function NameAt(ByVal id As ObjectId) As String
            Dim i = m_ids.IndexOf(id)
            If i < 0 Then Throw New Exception(ErrorStatus.KeyNotFound)
            Return m_keys(i)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return m_ids.Where(Function(i) Not i.IsErased).Count()
            End Get
        End Property

        Friend Function Entries() As List(Of DBDictionaryEntry)
            Dim r As New List(Of DBDictionaryEntry)
            For i = 0 To m_keys.Count - 1
                If Not m_ids(i).IsErased Then r.Add(New DBDictionaryEntry(m_keys(i), m_ids(i)))
            Next
            Return r
        End Function

        Public Function GetEnumerator() As DbDictionaryEnumerator
            Return New DbDictionaryEnumerator(Entries())
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            For Each e In Entries()
                w.Write(3, e.Key)
                w.Write(350, e.Value)
            Next
        End Sub

        Private m_pendingKey As String

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            Select Case code
                Case 3 : m_pendingKey = value
                Case 350, 360
                    If m_pendingKey IsNot Nothing Then AddRead(m_pendingKey, DxfId(value))
                    m_pendingKey = Nothing
            End Select
        End Sub

    End Class

    ''' <summary>Data record of a dictionary: a list of typed values (any codes but 5/102/330).</summary>
    <DxfClass("XRECORD")> Public Class Xrecord
        Inherits DBObject

        Private m_data As New List(Of TypedValue)
        <NotUndone> Private m_reader As TypedValueReader

        Public Sub New()
        End Sub

        Public Property Data As ResultBuffer
            Get
                If m_data.Count = 0 Then Return Nothing
                Return New ResultBuffer(m_data.ToArray())
            End Get
            Set(ByVal value As ResultBuffer)
                AssertWriteEnabled()
                m_data = If(value Is Nothing, New List(Of TypedValue), value.AsArray().ToList())
            End Set
        End Property

        Protected Friend Overrides Sub DxfOut(ByVal w As DxfWriter)
            w.Write(280, 1)
            For Each tv In m_data
                w.Write(tv.TypeCode, tv.Value)
            Next
        End Sub

        Protected Friend Overrides Sub DxfIn(ByVal code As Integer, ByVal value As String)
            If m_reader Is Nothing Then
                m_reader = New TypedValueReader(Me)
                If code = 280 Then Return ' cloning flag before the data
            End If
            m_reader.Add(code, value)
        End Sub

        Protected Friend Overrides Sub DxfInDone()
            If m_reader IsNot Nothing Then m_data = m_reader.Values()
            m_reader = Nothing
        End Sub

        ''' <summary>Value of a group code as AutoCAD types it (strings, doubles, shorts, ints, handles).</summary>
        Friend Shared Function ReadTypedValue(ByVal code As Integer, ByVal value As String) As TypedValue
            Select Case code
                Case 10 To 59, 110 To 149, 210 To 239, 460 To 469, 1010 To 1059 : Return New TypedValue(code, DxfWriter.ToDouble(value))
                Case 60 To 79, 170 To 179, 270 To 289, 370 To 389, 400 To 409, 1060 To 1070 : Return New TypedValue(code, CShort(DxfWriter.ToInt(value)))
                Case 90 To 99, 420 To 429, 440 To 459, 1071 : Return New TypedValue(code, DxfWriter.ToInt(value))
                Case Else : Return New TypedValue(code, value)
            End Select
        End Function

    End Class

End Namespace
