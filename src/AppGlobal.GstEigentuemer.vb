' Labels parcels with their owners. The F_Eigentuemer dialog confirms the source files, layer,
' block and offset. For each chosen parcel, an owner block is then inserted next to its existing
' parcel-number block in model space, and its attribute placeholders are filled from the matching
' EZ records. HMap_GstEigentuemer does all database work inside one document lock and transaction,
' using getGnrBlockRefs to index the parcel-number blocks by a "number@KG" key. After committing,
' it lets the user move selected new blocks by hand through command-line ZOOM and MOVE, and
' finally runs ATTSYNC. Document events stay switched off for the run and are restored at the end.
Imports Autodesk.AutoCAD.EditorInput
Imports TORTERIOTools
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Partial Public Class AppGlobal


    ''' <summary>
    ''' Runs the owner-labelling command end to end. Nothing is written unless the dialog returns OK
    ''' and both isOK and closedWithOK are true. Each problem that stops one parcel (no owners, no
    ''' parcel-number block) only adds a warning and the loop goes on. Errors anywhere else are
    ''' caught by the outer handler and reported as messages.
    ''' </summary>
    Public Shared Sub HMap_GstEigentuemer()
        Dim AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
        Dim DocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing
        Dim BoundsCheck As F_Eigentuemer = Nothing
        ' Taken from the dialog. When True, every inserted block is queued for manual moving, not
        ' only those of non-unique parcels.
        Dim BlockPosAssign As Boolean = False 'Zuweisung der neuen BlockposRelative; Y/N
        ' Offset from the parcel-number block's insertion point. Index 0 is X and index 1 is Y; Z
        ' is not offset.
        Dim BlockPosRelative() As Double = {} 'Distanz X,Y
        ' "\P" is the MText paragraph break code. It is used to split attribute text into
        ' paragraphs and to join the BANU mixed codes.
        Dim sSplitSep_GNR As String = "\P" 'Definiert den Char/Separator/Trenner zum Auftrennen der GNRs in attributeinhalten
        ' The current flag is saved so it can be restored after the Finally block. Events stay off
        ' while blocks are inserted and attributes are rewritten.
        Dim EnableEvents_Prev As Boolean = AcadDocHandler.EnableEvents
        AcadDocHandler.EnableEvents = False
        Try
            AcadDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            If AcadDoc IsNot Nothing Then
                Dim bCont As Boolean = False
                Try
                    BoundsCheck = New F_Eigentuemer
                    BoundsCheck.FileName_EzToEigentuemer = My.Settings.HMap_GstBeschriftung_FileName_EzToEigentuemer
                    BoundsCheck.FileName_GstToEZ = My.Settings.HMap_GstBeschriftung_FileName_GstToEz
                    ' The dialog is seeded with the last used file names. The result is only
                    ' accepted when three checks all pass: DialogResult.OK, isOK and closedWithOK.
                    If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(BoundsCheck) = DialogResult.OK Then
                        If BoundsCheck.isOK Then
                            If BoundsCheck.closedWithOK Then
                                'Die Werte der gültigen Daten sichern
                                My.Settings.HMap_GstBeschriftung_FileName_EzToEigentuemer = BoundsCheck.FileName_EzToEigentuemer
                                My.Settings.HMap_GstBeschriftung_FileName_GstToEz = BoundsCheck.FileName_GstToEZ
                                My.Settings.HMap_GstBeschriftung_LayerName = BoundsCheck.LayerName
                                My.Settings.HMap_GstBeschriftung_BlockName = BoundsCheck.BlockName
                                My.Settings.HMap_GstBeschriftung_BlockPosReassign = BoundsCheck.BlockPosReassign
                                My.Settings.HMap_GstBeschriftung_BlockPosRelative = BoundsCheck.BlockPosRelativeStr
                                ' Settings are saved as soon as the dialog is accepted, before any
                                ' drawing change. The choices therefore persist even if labelling
                                ' later fails.
                                My.Settings.Save()

                                BlockPosAssign = BoundsCheck.BlockPosReassign
                                BlockPosRelative = BoundsCheck.BlockPosRelative

                                bCont = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Datenfestlegung für Grundstücksbeschriftung/Eigentümer.", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer")
                End Try

                ' bCont stays False after a cancelled dialog or a settings exception, so the
                ' command then ends without touching the drawing.
                If bCont Then
                    'liste aller vorhandenen/beschrifteten blockrefids
                    Dim IDCol_BlockRef As New ObjectIdCollection


                    ' The lock and transaction are only opened when the dialog actually yields
                    ' parcels to label.
                    Dim lstGSTItemsToLabel As List(Of F_Eigentuemer.GSTitem) = BoundsCheck.getItemsToLabel
                    If lstGSTItemsToLabel IsNot Nothing AndAlso lstGSTItemsToLabel.Count > 0 Then

                        DocLock = AcadDoc.LockDocument
                        TrAct = AcadDoc.TransactionManager.StartTransaction

                        ' The block name is resolved against two symbol directories, passed with
                        ' the preferred one first. In each, the <TORTERIOAcadAppsPath> token is
                        ' replaced by the configured path. The preferred path and token are
                        ' uppercased so the token matches whatever its case in the setting.
                        Dim FullBlockName As String = TORTERIOAcadConn.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, BoundsCheck.BlockName, {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)})
                        If FullBlockName IsNot Nothing AndAlso FullBlockName.Trim.Length > 0 Then
                            Dim BlockRefName As String = ""
                            ' bAttSync and BlockRefName end up describing the last inserted block
                            ' that had attributes. They drive the single ATTSYNC call after the
                            ' transaction.
                            Dim bAttSync As Boolean = False
                            ' Returns Nothing, not an empty list, when no parcel-number blocks are
                            ' found. That is why the next line tests for both.
                            Dim GNR_BlockInfo As SortedList(Of String, HMapObjects.HMapBlock) = getGnrBlockRefs(AcadDoc, TrAct)
                            If GNR_BlockInfo IsNot Nothing AndAlso GNR_BlockInfo.Count > 0 Then
                                'für attributzeichnung define der LayerID
                                Dim LyID_GNR As ObjectId
                                Dim BtrMs_GNR As BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                                LyID_GNR = ObjectId.Null

                                For Each currGSTItem As F_Eigentuemer.GSTitem In lstGSTItemsToLabel
                                    'liste aller EZ am GST mit GST und EZ als key sortiert
                                    Dim SortedEZitems As New System.Collections.Generic.SortedList(Of String, F_Eigentuemer.EZitem)
                                    ' Gathers the owners of this parcel: EZ items whose KG and
                                    ' LINZ parcel number both match. They are keyed and sorted by
                                    ' NodeStr, so a duplicate NodeStr is kept only once, and owner
                                    ' numbering below follows NodeStr order.
                                    For Each currEzItem As F_Eigentuemer.EZitem In BoundsCheck.EZitems
                                        If currGSTItem.EZKGFULL = currEzItem.EZKGFULL Then
                                            If currEzItem.GstNrFull_LINZ = currGSTItem.GstNrFull_LINZ Then
                                                If Not SortedEZitems.ContainsKey(currEzItem.NodeStr) Then SortedEZitems.Add(currEzItem.NodeStr, currEzItem)
                                            End If
                                        End If
                                    Next
                                    If SortedEZitems.Count > 0 Then
                                        'Grundstücksnummernblock Eigentümer suchen
                                        If GNR_BlockInfo.ContainsKey(currGSTItem.FullIDStr) Then

                                            Dim currGNRBlk As HMapObjects.HMapBlock = GNR_BlockInfo.Item(currGSTItem.FullIDStr)

                                            'Relativ-Postion ab GNR-Position
                                            Dim GNR_BlockRefPos As New Autodesk.AutoCAD.Geometry.Point3d(currGNRBlk.PntX + BlockPosRelative(0), currGNRBlk.PntY + BlockPosRelative(1), currGNRBlk.PntZ)

                                            'define the layer for the blockref
                                            If Not LyID_GNR.IsValid Then LyID_GNR = TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, BoundsCheck.LayerName, 7, -1, 0, "")

                                            'Blockref erstellen
                                            Dim GNR_scale As New Autodesk.AutoCAD.Geometry.Scale3d(getDwgScale() / 1000)
                                            Dim GNR_Rot As Double = 0
                                            Dim bsrefIDnew As ObjectId = TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, BtrMs_GNR, FullBlockName, GNR_BlockRefPos, LyID_GNR, GNR_scale, GNR_Rot, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.PrtError)
                                            'attribute ändern
                                            Dim BlkRef As BlockReference = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, bsrefIDnew, OpenMode.ForRead)
                                            ' Only blocks with attributes are filled. A block
                                            ' without attributes is still inserted and may still
                                            ' be queued for moving.
                                            If BlkRef.AttributeCollection IsNot Nothing AndAlso BlkRef.AttributeCollection.Count > 0 Then
                                                bAttSync = True
                                                BlockRefName = BlkRef.Name

                                                Dim i As Integer = 0
                                                ' i is the 1-based owner number in NodeStr order.
                                                ' Placeholders carrying ";i" are filled from owner i
                                                ' only, so a block with <<FAMNAME;1>> and
                                                ' <<FAMNAME;2>> shows the first two owners, and
                                                ' further owners have no slot.
                                                For Each currEzItem As F_Eigentuemer.EZitem In SortedEZitems.Values
                                                    i += 1
                                                    'für jedes attribut ersetzen
                                                    For Each attrId As ObjectId In BlkRef.AttributeCollection
                                                        ' Each pass re-reads the attribute within the same
                                                        ' transaction, so it sees the text written by
                                                        ' earlier owner passes and only the placeholders
                                                        ' still left are replaced.
                                                        Dim attRef As AttributeReference = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, attrId, OpenMode.ForRead)
                                                        Dim sVal As String = attRef.TextString
                                                        If attRef.IsMTextAttribute Then sVal = attRef.MTextAttribute.Contents

                                                        If sVal.Contains("<<FAMNAME;" & i.ToString & ">>") Then sVal = sVal.Replace("<<FAMNAME;" & i.ToString & ">>", currEzItem.ET_FamName)
                                                        If sVal.Contains("<<VORNAME;" & i.ToString & ">>") Then sVal = sVal.Replace("<<VORNAME;" & i.ToString & ">>", currEzItem.ET_VorName)
                                                        If sVal.Contains("<<TITELVOR;" & i.ToString & ">>") Then sVal = sVal.Replace("<<TITELVOR;" & i.ToString & ">>", currEzItem.ET_TitelVor)
                                                        If sVal.Contains("<<TITELNACH;" & i.ToString & ">>") Then sVal = sVal.Replace("<<TITELNACH;" & i.ToString & ">>", currEzItem.ET_TitelNach)
                                                        If sVal.Contains("<<GEBDATUM;" & i.ToString & ">>") Then sVal = sVal.Replace("<<GEBDATUM;" & i.ToString & ">>", currEzItem.ET_GebDatum)
                                                        If sVal.Contains("<<PLZ;" & i.ToString & ">>") Then sVal = sVal.Replace("<<PLZ;" & i.ToString & ">>", currEzItem.ET_Plz)
                                                        If sVal.Contains("<<STRASSE;" & i.ToString & ">>") Then sVal = sVal.Replace("<<STRASSE;" & i.ToString & ">>", currEzItem.ET_Strasse)
                                                        ' Placeholders without an owner number are consumed
                                                        ' by the first owner pass that meets them.
                                                        ' Owner-level values such as <<EZ>> and <<KGNREZ>>
                                                        ' therefore come from the first owner in NodeStr
                                                        ' order.
                                                        If sVal.Contains("<<EZ>>") Then sVal = sVal.Replace("<<EZ>>", currEzItem.EZ)
                                                        If sVal.Contains("<<GNRFULL>>") Then sVal = sVal.Replace("<<GNRFULL>>", currGSTItem.GstNrFull)
                                                        If sVal.Contains("<<KGNR>>") Then sVal = sVal.Replace("<<KGNR>>", currGSTItem.KGNR)
                                                        If sVal.Contains("<<KGNREZ>>") Then sVal = sVal.Replace("<<KGNREZ>>", currEzItem.ET_KG2)
                                                        ' getBaNuCode returns an array read by index: 0
                                                        ' codes, 1 text, 2 NU codes, 3 NU text, all for the
                                                        ' configured BANU version.
                                                        If sVal.Contains("<<BACODES>>") Then sVal = sVal.Replace("<<BACODES>>", currGSTItem.getBaNuCode(My.Settings.HMap_BANUversion)(0))
                                                        If sVal.Contains("<<BATEXT>>") Then sVal = sVal.Replace("<<BATEXT>>", currGSTItem.getBaNuCode(My.Settings.HMap_BANUversion)(1))
                                                        If sVal.Contains("<<NUCODES>>") Then sVal = sVal.Replace("<<NUCODES>>", currGSTItem.getBaNuCode(My.Settings.HMap_BANUversion)(2))
                                                        If sVal.Contains("<<NUTEXT>>") Then sVal = sVal.Replace("<<NUTEXT>>", currGSTItem.getBaNuCode(My.Settings.HMap_BANUversion)(3))
                                                        ' Mixed BANU values are joined with "/" and split
                                                        ' into paragraphs with "\P"; index 0 holds codes and
                                                        ' index 1 holds text.
                                                        If sVal.Contains("<<BANU_MIXEDCODES>>") Then sVal = sVal.Replace("<<BANU_MIXEDCODES>>", currGSTItem.getBaNuMixedCodes(My.Settings.HMap_BANUversion, "/", sSplitSep_GNR)(0))
                                                        If sVal.Contains("<<BANU_MIXEDTEXT>>") Then sVal = sVal.Replace("<<BANU_MIXEDTEXT>>", currGSTItem.getBaNuMixedCodes(My.Settings.HMap_BANUversion, "/", sSplitSep_GNR)(1))

                                                        ' The attribute is rewritten only when a placeholder
                                                        ' was actually replaced. Unchanged attributes keep
                                                        ' their original text, including any stray commas.
                                                        If (Not attRef.IsMTextAttribute AndAlso sVal <> attRef.TextString) OrElse (attRef.IsMTextAttribute AndAlso sVal <> attRef.MTextAttribute.Contents) Then
                                                            ' Removes the dangling separators left by empty
                                                            ' owner fields. Example: "Huber , , Max ," becomes
                                                            ' "Huber,, Max," and then, after the trailing comma
                                                            ' is stripped, "Huber,, Max". Only commas at either
                                                            ' end are removed.
                                                            Do Until Not sVal.Contains(" ,")
                                                                sVal = sVal.Replace(" ,", ",")
                                                            Loop
                                                            sVal = sVal.Trim
                                                            Do Until Not sVal.EndsWith(",")
                                                                sVal = Left(sVal, sVal.Length - 1)
                                                            Loop
                                                            sVal = sVal.Trim
                                                            Do Until Not sVal.StartsWith(",")
                                                                sVal = Mid(sVal, 2)
                                                            Loop
                                                            sVal = sVal.Trim

                                                            If attRef.IsMTextAttribute Then
                                                                'Text setzen
                                                                If Not attRef.IsWriteEnabled Then attRef.UpgradeOpen()
                                                                ' An MText attribute gets the plain value through
                                                                ' TextString, and UpdateMTextAttribute then rebuilds
                                                                ' its MText from it.
                                                                attRef.TextString = sVal.Trim
                                                                attRef.UpdateMTextAttribute()
                                                            Else
                                                                If Not attRef.IsWriteEnabled Then attRef.UpgradeOpen()

                                                                attRef.TextString = sVal.Trim
                                                            End If
                                                        End If
                                                    Next
                                                Next

