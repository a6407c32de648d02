' Connects a property grid in this user control to drawing entities and their database rows. It
' builds an SQL query for the rows on display, writes grid edits back to the rows, the entity data
' and the geometry, selects entities flagged as changed, removes display representation items and
' freezes or thaws a fixed set of layers. Each handler reads the last Valis message id first and
' afterwards shows only the messages added since then. Handlers that write lock the document and
' start one transaction. They commit only after every step succeeds, and in Finally they dispose
' the transaction and then the lock, so an exception leaves nothing committed.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Reflection

Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.HMap.HMapValis

Partial Public Class UC_ValisMain
    Inherits System.Windows.Forms.UserControl

#Region "CMD_03_ShowSqlForm"

    ''' <summary>
    ''' Builds a SELECT for the rows on display and opens it in a modeless SQL form, which runs it
    ''' at once. There are two sources: a wrapper list in the scroll control's Tag, which queries
    ''' all listed IDs, or the grid's descriptor array, which queries only its first item.
    ''' </summary>
    Private Sub CMD_03_ShowSqlForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_03_ShowSqlForm.Click


        ' Snapshot of the message counter, compared again at the end so that only messages raised
        ' during this click are shown.
        Dim pMessagesLastIDX As Long = MessagesLastID(MsgTypes.Valis)


        If Not PG_02_ObjectProperties.SelectedObject Is Nothing Then

            Dim pSQL As String = ""
            If Not SCROLL_02_RecordUpDown.Tag Is Nothing Then

                ' The Tag must hold a List(Of VDbDataRowWrapper). The table name comes from
                ' element 0 only, so every listed ID is queried against that one table.
                Dim vDataRowWrpList As List(Of VDbDataRowWrapper) = CType(SCROLL_02_RecordUpDown.Tag, List(Of VDbDataRowWrapper))
                If Not vDataRowWrpList Is Nothing Then
                    Dim pTableName As String = vDataRowWrpList(0).TableName
                    Dim pID_List As String = ""

                    For Each vRow As VDbDataRowWrapper In vDataRowWrpList
                        ' Builds a list with a leading comma. For example, IDs 5, 9 and 12 give
                        ' ",5,9,12", and the Mid call from position 2 then drops the first comma,
                        ' leaving "5,9,12".
                        pID_List &= "," & vRow.ID.ToString
                    Next

                    pID_List = Mid(pID_List, 2)

                    ' With table T and the IDs above, this gives "SELECT * FROM T WHERE ID in
                    ' (5,9,12)".
                    pSQL = "SELECT * FROM " & pTableName & " WHERE ID in (" & pID_List & ")"

                End If
            Else
                ' Without a Tag, the grid must hold a TORTERIOTypeDescArray whose Items are
                ' VDbDataRowWrapper objects. Only item 0 is queried.
                Dim vDescArr As TORTERIOTypeDescriptor.TORTERIOTypeDescArray = CType(PG_02_ObjectProperties.SelectedObject, TORTERIOTypeDescriptor.TORTERIOTypeDescArray)

                If Not vDescArr Is Nothing Then

                    ' Items is cast to a VDbDataRowWrapper array and only element 0 is used. Its
                    ' ID is read from the row's "ID" column through Convert.ToInt32.
                    Dim vDataRowWrp As VDbDataRowWrapper = CType(vDescArr.Items, VDbDataRowWrapper())(0)

                    Dim pTableName As String = vDataRowWrp.TableName
                    Dim pRowID As Integer = Convert.ToInt32(vDataRowWrp.DbRow.Item("ID"))

                    pSQL = "SELECT * FROM " & pTableName & " WHERE ID = " & pRowID.ToString

                End If

            End If
            ' pSQL stays empty when the Tag list or the descriptor array is Nothing, and then no
            ' form opens.
            If Not String.IsNullOrWhiteSpace(pSQL) Then

                Dim pFrmSQL As New F_SqlStatement
                pFrmSQL.SQLStatementUser = pSQL
                ' A modeless dialog does not block, so the handler goes on at once and runs
                ' SqlExecute on the open form, using the statement assigned just before.
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(pFrmSQL)

                pFrmSQL.SqlExecute()

            End If
        End If

        If pMessagesLastIDX < MessagesLastID(MsgTypes.Valis) Then MessagesShow(pMessagesLastIDX, MsgTypes.Valis, Nothing, False, False, False)

    End Sub


#End Region


#Region "PG_02_ObjectProperties.SelectedObjectsChanged"

    ''' <summary>
    ''' Returns Nothing for an empty array and the wrapper itself for a single one. For several
    ''' wrappers it returns one new TORTERIOTypeDesc, and properties from every wrapper are added to
    ''' it in turn. Descriptor-defined properties are added first, then the public properties found
    ''' by reflection.
    ''' </summary>
    Private Function GetCommonProperties(ByVal items() As VDbGisDataRowWrapper) As Object

        Dim vRetVal As Object = Nothing

        If items.Length = 0 Then

            vRetVal = Nothing

        ElseIf items.Length = 1 Then

            vRetVal = items(0)

        ElseIf items.Length > 1 Then

            Dim vTmpDataRowWrpType As Type = Nothing
            Dim vTmpDataRowWrpTypeDesc As TORTERIOTypeDescriptor.TORTERIOTypeDesc = New TORTERIOTypeDescriptor.TORTERIOTypeDesc(vTmpDataRowWrpType) ' neuer Wrapper erzeugen

            Dim vDicPropCommon As New Dictionary(Of String, List(Of Object))

            For Each vDataRowWrp As VDbGisDataRowWrapper In items

                If TypeOf vDataRowWrp Is TORTERIOTypeDescriptor.TORTERIOTypeDesc Then

                    For Each vItem As Object In vDataRowWrp.GetProperties()
                        If TypeOf vItem Is TORTERIOTypeDescriptor.TORTERIOTypeDesc.TORTERIOTypeDescProperty Then

                            Dim pTORTERIOTypeDescProperty As TORTERIOTypeDescriptor.TORTERIOTypeDesc.TORTERIOTypeDescProperty = CType(vItem, TORTERIOTypeDescriptor.TORTERIOTypeDesc.TORTERIOTypeDescProperty)

                            ' Each descriptor property is copied with its name, display name,
                            ' type, description and category, together with the value it reads
                            ' from this particular wrapper.
                            vTmpDataRowWrpTypeDesc.AddProperty(pTORTERIOTypeDescProperty.Name, pTORTERIOTypeDescProperty.DisplayName, pTORTERIOTypeDescProperty.PropertyType, pTORTERIOTypeDescProperty.Description, pTORTERIOTypeDescProperty.GetValue(vDataRowWrp), pTORTERIOTypeDescProperty.Category, Nothing, Nothing, False)

                        End If

                    Next

                End If

                ' Reflection covers every public instance property of the wrapper's runtime type,
                ' including properties declared on base types.
                Dim pDataRowWrpType As Type = vDataRowWrp.GetType

                Dim vPropArr As PropertyInfo() = pDataRowWrpType.GetProperties(BindingFlags.Instance Or BindingFlags.Public)

                For Each vProp As PropertyInfo In vPropArr

                    ' Any property named "item", in any casing, is skipped. This leaves out the
                    ' default indexer "Item", which GetValue without index arguments cannot read.
                    If vProp.Name.ToLower = "item" Then

                    Else

                        Dim vPropAtt As PropertyAttributes = vProp.Attributes

                        Dim vPropDispNameAtr As Object = vProp.GetCustomAttributes(GetType(System.ComponentModel.DisplayNameAttribute), False).FirstOrDefault()
                        Dim vPropCatAtr As Object = vProp.GetCustomAttributes(GetType(System.ComponentModel.CategoryAttribute), False).FirstOrDefault()
                        Dim vPropDesAtr As Object = vProp.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False).FirstOrDefault()

                        ' A missing attribute falls back to the property name for the display
                        ' name, the category and the description alike. For example, a property
                        ' Width without attributes gets "Width" for all three. These member reads
                        ' on Object rely on late binding.
                        Dim vPropDispName As String = If(vPropDispNameAtr Is Nothing, vProp.Name, vPropDispNameAtr.DisplayName).ToString
                        Dim vPropCat As String = If(vPropCatAtr Is Nothing, vProp.Name, vPropCatAtr.Category).ToString
                        Dim vPropDes As String = If(vPropDesAtr Is Nothing, vProp.Name, vPropDesAtr.Description).ToString

                        vTmpDataRowWrpTypeDesc.AddProperty(vProp.Name, vPropDispName, vProp.PropertyType, vPropDes, vProp.GetValue(vDataRowWrp), vPropCat, Nothing, Nothing, False)

                    End If

                Next

            Next

            vRetVal = vTmpDataRowWrpTypeDesc

        End If

        Return vRetVal

    End Function

    ''' <summary>
    ''' Applies one grid edit to every selected wrapper and writes the changed wrappers back to the
    ''' drawing in a single transaction. Only the descriptor array path writes anything. A
    ''' VDbGisDataRowWrapper selection only adds a message.
    ''' </summary>
    Private Sub PG_02_ObjectProperties_PropertyValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PG_02_ObjectProperties.PropertyValueChanged

        Dim pMessagesLastIDX As Long = MessagesLastID(MsgTypes.Valis)
        Dim pDoc As Document = TORTERIOAcConn.AcadDocument_Current

        Dim pDocLock As DocumentLock = Nothing
        Dim pDbTrans As Transaction = Nothing

        Dim vDocV As VDocument = VApplication.activeDocument

        Try
            ' The grid passes PropertyValueChangedEventArgs. From it come the property name, the
            ' new value and the old value, which are then given to every selected wrapper.
            Dim e1 As PropertyValueChangedEventArgs = CType(e, PropertyValueChangedEventArgs)
            Dim pPrpName As String = e1.ChangedItem.PropertyDescriptor.Name
            Dim pPrpNew As Object = e1.ChangedItem.Value
            Dim pPrpOld As Object = e1.OldValue

            Dim pType As Type = PG_02_ObjectProperties.SelectedObject.GetType

            ' Multiple selected objects

            If pType = GetType(TORTERIOTypeDescriptor.TORTERIOTypeDescArray) Then

                Dim vTORTERIOTypeDescArr As TORTERIOTypeDescriptor.TORTERIOTypeDescArray = CType(PG_02_ObjectProperties.SelectedObject, TORTERIOTypeDescriptor.TORTERIOTypeDescArray)
                Dim vTORTERIOTypeDescArrItms As TORTERIOTypeDescriptor.TORTERIOTypeDesc() = vTORTERIOTypeDescArr.Items()

                Dim vModifiedData As New List(Of VDbDataRowWrapper)
                ' Val parses the leading numeric part of the combo text. For example, "500" gives
                ' 500 and empty text gives 0. The value is passed to each geometry update.
                Dim pMassStab As Double = Val(COMB_ValisMassStab.Text)

                For Each vItm As TORTERIOTypeDescriptor.TORTERIOTypeDesc In vTORTERIOTypeDescArrItms

                    If TypeOf vItm Is VDbDataRowWrapper Then

                        Dim vDataRowW As VDbDataRowWrapper = CType(vItm, VDbDataRowWrapper)

                        ' updateProperty receives both the new and the old value. Only wrappers
                        ' that report isModified afterwards are written back.
                        vDataRowW.updateProperty(pPrpName, pPrpNew, pPrpOld)

                        If vDataRowW.isModified = True Then

                            vModifiedData.Add(vDataRowW)

                        End If

                    Else

                        Debug.Print("xxxx")

                    End If

                Next

                ' The lock and the transaction are taken only when at least one wrapper changed,
                ' so an edit with no effect leaves the drawing untouched.
                If vModifiedData.Count > 0 Then
                    If pDocLock Is Nothing Then pDocLock = pDoc.LockDocument()
                    If pDbTrans Is Nothing Then pDbTrans = pDoc.Database.TransactionManager.StartTransaction

                    ''' alte DispRep löschen
                    Dim pH As New List(Of Handle)

                    For Each vDataRowW As VDbDataRowWrapper In vModifiedData

                        pH.Add(vDataRowW.ObjectID.Handle)

                    Next

                    ' The removal runs inside the same transaction as the data and geometry
                    ' updates, so it is committed or discarded together with them.
                    vDocV.removeDispRepItems(pDbTrans, pH)
                    ''' alte DispRep löschen

                    Dim pBTR As BlockTableRecord = Nothing

                    ' Model space is opened for write once and shared by every geometry update in
                    ' the loop below.
                    pBTR = TORTERIOAcTools.getModelSpace(pDbTrans, pDoc.Database, OpenMode.ForWrite)

                    For Each vDataRowW As VDbDataRowWrapper In vModifiedData

                        ' Zuerst die Sachdaten speichern
                        vDataRowW.updateDbRowFromProperties()

                        ' save Data to Ent_DBRowContentGIS
                        Dim pEnt As Autodesk.AutoCAD.DatabaseServices.Entity
                        ' The entity is opened for write in the same transaction. The row stored
                        ' on it is the one that updateDbRowFromProperties has just refreshed, so
                        ' that call must come first.
                        pEnt = CType(pDbTrans.GetObject(vDataRowW.ObjectID, OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.Entity)
                        vDocV.saveDataToEnt_DBRowContentGIS(pDbTrans, pEnt, vDataRowW.DbRow)

                        ' Dann die Geometrie anpassen
                        vDataRowW.updateGeomFromProperties(vDocV, vDataRowW.ObjectID, pDbTrans, pBTR, pMassStab)

                    Next

                    ' Commit is reached only if no step threw. After an exception, disposing the
                    ' transaction in Finally discards every change, the display item removal
                    ' included.
                    pDbTrans.Commit()

                End If

            ElseIf pType = GetType(VDbGisDataRowWrapper) Then

                MessageAdd2("PropertyValueChanged: Aktuell nicht unterstützt für Typ: 'HMapValis.VDbGisDataRowWrapper'", Nothing, MsgTypes.Valis, False, Nothing)

            End If

        Catch ex As Exception
            MessageAdd2("Unbekannter Fehler beim Ändern von Objekteigenschaften", ex, MsgTypes.Valis, False, Nothing)
        Finally
            ' The transaction is disposed before the lock is released, so any uncommitted work
            ' ends while the document is still locked.
            If pDbTrans Is Nothing = False Then

                pDbTrans.Dispose()
                pDbTrans = Nothing

            End If
            If pDocLock Is Nothing = False Then

                pDocLock.Dispose()
                pDocLock = Nothing

            End If
        End Try

        If pMessagesLastIDX < MessagesLastID(MsgTypes.Valis) Then  ' bei allen Fehlern wird die Antwort als TaskDialog dargestellt
            MessagesShow(pMessagesLastIDX, MsgTypes.Valis, Nothing, False, False, False)
        End If


    End Sub

    ''' <summary>
    ''' Set for the length of the handler below. Nested SelectedObjectsChanged events raised by its
    ''' own Refresh are ignored while the flag is on.
    ''' </summary>
    Private pPGRefreshing As Boolean = False ' Refresh of Mono's PropertyGrid raises SelectedObjectsChanged again
    ''' <summary>
    ''' After a new selection the handler refreshes the grid and collapses everything. It then walks
    ''' from the selected item up to the root and expands the top-level groups. Finally it moves the
    ''' selection to the first property of the first group.
    ''' </summary>
    Private Sub PG_02_ObjectProperties__SelectedObjectsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PG_02_ObjectProperties.SelectedObjectsChanged

        If Not PG_02_ObjectProperties.SelectedObject Is Nothing AndAlso Not pPGRefreshing Then

            Try

                pPGRefreshing = True
                PG_02_ObjectProperties.Refresh()

                PG_02_ObjectProperties.SuspendLayout()
                PG_02_ObjectProperties.CollapseAllGridItems()

                ' Gruppen aufklappen
                Dim pGridItem As GridItem = PG_02_ObjectProperties.SelectedGridItem
                Dim pSelGridItem As GridItem = pGridItem
                ' bis zum ersten ummünzen
                While Not pGridItem.Parent Is Nothing
                    pGridItem = pGridItem.Parent
                End While

                For Each pGI As GridItem In pGridItem.GridItems

                    ' The labels are compared in upper case, so GLOBAL, MISC and HIDDEN stay
                    ' collapsed in any casing. For example, "Misc" stays closed, while every other
                    ' group opens.
                    If pGI.Label.ToUpper = "GLOBAL" = False AndAlso pGI.Label.ToUpper = "MISC" = False AndAlso pGI.Label.ToUpper = "HIDDEN" = False Then
                        pGI.Expanded = True
                    End If

                Next

                If Not PG_02_ObjectProperties.SelectedGridItem.Parent Is Nothing Then
                    ' This runs only when the selected item has a parent. It selects the first
                    ' child of the first item under that parent, which is normally the first
                    ' property of the first category.
                    PG_02_ObjectProperties.SelectedGridItem = PG_02_ObjectProperties.SelectedGridItem.Parent.GridItems.Item(0).GridItems.Item(0)
                End If

            Catch ex As Exception
            Finally
                ' Exceptions in the block are swallowed. Layout is always resumed and the flag is
                ' always cleared here, so later selections are handled again.
                PG_02_ObjectProperties.ResumeLayout()
                pPGRefreshing = False


            End Try


        End If


    End Sub

#End Region

#Region "Changed Objects"

    ''' <summary>
    ''' Finds entities that carry extended entity data under the app name "ValisGisBaseChangedFlag"
    ''' and makes them the editor's implied selection. When none are found, a note is sent to the
    ''' command line instead.
    ''' </summary>
    Private Sub CMD_Save_SelectChangedItems_Click(sender As System.Object, e As System.EventArgs) Handles CMD_Save_SelectChangedItems.Click

        Dim pMessagesLastIDX As Long = MessagesLastID(MsgTypes.Valis)
        Dim pDoc As Document = TORTERIOAcConn.AcadDocument_Current

        Dim pDocLock As DocumentLock = Nothing
        Dim pDbTrans As Transaction = Nothing

        Try

            Dim vSelectionIDs As ObjectIdCollection = TORTERIOAcTools.getSelectionObjIDs_ByEEDAppName(pDoc.Editor, "ValisGisBaseChangedFlag")

            If vSelectionIDs Is Nothing = False AndAlso vSelectionIDs.Count > 0 Then

                Dim pObjIDArr As ObjectId()
                ' ReDim to Count - 1 gives an array of exactly Count elements. For example, 3 IDs
                ' fill indices 0 to 2, which CopyTo fills from index 0.
                ReDim pObjIDArr(vSelectionIDs.Count - 1)
                vSelectionIDs.CopyTo(pObjIDArr, 0)
                pDoc.Editor.SetImpliedSelection(pObjIDArr)

            Else

                TORTERIOAcConn.AcSendMessage("No objects modified", True, False, True)

            End If

        Catch ex As System.Exception
            MessageAdd2("Unknown error highlighting changed entities", ex, MsgTypes.Valis, False, Nothing)
        Finally
            If pDbTrans Is Nothing = False Then

                pDbTrans.Dispose()
                pDbTrans = Nothing

            End If
            If pDocLock Is Nothing = False Then

                pDocLock.Dispose()
                pDocLock = Nothing

            End If
        End Try

        If pMessagesLastIDX < MessagesLastID(MsgTypes.Valis) Then  ' bei allen Fehlern wird die Antwort als TaskDialog dargestellt
            MessagesShow(pMessagesLastIDX, MsgTypes.Valis, Nothing, False, False, False)
        End If

    End Sub

    Private Sub CMD_Save_SaveChangedItems_Click(sender As System.Object, e As System.EventArgs)

        Dim pMessagesLastIDX As Long = MessagesLastID(MsgTypes.Valis)
        Dim pMassStab As Integer = 0
        Dim pDoc As Document = TORTERIOAcConn.AcadDocument_Current

        Dim pDocLock As DocumentLock = Nothing
        Dim pDbTrans As Transaction = Nothing
        Dim pFunctionSucc As Boolean = True

        Try


            Dim vSelectionIDs As ObjectIdCollection = TORTERIOAcTools.getSelectionObjIDs_ByEEDAppName(pDoc.Editor, "ValisGisBaseChangedFlag")

            If vSelectionIDs Is Nothing = False AndAlso vSelectionIDs.Count > 0 Then

                pDocLock = pDoc.LockDocument()
                pDbTrans = pDoc.Database.TransactionManager.StartTransaction

                If pFunctionSucc = True Then
                    pDbTrans.Commit()
                End If
            Else

                TORTERIOAcConn.AcSendMessage("No objects modified", True, False, True)

            End If


        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unknown error highlighting changed entities", ex, MsgTypes.Valis, False, Nothing)
        Finally
            If pDbTrans Is Nothing = False Then

                pDbTrans.Dispose()
                pDbTrans = Nothing

            End If
            If pDocLock Is Nothing = False Then

                pDocLock.Dispose()
                pDocLock = Nothing

            End If
        End Try

        If pMessagesLastIDX < MessagesLastID(MsgTypes.Valis) Then  ' bei allen Fehlern wird die Antwort als TaskDialog dargestellt
            TORTERIOTools.TORTERIOMessaging.MessagesShow(pMessagesLastIDX, MsgTypes.Valis, Nothing, False, False, False)
        End If

    End Sub


#End Region

#Region "DispRepItems - operations"

    ''' <summary>
    ''' Delegates the rebuild of display representation items to VApplication.updateDispRep and then
    ''' shows any new messages.
    ''' </summary>
    Private Sub CMD_DispRepItems_Regen_Click(sender As System.Object, e As System.EventArgs) Handles CMD_DispRepItems_Regen.Click

        Dim pMessagesLastIDX As Long = MessagesLastID(MsgTypes.Valis)

        VApplication.updateDispRep()

        If pMessagesLastIDX < MessagesLastID(MsgTypes.Valis) Then MessagesShow(pMessagesLastIDX, MsgTypes.Valis, Nothing, True, True, False)
    End Sub

    ''' <summary>
    ''' Removes display representation items of the active VDocument inside one transaction.
    ''' pFunctionSucc chains the steps: a missing or invalid VDocument adds a message and skips the
    ''' removal, and the Boolean returned by removeDispRepItems decides whether to commit. Unlike
    ''' the property edit path, no handle list is passed here.
    ''' </summary>
    Private Sub CMD_DispRepItems_Delete_Click(sender As System.Object, e As System.EventArgs) Handles CMD_DispRepItems_Delete.Click

        Dim pMessagesLastIDX As Long = MessagesLastID(MsgTypes.Valis)
        Dim pDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim pDocLock As DocumentLock = Nothing
        Dim pDbTrans As Transaction = Nothing
        Dim pDocV As VDocument = Nothing
        Dim pFunctionSucc As Boolean = True

        Try
            pDocLock = pDoc.LockDocument()
            pDbTrans = pDoc.Database.TransactionManager.StartTransaction

            If pFunctionSucc = True Then

                pDocV = VApplication.activeDocument

                If pDocV Is Nothing OrElse Not pDocV.isValid Then

                    MessageAdd2("Kein gültiges HMapValis.VDocument aktiv.", Nothing, MsgTypes.Valis, False, Nothing)
                    pFunctionSucc = False

                End If

            End If

            If pFunctionSucc = True Then

                pFunctionSucc = pDocV.removeDispRepItems(pDbTrans)

            Else
                ' Fehler in vorheriger Task
            End If

            If pFunctionSucc = True Then
                pDbTrans.Commit()
            Else
                ' Keine Änderungen speichern --> schwerwiegenderer Fehler vorhanden
            End If


        Catch ex As System.Exception
            MessageAdd2("Unbekannter Fehler", ex, MsgTypes.Valis, False, Nothing)
        Finally
            If pDbTrans Is Nothing = False Then

                pDbTrans.Dispose()
                pDbTrans = Nothing

            End If
            If pDocLock Is Nothing = False Then

                pDocLock.Dispose()
                pDocLock = Nothing

            End If
        End Try

        If pMessagesLastIDX < MessagesLastID(MsgTypes.Valis) Then MessagesShow(pMessagesLastIDX, MsgTypes.Valis, Nothing, True, False, False)

    End Sub

#End Region

#Region "Temp Layer on/off"


    ''' <summary>
    ''' Toggles the freeze state of six fixed layers as a group. The first valid layer sets the
    ''' direction. If it is frozen, pDisplayOn becomes False and all six are thawed. If it is
    ''' thawed, pDisplayOn becomes True and all six are frozen.
    ''' </summary>
    Private Sub CMD_GisLayer_OnOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_GisLayer_OnOff.Click

        Dim pMessagesLastIDX As Long = MessagesLastID(MsgTypes.Valis)
        Dim pDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim pDocLock As DocumentLock = Nothing
        Dim pDbTrans As Transaction = Nothing

        Try

            pDocLock = pDoc.LockDocument()
            pDbTrans = pDoc.Database.TransactionManager.StartTransaction
            Dim pDisplayOn As Boolean = True
            Dim pFirstLimCheck As Boolean = False
            Dim vLayerID As ObjectId = ObjectId.Null

            Dim pCodeList As New List(Of String)

            pCodeList.Add("ValisGisBaseGeom_Bemass")
            pCodeList.Add("ValisGisBaseGeom_Besch")
            pCodeList.Add("ValisGisBaseGeom_Flaeche")
            pCodeList.Add("ValisGisBaseGeom_Hektar")
            pCodeList.Add("ValisGisBaseGeom_Line")
            pCodeList.Add("ValisGisBaseGeom_Point")

            For Each pCode As String In pCodeList

                ' layer holen
                vLayerID = TORTERIOAcTools.createLayer(pDbTrans, pDoc.Database, pCode, 7, -1, 0.0, "", True, False, 0)

                If vLayerID.IsValid Then

                    Dim pLayer As LayerTableRecord = CType(pDbTrans.GetObject(vLayerID, OpenMode.ForWrite), LayerTableRecord)

                    ' Only the first valid layer is checked, so layers that were out of step
                    ' before the toggle end up all in the same state afterwards.
                    If pFirstLimCheck = False Then

                        pDisplayOn = Not pLayer.IsFrozen
                        pFirstLimCheck = True

                    End If

                    pLayer.IsFrozen = pDisplayOn

                    vLayerID = ObjectId.Null

                End If

            Next

            pDbTrans.Commit()
            ' Regen runs after the commit so that the new freeze states show on screen.
            pDoc.Editor.Regen()

        Catch ex As Exception
            MessageAdd2("Unbekannter Fehler", ex, MsgTypes.Valis, False, Nothing)
        Finally
            If pDbTrans Is Nothing = False Then

                pDbTrans.Dispose()
                pDbTrans = Nothing

            End If
            If pDocLock Is Nothing = False Then

                pDocLock.Dispose()
                pDocLock = Nothing

            End If
        End Try

        If pMessagesLastIDX < MessagesLastID(MsgTypes.Valis) Then MessagesShow(pMessagesLastIDX, MsgTypes.Valis, Nothing, True, False, False)

    End Sub


#End Region

End Class
