' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: Transaction, TransactionManager): only what the plug-in calls, working in memory.
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>Undo unit: the first time an object is opened for write (or created) it is copied; Abort, or Dispose
    ''' without Commit, puts the copies back and drops the created objects. Commit of a nested transaction hands its
    ''' copies to the outer one.</summary>
    Public Class Transaction
        Inherits RXObject

        Private ReadOnly m_db As Database
        Private ReadOnly m_stacked As Boolean
        Private ReadOnly m_saved As New Dictionary(Of DBObject, DBObject)(RefComparer.Instance)
        Private ReadOnly m_order As New List(Of DBObject)
        Private ReadOnly m_created As New List(Of DBObject)
        Private ReadOnly m_createdSet As New HashSet(Of DBObject)(RefComparer.Instance)
        Private ReadOnly m_opened As New HashSet(Of DBObject)(RefComparer.Instance)
        Private m_ended As Boolean

        Friend Sub New(ByVal db As Database, ByVal stacked As Boolean)
            m_db = db
            m_stacked = stacked
            If stacked Then db.Transactions.Add(Me)
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return m_db.TransactionManager
            End Get
        End Property

        Public Overridable Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode) As DBObject
            Return GetObject(id, mode, False, False)
        End Function

        Public Overridable Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode, ByVal openErased As Boolean) As DBObject
            Return GetObject(id, mode, openErased, False)
        End Function

        ''' <summary>
        ''' forceOpenOnLockedLayer is ignored and no layer is checked, so opening an entity on a
        ''' locked layer for write succeeds here, unlike AutoCAD, which throws eOnLockedLayer unless
        ''' that argument is True.
        ''' </summary>
        Public Overridable Function GetObject(ByVal id As ObjectId, ByVal mode As OpenMode, ByVal openErased As Boolean, ByVal forceOpenOnLockedLayer As Boolean) As DBObject
            If m_ended Then Throw New Exception(ErrorStatus.NoActiveTransactions)
            If id.IsNull Then Throw New Exception(ErrorStatus.NullObjectId)
            Dim o = id.Target
            If o Is Nothing OrElse (o.IsErased AndAlso Not openErased) Then Throw New Exception(ErrorStatus.WasErased)
            m_opened.Add(o)
            If mode = OpenMode.ForWrite Then
                o.m_openMode = OpenMode.ForWrite
                Snapshot(o)
            ElseIf o.m_openMode <> OpenMode.ForWrite Then
                o.m_openMode = OpenMode.ForRead
            End If
            Return o
        End Function

        ''' <summary>Keeps the state of the object as it was before this transaction changed it.</summary>
        Friend Sub Snapshot(ByVal o As DBObject)
            If m_ended OrElse m_saved.ContainsKey(o) Then Return
            m_saved(o) = ObjectCopier.Copy(o)
            m_order.Add(o)
        End Sub

        Public Overridable Sub AddNewlyCreatedDBObject(ByVal obj As DBObject, ByVal add As Boolean)
            If obj Is Nothing Then Throw New Exception(ErrorStatus.NullObjectId)
            If obj.Database Is Nothing Then Throw New Exception(ErrorStatus.NotInDatabase)
            If add Then
                NoteCreated(obj)
                obj.m_openMode = OpenMode.ForWrite
                m_opened.Add(obj)
            End If
        End Sub

        Friend Sub NoteCreated(ByVal obj As DBObject)
            If Not m_ended AndAlso m_createdSet.Add(obj) Then m_created.Add(obj)
        End Sub

        Public Overridable Sub Commit()
            If m_ended Then Throw New Exception(ErrorStatus.NoActiveTransactions)
            Dim outer = OuterTransaction()
            If outer IsNot Nothing Then
                For Each o In m_order
                    If Not outer.m_saved.ContainsKey(o) Then
                        outer.m_saved(o) = m_saved(o)
                        outer.m_order.Add(o)
                    End If
                Next
                For Each o In m_created
                    outer.NoteCreated(o)
                Next
                outer.m_opened.UnionWith(m_opened)
                Finish()
            Else
                CloseOpened()
                Dim changed = m_order.Where(Function(o) Not m_createdSet.Contains(o) AndAlso o.Database Is m_db).ToList()
                Finish()
                ' AutoCAD reports each changed object when it is closed, i.e. at the end of the outermost transaction
                For Each o In changed
                    m_db.RaiseObjectModified(o)
                Next
            End If
        End Sub

        Public Overridable Sub Abort()
            If m_ended Then Return
            ' inner transactions still open end with this one
            If m_stacked Then
                While m_db.Transactions.Count > 0 AndAlso m_db.Transactions(m_db.Transactions.Count - 1) IsNot Me AndAlso m_db.Transactions.Contains(Me)
                    m_db.Transactions(m_db.Transactions.Count - 1).Abort()
                End While
            End If
            For i = m_order.Count - 1 To 0 Step -1
                ObjectCopier.Restore(m_order(i), m_saved(m_order(i)))
            Next
            For Each o In m_created
                m_db.RemoveObject(o)
            Next
            If OuterTransaction() Is Nothing Then CloseOpened()
            Finish()
        End Sub

        Private Function OuterTransaction() As Transaction
            If Not m_stacked Then Return Nothing
            Dim i = m_db.Transactions.IndexOf(Me)
            Return If(i > 0, m_db.Transactions(i - 1), Nothing)
        End Function

        Private Sub CloseOpened()
            For Each o In m_opened
                o.m_openMode = -1
            Next
        End Sub

        Private Sub Finish()
            m_ended = True
            m_saved.Clear()
            m_order.Clear()
            m_created.Clear()
            m_createdSet.Clear()
            m_opened.Clear()
            If m_stacked Then m_db.Transactions.Remove(Me)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If Not m_ended Then Abort()
        End Sub

    End Class

    ''' <summary>Open/close semantics without the transaction stack (not TopTransaction); same undo on Abort.</summary>
    Public Class OpenCloseTransaction
        Inherits Transaction

        Friend Sub New(ByVal db As Database)
            MyBase.New(db, False)
        End Sub

    End Class

    ''' <summary>Transactions of one database; the stack lives in the Database, so every manager of it agrees.</summary>
    Public Class TransactionManager
        Inherits RXObject

        Private ReadOnly m_db As Database

        Protected Friend Sub New(ByVal db As Database)
            m_db = db
        End Sub

        Public Overridable Function StartTransaction() As Transaction
            Return New Transaction(m_db, True)
        End Function

        Public Function StartOpenCloseTransaction() As OpenCloseTransaction
            Return New OpenCloseTransaction(m_db)
        End Function

        Public ReadOnly Property TopTransaction As Transaction
            Get
                Dim l = m_db.Transactions
                Return If(l.Count = 0, Nothing, l(l.Count - 1))
            End Get
        End Property

        Public ReadOnly Property NumberOfActiveTransactions As Integer
            Get
                Return m_db.Transactions.Count
            End Get
        End Property

        Public Sub AddNewlyCreatedDBObject(ByVal obj As DBObject, ByVal add As Boolean)
            Dim top = TopTransaction
            If top Is Nothing Then Throw New Exception(ErrorStatus.NoActiveTransactions)
            top.AddNewlyCreatedDBObject(obj, add)
        End Sub

    End Class

End Namespace