#Region "überschüssige Texthöhen bereinigen und Absätze auf ,/; reduzieren - in GNR-Attribut"
                                                ' Second pass over all attributes after every owner
                                                ' has been applied. It removes placeholders with no
                                                ' matching owner, such as <<FAMNAME;3>> when only
                                                ' two owners exist, along with paragraphs left
                                                ' empty.
                                                For Each attrId As ObjectId In BlkRef.AttributeCollection
                                                    Dim attRef As AttributeReference = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, attrId, OpenMode.ForRead)
                                                    Dim sBefore As String = attRef.TextString
                                                    If attRef.IsMTextAttribute Then sBefore = attRef.MTextAttribute.Contents

                                                    Dim sVal As String = ""
                                                    If sBefore.Contains("<<") AndAlso sBefore.Contains(">>") Then
                                                        ' Splitting on "<<" and keeping only the text after
                                                        ' each ">>" drops every placeholder. Mid is 1-based
                                                        ' while IndexOf is 0-based, hence +3. Example:
                                                        ' "A<<VORNAME;2>>B" splits into "A" and
                                                        ' "VORNAME;2>>B", which gives "AB".
                                                        Dim sSplitted As String() = Split(sBefore, "<<")
                                                        For Each s As String In sSplitted
                                                            If s.Contains(">>") Then
                                                                sVal &= Mid(s, s.IndexOf(">>") + 3)
                                                            Else
                                                                sVal &= s
                                                            End If
                                                        Next
                                                    Else
                                                        sVal = sBefore
                                                    End If

                                                    Dim sVals() As String = Split(sVal, sSplitSep_GNR)
                                                    sVal = ""
                                                    For Each s As String In sVals
                                                        ' A paragraph made only of commas, semicolons,
                                                        ' dashes and spaces counts as empty and is dropped.
                                                        ' The kept paragraphs are rejoined, each followed by
                                                        ' "\P".
                                                        If s.Replace(",", "").Replace(";", "").Replace("-", "").Trim.Length = 0 Then s = ""
                                                        If s.Length > 0 Then sVal &= s & sSplitSep_GNR
                                                    Next

                                                    ' Collapses repeated paragraph breaks and then
                                                    ' strips the trailing one added by the join. For
                                                    ' example, "X\P" ends up as "X".
                                                    Do Until Not sVal.Contains(sSplitSep_GNR & sSplitSep_GNR)
                                                        sVal = sVal.Replace(sSplitSep_GNR & sSplitSep_GNR, sSplitSep_GNR)
                                                    Loop

                                                    Do Until Not sVal.EndsWith(sSplitSep_GNR)
                                                        sVal = Left(sVal, Len(sVal) - Len(sSplitSep_GNR))
                                                    Loop
                                                    ' Writes only when the text changed. An attribute
                                                    ' that is nothing but punctuation and breaks becomes
                                                    ' an empty string.
                                                    If sVal <> sBefore Then
                                                        sVal = sVal.Trim
                                                        If sVal.Replace(",", "").Replace(";", "").Replace("-", "").Replace(sSplitSep_GNR, "").Trim.Length = 0 Then
                                                            sVal = ""
                                                        End If

                                                        If Not attRef.IsWriteEnabled Then attRef.UpgradeOpen()
                                                        If attRef.IsMTextAttribute Then
                                                            attRef.TextString = sVal.Trim
                                                            attRef.UpdateMTextAttribute()
                                                        Else
                                                            attRef.TextString = sVal.Trim
                                                        End If
                                                    End If
                                                Next
