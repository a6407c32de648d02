' Works on height and point-number blocks in the active drawing. It covers moving blocks to a Z
' read from an attribute, interpolating heights for picked target blocks, and switching the
' visible flag of zero heights. It also lists point-number blocks by sort key, finds duplicate or
' missing numbers, and zooms to a point. Most routines select blocks by name filter, start their
' own transaction, and read or write block data through HMapBlock.getCacheData and saveCacheData.
' Each routine disposes its transaction in Finally. getHMapPointsAsList_PnrDoubles uses the
' caller's transaction and leaves its lifetime to the caller. The zoom functions build a full
' point list on every call before they look up a single point.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools

Imports TORTERIO.TORTERIOAcadConn

Partial Public Class AppGlobal

    ''' <summary>
    ''' Höhe setzen über Attribut (Att-Höhe ist eine Unsinn-Kennzahl - nicht verwenden!)
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub setPointsZtoHeight2()
        ' Prompts for attribute tags, then moves each selected block so its Z equals the numeric
        ' value of the first matching attribute. X and Y stay unchanged, and the number of blocks
        ' actually moved is reported at the end.
        Dim doc As Document = AcadDocHandler.AcadDoc
        ' Several tag names may be entered, separated by commas or semicolons. An empty or blank
        ' answer ends the command without selecting anything.
        Dim pr As PromptResult = doc.Editor.GetString(ControlChars.CrLf & "Attributsbezeichnungen fuer Hoehenattribut: ")
        If pr.Status = PromptStatus.OK Then
            If pr.StringResult.Trim.Length > 0 Then
                ' Commas are turned into semicolons so both separators split the same way; empty
                ' pieces such as in "a;;b" are dropped in the loop below.
                Dim attSplitString() As String = Split(pr.StringResult.Trim.Replace(",", ";"), ";")
                Dim attTagFilter As String = ""

                For Each attchcker In attSplitString
                    If attchcker.Trim.Length > 0 Then
                        attTagFilter &= ";" & attchcker.Trim
                    End If
                Next

                ' The filter is built as ";TAG1;TAG2;" in upper case, so a lookup for ";TAG;"
                ' matches only whole tags and ignores case. For example, the input "hoehe, z"
                ' gives ";HOEHE;Z;", which matches the tag "Z" but not "HOEHE_Z".
                attTagFilter &= ";"
                attTagFilter = attTagFilter.ToUpper

                ' The lock is held for the whole selection and edit and is released once at the
                ' end, whatever the selection result was.
                Dim dLock As DocumentLock = doc.LockDocument
                Dim trAct As Transaction = Nothing
                Dim doneCount As Integer = 0

                ' The name filter "*" accepts blocks of every name; the attribute tag filter alone
                ' decides which blocks are changed.
                Dim sset As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(doc.Editor, "*", Nothing, True, True, vbCr & "Blöcke zum Anheben wählen: ")
                If sset IsNot Nothing AndAlso sset.GetObjectIds().Length > 0 Then
                    Try

                        trAct = AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction()
                        For Each Obj_ID As ObjectId In sset.GetObjectIds()
                            ' Blocks are opened for read first and upgraded to write only when a
                            ' move is needed, so unchanged blocks are not modified.
                            Dim acBlkobj As BlockReference = DirectCast(TORTERIOAcTools.getObjectByObjectID(trAct, Obj_ID, OpenMode.ForRead), BlockReference)
                            If acBlkobj Is Nothing = False Then
                                If acBlkobj.AttributeCollection Is Nothing = False Then
                                    If acBlkobj.AttributeCollection.Count > 0 Then
                                        For Each AttId As ObjectId In acBlkobj.AttributeCollection
                                            Dim acAttRef As AttributeReference = DirectCast(TORTERIOAcTools.getObjectByObjectID(trAct, AttId, OpenMode.ForRead), AttributeReference)

                                            ' Tags are compared in upper case with surrounding
                                            ' semicolons, matching the format of attTagFilter.
                                            If attTagFilter.Contains(";" & acAttRef.Tag.ToUpper & ";") Then

                                                ' A decimal comma is replaced by a dot because Val
                                                ' only reads a dot as the decimal separator. Val
                                                ' stops at the first character it cannot read and
                                                ' gives 0 for text without a leading number. For
                                                ' example, "12,5" gives 12.5 and "12.5m" also gives
                                                ' 12.5.
                                                Dim zValue As Double = Val(acAttRef.TextString.Trim.Replace(",", "."))

                                                ' A parsed value of 0 compares equal to Nothing, so
                                                ' zero heights and unreadable text both leave the
                                                ' block where it is.
                                                If zValue <> Nothing Then
                                                    ' Blocks already at exactly this Z are neither moved
                                                    ' nor counted.
                                                    If acBlkobj.Position.Z <> zValue Then
                                                        'Höhe setzen
                                                        Dim PntBKorg As Point3d = acBlkobj.Position()
                                                        Dim PntBKNew As New Point3d(PntBKorg.X, PntBKorg.Y, zValue)

                                                        ' Reopens the same ObjectId for write in the active
                                                        ' transaction before the move. The reference
                                                        ' returned by the upgrade replaces the read-only
                                                        ' one.
                                                        If acBlkobj.IsWriteEnabled = False Then acBlkobj = DirectCast(TORTERIOAcTools.getObjectByObjectID(trAct, Obj_ID, OpenMode.ForWrite), BlockReference)
                                                        ' The new position keeps the original X and Y and
                                                        ' only swaps in the attribute height.
                                                        TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefMove(trAct, acBlkobj, PntBKNew)

                                                        ' The counter covers only blocks whose position was
                                                        ' actually changed, not every block that had a
                                                        ' matching tag.
                                                        doneCount += 1
                                                    End If
                                                End If
                                                ' Only the first attribute with a matching tag is
                                                ' used per block, even if its value is 0 and the
                                                ' block was skipped.
                                                Exit For
                                                'aus der Attribut-Schleife springen
                                            End If
                                        Next
                                    End If
                                End If
                            End If


                        Next

                        ' All moves are committed together. An exception for any block skips the
                        ' commit, and disposing the uncommitted transaction in Finally discards
                        ' every move of this run.
                        trAct.Commit()
                    Catch excfa As System.Exception
                        ' The exception is handed to the messaging helper instead of being
                        ' rethrown, so the count message below is still shown.
                        TORTERIOMessaging.MessageAdd2("Error moving Block to Att-Z", excfa)
                    Finally
                        If trAct IsNot Nothing Then
                            trAct.Dispose()
                            trAct = Nothing
                        End If
                    End Try
                    TORTERIOAcConn.AcSendMessage("Blöcke bearbeitet: " & doneCount.ToString, True)
                Else
                    TORTERIOAcConn.AcSendMessage("keine Blöcke gewählt/verfügbar, Abbruch", True)
                End If
                If trAct IsNot Nothing Then
                    trAct.Dispose()
                    trAct = Nothing
                End If

                If dLock IsNot Nothing Then
                    dLock.Dispose()
                    dLock = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Höhenpunkte Interpolieren
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub interpolatePoints()
        ' Asks for base height points, then repeatedly asks for target blocks and writes an
        ' interpolated HOEHE value into each one. Picking continues until the single-pick prompt
        ' returns nothing. Exactly three base points are treated as a plane, and any other count
        ' of two or more uses inverse-distance weighting.
        Try
            Dim doc As Document = AcadDocHandler.AcadDoc
            ' Only blocks whose names match BlockNames_HOEHE can be picked as base points.
            Dim AcadSSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(doc.Editor, HMapSymbols.BlockNames_HOEHE, Nothing, True, True, vbCr & "BasisPunkte für Interpolation zeigen: ")
            If AcadSSet Is Nothing = False Then
                If AcadSSet.GetObjectIds().Length > 0 Then
                    Dim acLckDoc As DocumentLock = Nothing
                    Dim trAct As Transaction = Nothing
                    Try
                        ' The lock covers the whole base-point and target loop and is released in
                        ' the Finally below.
                        acLckDoc = doc.LockDocument

                        ' Clears the pickfirst set before the target picking starts.
                        doc.Editor.SetImpliedSelection(New ObjectId() {})
                        Dim selBlkRef As BlockReference = Nothing
                        Dim newInterpolatedHeight As Double = 0
                        ' At least two base points are required, because both interpolation
                        ' methods need more than one point.
                        If AcadSSet.GetObjectIds.Length >= 2 Then
                            trAct = doc.Database.TransactionManager.StartTransaction

                            'Sammeln der Basispunkte
                            Dim BasisPunkteColl As New Point3dCollection
                            For Each selObjBS As SelectedObject In AcadSSet
                                ' Base coordinates are read once here and reused for every target
                                ' picked in the loop below.
                                BasisPunkteColl.Add(HMapObjects.HMapBlock.getHMapBlockCoords(trAct, doc, selObjBS.ObjectId))
                            Next
                            ' This transaction only reads coordinates, so it is disposed without a
                            ' commit before any target is processed.
                            If trAct Is Nothing = False Then trAct.Dispose() : trAct = Nothing

                            Do
                                ' Each target gets its own transaction, so a failure on one target
                                ' discards only that target's change.
                                trAct = doc.Database.TransactionManager.StartTransaction
                                selBlkRef = TORTERIOAcTools.selectSingle_byGeomName(trAct, doc, "Zielpunkt für Höheneintrag", "AcDbBlockReference", OpenMode.ForRead, True)
                                If selBlkRef Is Nothing Then
                                    Exit Do
                                End If

                                ' A picked block that is not a known height block is reported and
                                ' treated as no target for this pass. The loop then continues with
                                ' the next pick instead of ending.
                                If HMapSymbols.torteRioMapKnownBlock(TORTERIOAcTools.getBlockName(trAct, selBlkRef, True), False, True) = False Then
                                    TORTERIOAcConn.AcSendMessage("gezeigtem ZielBlock kann keine Höhe zugewiesen werden (ist kein Block mit Höhenattribut)", True)
                                    selBlkRef = Nothing
                                End If

                                Dim heightFound As Boolean = False

                                If selBlkRef Is Nothing = False Then
                                    'berechnen und dem Zielblock zuweisen
                                    Dim hmap_targetPointCoords As Point3d = selBlkRef.Position
                                    ' Remembers the last message ID, so messages logged by the
                                    ' calculation or the cache access can be detected afterwards.
                                    Dim msgcount_lastID As Long = TORTERIOMessaging.MessagesLastID

                                    Try
                                        Select Case AcadSSet.GetObjectIds().Length
                                            Case Is <= 1
                                            ' With three base points, the target Z comes from the
                                            ' plane through them, evaluated at the target's X and
                                            ' Y.
                                            Case 3
                                                'Höhe berechnen als Ebene
                                                newInterpolatedHeight = TORTERIOAcTools.TORTERIOMath_ZfromPlane(BasisPunkteColl(0), BasisPunkteColl(1), BasisPunkteColl(2), hmap_targetPointCoords)
                                                heightFound = True
                                            ' Two points or four and more use inverse-distance
                                            ' weighting: each base Z is weighted by 1 divided by
                                            ' its horizontal distance to the target. For example,
                                            ' Z 10 at distance 1 and Z 20 at distance 3 give (10 +
                                            ' 20/3) / (1 + 1/3) = 12.5.
                                            Case Else
                                                'Höhe berechen gewichtet linear als Mitelwert
                                                Dim LinWheight As Double = 0
                                                Dim LinSum As Double = 0

                                                For tp As Integer = 0 To BasisPunkteColl.Count - 1
                                                    ' Converting to 2D on a default Plane, which is the
                                                    ' XY plane through the origin, drops Z, so only the
                                                    ' horizontal distance counts.
                                                    Dim LinDist As Double = BasisPunkteColl(tp).Convert2d(New Plane()).GetDistanceTo(hmap_targetPointCoords.Convert2d(New Plane()))
                                                    'Division by 0 verhindern
                                                    If LinDist < 0.0000001 Then
                                                        LinDist = 0.0000001
                                                    End If

                                                    LinWheight += (1.0 / LinDist)
                                                    LinSum += (BasisPunkteColl(tp).Z / LinDist)
                                                Next
                                                newInterpolatedHeight = LinSum / LinWheight
                                                heightFound = True
                                        End Select

                                        ' The value is written only if no new message was logged
                                        ' since the target was picked, so a calculation that
                                        ' reported a problem does not store a height.
                                        If heightFound AndAlso
                                                TORTERIOMessaging.MessagesLastID = msgcount_lastID Then
                                            'Wert eintragen

                                            Dim hmapBL As New HMapObjects.HMapBlock(selBlkRef.ObjectId)
                                            ' The new height is written through the block's data
                                            ' cache and stored in the current transaction. Only a
                                            ' successful write is committed.
                                            If hmapBL Is Nothing = False AndAlso hmapBL.getCacheData(trAct) Then
                                                hmapBL!HOEHE = newInterpolatedHeight
                                                hmapBL.saveCacheData(trAct)
                                                trAct.Commit()
                                            Else
                                                TORTERIOMessaging.MessageAdd("Zielblock-Eigenschaften können nicht abgefragt werden", "TORTERIO.HMap.AppGlobal.interpolatePoints")
                                            End If
                                            ' Any message logged during reading or saving is
                                            ' followed by a general note that the target could not
                                            ' be given a height.
                                            If TORTERIOMessaging.MessagesLastID > msgcount_lastID Then
                                                TORTERIOMessaging.MessageAdd("Höhe kann dem Zielblock nicht zugewiesen werden", "TORTERIO.HMap.AppGlobal.interpolatePoints")
                                            End If
                                        End If
                                    Catch excTarget As System.Exception
                                        TORTERIOMessaging.MessageAdd("Höhe kann dem Zielblock nicht zugewiesen werden", "TORTERIO.HMap.AppGlobal.interpolatePoints", excTarget)
                                    End Try

                                End If
                                ' Disposing without a commit discards changes for targets that
                                ' failed or were skipped. The next pass then starts a fresh
                                ' transaction.
                                If trAct Is Nothing = False Then trAct.Dispose() : trAct = Nothing
                            Loop
                        Else
                            'Less than 2 basispoints, sorry
                            TORTERIOMessaging.MessageAdd("Es müssen zumindest 2 Punkte angegeben sein", "TORTERIO.HMap.AppGlobal.interpolatePoints")
                        End If
                    Catch excRepPL As System.Exception
                    Finally
                        ' Runs after the picking loop ends or after an error, so the lock and any
                        ' open transaction are released in every case.
                        If trAct Is Nothing = False Then trAct.Dispose() : trAct = Nothing
                        If acLckDoc Is Nothing = False Then acLckDoc.Dispose() : acLckDoc = Nothing
                    End Try
                End If
            End If
        Catch excRoot As System.Exception
            ' Errors outside the inner Try, such as during the base-point selection, are only
            ' logged.
            TORTERIOMessaging.MessageAdd("allgemeiner Fehler aufgetreten", "TORTERIO.HMap.AppGlobal.interpolatePoints", excRoot)
        End Try
    End Sub

    ''' <summary>
    ''' Höhen-Null im 3D-Raum ausschalten (in der Zeichnung)
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub setPointsHeightZeroInvisible()
        ' Passing True sets HOEHE_Visible to False on every point whose height is zero.
        setPointsHeightVisible(True)
    End Sub

    ''' <summary>
    ''' Höhen-Null im 3D-Raum einschalten (in der Zeichnung)
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub setPointsHeightZeroVisible()
        ' Passing False sets HOEHE_Visible back to True on every point whose height is zero.
        setPointsHeightVisible(False)
    End Sub

    Private Shared Sub setPointsHeightVisible(TurnOffZeroHeights As Boolean)
        ' The command runs only when BlockNames_HOEHE has a length greater than 2; otherwise
        ' nothing is selected or changed.
        If HMapSymbols.BlockNames_HOEHE.Length > 2 Then
            Dim doc As Document = AcadDocHandler.AcadDoc
            ' The selection is made with no prompt message and matches blocks by the
            ' BlockNames_HOEHE name filter.
            Dim AcadSSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(doc.Editor, HMapSymbols.BlockNames_HOEHE, Nothing, True, False, Nothing)
            If AcadSSet Is Nothing = False Then
                If AcadSSet.GetObjectIds().Length > 0 Then
                    Dim acLckDoc As DocumentLock = Nothing
                    Dim trAct As Transaction = Nothing
                    Dim commitPerformed As Boolean = False
                    Try
                        acLckDoc = doc.LockDocument
                        trAct = doc.Database.TransactionManager.StartTransaction

                        ' All matching points are handled in one transaction and committed
                        ' together after the loop.
                        For Each OID_hoehe As ObjectId In AcadSSet.GetObjectIds
                            Dim hMapPnt As New HMapObjects.HMapBlock(OID_hoehe)
                            If hMapPnt Is Nothing = False AndAlso hMapPnt.getCacheData(trAct) Then
                                Try
                                    ' Heights with an absolute value below 0.001 count as zero, so
                                    ' 0.0004 is treated as zero but 0.002 is not. Text that Val
                                    ' cannot read as a number also yields 0 and is treated as
                                    ' zero.
                                    If System.Math.Abs(Val(hMapPnt!HOEHE)) < 0.001 Then
                                        ' Zero-height points are hidden when TurnOffZeroHeights is
                                        ' True and shown when it is False. Blocks with other
                                        ' heights are left as they are.
                                        hMapPnt!HOEHE_Visible = Not TurnOffZeroHeights
                                        hMapPnt.saveCacheData(trAct)
                                    End If
                                Catch excH0 As System.Exception

                                End Try
                            End If
                        Next
                        ' commitPerformed controls the screen update in Finally, so the display is
                        ' refreshed only after the changes were stored.
                        trAct.Commit() : commitPerformed = True
                    Catch excrp As System.Exception

                    Finally
                        If trAct Is Nothing = False Then trAct.Dispose() : trAct = Nothing
                        If acLckDoc Is Nothing = False Then acLckDoc.Dispose() : acLckDoc = Nothing
                        If commitPerformed Then
                            'genügt das, um die Selektion zu aktualisieren?
                            doc.Editor.UpdateScreen()
                        End If
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects point-number blocks into a list sorted by "TORTERIOKey_" plus PNrSortStr. The first
    ''' block found for each key is kept. Returns Nothing when the name guard fails or nothing is
    ''' selected, and a possibly empty list otherwise. Errors while reading end the scan, and the
    ''' entries collected so far are still returned.
    ''' </summary>
    Friend Shared Function getHMapPointsAsList(SendErrMsgs As Boolean) As SortedList(Of String, HMapObjects.HMapBlock)
        Dim retList As SortedList(Of String, HMapObjects.HMapBlock) = Nothing
        Dim acLckDoc As DocumentLock = Nothing

        Dim acTrans As Transaction = Nothing

        If HMapSymbols.BlockNames_PNR.Length > 2 Then
            Dim sset As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDocHandler.AcadDocED, HMapSymbols.BlockNames_PNR, Nothing, True, False, Nothing)
            If sset IsNot Nothing Then
                If sset.GetObjectIds().Length > 0 Then

                    Dim retdbcol As New SortedList(Of String, HMapObjects.HMapBlock)

                    ' Collects distinct point numbers that occur at different positions. The
                    ' string starts as "," and new numbers are put in front, so adding 7 and then
                    ' 12 gives ",12,7,".
                    Dim checkDoppelteNR As String = ","
                    Dim PNuellBlocks As Boolean = False

                    Try
                        acTrans = AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction

                        For Each OID_PNR As ObjectId In sset.GetObjectIds
                            Dim hMapBLk As New HMapObjects.HMapBlock(OID_PNR)
                            If hMapBLk IsNot Nothing Then
                                If hMapBLk.getCacheData(acTrans) = True Then
                                    If Not String.IsNullOrEmpty(hMapBLk.PNrFull) Then
                                        ' A key that already exists means a repeated point number.
                                        ' The block kept in the list is not replaced.
                                        If retdbcol.ContainsKey("TORTERIOKey_" & hMapBLk.PNrSortStr) = True Then
                                            'doppelte prüfen (inhalt)

                                            Dim compBlk As HMapObjects.HMapBlock = retdbcol("TORTERIOKey_" & hMapBLk.PNrSortStr)

                                            ' Repeats whose X, Y and Z each lie within 0.00001 of
                                            ' the stored block count as the same point and are
                                            ' ignored silently.
                                            If System.Math.Abs(compBlk.PntX - hMapBLk.PntX) < 0.00001 AndAlso
                                                System.Math.Abs(compBlk.PntY - hMapBLk.PntY) < 0.00001 AndAlso
                                                System.Math.Abs(compBlk.PntZ - hMapBLk.PntZ) < 0.00001 Then
                                                'gleiche Punkt-Wiederholung > Keine Meldung
                                            Else
                                                'gleiche nummer mit ungleicher Position > Meldung verzögern (einen pro Nummer)
                                                If checkDoppelteNR.IndexOf("," & hMapBLk.PNrFull & ",") < 0 Then

                                                    checkDoppelteNR = "," & hMapBLk.PNrFull & checkDoppelteNR
                                                End If
                                            End If
                                        Else
                                            retdbcol.Add("TORTERIOKey_" & hMapBLk.PNrSortStr, hMapBLk)
                                        End If
                                    Else
                                        'Null-Nr-Block
                                        PNuellBlocks = True
                                    End If
                                End If
                            End If
                        Next

                    Catch excrp As System.Exception
                    Finally
                        If acTrans Is Nothing = False Then acTrans.Dispose() : acTrans = Nothing
                    End Try


                    If SendErrMsgs Then
                        ' Trailing commas are removed, doubled commas are collapsed and the
                        ' leading comma is trimmed. For example, ",12,7," becomes "12,7" in the
                        ' message.
                        If checkDoppelteNR.Replace(",", "").Trim.Length > 0 Then
                            While checkDoppelteNR.EndsWith(",") = True
                                checkDoppelteNR = checkDoppelteNR.Substring(0, checkDoppelteNR.Length - 1)
                            End While
                            MsgBox("Doppelte Punktnummern vorhanden" & ControlChars.CrLf & ControlChars.CrLf & checkDoppelteNR.Replace(",,", ",").TrimStart(","c))
                        End If
                        If PNuellBlocks = True Then
                            MsgBox("Punkte ohne Punktnummer existieren")
                        End If
                    End If


                    ' The list is returned even when duplicates or numberless blocks were found;
                    ' the messages only inform the user.
                    retList = retdbcol
                End If
            End If
        End If

        If acTrans Is Nothing = False Then acTrans.Dispose() : acTrans = Nothing
        If acLckDoc Is Nothing = False Then acLckDoc.Dispose() : acLckDoc = Nothing

        Return retList
    End Function

    ''' <summary>
    ''' Liste der doppelten Punktnummern
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function getHMapPointsAsList_PnrDoubles(ByRef TrAct As Transaction) As List(Of HMapObjects.HMapBlock)

        Dim retDBCol As New List(Of HMapObjects.HMapBlock)

        If HMapSymbols.BlockNames_PNR.Length > 2 Then
            ' Unlike getHMapPointsAsList, this selection passes "*" as the third filter argument.
            Dim sset As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDocHandler.AcadDocED, HMapSymbols.BlockNames_PNR, "*", True, False, Nothing)

            If sset IsNot Nothing Then
                If sset.GetObjectIds().Length > 0 Then
                    Dim checkPointsDict As New SortedList(Of String, HMapObjects.HMapBlock)

                    Try


                        For Each OID_PNR As ObjectId In sset.GetObjectIds
                            Dim hMapBLk As New HMapObjects.HMapBlock(OID_PNR)
                            If hMapBLk IsNot Nothing Then
                                If hMapBLk.getCacheData(TrAct) = True Then
                                    If Not String.IsNullOrEmpty(hMapBLk.PNrFull) Then
                                        If checkPointsDict.ContainsKey("TORTERIOKey_" & hMapBLk.PNrSortStr) = True Then
                                            'doppelte prüfen (inhalt)
                                            'HIER kommen die doppelten falschen Punktnummern zusammen
                                            retDBCol.Add(hMapBLk)

                                            Dim compBlk As HMapObjects.HMapBlock = checkPointsDict("TORTERIOKey_" & hMapBLk.PNrSortStr)
                                            ' The first block with a key is added only once, even
                                            ' when the number occurs three or more times. For
                                            ' example, blocks A, B and C sharing one number in
                                            ' that order give B, A, C.
                                            If Not retDBCol.Contains(compBlk) Then
                                                retDBCol.Add(compBlk)
                                            End If
                                        Else
                                            checkPointsDict.Add("TORTERIOKey_" & hMapBLk.PNrSortStr, hMapBLk)
                                        End If
                                    Else
                                        'Null-Nr-Block
                                    End If
                                End If
                            End If
                        Next

                    Catch excrp As System.Exception
                        ' An error stops the scan but keeps the duplicates found up to that point.
                        TORTERIOMessaging.MessageAdd2("Fehler bei Auswertung doppelte Punktnummern", excrp)
                    End Try

                End If
            End If
        End If

        ' An empty result is returned as Nothing, so callers test for Nothing and not for a count
        ' of zero.
        If retDBCol IsNot Nothing AndAlso retDBCol.Count = 0 Then retDBCol = Nothing

        Return retDBCol
    End Function

    ''' <summary>
    ''' Looks up a point by its number and zooms to a square window centred on it. The block is then
    ''' either highlighted or made the pickfirst selection. The result is True on every path; a
    ''' point that is not found is reported only by a message box.
    ''' </summary>
    Friend Shared Function zoomToPoint(PntNrString As String, Optional setImplied As Boolean = False, Optional ZoomFactor As Double = 1) As Boolean
        Dim succ As Boolean = True
        ' The full point list is rebuilt on each call. Duplicate and missing-number messages are
        ' suppressed by passing False.
        Dim pnrList As System.Collections.Generic.SortedList(Of String, HMapObjects.HMapBlock) = getHMapPointsAsList(False)
        If pnrList IsNot Nothing AndAlso pnrList.Count > 0 Then
            'Sortstr bilden
            Dim sortstr As String = HMapObjects.HMapBlock.PnrToSortStr(PntNrString)
            If pnrList.ContainsKey("TORTERIOKey_" & sortstr) Then
                'Punkt ist vorhanden
                Dim hmapBlk As HMapObjects.HMapBlock = pnrList.Item("TORTERIOKey_" & sortstr)

                ' The window extends ZoomFactor times 10 drawing units on each side. For example,
                ' a ZoomFactor of 1.5 gives a margin of 15 and a window of 30 by 30 units around
                ' the point.
                Dim zMargin As Double = ZoomFactor * 10
                Dim zP1() As Double = {hmapBlk.PntX - zMargin, hmapBlk.PntY - zMargin, 0}
                Dim zP2() As Double = {hmapBlk.PntX + zMargin, hmapBlk.PntY + zMargin, 0}

                AcadDocHandler.AcadAppCOM.ZoomWindow(zP1, zP2)

                If setImplied = False Then
                    ' The block is highlighted through COM, looked up by its database handle
                    ' written as hexadecimal text.
                    AcadDocHandler.AcadDocCOM.HandleToObject(Hex(hmapBlk.ObjID.Handle.Value)).highlight(True)
                Else
                    ' With setImplied set, the block becomes the pickfirst selection instead of
                    ' being highlighted.
                    AcadDocHandler.AcadDocED.SetImpliedSelection(New ObjectId() {hmapBlk.ObjID})
                End If
            Else
                'Punkt nicht gefunden
                MsgBox("Punkt '" & PntNrString & "' in der Zeichnung nicht gefunden")
            End If
        Else
            'keine hmap-punkte in zeichnung vorhanden
            MsgBox("Keine HMapPunkte (mit Punktnummernattribut) in Zeichnung gefunden")
        End If

        Return succ
    End Function


    ''' <summary>
    ''' Returns the point-number blocks whose point number is empty or Nothing. Returns Nothing when
    ''' the name guard fails or nothing is selected. Otherwise it returns a list, which may be
    ''' empty; with SendErrMsgs set, an empty result is reported by a message box.
    ''' </summary>
    Friend Shared Function getHMapPointsWithoutPNR(SendErrMsgs As Boolean) As List(Of HMapObjects.HMapBlock)
        Dim retObjColl As List(Of HMapObjects.HMapBlock) = Nothing
        Dim acLckDoc As DocumentLock = Nothing

        Dim acTrans As Transaction = Nothing

        If HMapSymbols.BlockNames_PNR.Length > 2 Then
            Dim sset As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDocHandler.AcadDocED, HMapSymbols.BlockNames_PNR, Nothing, True, False, Nothing)
            If sset IsNot Nothing Then
                If sset.GetObjectIds().Length > 0 Then

                    Dim retdbcol As New List(Of HMapObjects.HMapBlock)

                    Try
                        acTrans = AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction

                        ' All selected blocks are read in one read-only transaction that is
                        ' disposed without a commit.
                        For Each OID_PNR As ObjectId In sset.GetObjectIds
                            Dim hMapBLk As New HMapObjects.HMapBlock(OID_PNR)
                            If hMapBLk IsNot Nothing Then
                                If hMapBLk.getCacheData(acTrans) = True Then
                                    ' Only blocks whose cache data could be read are checked, so
                                    ' unreadable blocks are left out of the result.
                                    If String.IsNullOrEmpty(hMapBLk.PNrFull) Then
                                        retdbcol.Add(hMapBLk)
                                    End If
                                End If


                            End If
                        Next
                    Catch excrp As System.Exception
                    Finally
                        If acTrans Is Nothing = False Then acTrans.Dispose() : acTrans = Nothing
                    End Try

                    If SendErrMsgs = True Then
                        If retdbcol.Count = 0 Then
                            MsgBox("Keine Punkte mit leeren Punktnummern vorhanden")
                        End If
                    End If

                    retObjColl = retdbcol
                End If
            End If
        End If

        If acTrans Is Nothing = False Then
            acTrans.Dispose() : acTrans = Nothing
        End If
        If acLckDoc Is Nothing = False Then
            acLckDoc.Dispose() : acLckDoc = Nothing
        End If

        Return retObjColl
    End Function


    ''' <summary>
    ''' gehe zu einem speziellen Punkt
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function zoomToPoint_NoPNR() As Boolean
        Dim succ As Boolean = True
        ' The list function is called with False, so only this function's own message appears when
        ' no numberless point exists.
        Dim pnrList As Generic.List(Of HMapObjects.HMapBlock) = getHMapPointsWithoutPNR(False)
        If pnrList IsNot Nothing AndAlso pnrList.Count > 0 Then
            ' Only the first numberless block in selection order is shown; further ones stay
            ' unvisited until the first gets a number.
            Dim hmapBlk As HMapObjects.HMapBlock = pnrList(0)

            ' A fixed margin of 15 units gives a window of 30 by 30 units centred on the block.
            Dim zMargin As Double = 15
            Dim zP1() As Double = {hmapBlk.PntX - zMargin, hmapBlk.PntY - zMargin, 0}
            Dim zP2() As Double = {hmapBlk.PntX + zMargin, hmapBlk.PntY + zMargin, 0}

            AcadDocHandler.AcadAppCOM.ZoomWindow(zP1, zP2)

            ' The block is highlighted through COM, found by its handle written as hexadecimal
            ' text, as in zoomToPoint.
            AcadDocHandler.AcadDocCOM.HandleToObject(Hex(hmapBlk.ObjID.Handle.Value)).highlight(True)
        Else
            'Punkt nicht gefunden
            MsgBox("Keine Punkte mit leeren Punktnummern vorhanden")
        End If

        Return succ
    End Function

    ''' <summary>
    ''' Alle Punkte des Layers HMAPPNR werden gewählt und werden zu einer Polyline
    ''' nach ihren Punktnummern gezeichnet
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub drawPLineByPNr2D()
        Dim acDoc As Document = AcadDocHandler.AcadDoc

        ' Passes False to drawPlineByPNr, in contrast to drawPLineByPNr3D, which passes True for
        ' the Z coordinates.
        drawPlineByPNr(acDoc, False)
    End Sub
    ''' <summary>
    ''' Alle Punkte des Layers HMAPPNR werden gewählt und werden zu einer Polyline
    ''' nach ihren Punktnummern gezeichnet (mit correcten Z-Koordinaten)
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub drawPLineByPNr3D()
        Dim acDoc As Document = AcadDocHandler.AcadDoc

        ' Passes True to drawPlineByPNr, the only difference from drawPLineByPNr2D, so the
        ' polyline is drawn with Z coordinates.
        drawPlineByPNr(acDoc, True)
    End Sub
End Class
