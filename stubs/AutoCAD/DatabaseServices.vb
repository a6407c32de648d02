' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: ObjectIdCollection, DBObjectCollection): only what the plug-in calls, working in memory.
' The other parts of the namespace: DatabaseServices.*.vb (core) and Entities*.vb (entities).
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Class ObjectIdCollection
        Inherits DisposableWrapper
        Implements IList

        Private ReadOnly m_ids As New List(Of ObjectId)

        Public Sub New()
        End Sub

        Public Sub New(ByVal ids As ObjectId())
            If ids IsNot Nothing Then m_ids.AddRange(ids)
        End Sub

        Public Function Add(ByVal value As ObjectId) As Integer
            m_ids.Add(value)
            Return m_ids.Count - 1
        End Function

        Private Function IList_Add(ByVal value As Object) As Integer Implements IList.Add
            Return Add(CType(value, ObjectId))
        End Function

        Default Public Property Item(ByVal index As Integer) As ObjectId
            Get
                Return m_ids(index)
            End Get
            Set(ByVal value As ObjectId)
                m_ids(index) = value
            End Set
        End Property

        Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                Return m_ids(index)
            End Get
            Set(ByVal value As Object)
                m_ids(index) = CType(value, ObjectId)
            End Set
        End Property

        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                Return m_ids.Count
            End Get
        End Property

        Public Function Contains(ByVal value As ObjectId) As Boolean
            Return m_ids.Contains(value)
        End Function

        Private Function IList_Contains(ByVal value As Object) As Boolean Implements IList.Contains
            Return TypeOf value Is ObjectId AndAlso m_ids.Contains(CType(value, ObjectId))
        End Function

        Public Function IndexOf(ByVal value As ObjectId) As Integer
            Return m_ids.IndexOf(value)
        End Function

        Private Function IList_IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
            Return If(TypeOf value Is ObjectId, m_ids.IndexOf(CType(value, ObjectId)), -1)
        End Function

        Public Sub Insert(ByVal index As Integer, ByVal value As ObjectId)
            m_ids.Insert(index, value)
        End Sub

        Private Sub IList_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            m_ids.Insert(index, CType(value, ObjectId))
        End Sub

        Public Sub Remove(ByVal value As ObjectId)
            m_ids.Remove(value)
        End Sub

        Private Sub IList_Remove(ByVal value As Object) Implements IList.Remove
            If TypeOf value Is ObjectId Then m_ids.Remove(CType(value, ObjectId))
        End Sub

        Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
            m_ids.RemoveAt(index)
        End Sub

        Public Sub Clear() Implements IList.Clear
            m_ids.Clear()
        End Sub

        Public Sub CopyTo(ByVal array As ObjectId(), ByVal index As Integer)
            m_ids.CopyTo(array, index)
        End Sub

        Private Sub ICollection_CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
            CType(m_ids, ICollection).CopyTo(array, index)
        End Sub

        Private ReadOnly Property IList_IsReadOnly As Boolean Implements IList.IsReadOnly
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property IList_IsFixedSize As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ICollection_SyncRoot As Object Implements ICollection.SyncRoot
            Get
                Return Me
            End Get
        End Property

        Private ReadOnly Property ICollection_IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_ids.GetEnumerator()
        End Function

    End Class

    Public Class DBObjectCollection
        Inherits DisposableWrapper
        Implements IList

        Private ReadOnly m_items As New List(Of DBObject)

        Public Sub New()
        End Sub

        Public Function Add(ByVal value As DBObject) As Integer
            m_items.Add(value)
            Return m_items.Count - 1
        End Function

        Private Function IList_Add(ByVal value As Object) As Integer Implements IList.Add
            Return Add(DirectCast(value, DBObject))
        End Function

        Default Public Property Item(ByVal index As Integer) As DBObject
            Get
                Return m_items(index)
            End Get
            Set(ByVal value As DBObject)
                m_items(index) = value
            End Set
        End Property

        Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                Return m_items(index)
            End Get
            Set(ByVal value As Object)
                m_items(index) = DirectCast(value, DBObject)
            End Set
        End Property

        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                Return m_items.Count
            End Get
        End Property

        Public Function Contains(ByVal value As DBObject) As Boolean
            Return m_items.Contains(value)
        End Function

        Private Function IList_Contains(ByVal value As Object) As Boolean Implements IList.Contains
            Return m_items.Contains(TryCast(value, DBObject))
        End Function

        Public Function IndexOf(ByVal value As DBObject) As Integer
            Return m_items.IndexOf(value)
        End Function

        Private Function IList_IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
            Return m_items.IndexOf(TryCast(value, DBObject))
        End Function

        Private Sub IList_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            m_items.Insert(index, DirectCast(value, DBObject))
        End Sub

        Public Sub Remove(ByVal value As DBObject)
            m_items.Remove(value)
        End Sub

        Private Sub IList_Remove(ByVal value As Object) Implements IList.Remove
            m_items.Remove(TryCast(value, DBObject))
        End Sub

        Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
            m_items.RemoveAt(index)
        End Sub

        Public Sub Clear() Implements IList.Clear
            m_items.Clear()
        End Sub

        Private Sub ICollection_CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
            CType(m_items, ICollection).CopyTo(array, index)
        End Sub

        Private ReadOnly Property IList_IsReadOnly As Boolean Implements IList.IsReadOnly
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property IList_IsFixedSize As Boolean Implements IList.IsFixedSize
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ICollection_SyncRoot As Object Implements ICollection.SyncRoot
            Get
                Return Me
            End Get
        End Property

        Private ReadOnly Property ICollection_IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_items.GetEnumerator()
        End Function

    End Class

End Namespace
