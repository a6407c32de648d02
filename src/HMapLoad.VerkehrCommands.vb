' Defines AutoCAD commands on the nested HMapCommands class, mostly by handing work to helpers
' such as HMapObjects_ParkFlaechen, AppGlobal and HMapValis. The commands share one frame: each
' remembers the last message id, does its work inside Try/Catch so that errors become messages
' instead of aborting the command, and afterwards shows only the messages added since.
' Session-flagged commands run in application context, so they lock the active document
' themselves, switch off AcadDocHandler events and restore the saved flag after Finally. Edits are
' committed only on a success path, because disposing an uncommitted transaction aborts it. Only
' the region-count command does its real work in this file.
Imports System.Windows.Forms

Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.Runtime


Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcDocHandler
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcSelect


Imports TORTERIO.HMap.HMapDefinitions


Partial Public Class HMapLoad
    Partial Public Class HMapCommands
#Region "Verkehr Routinen"
        ''' <summary>
        ''' CommandFlags.Session runs the command in application context, which is why it locks the
        ''' document itself below instead of relying on AutoCAD's automatic lock.
        ''' </summary>
        <CommandMethod("HMapVerkehr_findParkFlaechen", CommandFlags.Session)>
        Public Shared Sub HMapVerkehr_findParkFlaechen()
            ' The id is taken before any work so that the check after Finally shows only messages
            ' raised by this command run.
            Dim lastMsgId As Long = MessagesLastID(MsgTypes.All)

            Dim myDoc As Document = Nothing
            Dim myDocLock As DocumentLock = Nothing
            Dim myTr As Transaction = Nothing

            ' The current flag is saved and restored at the end instead of setting True, so an
            ' outer caller that had events off keeps them off.
            Dim _acDocHandlerStatus As Boolean = AcadDocHandler.EnableEvents
            AcadDocHandler.EnableEvents = False

            Try
                'Get Transaction
                myDoc = acApp.DocumentManager.MdiActiveDocument
                ' A session command must hold a DocumentLock before it writes to the database. The
                ' lock is released in Finally after the transaction, in reverse order of
                ' acquisition.
                myDocLock = myDoc.LockDocument()

                myTr = myDoc.TransactionManager.StartTransaction

                Dim fzgName As String = ""
                ' If the prompt is cancelled or left without a value, fzgName stays an empty
                ' string and the search still runs with it.
                Dim fzgNameRes As PromptResult = myDoc.Editor.GetString(vbCrLf & "Vorgabe FzgName: ")
                If (fzgNameRes.Status = PromptStatus.OK) Then
                    fzgName = fzgNameRes.StringResult
                End If

                Dim anzFzgAttName As String = "FzgAnzahl"

                ' Commit happens only when the helper reports success. On False or on an exception
                ' the transaction is disposed uncommitted in Finally, which rolls back everything
                ' the helper changed.
                If (HMapObjects_ParkFlaechen.HMapVerkehr_findParkFlaechen(myDoc, myTr, fzgName, anzFzgAttName) = True) Then
                    myTr.Commit()
                End If

            Catch ex As System.Exception
                ' The exception is turned into a message, so control still reaches the message
                ' display and the event-flag restore after the Try block.
                MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_delMastObjsThatExistsInDB", ex)
            Finally
                ' The transaction is disposed before the lock, because it was started while the
                ' lock was held.
                If myTr IsNot Nothing Then
                    myTr.Dispose()
                    myTr = Nothing
                End If

                If myDocLock IsNot Nothing Then
                    myDocLock.Dispose()
                    myDocLock = Nothing
                End If
            End Try

            ' MessagesShow is called only when new messages were added, and it is given the
            ' starting id.
            If lastMsgId < MessagesLastID() Then
                MessagesShow(lastMsgId)
            End If

            ' This line sits outside Try/Finally, but because the Catch handles every
            ' System.Exception it is still reached after a failure.
            AcadDocHandler.EnableEvents = _acDocHandlerStatus

        End Sub

        ''' <summary>
        ''' Walks all park areas that the helper collects and asks each valid one to write its
        ''' vehicle-count attribute. It uses the same session-lock and event-suppression frame as
        ''' the command above.
        ''' </summary>
        <CommandMethod("HMapVerkehr_ParkplatzZahlBeschriftung", CommandFlags.Session)>
        Public Shared Sub HMapVerkehr_ParkplatzZahlBeschriftung()
            Dim lastMsgId As Long = MessagesLastID(MsgTypes.All)

            Dim myDoc As Document = Nothing
            Dim myDocLock As DocumentLock = Nothing
            Dim myTr As Transaction = Nothing

            Dim _acDocHandlerStatus As Boolean = AcadDocHandler.EnableEvents
            AcadDocHandler.EnableEvents = False

            Try
                'Get Transaction
                myDoc = acApp.DocumentManager.MdiActiveDocument
                myDocLock = myDoc.LockDocument()

                myTr = myDoc.TransactionManager.StartTransaction

                Dim fzgAnzahlAtt As String = "FzgAnzahl"

                ' The list may be Nothing or empty. In either case nothing is committed and the
                ' transaction is simply disposed.
                Dim ppFlaechen As List(Of HMapObjects_ParkFlaechen.ParkFlaecheItem) = HMapObjects_ParkFlaechen.ParkFlaecheItem.getFlaechen(myDoc, myTr)
                Dim ppFlFehlerhaft As Integer = 0

                If ppFlaechen IsNot Nothing AndAlso ppFlaechen.Count > 0 Then

                    For Each ppFlItem In ppFlaechen
                        ' Invalid items are only counted, not processed. The totals go to the
                        ' debug output, not to the user messages.
                        If ppFlItem.isValid Then

                            Dim fzgAnzahl As String = ""

                            ' The Boolean result is not acted on: both branches are empty, so
                            ' items that fail do not stop the loop or prevent the commit.
                            If ppFlItem.assignHMapInfos(myDoc, myTr, "", fzgAnzahlAtt) = True Then
                            Else
                            End If
                        Else
                            ppFlFehlerhaft += 1
                        End If
                    Next

                    Diagnostics.Debug.Print(ppFlFehlerhaft.ToString & " fehlerhafte Flächen aus gesamt " & ppFlaechen.Count.ToString)
                    ' A single commit after the loop keeps every item's changes together. An
                    ' exception in any item skips it, and all items are rolled back.
                    myTr.Commit()

                Else
                    'nichts machen - keine Flächen
                End If


            Catch ex As System.Exception
                MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_delMastObjsThatExistsInDB", ex)
            Finally
                If myTr IsNot Nothing Then
                    myTr.Dispose()
                    myTr = Nothing
                End If

                If myDocLock IsNot Nothing Then
                    myDocLock.Dispose()
                    myDocLock = Nothing
                End If
            End Try

            If lastMsgId < MessagesLastID() Then
                MessagesShow(lastMsgId)
            End If

            AcadDocHandler.EnableEvents = _acDocHandlerStatus

        End Sub

        ''' <summary>
        ''' This command is not session-flagged, so AutoCAD locks the document for it and no
        ''' LockDocument call is made. UsePickSet lets an existing pick-first selection feed the
        ''' GetSelection call below.
        ''' </summary>
        <CommandMethod("HMapVerkehr_ParkflaechenAnzahlPerRegion", CommandFlags.NoPaperSpace + CommandFlags.UsePickSet + CommandFlags.NoBlockEditor)>
        Public Shared Sub HMapVerkehr_ParkflaechenAnzahlPerRegion()
            'Das Attribut mit der Anzahl Stellplätze pro Stellplatzflächen-Symbol wird entsprechend der Anzahl Stellplatz-Kringel, welche sich innerhalb einer Fläche (Streifen, Parkplatz u.s.w.) befinden, gefüllt.

            Dim lastMsgId As Long = MessagesLastID(MsgTypes.All)

            Dim myDoc As Document = Nothing
            Dim myDocLock As DocumentLock = Nothing
            ' The transaction stays Nothing until the first usable object id appears, so an empty
            ' or fully erased selection never starts one.
            Dim myTr As Transaction = Nothing

            Try
                'Get Transaction
                myDoc = acApp.DocumentManager.MdiActiveDocument

                Dim selOpts As New PromptSelectionOptions
                selOpts.AllowDuplicates = False
                selOpts.MessageForAdding = "Zählerblöcke selektieren: "
                selOpts.MessageForRemoval = "Zählerblöcke deselektieren: "
                ' Objects on locked layers are refused at selection time because their attributes
                ' could not be written later.
                selOpts.RejectObjectsOnLockedLayers = True
                selOpts.RejectPaperspaceViewport = True

                ' The filter limits the selection to INSERT entities, i.e. block references, in
                ' the layout named Model.
                Dim selFilter As New Autodesk.AutoCAD.EditorInput.SelectionFilter(New Autodesk.AutoCAD.DatabaseServices.TypedValue() _
                                                                                                {New Autodesk.AutoCAD.DatabaseServices.TypedValue(DxfCode.LayoutName, "Model") _
                                                                                               , New Autodesk.AutoCAD.DatabaseServices.TypedValue(DxfCode.Start, "INSERT") _
                                                                                               })

                Dim tmpPromptSelectionResult As PromptSelectionResult = myDoc.Editor.GetSelection(selOpts, selFilter)

                ' Cancel, an empty selection or a Nothing result all lead to the warning in the
                ' Else branch instead of the loop.
                If tmpPromptSelectionResult IsNot Nothing AndAlso tmpPromptSelectionResult.Status = PromptStatus.OK AndAlso tmpPromptSelectionResult.Value IsNot Nothing AndAlso tmpPromptSelectionResult.Value.GetObjectIds.Length > 0 Then
                    For Each tmpObjId In tmpPromptSelectionResult.Value.GetObjectIds
                        If tmpObjId.IsValid AndAlso tmpObjId.IsErased = False Then
                            If myTr Is Nothing Then myTr = myDoc.Database.TransactionManager.StartTransaction
                            Dim inpBlkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = TryCast(myTr.GetObject(tmpObjId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockReference)

                            If inpBlkRef IsNot Nothing Then
                                ' Only blocks with attributes can receive a count, so blocks
                                ' without attributes are skipped before the relatively costly
                                ' Explode.
                                If inpBlkRef.AttributeCollection IsNot Nothing AndAlso inpBlkRef.AttributeCollection.Count > 0 Then
                                    'kein WipeOut
                                    Dim ecol As New DbObjectCollection()
                                    Try
                                        ' Explode creates new in-memory entities that are not
                                        ' added to the database. They belong to this code, which
                                        ' is why every one of them is disposed either here or in
                                        ' Finally.
                                        inpBlkRef.Explode(ecol)
                                        If ecol.Count > 0 Then
                                            ' The loop runs backwards so that RemoveAt does not
                                            ' shift the indexes still to be visited. Only Curve
                                            ' objects survive, and these act as the counting
                                            ' boundaries.
                                            For i As Integer = ecol.Count - 1 To 0 Step -1
                                                If TypeOf ecol(i) Is Autodesk.AutoCAD.DatabaseServices.Curve Then
                                                    'OK
                                                Else
                                                    ecol(i).Dispose()
                                                    ecol.RemoveAt(i)
                                                End If
                                            Next
                                        End If

                                        If ecol.Count > 0 Then
                                            For Each atId As Autodesk.AutoCAD.DatabaseServices.ObjectId In inpBlkRef.AttributeCollection
                                                If atId.IsValid AndAlso atId.IsErased = False Then
                                                    Dim inpBlkAtt As Autodesk.AutoCAD.DatabaseServices.DBObject = myTr.GetObject(atId, OpenMode.ForRead)

                                                    Dim attRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = TryCast(inpBlkAtt, Autodesk.AutoCAD.DatabaseServices.AttributeReference)
                                                    ' Spaces are removed and the text upper-cased only
                                                    ' for this check, so tags are matched without regard
                                                    ' to case.
                                                    If attRef.Tag.Replace(" ", "").ToUpper.Contains("=COUNT;") Then
                                                        ' Mid is 1-based while IndexOf is 0-based, hence the
                                                        ' extra 1. For the tag "ANZ=COUNT;L1;BLK;TYP;PKW",
                                                        ' IndexOf gives 3, so 3+7+1=11 and Mid returns
                                                        ' "L1;BLK;TYP;PKW".
                                                        Dim countFilter As String = Mid(attRef.Tag.ToString, attRef.Tag.ToUpper.IndexOf("=COUNT;") + "=COUNT;".Length + 1)
                                                        ' The first two fields give the layer and the block
                                                        ' name. Fields from index 2 onward are read in pairs
                                                        ' as attribute filters.
                                                        Dim countFilterArr() As String = countFilter.Split(";"c)
                                                        Dim layerName As String = countFilterArr(0)
                                                        Dim blkName As String = countFilterArr(1)

                                                        Dim attValues() As String = {}
                                                        ' For the fields [L1, BLK, TYP, PKW], one pass at
                                                        ' index 2 builds "TYP;PKW". An odd trailing field
                                                        ' such as [L1, BLK, TYP] yields just "TYP;".
                                                        For aVi As Integer = 2 To countFilterArr.GetUpperBound(0) Step 2
                                                            ' attValues starts empty with an upper bound of -1,
                                                            ' so the first ReDim creates the range 0 To 0 and
                                                            ' each later pass grows the array by one.
                                                            ReDim Preserve attValues(0 To attValues.GetUpperBound(0) + 1)
                                                            attValues(attValues.GetUpperBound(0)) = countFilterArr(aVi) & ";"
                                                            If countFilterArr.GetUpperBound(0) >= aVi + 1 Then
                                                                attValues(attValues.GetUpperBound(0)) &= countFilterArr(aVi + 1).Trim
                                                            End If
                                                        Next

                                                        ' The attribute was opened ForRead through the
                                                        ' transaction. It is upgraded once, before the curve
                                                        ' loop, so that TextString can be assigned.
                                                        If attRef.IsWriteEnabled = False Then attRef.UpgradeOpen()

                                                        ' The text is rewritten for each boundary curve.
                                                        ' With several curves in the exploded block, the
                                                        ' count for the last curve in ecol is what remains
                                                        ' stored.
                                                        For Each tmpBlkBoundary As Autodesk.AutoCAD.DatabaseServices.Curve In ecol
                                                            ' The selection is searched inside this curve for
                                                            ' block references that match the parsed block name,
                                                            ' layer and attribute pairs. Only the count of the
                                                            ' returned ids is used.
                                                            Dim reqBlkSelection As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection = selectBlockRefsByArea(myDoc, myTr, tmpBlkBoundary, blkName, layerName, attValues)

                                                            Dim attDefBlk As AttributeDefinition = BlockRefGetAttDef(myTr, inpBlkRef.ObjectId, attRef.Tag)
                                                            If reqBlkSelection Is Nothing Then
                                                                ' The text from the attribute definition for this
                                                                ' tag becomes the prefix. For example, a default of
                                                                ' "P: " with 12 matches gives "P: 12", and a Nothing
                                                                ' result gives "P: 0".
                                                                attRef.TextString = attDefBlk.TextString & "0"
                                                            Else
                                                                attRef.TextString = attDefBlk.TextString & reqBlkSelection.Count.ToString
                                                            End If

                                                        Next

                                                    End If
                                                End If
                                            Next

                                        Else
                                            ' This is reached when Explode produced no curves. The
                                            ' block handle is written in hex so the user can
                                            ' locate the element.
                                            MessageAdd("Keine Region in Block enthalten (Handle: " & Hex(inpBlkRef.Handle.Value) & "), Element nicht ausgewertet!", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ParkflaechenAnzahlPerRegion", , MsgTypes.Warning)
                                        End If
                                    Catch exExplode As System.Exception
                                        ' Errors raised while processing this block are caught
                                        ' here, so the remaining selected blocks are still
                                        ' counted.
                                        MessageAdd("Fehler bei _EXPLODE von Block Handle: " & Hex(inpBlkRef.Handle.Value) & ", Element nicht ausgewertet!", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ParkflaechenAnzahlPerRegion")
                                    Finally
                                        ' Curves that are still held in ecol are disposed whether
                                        ' processing succeeded or failed, which releases the
                                        ' exploded copies.
                                        For Each tmpEcolObj As Autodesk.AutoCAD.DatabaseServices.DBObject In ecol
                                            tmpEcolObj.Dispose()
                                        Next
                                        ecol.Clear()
                                    End Try

                                Else
                                    'kein Attribut: OK
                                End If
                            End If

                        End If
                    Next

                    ' All updated attributes are committed together. When no valid id was found,
                    ' myTr is Nothing and nothing is committed.
                    If myTr IsNot Nothing Then myTr.Commit()

                Else
                    MessageAdd("Keine Blöcke für Zählung selektiert. Funktion abgebrochen!", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ParkflaechenAnzahlPerRegion")
                End If

            Catch ex As System.Exception
                MessageAdd("Error", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ParkflaechenAnzahlPerRegion", ex)

            Finally
                If myTr IsNot Nothing Then
                    myTr.Dispose()
                    myTr = Nothing
                End If

                If myDocLock IsNot Nothing Then
                    myDocLock.Dispose()
                    myDocLock = Nothing
                End If
            End Try

            If lastMsgId < MessagesLastID() Then
                MessagesShow(lastMsgId)
            End If

        End Sub


#End Region


        ''' <summary>
        ''' Opens the drawing-query dialog on the active document and reports on the command line
        ''' how many objects it returned.
        ''' </summary>
        <CommandMethod("TORTERIODwgQuery", CommandFlags.Session)>
        Public Shared Sub TORTERIODwgQuery()
            Dim lastMsgId As Long = MessagesLastID(MsgTypes.All)

            Dim myDoc As Document = Nothing
            Dim myDocLock As DocumentLock = Nothing
            Dim myTr As Transaction = Nothing

            Dim _acDocHandlerStatus As Boolean = AcadDocHandler.EnableEvents
            AcadDocHandler.EnableEvents = False

            Try
                myDoc = acApp.DocumentManager.MdiActiveDocument

                Dim dwgAbfrage As New TORTERIO.TORTERIOAcadConn.TORTERIODwgQuery
                ' The call blocks until the dialog closes. Its return value is used only for the
                ' count message below.
                Dim myCreatedObjectsCount As Integer = dwgAbfrage.showDialog(myDoc, "", "", True, False, False)

                AcSendMessage(vbCrLf & myCreatedObjectsCount.ToString & " Objekte abgefragt")

                ' myFinalize is called on the success path only; an exception from showDialog goes
                ' straight to the Catch.
                dwgAbfrage.myFinalize()
                dwgAbfrage = Nothing

            Catch ex As System.Exception
                MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.TORTERIODwgQuery", ex)
            Finally
                If myTr IsNot Nothing Then
                    myTr.Dispose()
                    myTr = Nothing
                End If

                If myDocLock IsNot Nothing Then
                    myDocLock.Dispose()
                    myDocLock = Nothing
                End If
            End Try

            If lastMsgId < MessagesLastID() Then
                MessagesShow(lastMsgId)
            End If

            AcadDocHandler.EnableEvents = _acDocHandlerStatus

        End Sub

        ''' <summary>
        ''' Delegates entirely to AppGlobal and shows any messages the call added.
        ''' </summary>
        <CommandMethod("HMap_GstEigentuemer")>
        Public Shared Sub HMap_GstEigentuemer()
            Dim lastMsgId As Long = MessagesLastID(MsgTypes.All)

            AppGlobal.HMap_GstEigentuemer()

            If lastMsgId < MessagesLastID() Then
                MessagesShow(lastMsgId)
            End If
        End Sub

        ''' <summary>
        ''' This command and HMap_DgmRaster_CreateTM below differ only in the Boolean they pass to
        ''' createDgmByPoints3.
        ''' </summary>
        <CommandMethod("HMap_DgmRaster_Create", CommandFlags.Modal + CommandFlags.NoPaperSpace + CommandFlags.NoBlockEditor)>
        Public Shared Sub HMap_DgmRaster_Create()
            Dim lastMsgId As Long = MessagesLastID(MsgTypes.All)

            AppGlobal.createDgmByPoints3(False)

            ' This is the same new-message check as in the other commands, with the comparison
            ' written the other way round.
            If MessagesLastID() > lastMsgId Then
                MessagesShow(lastMsgId)
            End If
        End Sub

        <CommandMethod("HMap_DgmRaster_CreateTM", CommandFlags.Modal + CommandFlags.NoPaperSpace + CommandFlags.NoBlockEditor)>
        Public Shared Sub HMap_DgmRaster_CreateTM()
            Dim lastMsgId As Long = MessagesLastID(MsgTypes.All)

            AppGlobal.createDgmByPoints3(True)

            If MessagesLastID() > lastMsgId Then
                MessagesShow(lastMsgId)
            End If
        End Sub

#Region "NEU"
        ''' <summary>
        ''' 1.Version: 10.12.2018 - Wann, Wer und Durch was, wurde ein Objekt in einem thematischen Gis (VALIS Gis) erfasst?
        ''' </summary>
        ''' <remarks></remarks>
        <CommandMethod("HMapGis_GetData", CommandFlags.Modal + CommandFlags.NoPaperSpace + CommandFlags.Session + CommandFlags.Interruptible + CommandFlags.NoBlockEditor)>
        Public Shared Sub HMapGis_GetData()
            ' Passes the selected-objects control and the property-grid control from pHMapValisUI
            ' to the active HMapValis document, which fills them from the objects.
            Dim lastMsgId As Long = MessagesLastID(MsgTypes.All)

            Try
                Dim actDocument As HMapValis.VDocument = HMapValis.VApplication.activeDocument
                actDocument.getValisDataFromObjects(pHMapValisUI.COMB_02_SelectedObjects, pHMapValisUI.PG_02_ObjectProperties)

            Catch ex As System.Exception
                ' MessageAdd2 records the error without a source string, and the message display
                ' below still runs.
                MessageAdd2("Unbekannter Fehler", ex)
            End Try

            If lastMsgId < MessagesLastID() Then
                MessagesShow(lastMsgId)
            End If
        End Sub
#End Region


#Region "Test"
        ''' <summary>
        ''' Reads the annotation info of one picked object and sets entries for the scales "1:1000"
        ''' and "1:500" at fixed points (100,100) and (120,120) with unit scale and no rotation.
        ''' </summary>
        <CommandMethod("XXX_unused_testAnnoInfo")>
        Public Shared Sub testAnnoInfo()
            Dim myDoc As Document = acApp.DocumentManager.MdiActiveDocument
            Dim myDocLock As DocumentLock = Nothing
            Dim myTr As Transaction = Nothing

            Dim myEd As Editor = myDoc.Editor

            Dim obje As PromptEntityResult = myEd.GetEntity("Select Entity: ")

            If obje IsNot Nothing AndAlso obje.Status = PromptStatus.OK Then
                Dim objId As Autodesk.AutoCAD.DatabaseServices.ObjectId = obje.ObjectId

                Try
                    ' This is a document-context command, so the transaction runs under AutoCAD's
                    ' automatic lock and myDocLock is never assigned.
                    myTr = myDoc.TransactionManager.StartTransaction

                    Dim myObj As Autodesk.AutoCAD.DatabaseServices.DBObject = myTr.GetObject(objId, OpenMode.ForRead)

                    Dim myAnnoInfo As New F_HMapScaleListEdit.HMapObjAnnotationInfo(myTr, myObj)

                    Dim pnt1 As New Autodesk.AutoCAD.Geometry.Point3d(100, 100, 0)
                    Dim pnt2 As New Autodesk.AutoCAD.Geometry.Point3d(120, 120, 0)
                    Dim scale1 As New Autodesk.AutoCAD.Geometry.Scale3d(1, 1, 1)
                    Dim rotate1 As Double = 0

                    ' Each setInfoByScale call receives the same transaction, so both scale
                    ' entries are committed together on the next line.
                    myAnnoInfo.setInfoByScale(myTr, "1:1000", pnt1, scale1, rotate1, True)
                    myAnnoInfo.setInfoByScale(myTr, "1:500", pnt2, scale1, rotate1, True)

                    myTr.Commit()
                Catch ex As System.Exception

                Finally
                    If myTr IsNot Nothing Then
                        myTr.Dispose()
                        myTr = Nothing
                    End If
                    If myDocLock IsNot Nothing Then
                        myDocLock.Dispose()
                        myDocLock = Nothing
                    End If
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Reads one picked entity as an Arc and computes distances along it without writing
        ''' anything.
        ''' </summary>
        <CommandMethod("XXX_unused_testSplineLength")>
        Public Shared Sub XXX_unused_testSplineLength()
            Dim myDoc As Document = acApp.DocumentManager.MdiActiveDocument
            Dim myDocLock As DocumentLock = Nothing
            Dim myTr As Transaction = Nothing

            Dim myEd As Editor = myDoc.Editor

            Dim obje As PromptEntityResult = myEd.GetEntity("Select Entity: ")

            If obje IsNot Nothing AndAlso obje.Status = PromptStatus.OK Then
                Dim objId As Autodesk.AutoCAD.DatabaseServices.ObjectId = obje.ObjectId

                Try
                    myTr = myDoc.TransactionManager.StartTransaction

                    ' DirectCast throws for anything that is not an Arc, and the empty Catch then
                    ' ends the command silently.
                    Dim myArc As Autodesk.AutoCAD.DatabaseServices.Arc = DirectCast(myTr.GetObject(objId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Arc)

                    Dim startWinkel As Double = myArc.StartAngle

                    With myArc
                        Dim splineStartPos As Double = .StartParam

                        Dim startDist As Double = .GetDistanceAtParameter(splineStartPos)

                        Diagnostics.Debug.Print("myBREAK")

                    End With


                    Dim iStart As Double = myArc.GetDistanceAtParameter(myArc.StartParam)
                    Dim iEnd As Double = myArc.GetDistanceAtParameter(myArc.EndParam)

                    ' For an arc the distance at StartParam is 0, so iDistance equals the arc
                    ' length. No commit is needed because the object is only read.
                    Dim iDistance As Double = iEnd - iStart

                Catch ex As System.Exception

                Finally
                    If myTr IsNot Nothing Then
                        myTr.Dispose()
                        myTr = Nothing
                    End If
                    If myDocLock IsNot Nothing Then
                        myDocLock.Dispose()
                        myDocLock = Nothing
                    End If
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Takes the document from AcadDocHandler.AcadDoc instead of the MDI active document and
        ''' passes it on without opening a transaction or lock here.
        ''' </summary>
        <CommandMethod("HMapIntern_XDList")>
        Public Shared Sub HMapIntern_XDList()

            Dim myDoc As Document = AcadDocHandler.AcadDoc
            TORTERIO_XDList(myDoc)

        End Sub

#End Region

    End Class
End Class
