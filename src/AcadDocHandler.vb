Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Interop

''' <summary>
''' Link between HMap and the documents of AutoCAD: the current document with its editor,
''' database and COM object, the HMap objects of the current selection, and the drawing-wide
''' HMap values (scale, user, annotation scales) kept in the drawing.
''' There is one handler at a time; its members are Shared, so they can be reached through the
''' type as well as through AppGlobal.AcadDocHandler.
''' </summary>
Public Class AcadDocHandler

    ''' <summary>
    ''' This is the handler built last. A new handler finalizes this one before replacing it, and
    ''' setAcadDoc raises AcadDocChanged on it.
    ''' </summary>
    Private Shared pCurrent As AcadDocHandler
    Private Shared pDocColl As DocumentCollection
    Private Shared pAcadDoc As Document
    ''' <summary>
    ''' A new HMapSelection replaces this on every selection change. It is Nothing until the first
    ''' change, and myFinalize sets it back to Nothing.
    ''' </summary>
    Private Shared pHMapSelectedObjects As HMapSelection
    ''' <summary>
    ''' These are the entities of the current document modified since the last command ended.
    ''' pAcadDB_ObjectModified adds them without duplicates, pAcadDoc_CommandEnded empties the list,
    ''' and setAcadDoc clears it on every document switch.
    ''' </summary>
    Private Shared pModifiedIDs As New ObjectIdCollection

    ''' <summary>Raised when another document becomes the current one (or none is left).</summary>
    Public Event AcadDocChanged()

    ''' <summary>HMap's reactions to document events are switched off while False.</summary>
    Public Shared Property EnableEvents As Boolean = True

    Public Sub New(ByRef DocColl As DocumentCollection)
        ' The fields are Shared, so only one handler may be hooked: the previous one unhooks its
        ' events and drops its document before this one takes over.
        If pCurrent IsNot Nothing Then pCurrent.myFinalize()
        pCurrent = Me
        pDocColl = DocColl
        ' These two events keep pAcadDoc in step with AutoCAD's active document. They are bound to
        ' instance methods of this handler, so myFinalize must remove them.
        AddHandler pDocColl.DocumentActivated, AddressOf pDocColl_DocumentActivated
        AddHandler pDocColl.DocumentToBeDestroyed, AddressOf pDocColl_DocumentToBeDestroyed
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.SystemVariableChanged, AddressOf pAcad_SystemVariableChanged
        ' This hooks the per-document events on the document active now and raises AcadDocChanged.
        setAcadDoc(pDocColl.MdiActiveDocument)
    End Sub

    Public Sub myFinalize()
        If pDocColl IsNot Nothing Then
            RemoveHandler pDocColl.DocumentActivated, AddressOf pDocColl_DocumentActivated
            RemoveHandler pDocColl.DocumentToBeDestroyed, AddressOf pDocColl_DocumentToBeDestroyed
        End If
        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.SystemVariableChanged, AddressOf pAcad_SystemVariableChanged
        ' With Notify False, AcadDocChanged is not raised while shutting down, but the document
        ' events are still unhooked.
        setAcadDoc(Nothing, False)
        ' pCurrent is cleared only while it still points to this handler.
        If pCurrent Is Me Then pCurrent = Nothing
        pHMapSelectedObjects = Nothing
    End Sub

    Public Shared ReadOnly Property AcadDoc As Document
        Get
            Return pAcadDoc
        End Get
    End Property

    Public Shared ReadOnly Property AcadDocED As Editor
        Get
            If pAcadDoc Is Nothing Then Return Nothing
            Return pAcadDoc.Editor
        End Get
    End Property

    Public Shared ReadOnly Property AcadDocDB As Database
        Get
            If pAcadDoc Is Nothing Then Return Nothing
            Return pAcadDoc.Database
        End Get
    End Property

    Public Shared ReadOnly Property AcadDocCOM As IAcadDocument
        Get
            If pAcadDoc Is Nothing Then Return Nothing
            Return TORTERIO.TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(pAcadDoc, False)
        End Get
    End Property

    Public Shared ReadOnly Property AcadAppCOM As IAcadApplication
        Get
            Return CType(Autodesk.AutoCAD.ApplicationServices.Core.Application.AcadApplication, IAcadApplication)
        End Get
    End Property

    Public Shared ReadOnly Property AcadApp As IAcadApplication
        Get
            Return AcadAppCOM
        End Get
    End Property

    ''' <summary>True while no command is running in the current document.</summary>
    Public Shared ReadOnly Property AcadIsQuiescent As Boolean
        Get
            ' With no document, AutoCAD counts as quiescent.
            Return pAcadDoc Is Nothing OrElse pAcadDoc.Editor.IsQuiescent
        End Get
    End Property

    ''' <summary>The HMap objects of the current selection (Nothing before the first selection).</summary>
    Public Shared ReadOnly Property HMapSelectedObjects As HMapSelection
        Get
            Return pHMapSelectedObjects
        End Get
    End Property

    ''' <summary>
    ''' Reads the implied selection of the current document, collects its HMap objects and hands
    ''' them to the palettes.
    ''' </summary>
    Public Shared Sub pAcad_SelectionChanged()
        ' While events are off, the stored selection and the palettes keep their previous state.
        If pAcadDoc Is Nothing OrElse Not EnableEvents Then Exit Sub
        Dim sel As New HMapSelection
        ' If the pickfirst query fails or is empty, the empty HMapSelection below is still stored
        ' and handed on, so it replaces the previous selection.
        Dim res As PromptSelectionResult = pAcadDoc.Editor.SelectImplied()
        If res.Status = PromptStatus.OK AndAlso res.Value IsNot Nothing Then
            ' One read transaction serves every selected object. getHMapSelFromDBObj adds to sel
            ' the HMap objects it finds for each one.
            Using tr As Transaction = pAcadDoc.Database.TransactionManager.StartTransaction()
                For Each id As ObjectId In res.Value.GetObjectIds()
                    HMapObjects.getHMapSelFromDBObj(tr, pAcadDoc, tr.GetObject(id, OpenMode.ForRead), sel)
                Next
                tr.Commit()
            End Using
        End If
        pHMapSelectedObjects = sel
        If AppGlobal.HMapMainUI IsNot Nothing Then AppGlobal.AcadSelectionChanged(sel)
    End Sub

    ''' <summary>Reads the HMap values stored in the drawing; values not stored keep their defaults.</summary>
    Public Shared Sub getDwgHMapProperties(ByRef Scale As Double, ByRef User As String, ByRef AnnoScaleNames() As String, ByRef AnnoActive As Boolean)
        ' Defaults are set first, so callers get a complete set even with no document or no stored
        ' Xrecord: scale 1000, empty user, no scale names, annotation off.
        Scale = 1000 : User = "" : AnnoScaleNames = New String() {} : AnnoActive = False
        If pAcadDoc Is Nothing Then Exit Sub
        Using tr As Transaction = pAcadDoc.Database.TransactionManager.StartTransaction()
            Dim nod As DBDictionary = CType(tr.GetObject(pAcadDoc.Database.NamedObjectsDictionaryId, OpenMode.ForRead), DBDictionary)
            If nod.Contains(HMapDWG_XDataAppName) Then
                Dim xr As Xrecord = CType(tr.GetObject(nod.GetAt(HMapDWG_XDataAppName), OpenMode.ForRead), Xrecord)
                Dim names As New List(Of String)
                ' Values are recognised by DXF type code, not by position. If a Real, Text or
                ' Int16 value repeats, the last one wins, while each XTextString adds one scale
                ' name.
                For Each tv As TypedValue In xr.Data
                    Select Case tv.TypeCode
                        Case DxfCode.Real : Scale = CDbl(tv.Value)
                        Case DxfCode.Text : User = CStr(tv.Value)
                        Case DxfCode.Int16 : AnnoActive = (CShort(tv.Value) <> 0)
                        Case DxfCode.XTextString : names.Add(CStr(tv.Value))
                    End Select
                Next
                AnnoScaleNames = names.ToArray
            End If
            tr.Commit()
        End Using
    End Sub

    ''' <summary>Stores the HMap values in the drawing (Xrecord "HMapDWG" of the named objects dictionary).</summary>
    Public Shared Sub setDwgHMapProperties(ByVal Scale As Double, ByVal User As String, ByVal AnnoScaleNames() As String, ByVal AnnoActive As Boolean)
        If pAcadDoc Is Nothing Then Exit Sub
        ' Writing to the named objects dictionary outside a command needs the document lock.
        Using dl As DocumentLock = pAcadDoc.LockDocument()
            Using tr As Transaction = pAcadDoc.Database.TransactionManager.StartTransaction()
                Dim nod As DBDictionary = CType(tr.GetObject(pAcadDoc.Database.NamedObjectsDictionaryId, OpenMode.ForWrite), DBDictionary)
                ' Values are written as Real scale, Text user, Int16 flag (1 or 0), then one
                ' XTextString per name, which are the codes getDwgHMapProperties reads. A Nothing
                ' user is stored as "", and a Nothing name array stores no names.
                Dim values As New List(Of TypedValue) From {
                    New TypedValue(DxfCode.Real, Scale),
                    New TypedValue(DxfCode.Text, If(User, "")),
                    New TypedValue(DxfCode.Int16, CShort(If(AnnoActive, 1, 0)))}
                If AnnoScaleNames IsNot Nothing Then
                    For Each n As String In AnnoScaleNames
                        values.Add(New TypedValue(DxfCode.XTextString, n))
                    Next
                End If
                Dim xr As Xrecord
                ' An existing Xrecord is reused. A new one must be added to the transaction after
                ' SetAt so that it is committed together with the dictionary.
                If nod.Contains(HMapDWG_XDataAppName) Then
                    xr = CType(tr.GetObject(nod.GetAt(HMapDWG_XDataAppName), OpenMode.ForWrite), Xrecord)
                Else
                    xr = New Xrecord
                    nod.SetAt(HMapDWG_XDataAppName, xr)
                    tr.AddNewlyCreatedDBObject(xr, True)
                End If
                ' The whole data list is replaced, so names missing from AnnoScaleNames disappear
                ' from the drawing.
                xr.Data = New ResultBuffer(values.ToArray)
                tr.Commit()
            End Using
        End Using
    End Sub

    Private Shared Sub setAcadDoc(ByVal Doc As Document, Optional ByVal Notify As Boolean = True)
        ' Handlers are removed from the old document first, so its events stop reaching HMap.
        ' ObjectModified is bound to that document's own database.
        If pAcadDoc IsNot Nothing Then
            RemoveHandler pAcadDoc.ImpliedSelectionChanged, AddressOf pAcadDoc_ImpliedSelectionChanged
            RemoveHandler pAcadDoc.CommandEnded, AddressOf pAcadDoc_CommandEnded
            RemoveHandler pAcadDoc.Database.ObjectModified, AddressOf pAcadDB_ObjectModified
        End If
        pAcadDoc = Doc
        ' The collected IDs belong to the previous database and mean nothing in the new one.
        pModifiedIDs.Clear()
        If pAcadDoc IsNot Nothing Then
            AddHandler pAcadDoc.ImpliedSelectionChanged, AddressOf pAcadDoc_ImpliedSelectionChanged
            AddHandler pAcadDoc.CommandEnded, AddressOf pAcadDoc_CommandEnded
            AddHandler pAcadDoc.Database.ObjectModified, AddressOf pAcadDB_ObjectModified
        End If
        ' AcadDocChanged is an instance event and this method is Shared, so it is raised through
        ' pCurrent.
        If Notify AndAlso pCurrent IsNot Nothing Then pCurrent.raiseAcadDocChanged()
    End Sub

    Private Sub raiseAcadDocChanged()
        RaiseEvent AcadDocChanged()
    End Sub

    Private Sub pDocColl_DocumentActivated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        ' Activating the document that is already current neither rehooks its events nor raises
        ' AcadDocChanged.
        If e.Document IsNot pAcadDoc Then setAcadDoc(e.Document)
    End Sub

    Private Sub pDocColl_DocumentToBeDestroyed(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        ' Only closing the current document clears it. AcadDocChanged is then raised while AcadDoc
        ' is Nothing.
        If e.Document Is pAcadDoc Then setAcadDoc(Nothing)
    End Sub

    Private Shared Sub pAcadDoc_ImpliedSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        pAcad_SelectionChanged()
    End Sub

    Private Shared Sub pAcad_SystemVariableChanged(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.SystemVariableChangedEventArgs)
        If Not EnableEvents OrElse pAcadDoc Is Nothing OrElse AppGlobal.HMapMainUI Is Nothing Then Exit Sub
        ' The variable name is compared in upper case, so its case does not matter.
        Select Case e.Name.ToUpper
            Case "CANNOSCALE" : AppGlobal.AcadSysvarChanged_CANNOSCALE()
            Case "CVPORT" : AppGlobal.AcadSysvarChanged_CVPORT()
        End Select
    End Sub

    Private Shared Sub pAcadDB_ObjectModified(ByVal sender As Object, ByVal e As ObjectEventArgs)
        ' Only entities are collected, once each. While events are off, as during
        ' pAcadDoc_CommandEnded's own updates, nothing is recorded, so those updates do not
        ' trigger another round.
        If EnableEvents AndAlso TypeOf e.DBObject Is Entity AndAlso Not pModifiedIDs.Contains(e.DBObject.ObjectId) Then pModifiedIDs.Add(e.DBObject.ObjectId)
    End Sub

    ''' <summary>
    ''' After a command, the HMap objects built on the changed entities (signatures, profiles,
    ''' traffic objects) follow their base curves.
    ''' </summary>
    Private Shared Sub pAcadDoc_CommandEnded(ByVal sender As Object, ByVal e As CommandEventArgs)
        If Not EnableEvents OrElse pModifiedIDs.Count = 0 Then Exit Sub
        ' The IDs are copied and the shared list is cleared before any work, so the next command
        ' starts with an empty list even if the update throws.
        Dim ids As New ObjectIdCollection
        For Each id As ObjectId In pModifiedIDs
            ids.Add(id)
        Next
        pModifiedIDs.Clear()
        ' Events stay off during the update, so the geometry changes made here are neither
        ' recorded nor handled as selection changes. Finally switches them back on, even after an
        ' error.
        EnableEvents = False
        Try
            Using tr As Transaction = pAcadDoc.Database.TransactionManager.StartTransaction()
                Dim sel As New HMapSelection
                For Each id As ObjectId In ids
                    ' Entities the command erased are skipped, because opening an erased object
                    ' for read fails.
                    If Not id.IsErased Then HMapObjects.getHMapSelFromDBObj(tr, pAcadDoc, tr.GetObject(id, OpenMode.ForRead), sel)
                Next
                ' updateObjectGeoms receives both the HMap objects found and every changed ID,
                ' including erased ones.
                HMapSelection.updateObjectGeoms(tr, pAcadDoc, sel, ids)
                tr.Commit()
            End Using
        Finally
            EnableEvents = True
        End Try
    End Sub

End Class
