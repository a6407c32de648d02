' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: ObjectIdCollection, DBObjectCollection): only what the plug-in calls, working in memory.
' The other parts of the namespace: DatabaseServices.*.vb (core) and Entities*.vb (entities).
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>Base of the typed collections: a list of T, also as the non-generic IList.</summary>
    Public MustInherit Class TypedCollection(Of T)
        Inherits DisposableWrapper
        Implements IList

        ''' <summary>
        ''' The items are held in a managed List(Of T) in this stub, whereas AutoCAD's
        ''' ObjectIdCollection and DBObjectCollection wrap native arrays.
        ''' </summary>
        Protected ReadOnly m_items As New List(Of T)

        Public Function Add(ByVal value As T) As Integer
            m_items.Add(value)
            Return m_items.Count - 1
        End Function

        Private Function IList_Add(ByVal value As Object) As Integer Implements IList.Add
            Return Add(CType(value, T))
        End Function

        Default Public Property Item(ByVal index As Integer) As T
            Get
                Return m_items(index)
            End Get
            Set(ByVal value As T)
                m_items(index) = value
            End Set
        End Property

        Private Property IList_Item(ByVal index As Integer) As Object Implements IList.Item
            Get
                Return m_items(index)
            End Get
            Set(ByVal value As Object)
                m_items(index) = CType(value, T)
            End Set
        End Property

        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                Return m_items.Count
            End Get
        End Property

        Public Function Contains(ByVal value As T) As Boolean
            Return m_items.Contains(value)
        End Function

        Private Function IList_Contains(ByVal value As Object) As Boolean Implements IList.Contains
            Return Find(value) >= 0
        End Function

        Public Function IndexOf(ByVal value As T) As Integer
            Return m_items.IndexOf(value)
        End Function

        Private Function IList_IndexOf(ByVal value As Object) As Integer Implements IList.IndexOf
            Return Find(value)
        End Function

        ' index of a value given as Object; one of another type: -1 (for a list of objects: that of Nothing, as TryCast gives)
        Private Function Find(ByVal value As Object) As Integer
            If TypeOf value Is T Then Return m_items.IndexOf(DirectCast(value, T))
            Return If(GetType(T).IsValueType, -1, m_items.IndexOf(Nothing))
        End Function

        Private Sub IList_Insert(ByVal index As Integer, ByVal value As Object) Implements IList.Insert
            m_items.Insert(index, CType(value, T))
        End Sub

        Public Sub Remove(ByVal value As T)
            m_items.Remove(value)
        End Sub

        Private Sub IList_Remove(ByVal value As Object) Implements IList.Remove
            Dim i = Find(value)
            If i >= 0 Then m_items.RemoveAt(i)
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

    Public Class ObjectIdCollection
        Inherits TypedCollection(Of ObjectId)

        Public Sub New()
        End Sub

        Public Sub New(ByVal ids As ObjectId())
            If ids IsNot Nothing Then m_items.AddRange(ids)
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal value As ObjectId)
            m_items.Insert(index, value)
        End Sub

        Public Sub CopyTo(ByVal array As ObjectId(), ByVal index As Integer)
            m_items.CopyTo(array, index)
        End Sub

    End Class

    Public Class DBObjectCollection
        Inherits TypedCollection(Of DBObject)

        Public Sub New()
        End Sub

    End Class

End Namespace
