' Provides the command entry points of the shared AppGlobal class for DGM break lines, borders,
' contour text and contour breaks, cross-section views, profiles and axis stations. Each entry
' point takes the document from AcadDocHandler, locks it, starts one transaction and hands it to
' HMapDGM, HMapObjects or a local helper. It commits only when that call reports success, and in
' Finally it disposes the transaction before releasing the lock. createBreakLines stores the
' chosen DGM in createBreakLines_DwgValues, and setDGMBreakLines and setDGMContourBreaks read it
' back from there. The station commands keep distance/station pairs in "HMapAchsStat" XData on the
' axis curve and draw them as DBText labels.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools


Partial Public Class AppGlobal

    '################################################################################
#Region "Globals"

#End Region
    '################################################################################


    '###Ab hier Usercode
    Public Shared Sub setDGMBreakLines()
        ' These are declared outside the Try so that Finally can release whatever was acquired
        ' before an exception. A value that is still Nothing is skipped there.
        Dim AcDoc As Document = Nothing
        Dim AcDocLock As DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing

        ' Any exception is caught without a message. The transaction is then disposed uncommitted,
        ' so none of its changes reach the drawing.
        Try
            AcDoc = AcadDocHandler.AcadDoc
            AcDocLock = AcDoc.LockDocument
            TrAct = AcDoc.Database.TransactionManager.StartTransaction

            Dim dgmID As ObjectId = ObjectId.Null
            ' A DGM stored by createBreakLines for this drawing is reused, so the command can restart without
            ' asking for the DGM again.
            If createBreakLines_DwgValues.SelectedDgmID.IsValid AndAlso createBreakLines_DwgValues.SelectedDgmID.Database Is AcDoc.Database Then
                ' The Database identity check stops an id saved while another open drawing was
                ' active from being used against this one. In that case the user is asked to
                ' select a DGM.
                dgmID = createBreakLines_DwgValues.SelectedDgmID
            Else
                dgmID = HMapDGM.selectDgm(TrAct, AcDoc)
            End If

            ' An invalid id means no DGM was selected, and nothing further runs.
            If dgmID.IsValid Then
                If HMapDGM.setDGMBreakLines(TrAct, AcDoc, dgmID) Then
                    ' The commit depends on HMapDGM reporting success, so a False result discards
                    ' every change that call made inside TrAct.
                    TrAct.Commit()
                End If
            End If
        Catch ex As Exception

        Finally
            ' In AutoCAD, disposing an uncommitted transaction aborts it. The transaction is ended
            ' before the document lock is released, keeping the order opposite to how they were
            ' acquired.
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If AcDocLock IsNot Nothing Then
                AcDocLock.Dispose()
                AcDocLock = Nothing
            End If
        End Try
    End Sub


    Public Shared Sub setDGMBorder()
        Dim AcDoc As Document = Nothing
        Dim AcDocLock As DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing

        Try
            AcDoc = AcadDocHandler.AcadDoc
            AcDocLock = AcDoc.LockDocument
            TrAct = AcDoc.Database.TransactionManager.StartTransaction

            ' Unlike setDGMBreakLines, this always prompts for a DGM and ignores any DGM stored by
            ' createBreakLines.
            Dim dgmID As ObjectId = HMapDGM.selectDgm(TrAct, AcDoc)
            If dgmID.IsValid Then
                'alle Optionen sind immer verfügbar
                Dim Umgrenzung As Curve = selectSingleCurve(TrAct, AcDoc, "Polylinie für Umgrenzung zeigen: ", OpenMode.ForRead, True)
                If Umgrenzung IsNot Nothing Then
                    ' The border is applied under the fixed name "HMapBorder". Only a True result
                    ' commits the transaction.
                    If HMapDGM.setDGMBorder(TrAct, AcDoc, dgmID, Umgrenzung, True, "HMapBorder") Then
                        TrAct.Commit()
                    End If
                End If
            End If
        Catch ex As Exception

        Finally
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If AcDocLock IsNot Nothing Then
                AcDocLock.Dispose()
                AcDocLock = Nothing
            End If
        End Try
    End Sub


    Public Shared Sub setDGMContourText()
        Dim AcDoc As Document = Nothing
        Dim AcDocLock As DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing

        Try
            AcDoc = AcadDocHandler.AcadDoc
            AcDocLock = AcDoc.LockDocument
            TrAct = AcDoc.Database.TransactionManager.StartTransaction

            ' The DGM is always selected interactively here. No stored selection is consulted.
            Dim dgmID As ObjectId = HMapDGM.selectDgm(TrAct, AcDoc)
            If dgmID.IsValid Then
                ' The contour text is created entirely by HMapDGM inside TrAct, and a False result
                ' rolls back everything it added.
                If HMapDGM.setDGMContourText(TrAct, AcDoc, dgmID) Then
                    TrAct.Commit()
                End If
            End If
        Catch ex As Exception

        Finally
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If AcDocLock IsNot Nothing Then
                AcDocLock.Dispose()
                AcDocLock = Nothing
            End If
        End Try
    End Sub


    Public Shared Sub setDGMContourBreaks()
        Dim AcDoc As Document = Nothing
        Dim AcDocLock As DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing

        Try
            AcDoc = AcadDocHandler.AcadDoc
            AcDocLock = AcDoc.LockDocument
            TrAct = AcDoc.Database.TransactionManager.StartTransaction

            Dim dgmID As ObjectId = ObjectId.Null
            ' This uses the same reuse rule as setDGMBreakLines: the id must be valid and belong
            ' to the active drawing's database, otherwise the user is prompted.
            If createBreakLines_DwgValues.SelectedDgmID.IsValid AndAlso createBreakLines_DwgValues.SelectedDgmID.Database Is AcDoc.Database Then
                dgmID = createBreakLines_DwgValues.SelectedDgmID
            Else
                dgmID = HMapDGM.selectDgm(TrAct, AcDoc)
            End If

            If dgmID.IsValid Then
                If HMapDGM.setDGMContourBreaks(TrAct, AcDoc, dgmID) Then
                    TrAct.Commit()
                End If
            End If
        Catch ex As Exception

        Finally
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If AcDocLock IsNot Nothing Then
                AcDocLock.Dispose()
                AcDocLock = Nothing
            End If
        End Try
    End Sub


    Public Shared Sub createBreakLines()
        Dim AcDoc As Document = Nothing
        Dim AcDocLock As DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing
        ' The empty start value also covers a BreakLineTypeStr that matches none of the three
        ' cases. Then no layer is set, nothing is committed and the command is not restarted.
        Dim bLayerName As String = ""
        ' This becomes True only after a successful commit. It is the only condition under which
        ' Finally registers the restore handler and resends the start command.
        Dim FinalSetFocus As Boolean = False

        Try
            AcDoc = AcadDocHandler.AcadDoc
            AcDocLock = AcDoc.LockDocument
            TrAct = AcDoc.Database.TransactionManager.StartTransaction

            'Focus setzen auf ACAD 
            AcSetFocus()

            ' The DGM chosen here is saved for setDGMBreakLines and setDGMContourBreaks, which
            ' reuse it instead of prompting again.
            Dim dgmID As ObjectId = HMapDGM.selectDgm(TrAct, AcDoc)
            If dgmID.IsValid Then
                'seleced DGM-parameters for augmenting (when restarting the command)
                createBreakLines_DwgValues.SaveValues(AcDoc, dgmID)

                'neuer Layer
                Select Case UC_HMapMainUI.BreakLineTypeStr

                    Case "2D"
                        ' Each setValues routine returns the layer name to activate for its break
                        ' line type. An empty or blank name stops the command before the commit.
                        bLayerName = createBreakLines_DwgValues.setValues2D(TrAct, AcDoc.Database)


                    Case "3D"
                        bLayerName = createBreakLines_DwgValues.setValues3D(TrAct, AcDoc.Database)


                    Case "3DHL"
                        bLayerName = createBreakLines_DwgValues.setValues3DHL(TrAct, AcDoc.Database)

                End Select


                'aktiven layer setzen
                If bLayerName IsNot Nothing AndAlso bLayerName.Trim.Length > 0 Then
                    ' The layer is made current inside the same transaction. The commit follows
                    ' only when setActiveLayer succeeds, so a failure also discards anything the
                    ' setValues call created.
                    If setActiveLayer(TrAct, AcDoc.Database, bLayerName, True, True) Then
                        'bereits erstelle Layer committen bis Layer angelegt ?????
                        TrAct.Commit()
                        'post command setting reset  
                        FinalSetFocus = True
                    End If
                End If
            End If

        Catch ex As Exception

        Finally
            ' Cleanup runs before the restart so that the lock and the transaction are released
            ' before AutoCAD executes the command sent below.
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If AcDocLock IsNot Nothing Then
                AcDocLock.Dispose()
                AcDocLock = Nothing
            End If
            ' reset setting when finished
            If FinalSetFocus Then
                ' The handler is attached before the command is sent, so restoreValues runs when
                ' the editor becomes quiescent after that command has been processed.
                AddHandler AcDoc.Editor.EnteringQuiescentState, AddressOf createBreakLines_DwgValues.restoreValues
                ' The trailing carriage return submits the command name on the command line as if
                ' the user had pressed Enter.
                AcSendCommand(createBreakLines_DwgValues.StartCommandName + vbCr)
            End If
        End Try
    End Sub

    Public Shared Sub createHMapCrossSectionViews()
        ' The current last message id is recorded first. Only messages added while this command
        ' runs are shown at the end.
        Dim MsgIdx As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        Dim AcDoc As Document = Nothing
        Dim AcDocLock As DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing

        Try
            AcDoc = AcadDocHandler.AcadDoc
            AcDocLock = AcDoc.LockDocument
            TrAct = AcDoc.Database.TransactionManager.StartTransaction
            ' Document events are switched off while the new objects are built. Finally switches
            ' them back on even after an exception.
            AcadDocHandler.EnableEvents = False

            ' createNew returns Nothing when no cross-section set was created, for example when
            ' the user cancels, and the transaction is then discarded.
            Dim neuePlSe = HMapObjects.HMapCrossSections.createNew(TrAct, AcDoc)

            If neuePlSe IsNot Nothing Then
                TrAct.Commit()
            End If

        Catch ex As Exception
            ' An unexpected exception is recorded as a message instead of being dropped. The check
            ' after the Try then shows it together with anything else added during the run.
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Finally
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If AcDocLock IsNot Nothing Then
                AcDocLock.Dispose()
                AcDocLock = Nothing
            End If
            If AcDoc IsNot Nothing Then
                AcDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try

        'neue Meldungen anzeigen
        If MsgIdx < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All) Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(MsgIdx, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
        End If
    End Sub


    Public Shared Sub createHMapProfile()
        Dim AcDoc As Document = Nothing
        Dim AcDocLock As DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing

        Try
            AcDoc = AcadDocHandler.AcadDoc
            AcDocLock = AcDoc.LockDocument
            TrAct = AcDoc.Database.TransactionManager.StartTransaction
            AcadDocHandler.EnableEvents = False

            ' False asks createNew for a primary profile. createHMapProfileSecondary passes True
            ' for a derived profile.
            Dim neuesProfil = HMapObjects.HMapProfile.createNew(TrAct, AcDoc, False)

            ' Nothing means no profile was created, and then no commit takes place.
            If neuesProfil IsNot Nothing Then
                'müsste dann allenfalls schon upgedated werden, falls die Objekte noch nicht existieren.

                'Commit und Ende
                TrAct.Commit()
            End If

            'erst ganz am Schluss die Handler wieder aufheben

        Catch ex As Exception

        Finally
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If AcDocLock IsNot Nothing Then
                AcDocLock.Dispose()
                AcDocLock = Nothing
            End If
            If AcDoc IsNot Nothing Then
                AcDoc = Nothing
            End If
            ' Events are re-enabled in Finally so that they stay on after a failed or cancelled
            ' profile creation.
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    Public Shared Sub createHMapProfileSecondary()
        Dim AcDoc As Document = Nothing
        Dim AcDocLock As DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing

        Try
            AcDoc = AcadDocHandler.AcadDoc
            AcDocLock = AcDoc.LockDocument
            TrAct = AcDoc.Database.TransactionManager.StartTransaction
            AcadDocHandler.EnableEvents = False

            ' True selects creation of a derived profile. The rest of the flow matches
            ' createHMapProfile.
            Dim neuesProfil = HMapObjects.HMapProfile.createNew(TrAct, AcDoc, True)

            If neuesProfil IsNot Nothing Then
                'müsste dann allenfalls schon upgedated werden, falls die Objekte noch nicht existieren.

                'Commit und Ende
                TrAct.Commit()
            End If

            'erst ganz am Schluss die Handler wieder aufheben

        Catch ex As Exception
            ' Unlike createHMapProfile, a failure here is recorded as a message naming this
            ' method.
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Erstellung eines (abgeleiteten) Profils", "TORTERIO.HMap.AppGlobal.createHMapProfileSecondary", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Finally
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If AcDocLock IsNot Nothing Then
                AcDocLock.Dispose()
                AcDocLock = Nothing
            End If
            If AcDoc IsNot Nothing Then
                AcDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub


    Public Shared Sub setProfileBaseStationOffset()
        ' This starts as True, so the transaction is still committed when the user only cancels a
        ' prompt or gets a warning. It becomes False only on an exception or when saveCacheData
        ' fails.
        Dim DoCommit As Boolean = True
        Dim AcDoc As Document = Nothing
        Dim AcDocLock As DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing

        Try
            AcDoc = AcadDocHandler.AcadDoc
            AcDocLock = AcDoc.LockDocument
            TrAct = AcDoc.Database.TransactionManager.StartTransaction
            AcadDocHandler.EnableEvents = False

            Dim ProfilPl As DBObject = selectSingleCurve(TrAct, AcDoc, vbCr & "Profil wählen: ", OpenMode.ForRead, False)
            ' getProfileFromEnt yields Nothing when the selected curve is not a profile this code
            ' can update, and the warning at the end of the If is then recorded.
            Dim profil = HMapObjects.HMapProfile.getProfileFromEnt(TrAct, AcDoc, ProfilPl)
            If profil IsNot Nothing Then

                ' The axis is looked up by the id stored on the profile, so a deleted axis shows
                ' up as Nothing here.
                Dim AchsEnt = getEntityByObjectID(TrAct, profil.AchseObjID, OpenMode.ForRead)
                If AchsEnt IsNot Nothing Then

                    'Highlight Achsenobjekt
                    setObjectHighlight(AchsEnt, True)
                    ' This inner Try makes sure the highlight switched on above is always switched
                    ' off again, whether the prompts succeed, are cancelled or throw.
                    Try
                        Dim result = AcDoc.Editor.GetPoint(vbCr & "Punkt auf Achse zeigen, dem ein Stationswert zugewiesen werden soll")
                        If result.Status = PromptStatus.OK Then
                            Dim crv = CType(AchsEnt, Curve)
                            ' The pick must lie within 0.1 drawing units of the axis. A point 0.05
                            ' off the curve is accepted, while one 0.2 off gets the "not on axis"
                            ' warning.
                            If crv.GetClosestPointTo(result.Value, False).DistanceTo(result.Value) < 0.1 Then
                                Dim GetStation = AcDoc.Editor.GetDouble("Stationswert für diesen Punkt angeben: ")
                                If GetStation IsNot Nothing AndAlso GetStation.Status = PromptStatus.OK Then
                                    ' The picked point is projected onto the axis so that the
                                    ' distance is measured exactly on the curve, not at the
                                    ' slightly offset pick.
                                    Dim KupPkt = crv.GetClosestPointTo(result.Value, False)
                                    Dim GetDist = crv.GetDistAtPoint(KupPkt)
                                    ' The offset is chosen so that the distance along the axis
                                    ' plus the offset equals the entered station. A point 25.0
                                    ' along the axis given station 1000 yields an offset of 975.
                                    profil.StationBaseOffset = -GetDist + GetStation.Value
                                    ' saveCacheData writes the new offset back. Its result decides
                                    ' whether the transaction is committed.
                                    DoCommit = profil.saveCacheData(TrAct, AcDoc, True, True)
                                Else
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kein gültiger Wert für Station angegeben.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                End If
                            Else
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("gezeigter Punkt liegt nicht auf der Achse", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            End If
                        End If
                    Catch ex As Exception
                        ' Setting this to False makes sure a half-completed change is not
                        ' committed.
                        DoCommit = False
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Setzen der Stationierung", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    End Try

                    'Highlight Achsenobjekt
                    setObjectHighlight(AchsEnt, False)
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Achse steht für dieses Profil nicht mehr zur Verfügung", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End If

            If DoCommit Then TrAct.Commit()

        Catch ex As Exception

        Finally
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If AcDocLock IsNot Nothing Then
                AcDocLock.Dispose()
                AcDocLock = Nothing
            End If
            If AcDoc IsNot Nothing Then
                AcDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    Public Shared Sub setProfileMultipleStations()
        Dim DoCommit As Boolean = True
        Dim AcDoc As Document = Nothing
        Dim AcDocLock As DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing

        Try
            AcDoc = AcadDocHandler.AcadDoc
            AcDocLock = AcDoc.LockDocument
            TrAct = AcDoc.Database.TransactionManager.StartTransaction
            AcadDocHandler.EnableEvents = False

            ' Selection and profile lookup work as in setProfileBaseStationOffset. The picked
            ' curve must resolve to a profile that has an axis.
            Dim ProfilPl As DBObject = selectSingleCurve(TrAct, AcDoc, vbCr & "Profil wählen: ", OpenMode.ForRead, False)
            Dim profil = HMapObjects.HMapProfile.getProfileFromEnt(TrAct, AcDoc, ProfilPl)
            If profil IsNot Nothing Then

                Dim AchsEnt = getEntityByObjectID(TrAct, profil.AchseObjID, OpenMode.ForRead)
                If AchsEnt IsNot Nothing Then

                    'Highlight Achsenobjekt
                    setObjectHighlight(AchsEnt, True)
                    Try
                        'Window-Zoom auf Bereich Achse (Für genaueres Arbeiten)
                        Dim StPkt As New Point3d
                        Dim EndPkt As New Point3d
                        ' The axis extents are written into StPkt and EndPkt, and the view is
                        ' zoomed to that window so that points on the axis are easier to pick.
                        getObjectExtents(AchsEnt, StPkt, EndPkt)
                        ' The Z coordinates are set to 0.0, so only the plan extents define the
                        ' zoom window.
                        AcadAppCOM.ZoomWindow({StPkt.X, StPkt.Y, 0.0}, {EndPkt.X, EndPkt.Y, 0.0})

                        'Get SortedList with Station-Points actual data
                        Dim crv = CType(AchsEnt, Curve)
                        ' Labels for stations already stored on the axis are drawn first. They are
                        ' added to TrAct, so they stay only if the transaction is committed.
                        setProfileMultipleStations_drawStationInfos(TrAct, crv)
                        ' The SortedList is keyed by distance along the axis, so the stations stay
                        ' ordered from the start of the curve.
                        Dim stationInfos = setProfileMultipleStations_getStationInfosFromEED(crv)

                        'Neue Stationierungsdaten-Punkte abholen
                        'Process für Punkte abholen (kann mehrfach hintereinander durchgeführt werden mit KEIN Punkt gewählt == Exit)
                        Dim continueAddPoints = True
                        ' Points can be added repeatedly. The loop ends when the user enters
                        ' nothing or cancels, or when no valid station is given. A point off the
                        ' axis only records a warning and prompts again.
                        While continueAddPoints
                            'select point
                            Dim PtOption = New PromptPointOptions(vbCr & vbLf & "Punkt auf Achse zeigen, der ein neuer Stationierungswert zugewiesen werden soll")
                            ' AllowNone lets a plain Enter end the loop with a status other than
                            ' OK instead of forcing another pick.
                            PtOption.AllowNone = True
                            Dim result = AcDoc.Editor.GetPoint(PtOption)
                            If result.Status = PromptStatus.OK Then
                                'check for point on curve
                                If crv.GetClosestPointTo(result.Value, False).DistanceTo(result.Value) < 0.1 Then

                                    'calc distance)
                                    Dim dist = crv.GetDistAtPoint(crv.GetClosestPointTo(result.Value, False))

                                    'select station
                                    Dim resultStat = AcDoc.Editor.GetDouble(vbCr & vbLf & "Stationierung: ")
                                    If resultStat.Status = PromptStatus.OK Then
                                        Dim station = resultStat.Value
                                        'add point
                                        Try
                                            ' A station already stored at exactly this distance is
                                            ' replaced rather than duplicated. Any other distance
                                            ' is added as a new entry.
                                            If stationInfos.ContainsKey(dist) Then stationInfos.Remove(dist)
                                            stationInfos.Add(dist, New AchsStationInfo(dist, station))
                                            'save
                                            setProfileMultipleStations_saveStationInfosToEED(crv, stationInfos)
                                            ' Model space is opened for write so the new label can
                                            ' be appended as soon as the station is accepted.
                                            Dim ModSp = getModelSpace(TrAct, crv.Database, OpenMode.ForWrite)
                                            Dim pnt = crv.GetPointAtDist(dist)
                                            ' Only the label of the new station is drawn here.
                                            ' Labels drawn before the loop are left untouched.
                                            setProfileMultipleStations_drawStationInfo(TrAct, ModSp, pnt, CurvePointAngle(crv, pnt), station.ToString)
                                        Catch ex As Exception
                                            ' An exception while adding or saving the point is
                                            ' reported as a short command-line message, and the
                                            ' loop keeps prompting.
                                            AcSendMessage("Punkt besteht bereits", True, False, True)
                                        End Try
                                    Else
                                        AcSendMessage("Üngültige Angabe für Stationierung", True, False, True)
                                        continueAddPoints = False
                                    End If

                                Else
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("gezeigter Punkt liegt nicht auf der Achse", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                End If
                            Else
                                continueAddPoints = False
                            End If
                        End While
                    Catch ex As Exception
                        ' An exception during the prompts discards every station and label added
                        ' so far, because the transaction will not be committed.
                        DoCommit = False
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Setzen der Stationierungen", "TORTERIO.HMap.AppGlobal.setProfileMultipleStations", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    End Try

                    'Highlight Achsenobjekt
                    setObjectHighlight(AchsEnt, False)
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Achse steht für dieses Profil nicht mehr zur Verfügung", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End If

            'Änderungen sichern (EED)
            If DoCommit Then TrAct.Commit()

        Catch ex As Exception

        Finally
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If AcDocLock IsNot Nothing Then
                AcDocLock.Dispose()
                AcDocLock = Nothing
            End If
            If AcDoc IsNot Nothing Then
                AcDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' The stored stations are read again from the axis XData, and each one is drawn as a label at
    ''' its distance along the curve. It returns True even when no labels were drawn, and False only
    ''' when an exception occurs.
    ''' </summary>
    Private Shared Function setProfileMultipleStations_drawStationInfos(ByRef TrAct As Transaction, ByRef Achse As Curve) As Boolean
        Dim ret = False

        Try
            Dim DMap = setProfileMultipleStations_getStationInfosFromEED(Achse)
            ' The getter always returns a list, so the Count check alone stops model space from
            ' being opened for write when there is nothing to draw.
            If DMap IsNot Nothing AndAlso DMap.Count > 0 Then
                Dim ModSp = getModelSpace(TrAct, Achse.Database, OpenMode.ForWrite)

                For Each sta As AchsStationInfo In DMap.Values
                    ' Distances beyond the current curve length are skipped, for example after the
                    ' axis was shortened, because no point on the curve exists at those distances.
                    If sta.DistOnCurve <= CurveLength(Achse) Then
                        Dim pnt = Achse.GetPointAtDist(sta.DistOnCurve)
                        Dim ang = CurvePointAngle(Achse, pnt)
                        setProfileMultipleStations_drawStationInfo(TrAct, ModSp, pnt, ang, sta.Station.ToString)
                    End If
                Next

            End If

            ret = True
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Einzeichnen der Stationierungsinformationen", "TORTERIO.HMap.AppGlobal.setProfileMultipleStations_drawStationInfos", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' A single DBText is created, centred on Pnt both horizontally and vertically, and added to
    ''' model space within TrAct. It returns True after the text has been appended and drawn.
    ''' </summary>
    Private Shared Function setProfileMultipleStations_drawStationInfo(ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal Pnt As Point3d, ByVal Ang As Double, ByVal Str As String) As Boolean
        Dim ret = False

        Try
            Dim dbT As New DBText
            dbT.VerticalMode = TextVerticalMode.TextVerticalMid
            dbT.HorizontalMode = TextHorizontalMode.TextCenter
            setPositionPoint(dbT, Pnt)
            ' The text is turned a quarter turn from the angle that CurvePointAngle returns for
            ' that point.
            dbT.Rotation = Ang + Math.PI / 2
            ' The text height scales with HMapDWGMassstab: a value of 500 gives 2 * 500 / 1000 =
            ' 1.0 drawing units, and 1000 gives 2.0.
            dbT.Height = 2 * AppGlobal.HMapDWGMassstab / 1000
            dbT.TextString = Str

            ModSp.AppendEntity(dbT)
            ' The text must be registered with the transaction after AppendEntity, so that it is
            ' committed or discarded together with the other changes.
            TrAct.AddNewlyCreatedDBObject(dbT, True)
            dbT.Draw()
            ret = True
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Einzeichnen der Stationierungsinformationen", "TORTERIO.HMap.AppGlobal.setProfileMultipleStations_drawStationInfo", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' The XData that "HMapAchsStat" attaches to the axis is read back into a distance-keyed
    ''' SortedList. A missing curve, no XData or an empty buffer gives an empty list.
    ''' </summary>
    Private Shared Function setProfileMultipleStations_getStationInfosFromEED(ByRef Achse As Curve) As SortedList(Of Double, AchsStationInfo)
        Dim ret = New SortedList(Of Double, AchsStationInfo)

        Try
            If Achse IsNot Nothing AndAlso Achse.XData IsNot Nothing Then
                Dim Rlb = Achse.GetXDataForApplication("HMapAchsStat")
                If Rlb IsNot Nothing AndAlso Rlb.AsArray.GetUpperBound(0) >= 0 Then
                    Dim valA = Rlb.AsArray
                    'Suche alle Dist-Values
                    For idx As Integer = 1 To valA.GetUpperBound(0) Step 2
                        ' A repeated distance or a trailing distance without a station throws
                        ' here. The Catch records a message, and the entries read up to that point
                        ' are still returned.
                        ret.Add(CDbl(valA(idx).Value), New AchsStationInfo(CDbl(valA(idx).Value), CDbl(valA(idx + 1).Value)))
                    Next
                End If
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Abfrage der Stationierungsdistanzen", "TORTERIO.HMap.AppGlobal.setProfileMultipleStations_getStationInfosFromEED", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try

        Return ret
    End Function

End Class
