' Draws survey-coded points and lines in the active AutoCAD drawing, and interactively places a
' parcel-division block, as part of the shared AppGlobal class. The two survey-coded functions
' follow one path: they read the code definitions from the file named in the main UI combo box and
' collect the drawing's HMap point blocks. They then lock the active document, open one
' transaction, hand both lists to HMapSurveyCoding, and commit only if every drawing step returns
' True. DrawFunc_TrennstueckBlock works inside a transaction supplied by the caller and does not
' commit it; it leads the user through a fixed chain of selections, a dialog and a point pick,
' then inserts the division block and fills its attributes. Each routine tracks failure in a
' Boolean flag that skips all later steps once it turns False; the third routine also carries the
' next proposed division number between calls in the shared pLastTeilungNr.
Imports System.ComponentModel

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports TORTERIO.TORTERIOTools.TORTERIOStringLib
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.HMapDGM.ogrFeature
Imports TORTERIO.HMapObjects.HMapObjects

Partial Public Class AppGlobal

    ''' <summary>
    ''' Returns True only when the configuration and points load and doLineDraw succeeds; on any
    ''' False after the transaction starts, the transaction is disposed without Commit, so its
    ''' changes are discarded.
    ''' </summary>
    Public Shared Function drawLinesSurveyCoded() As Boolean
        'Konfiguration und Punkte der Zeichnung einlesen,
        'Linien durch die Punkte laut Kodierung darstellen
        Dim ret As Boolean = True
        Dim xCodeDefItemList As SortedList(Of String, HMapSurveyCoding.CodeDefItem) = Nothing
        Dim xHMapPointSortedList As SortedList(Of String, HMapObjects.HMapBlock) = Nothing

        ' ret starts True, so this block always runs; it keeps the stepwise pattern in which each
        ' later block checks the flag before doing anything.
        If ret = True Then
            'Konfiguration für kodierte Aufnahmen einlesen:
            xCodeDefItemList = HMapSurveyCoding.getConfigItems(HMapLoad.HMapMainUI.COMB_SurveyCodingFileName.Text, False, False)
            ' A null result and an empty list are treated alike: there is nothing to draw against,
            ' so the function stops before it touches the document.
            If xCodeDefItemList Is Nothing OrElse xCodeDefItemList.Count = 0 Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Konfiguration für kodierte Aufnahmen konnte nicht eingelesen werden",
                                                 "TORTERIO.HMap.AppGlobal.drawLinesSurveyCoded",
                                                 Nothing)
                ret = False
            End If
        End If

        If ret = True Then
            'Liste mit allen Punkte in Zeichnung laden:
            xHMapPointSortedList = HMap.AppGlobal.getHMapPointsAsList(True)
            ' The points follow the same rule: without at least one point block, no lock is taken
            ' and no transaction is opened.
            If xHMapPointSortedList Is Nothing OrElse xHMapPointSortedList.Count = 0 Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine HMapPunkte (mit Punktnummernattribut) in Zeichnung gefunden",
                                                "TORTERIO.HMap.AppGlobal.drawLinesSurveyCoded",
                                                Nothing)
                ret = False
            End If
        End If

        If ret = True Then
            Dim xAcDoc As Document = Nothing
            Dim xDocLock As DocumentLock = Nothing
            Dim xTrans_act As Transaction = Nothing
            Try
                xAcDoc = AcadDocHandler.AcadDoc
                ' The lock is taken before the transaction starts, which allows writing to the
                ' database even when the call comes from a modeless UI rather than from a command.
                xDocLock = xAcDoc.LockDocument
                xTrans_act = xAcDoc.TransactionManager.StartTransaction()

                ' Commit happens only on a True result; on False the transaction is simply
                ' disposed in Finally, which discards whatever doLineDraw changed in it.
                If HMapSurveyCoding.doLineDraw(xAcDoc.Database, xTrans_act, xCodeDefItemList, xHMapPointSortedList) = True Then
                    xTrans_act.Commit()
                Else
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Darstellung der Linien aufgetreten",
                                                     "TORTERIO.HMap.AppGlobal.drawLinesSurveyCoded",
                                                     Nothing)
                    ret = False
                End If

            Catch ex As System.Exception
                ' Any exception from the lock, the transaction or the drawing lands here; it is
                ' passed to the message list, and the uncommitted work is discarded in the same
                ' way.
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten",
                                                 "TORTERIO.HMap.AppGlobal.drawLinesSurveyCoded",
                                                 ex)
                ret = False
            Finally
                ' Disposal runs in the reverse order of acquisition, so the transaction is closed
                ' while the document is still locked.
                If Not xTrans_act Is Nothing Then xTrans_act.Dispose()
                xTrans_act = Nothing
                If Not xDocLock Is Nothing Then
                    xDocLock.Dispose()
                End If
                xDocLock = Nothing
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Same flow as drawLinesSurveyCoded, but points are drawn before lines in one shared
    ''' transaction, so a line failure also discards the points already drawn.
    ''' </summary>
    Public Shared Function drawPointsAndLinesSurveyCoded() As Boolean
        'Konfiguration und Punkte der Zeichnung einlesen,
        'Punkte und Linien laut Kodierung darstellen
        Dim ret As Boolean = True
        Dim xCodeDefItemList As SortedList(Of String, HMapSurveyCoding.CodeDefItem) = Nothing
        Dim xHMapPointSortedList As SortedList(Of String, HMapObjects.HMapBlock) = Nothing

        If ret = True Then
            'Konfiguration für kodierte Aufnahmen einlesen:
            xCodeDefItemList = HMapSurveyCoding.getConfigItems(HMapLoad.HMapMainUI.COMB_SurveyCodingFileName.Text, False, False)
            ' The checks match drawLinesSurveyCoded; only the source name in the message differs,
            ' so the log shows which entry point failed.
            If xCodeDefItemList Is Nothing OrElse xCodeDefItemList.Count = 0 Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Konfiguration für kodierte Aufnahmen konnte nicht eingelesen werden",
                                                 "TORTERIO.HMap.AppGlobal.drawPointsAndLinesSurveyCoded",
                                                 Nothing)
                ret = False
            End If
        End If

        If ret = True Then
            'Liste mit allen Punkte in Zeichnung laden:
            xHMapPointSortedList = HMap.AppGlobal.getHMapPointsAsList(True)
            If xHMapPointSortedList Is Nothing OrElse xHMapPointSortedList.Count = 0 Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine HMapPunkte (mit Punktnummernattribut) in Zeichnung gefunden",
                                                "TORTERIO.HMap.AppGlobal.drawPointsAndLinesSurveyCoded",
                                                Nothing)
                ret = False
            End If
        End If

        If ret = True Then
            Dim xAcDoc As Document = Nothing
            Dim xDocLock As DocumentLock = Nothing
            Dim xTrans_act As Transaction = Nothing
            Try
                xAcDoc = AcadDocHandler.AcadDoc
                xDocLock = xAcDoc.LockDocument
                xTrans_act = xAcDoc.TransactionManager.StartTransaction()

                ' doLineDraw runs only after doPointDraw succeeds; both use the same transaction
                ' and lists, and Commit requires both to return True.
                If HMapSurveyCoding.doPointDraw(xAcDoc.Database, xTrans_act, xCodeDefItemList, xHMapPointSortedList) = True Then
                    If HMapSurveyCoding.doLineDraw(xAcDoc.Database, xTrans_act, xCodeDefItemList, xHMapPointSortedList) = True Then
                        xTrans_act.Commit()
                    Else
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Darstellung der Linien aufgetreten",
                                                         "TORTERIO.HMap.AppGlobal.drawPointsAndLinesSurveyCoded",
                                                         Nothing)
                        ret = False
                    End If
                Else
                    ' A separate message for the point step tells a point failure apart from a
                    ' line failure.
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Darstellung der Punkte aufgetreten",
                                                     "TORTERIO.HMap.AppGlobal.drawPointsAndLinesSurveyCoded",
                                                     Nothing)
                    ret = False
                End If

            Catch ex As System.Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten",
                                                 "TORTERIO.HMap.AppGlobal.drawPointsAndLinesSurveyCoded",
                                                 ex)
                ret = False
            Finally
                ' As above, the transaction is released before the lock.
                If Not xTrans_act Is Nothing Then xTrans_act.Dispose()
                xTrans_act = Nothing
                If Not xDocLock Is Nothing Then
                    xDocLock.Dispose()
                End If
                xDocLock = Nothing
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Every step below is gated by ret, so the first cancelled selection, invalid block, dialog
    ''' cancel or missing inserted block skips everything after it and the function returns False.
    ''' All changes go into the caller's TrAct, which this function does not commit.
    ''' </summary>
    Public Shared Function DrawFunc_TrennstueckBlock(ByRef UCControlObj As UC_HMapDrawUI,
                                                     ByRef AcadDoc As Document, ByRef TrAct As Transaction,
                                                     ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc) As Boolean

        Dim ret As Boolean = True

        '-------------------------------------------------------------------------------------------Trennstück-Umrandung selektieren
        Dim posPline As Curve = Nothing
        If ret = True Then
            ' The curve is opened ForRead; its Area and Handle are read later for FLAECHE, the
            ' area placeholder and PLINE_HANDLE.
            posPline = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc,
                                                         "Teilgrundstück-Umrandung wählen: ",
                                                         OpenMode.ForRead, True)
            If posPline Is Nothing Then
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Keine (gültige) Teilgrundstücksumgrenzung selektiert", True, False, True)
                ret = False
            End If
        End If

        Dim posGNR_AUS As HMapObjects.HMapBlock = Nothing
        If ret = True Then
            'Block mit Grundstücksnummer_AUS muss ausgewählt werden:
            Dim blkref As BlockReference = TORTERIOAcTools.selectSingle_byBlockNames(TrAct, AcadDoc, HMapSymbols.BlockNames_GNR,
                                                                                        "Block wählen (für Grundstücksnummer-AUS): ",
                                                                                        OpenMode.ForRead)
            ' A picked reference counts only if its cache loads, its cached values are OK and
            ' includes_GNR is True; any failed check leaves posGNR_AUS as Nothing and triggers the
            ' message below.
            If Not blkref Is Nothing Then
                Dim hmbl As New HMapObjects.HMapBlock(blkref.ObjectId)
                If hmbl.getCacheData(TrAct) Then
                    If hmbl.CacheValuesOK Then
                        If hmbl.includes_GNR Then
                            posGNR_AUS = hmbl
                        End If
                    End If
                End If
            End If

            If posGNR_AUS Is Nothing Then
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein (gültiger) Block für Grundstücksnummer selektiert", True, False, True)
                ret = False
            End If
        End If

        Dim posNUTZ_AUS As HMapObjects.HMapBlock = Nothing
        If ret = True Then
            'Block mit Nutzung (Benützung)_AUS muss ausgewählt werden:
            Dim blkref As BlockReference = TORTERIOAcTools.selectSingle_byBlockNames(TrAct, AcadDoc, HMapSymbols.BlockNames_ALL,
                                                                                        "Nutzungssymbol wählen (für Nutzungsbereich-AUS): ",
                                                                                        OpenMode.ForRead)
            ' Any HMap block name may be picked here, so the test that matters is isDkmNutzung on
            ' the cached data.
            If Not blkref Is Nothing Then
                Dim hmbl As New HMapObjects.HMapBlock(blkref.ObjectId)
                If hmbl.getCacheData(TrAct) Then
                    If hmbl.CacheValuesOK Then
                        If hmbl.isDkmNutzung Then
                            posNUTZ_AUS = hmbl
                        End If
                    End If
                End If
            End If

            If posNUTZ_AUS Is Nothing Then
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein (gültiger) Block für Nutzungssymbol selektiert", True, False, True)
                ret = False
            End If
        End If

        Dim posGNR_ZU As HMapObjects.HMapBlock = Nothing
        If ret = True Then
            'Block mit Grundstücksnummer_ZU muss ausgewählt werden:
            Dim blkref As BlockReference = TORTERIOAcTools.selectSingle_byBlockNames(TrAct, AcadDoc, HMapSymbols.BlockNames_GNR,
                                                                                        "Block wählen (für Grundstücksnummer-ZU): ",
                                                                                        OpenMode.ForRead)
            ' This uses the same three-stage validation as the AUS number block; both cases share
            ' one message text, so the prompt shown to the user is what tells them which pick
            ' failed.
            If Not blkref Is Nothing Then
                Dim hmbl As New HMapObjects.HMapBlock(blkref.ObjectId)
                If hmbl.getCacheData(TrAct) Then
                    If hmbl.CacheValuesOK Then
                        If hmbl.includes_GNR Then
                            posGNR_ZU = hmbl
                        End If
                    End If
                End If
            End If

            If posGNR_ZU Is Nothing Then
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein (gültiger) Block für Grundstücksnummer selektiert", True, False, True)
                ret = False
            End If
        End If

        Dim posNUTZ_ZU As HMapObjects.HMapBlock = Nothing
        If ret = True Then
            'Block mit Nutzung (Benützung)_ZU muss ausgewählt werden:
            Dim blkref As BlockReference = TORTERIOAcTools.selectSingle_byBlockNames(TrAct, AcadDoc, HMapSymbols.BlockNames_ALL,
                                                                                        "Nutzungssymbol wählen (für Nutzungsbereich-ZU): ",
                                                                                        OpenMode.ForRead)
            ' The same validation as for the AUS use symbol, now for the ZU side.
            If Not blkref Is Nothing Then
                Dim hmbl As New HMapObjects.HMapBlock(blkref.ObjectId)
                If hmbl.getCacheData(TrAct) Then
                    If hmbl.CacheValuesOK Then
                        If hmbl.isDkmNutzung Then
                            posNUTZ_ZU = hmbl
                        End If
                    End If
                End If
            End If

            If posNUTZ_ZU Is Nothing Then
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein (gültiger) Block für Nutzungssymbol selektiert", True, False, True)
                ret = False
            End If
        End If

        Dim NutzBenennung_AUS As String = Nothing
        Dim NutzBenennung_ZU As String = Nothing
        If ret = True Then
            ' The block names of the two use symbols become the dialog's initial values; after OK
            ' they are replaced by the dialog's GDB codes, so the attributes receive the dialog's
            ' values, not the block names.
            NutzBenennung_AUS = posNUTZ_AUS.BlockName
            NutzBenennung_ZU = posNUTZ_ZU.BlockName
        End If

        '-------------------------------------------------------------------------------------------Attributwerte eingeben und Punkt in zerlegter Fläche zeigen
        Dim TeilungNr As Integer
        If ret = True Then
            ' The dialog is prefilled with pLastTeilungNr, the number proposed by the previous
            ' successful run.
            Dim TeilungDialog As New F_BenuetzungsArten
            TeilungDialog.setLocation(Core.Application.MainWindow)
            TeilungDialog.DKMSymbAUS = NutzBenennung_AUS
            TeilungDialog.DKMSymbZU = NutzBenennung_ZU
            TeilungDialog.TeilungNr = pLastTeilungNr.ToString

            Dim DiaRes As System.Windows.Forms.DialogResult
            DiaRes = TeilungDialog.ShowDialog()

            If DiaRes = System.Windows.Forms.DialogResult.OK Then
                NutzBenennung_AUS = TeilungDialog.GDBCodeAUS
                NutzBenennung_ZU = TeilungDialog.GDBCodeZU
                ' Val reads the leading number of the text, so "12a" gives 12 and an empty or
                ' non-numeric entry gives 0; CInt then rounds, turning "7.6" into 8.
                TeilungNr = CInt(Val(TeilungDialog.TeilungNr))

            Else
                ' Any result other than OK ends the procedure before the point pick.
                ret = False
            End If
            ' The form is closed and disposed whatever the result, because the entered values have
            ' already been copied out.
            If TeilungDialog.Visible = True Then TeilungDialog.Close()
            If TeilungDialog.Disposing = False Then TeilungDialog.Dispose()
            TeilungDialog = Nothing
        End If

        Dim Kreuzpos As New Point3d
        If ret = True Then
            ' Kreuzpos receives the picked point; it later serves as the start of the leader line
            ' and as the point for the distance test.
            TORTERIOAcTools.getPoint(AcadDoc.Editor, "Punkt in Fläche (für Beschriftungsblock) zeigen: ", Kreuzpos, ret, 0, False)
            If ret = False Then
            End If
        End If

        'einfügen Block für Grundstücksteilungen:
        Dim xTeilBlock As HMapObjects.HMapBlock = Nothing
        Dim insRefTeilBlock As BlockReference = Nothing
        If ret = True Then
            ' Block infos are keyed by the prefix TORTERIOKey_ plus the upper-cased block name of
            ' the last dropped draw function; without a matching entry nothing is inserted and the
            ' error message below is sent.
            Dim xTeilBlockBlockName As String = "TORTERIOKey_" & UC_HMapDrawUI.pLastDroppedDrawFunc.BlockName.ToUpper
            If HMapSymbols.HMapBlockInfos.Contains(xTeilBlockBlockName) Then
                Dim xT2 As Type2Block = CType(HMapSymbols.HMapBlockInfos.Item(xTeilBlockBlockName), Type2Block)
                AcadInsertSimulate(xT2.BlockFullName, True, New Point3d, False, "")
                Dim ssRes2 As PromptSelectionResult = AcadDoc.Editor.SelectLast
                ' After the insert, SelectLast must return exactly one object, and that object is
                ' taken as the new reference.
                If ssRes2 IsNot Nothing AndAlso ssRes2.Status = PromptStatus.OK AndAlso ssRes2.Value.GetObjectIds.Length = 1 Then
                    Dim mObj As DBObject
                    mObj = TORTERIOAcTools.getObjectByObjectID(TrAct, ssRes2.Value.GetObjectIds(0), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)

                    ' GetType.Equals demands exactly BlockReference, so an object of any derived
                    ' type fails this test.
                    If mObj.GetType.Equals(GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference)) Then
                        Dim BlRef As BlockReference = mObj
                        Dim hmbl As New HMapObjects.HMapBlock(mObj.ObjectId)
                        If Not hmbl Is Nothing AndAlso hmbl.getCacheData(TrAct) = True Then
                            ' Comparing the name case-insensitively with the dropped draw
                            ' function's block confirms that SelectLast returned the block just
                            ' inserted and not some other entity.
                            If hmbl.BlockName.ToUpper = UC_HMapDrawUI.pLastDroppedDrawFunc.BlockName.ToUpper Then
                                xTeilBlock = hmbl
                                insRefTeilBlock = BlRef
                            End If
                        End If
                    End If
                End If
            End If
            If xTeilBlock Is Nothing OrElse insRefTeilBlock Is Nothing Then
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Fehler beim Positionieren des Grundstück-Teilungsblocks", True, False, True)
                ret = False
            End If
        End If

        If ret = True Then
            ' Values are read through the HMapBlock indexer; KGNR is taken from the AUS number
            ' block only.
            TORTERIOAcTools.BlockRefSetAttValue(TrAct, insRefTeilBlock.AttributeCollection, "KGNR", posGNR_AUS("KGNR").ToString(), False, False)

            Dim GNRvonVerbleibend As String = posGNR_ZU("GNR").ToString()
            ' If GNRUNR cannot be read, the Catch writes the plain GNR, as the code also does for
            ' a blank value; for GNR "123" and GNRUNR " 4 " the result is "123/4".
            Try
                'GNR und UNdeT nur setzen, falls die Attribute vorhanden sind!:
                Dim GNRUNr As String = posGNR_ZU("GNRUNR").ToString()
                If GNRUNr.Trim.Length > 0 Then
                    TORTERIOAcTools.BlockRefSetAttValue(TrAct, insRefTeilBlock.AttributeCollection, "GNR_ZU", GNRvonVerbleibend & "/" & GNRUNr.Trim, False, False)
                Else
                    TORTERIOAcTools.BlockRefSetAttValue(TrAct, insRefTeilBlock.AttributeCollection, "GNR_ZU", GNRvonVerbleibend, False, False)
                End If
            Catch ex As System.Exception
                TORTERIOAcTools.BlockRefSetAttValue(TrAct, insRefTeilBlock.AttributeCollection, "GNR_ZU", GNRvonVerbleibend, False, False)
            End Try

            Dim GNRvonAbgeteilt As String = posGNR_AUS("GNR").ToString()
            ' The AUS side is composed the same way and written to GNR_AUS.
            Try
                'GNR und UNdeT nur setzen, falls die Attribute vorhanden sind!:
                Dim GNRUNr As String = posGNR_AUS("GNRUNR").ToString()
                If GNRUNr.Trim.Length > 0 Then
                    TORTERIOAcTools.BlockRefSetAttValue(TrAct, insRefTeilBlock.AttributeCollection, "GNR_AUS", GNRvonAbgeteilt & "/" & GNRUNr.Trim, False, False)
                Else
                    TORTERIOAcTools.BlockRefSetAttValue(TrAct, insRefTeilBlock.AttributeCollection, "GNR_AUS", GNRvonAbgeteilt, False, False)
                End If
            Catch ex As System.Exception
                TORTERIOAcTools.BlockRefSetAttValue(TrAct, insRefTeilBlock.AttributeCollection, "GNR_AUS", GNRvonAbgeteilt, False, False)
            End Try

            TORTERIOAcTools.BlockRefSetAttValue(TrAct, insRefTeilBlock.AttributeCollection, "NUTZ_ZU", NutzBenennung_ZU, False, False)
            TORTERIOAcTools.BlockRefSetAttValue(TrAct, insRefTeilBlock.AttributeCollection, "NUTZ_AUS", NutzBenennung_AUS, False, False)
            ' FLAECHE receives the raw Area through ToString, and PLINE_HANDLE stores the curve
            ' handle as hexadecimal, the same form handent uses below.
            TORTERIOAcTools.BlockRefSetAttValue(TrAct, insRefTeilBlock.AttributeCollection, "FLAECHE", posPline.Area.ToString(), False, False)
            TORTERIOAcTools.BlockRefSetAttValue(TrAct, insRefTeilBlock.AttributeCollection, "PLINE_HANDLE", Hex(posPline.Handle.Value()), False, False)
            TORTERIOAcTools.BlockRefSetAttValue(TrAct, insRefTeilBlock.AttributeCollection, "NR", TeilungNr.ToString(), False, False)
            ' The next dialog proposes one more than the number just used, so entering 5 now gives
            ' 6 next time; the number advances only when the block has been filled.
            pLastTeilungNr = TeilungNr + 1

            'Flächengröße einsetzen:
            For Each objId As ObjectId In insRefTeilBlock.AttributeCollection
                ' Invalid or erased attribute ids are skipped before opening.
                If objId.IsValid AndAlso Not objId.IsErased Then
                    Dim attRef As AttributeReference
                    attRef = TORTERIOAcTools.getObjectByObjectID(TrAct, objId, OpenMode.ForRead)
                    ' The quick check for both markers comes before the search for the specific
                    ' area placeholder.
                    If attRef.TextString.Contains("<<") AndAlso attRef.TextString.Contains(">>") Then
                        If attRef.TextString.Contains("<<FLAECHE;") Then 'Platzhalter für Fläche ist vorhanden
                            Dim mFldName As String = "<<FLAECHE;"
                            Try
                                Dim i1 As Integer
                                i1 = attRef.TextString.IndexOf(mFldName)
                                Dim i2 As Integer
                                i2 = attRef.TextString.IndexOf(">>", i1)
                                Dim FormatStr As String
                                ' Mid is one-based, hence the +1. For "Fl: <<FLAECHE;0.00>> m²",
                                ' i1 is 4, i2 is 18, the start is 15 and the length is 18-4-10 =
                                ' 4, which yields "0.00".
                                FormatStr = Mid(attRef.TextString, i1 + mFldName.Length + 1, i2 - i1 - mFldName.Length)
                                Dim FldAreaStr As String
                                ' Commas in the pattern become periods before Format, so "0,00" is
                                ' treated as "0.00".
                                FldAreaStr = Format(posPline.Area, FormatStr.Replace(",", "."))
                                ' The attribute is reopened ForWrite only when a placeholder is
                                ' found, so other attributes stay read-only.
                                attRef = TORTERIOAcTools.getObjectByObjectID(TrAct, objId, OpenMode.ForWrite)
                                ' Replace swaps every identical occurrence of the full placeholder
                                ' for the formatted area.
                                attRef.TextString = attRef.TextString.Replace(mFldName & FormatStr & ">>", FldAreaStr)
                            Catch ex As System.Exception
                                ' A placeholder with no closing >> gives i2 = -1 and a negative
                                ' length, so Mid throws; the error is logged with the attribute
                                ' text and the loop moves on to the next attribute.
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei der Flächenauswertung aus der Formel '" & attRef.TextString & "'", "TORTERIO.HMap.AppGlobal.DrawFunc_TrennstueckBlock", ex)
                            End Try
                        End If
                    End If
                End If
            Next objId

            'Linie zeichnen:
            If Kreuzpos.DistanceTo(insRefTeilBlock.Position) > 2.4 * insRefTeilBlock.ScaleFactors.X Then
                ' The leader is added only when the picked point lies farther than 2.4 times the
                ' block's X scale from its insertion point; at scale 1, a pick 3 units away draws
                ' it and a pick 2 units away does not. It runs from the pick to PntX/PntY of the
                ' block at Z 0.
                Dim zLinie As New Line(Kreuzpos, New Point3d(xTeilBlock.PntX, xTeilBlock.PntY, 0))
                'Line an den Model Space hinzufügen:
                Dim curSpace As BlockTableRecord
                ' Model space is opened ForWrite; the new Line must be appended and then
                ' registered with the transaction, so that it is kept or discarded along with the
                ' rest of the transaction.
                curSpace = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                curSpace.AppendEntity(zLinie)
                TrAct.AddNewlyCreatedDBObject(zLinie, True)
            End If

            'Block in Pickset aufnehmen um anschl. Strukturdarstellung zu ermöglichen:
            Dim xAcadDoc As Autodesk.AutoCAD.Interop.IAcadDocument = TORTERIOAcadConn.AcadVersionSpecific.getAcadDocCOM(AcadDoc, False)
            ' For the version value 20.1 the two LISP expressions are queued with PostCommand;
            ' otherwise they go through SendCommand. Both build a selection set from the block's
            ' hex handle and then make it the pickfirst selection, in that order, because
            ' sssetfirst needs pickset to exist.
            If TORTERIOAcConn.AcadApp_VersionDouble = 20.1 Then
                xAcadDoc.PostCommand("(setq pickset (ssadd (handent """ & Hex(insRefTeilBlock.Handle.Value()) & """)))" & vbCr)
                xAcadDoc.PostCommand("(sssetfirst pickset pickset)" & vbCr)
            Else
                xAcadDoc.SendCommand("(setq pickset (ssadd (handent """ & Hex(insRefTeilBlock.Handle.Value()) & """)))" & vbCr)
                xAcadDoc.SendCommand("(sssetfirst pickset pickset)" & vbCr)
            End If
        End If

        ' The result is True only when every step, including insertion and attribute filling, has
        ' gone through.
        Return ret

    End Function

End Class