#End Region

                                            End If

                                            ' Blocks of parcels that are not unique, or all blocks
                                            ' when reassigning was chosen, are queued for
                                            ' placement by hand.
                                            If Not currGSTItem.isUnique OrElse BlockPosAssign Then
                                                IDCol_BlockRef.Add(bsrefIDnew)
                                            End If
                                        Else
                                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Keinen Grundstücksnummernblock für GST: " & currGSTItem.GstNrFull & " in Zeichnung gefunden.", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer", , TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning)
                                        End If
                                    Else
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Eigentümer für GST: " & currGSTItem.GstNrFull & " gefunden.", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer", , TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning)
                                    End If
                                Next
                            Else
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Grundstücksnummernblöcke in der aktuellen Zeichnung gefunden.", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer", , TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning)
                            End If
                            ' Commit and unlock come before any command is sent to the command
                            ' line, so ZOOM, MOVE and ATTSYNC act on blocks already stored in the
                            ' drawing.
                            TrAct.Commit()
                            TrAct.Dispose()
                            TrAct = Nothing
                            If DocLock IsNot Nothing Then DocLock.Dispose()
                            DocLock = Nothing

                            If IDCol_BlockRef.Count > 0 Then
                                For Each currID As ObjectId In IDCol_BlockRef
                                    Dim TrAct2 As Transaction = Nothing
                                    Try
                                        ' A short transaction only reads the block position. It is
                                        ' disposed before the commands run, and the Finally block
                                        ' covers the case where an exception leaves it open.
                                        TrAct2 = currID.Database.TransactionManager.StartTransaction
                                        Dim currBlk As BlockReference = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct2, currID, OpenMode.ForRead)
                                        Dim PntForMoving As Point3d = currBlk.Position
                                        TrAct2.Dispose()
                                        TrAct2 = Nothing

                                        'gleich nach update die beschriftung MOVEN
                                        Dim docCOM As Autodesk.AutoCAD.Interop.IAcadDocument = TORTERIOAcadConn.TORTERIOAcConn.AcadDocCOM
                                        'Auf das Objekt zoomen
                                        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandSync_Text("_ZOOM")
                                        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandSync_Text("_OBJECT")
                                        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandSync_ObjectID(currID)
                                        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandSync_Text("")

                                        'MOVE der beschriftungen, die sehr klein sein KÖNNEN
                                        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandSync_Text("_MOVE")
                                        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandSync_ObjectID(currID)
                                        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandSync_Text("")
                                        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandSync_Point3D(PntForMoving)
                                        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandSync_TextPAUSE()
                                    Catch ex As Exception
                                        ' A failure for one block is logged with its handle in
                                        ' hex, and the loop goes on with the next block.
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei manueller Eigentümerbeschriftung, Handle: &h" & Hex(currID.Handle.Value) & ".", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer")
                                    Finally
                                        If TrAct2 IsNot Nothing Then
                                            TrAct2.Dispose()
                                            TrAct2 = Nothing
                                        End If
                                    End Try
                                Next

                            End If

                            If bAttSync Then
                                'attribute ändern, falls neue attribute hinzugekommen sind
                                TORTERIOAcadConn.TORTERIOAcConn.AcSendCommand("_ATTSYNC" & Chr(13) & "_NAME" & Chr(13) & BlockRefName & Chr(13))
                            End If
                        Else
                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Block für Eigentümerbeschriftung '" & BoundsCheck.BlockName & "' nicht gefunden.", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer")
                        End If
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Grundstücke/Eigentümer zum Beschriften gewählt", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer")
                    End If
                End If

            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.PrtError)
        Finally
            ' Disposing an uncommitted transaction here discards all inserts if an exception
            ' escaped before the Commit.
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If DocLock IsNot Nothing Then
                DocLock.Dispose()
                DocLock = Nothing
            End If
            ' The dialog is disposed here because its data (EZitems, getItemsToLabel) is used
            ' throughout the run.
            If BoundsCheck IsNot Nothing Then
                If Not BoundsCheck.IsDisposed Then BoundsCheck.Dispose()
                BoundsCheck = Nothing
            End If
        End Try
        AcadDocHandler.EnableEvents = EnableEvents_Prev
    End Sub

    Private Shared Function getGnrBlockRefs(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef TrAct As Transaction) As Collections.Generic.SortedList(Of String, HMapObjects.HMapBlock)
        getGnrBlockRefs = New Collections.Generic.SortedList(Of String, HMapObjects.HMapBlock)
        Try
            'alle Grundstücksnummernblöcke in der Zeichnung einlesen
            Dim SSet As SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDoc.Editor, HMapSymbols.BlockNames_GNR, "*", True, False, "")
            If SSet IsNot Nothing AndAlso SSet.GetObjectIds.Length > 0 Then
                For Each blkrefID As ObjectId In SSet.GetObjectIds
                    ' Erased or invalid ids are skipped. A block only counts if its cached
                    ' attribute data can be read in the caller's transaction.
                    If blkrefID.IsValid AndAlso Not blkrefID.IsErased Then
                        Dim currHMapBlockRef As New HMapObjects.HMapBlock(blkrefID)
                        If currHMapBlockRef IsNot Nothing Then
                            If currHMapBlockRef.getCacheData(TrAct) Then
                                Dim GNR_KG As String = currHMapBlockRef("KGNR").ToString.Trim
                                Dim GNR_Value As String = currHMapBlockRef("GNR").ToString.Trim
                                Dim GNR_UnrValue As String = ""
                                ' GNRUNR is read only when the block includes it. An empty value
                                ' adds no "/" part to the key.
                                If currHMapBlockRef.includes_GNRUNR Then GNR_UnrValue = currHMapBlockRef("GNRUNR").ToString.Trim
                                Dim GNR_Trgt As String = GNR_Value
                                If GNR_UnrValue.Length > 0 Then GNR_Trgt &= "/" & GNR_UnrValue
                                GNR_Trgt &= "@" & GNR_KG

                                If Not getGnrBlockRefs.ContainsKey(GNR_Trgt) Then
                                    getGnrBlockRefs.Add(GNR_Trgt, currHMapBlockRef)
                                End If

                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler beim Einlesen der bestehenden Grundstücksnummernblöcke aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.getGnrBlockRefs", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.PrtError)
        End Try

        ' Callers test for Nothing, so an empty result is turned into Nothing.
        If getGnrBlockRefs.Count = 0 Then getGnrBlockRefs = Nothing
    End Function

End Class
