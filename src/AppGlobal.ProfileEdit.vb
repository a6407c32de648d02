' Interactive commands for editing profiles. Most public routines lock the active document, turn
' off AcadDocHandler events, ask the user to pick a profile curve and resolve it with
' HMapProfile.getProfileFromEnt before acting on it. Changes reach the drawing through the
' profile's saveCacheData and are kept only if the surrounding transaction is committed; disposing
' an uncommitted transaction discards them. Looping commands start a fresh transaction for each
' pick so every edit commits on its own, and an empty or cancelled pick ends the loop. Finally
' blocks release the transaction and the document lock, and turn events back on where they were
' turned off.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIODkmTools
Imports TORTERIO.TORTERIOStringLib
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.HMap.HMapObjects

Partial Public Class AppGlobal


    ''' <summary>
    ''' Stores the station list of an axis curve as extended entity data. It writes one
    ''' application-name group and then, in the list's key order, two 1040 reals per entry:
    ''' DistOnCurve and then Station. Example: two entries give 1001, d1, s1, d2, s2. A Nothing or
    ''' empty list leaves only the application name, which clears that application's data on the
    ''' curve. Returns True only when every step got through; any exception is logged and the result
    ''' stays False.
    ''' </summary>
    Private Shared Function setProfileMultipleStations_saveStationInfosToEED(ByRef Achse As Curve, ByRef StationInfos As SortedList(Of Double, HMap.AppGlobal.AchsStationInfo)) As Boolean
        setProfileMultipleStations_saveStationInfosToEED = False

        Dim objTrans As Transaction = Nothing
        Try
            ' A missing curve returns False without touching the database.
            If (Achse Is Nothing) Then Exit Function

            'die Achse zuerst öffnen
            Dim objAcThing As Curve = Achse

            ' If the caller already holds the curve open for write, the caller's transaction is
            ' used and this function neither commits nor disposes anything. Otherwise it starts
            ' its own transaction and reopens the curve for write.
            If Not objAcThing.IsWriteEnabled Then
                objTrans = Achse.Database.TransactionManager.StartTransaction
                objAcThing = getObjectByObjectID(objTrans, Achse.ObjectId, OpenMode.ForWrite)
            End If

            ' The buffer replaces the whole XData of this application, so entries from a previous
            ' save are not kept.
            Dim objRbNew As New ResultBuffer
            objRbNew.Add(New TypedValue(1001, "HMapAchsStat"))
            If Not StationInfos Is Nothing AndAlso StationInfos.Count > 0 Then
                For Each StationInfo In StationInfos.Values
                    objRbNew.Add(New TypedValue(1040, StationInfo.DistOnCurve))
                    objRbNew.Add(New TypedValue(1040, StationInfo.Station))
                Next
            End If
            ' the application name must be registered before its XData can be set
            HMapValis.VDocument.registerEEDAppNames_ValisDataIndividuell(Achse.Database, Achse.Database.TransactionManager.TopTransaction, HMapAchsStat_XDataAppName)
            objAcThing.XData = objRbNew

            ' Only a transaction started here is committed; the caller commits its own.
            If Not objTrans Is Nothing Then
                objTrans.Commit()
            End If
            setProfileMultipleStations_saveStationInfosToEED = True
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Abfrage der Stationierungsdistanzen", "TORTERIO.HMap.AppGlobal.setProfileMultipleStations_getStationInfosFromEED", ex)
        Finally
            If Not objTrans Is Nothing Then
                objTrans.Dispose()
                objTrans = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lets the user choose which survey point blocks belong to a profile. Each picked block is
    ''' toggled in or out of the profile's station collection, highlighted to match, and tagged or
    ''' untagged in XData under the profile's Key used as application name. The result is saved into
    ''' the profile cache in one transaction.
    ''' </summary>
    Public Shared Sub reselectProfileBaseBlocks()
        Dim objAcDoc As Document = Nothing
        Dim objAcLock As DocumentLock = Nothing
        Dim objTrans As Transaction = Nothing

        Try
            objAcDoc = AcadDocHandler.AcadDoc
            ' The document lock is needed for writes from a modeless context and is released in
            ' Finally.
            objAcLock = objAcDoc.LockDocument

            objTrans = objAcDoc.Database.TransactionManager.StartTransaction

            Dim objEnt As DBObject
            objEnt = selectSingleCurve(objTrans, objAcDoc, vbCr & "Profil wählen: ", OpenMode.ForRead, False)
            If Not objEnt Is Nothing Then
                Dim objProfile As HMapProfile
                objProfile = HMapProfile.getProfileFromEnt(objTrans, objAcDoc, objEnt)
                If Not objProfile Is Nothing Then
                    '///////////////////////////////////////////////////////////////////////
                    'zugehörige Vermessungspunkt-Blockreferences und deren Höhen auflisten
                    '///////////////////////////////////////////////////////////////////////
                    Dim objAchsEnt As Entity = getEntityByObjectID(objTrans, objProfile.AchseObjID, OpenMode.ForRead)
                    ' If the profile's axis was erased or cannot be opened, nothing is changed and
                    ' only a message is logged.
                    If Not objAchsEnt Is Nothing Then
                        ' A Nothing result is replaced by an empty collection so Contains, Add and
                        ' Remove below always have an object to work on.
                        Dim colBaseStation As ObjectIdCollection = objProfile.getStationBlockRefs()
                        If colBaseStation Is Nothing Then colBaseStation = New ObjectIdCollection

                        ' Highlights the current members so the user can see which blocks a pick
                        ' will remove and which it will add.
                        For Each objectID As ObjectId In colBaseStation
                            setObjectHighlight(objTrans, objectID, True)
                        Next

                        ' Each pick toggles one block. A pick that returns Nothing, such as Enter
                        ' or Esc, ends the loop and goes on to saving.
                        Do
                            ' Only objects of class AcDbBlockReference are offered for selection.
                            Dim objBRef As BlockReference = selectSingle_byGeomName(objTrans, objAcDoc, vbCr & "Vermessungsblock wählen: ", New String() {"AcDbBlockReference"}, OpenMode.ForRead, True)
                            If Not objBRef Is Nothing Then
                                ' Blocks not recognised by torteRioMapKnownBlock are rejected with
                                ' a prompt message, and the loop continues.
                                If HMapSymbols.torteRioMapKnownBlock(objTrans, objBRef, False, True) Then
                                    If colBaseStation.Contains(objBRef.ObjectId) Then
                                        'Block aus Kollektion löschen
                                        colBaseStation.Remove(objBRef.ObjectId)

                                        'highlight off
                                        setObjectHighlight(objBRef, False)

                                        'von Entity Key streichen
                                        Dim intCodes(0) As Short, varValues(0) As Object
                                        ' Setting XData that holds only the application name
                                        ' removes all data stored under that name. Here the name
                                        ' is the profile's Key, so the block loses its link to
                                        ' this profile.
                                        intCodes(0) = 1001
                                        varValues(0) = objProfile.Key
                                        ' XData is written through the COM entity of a
                                        ' write-opened object, so the Short codes and Object
                                        ' values are passed as parallel arrays.
                                        CType(getObjectByObjectID(objTrans, objBRef.ObjectId, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(intCodes, varValues)
                                    Else
                                        'Block zur Kollektion hinzufügen
                                        colBaseStation.Add(objBRef.ObjectId)

                                        'highlight on
                                        setObjectHighlight(objBRef, True)

                                        'übergeb Key an Entity
                                        Dim intCodes(2) As Short, varValues(2) As Object
                                        ' Links the block to the profile: the Key as application
                                        ' name, the profile entity type Punkt as a 1071 long, and
                                        ' a 1070 short value.
                                        intCodes(0) = 1001 : varValues(0) = objProfile.Key
                                        intCodes(1) = 1071 : varValues(1) = HMapProfile.ProfEntityType.Punkt
                                        intCodes(2) = 1070 : varValues(2) = 2
                                        CType(getObjectByObjectID(objTrans, objBRef.ObjectId, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(intCodes, varValues)
                                    End If
                                Else
                                    AcSendMessage("Kein Vermessungspunkt mit Höhenangabe", True, False, True)
                                End If
                            Else
                                Exit Do
                            End If
                        Loop

                        ' The toggled collection and XData are kept only if saving the profile
                        ' cache succeeds; otherwise the commit is skipped here.
                        If objProfile.saveCacheData(objTrans, objAcDoc, True, True) Then
                            objTrans.Commit()
                        End If
                        '///////////////////////////////////////////////////////////////////////

                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Achse steht für dieses Profil nicht mehr zur Verfügung", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset")
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.setProfileBaseStationOffset")
                End If

                ' A transaction that is still active here is committed. This covers the branches
                ' that only logged a message, and the case where saveCacheData returned False.
                If Not objTrans Is Nothing Then If objTrans.TransactionManager.NumberOfActiveTransactions > 0 Then objTrans.Commit()
            End If

        Catch ex As Exception
        Finally
            ' Disposing without a commit aborts every change, for example after an exception,
            ' which the empty Catch swallows.
            If Not objTrans Is Nothing Then
                objTrans.Dispose()
                objTrans = Nothing
            End If
            If Not objAcLock Is Nothing Then
                objAcLock.Dispose()
                objAcLock = Nothing
            End If
            If Not objAcDoc Is Nothing Then
                objAcDoc = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies display properties from one source profile to any number of target profiles picked
    ''' one after another. Each target is saved and committed in its own transaction.
    ''' </summary>
    Public Shared Sub transferProfileStyle()
        Dim objAcDoc As Document = Nothing
        Dim objAcLock As DocumentLock = Nothing
        Dim objTrans As Transaction = Nothing

        Try
            objAcDoc = AcadDocHandler.AcadDoc
            objAcLock = objAcDoc.LockDocument

            objTrans = objAcDoc.Database.TransactionManager.StartTransaction

            ' Events stay off for the whole command and are turned back on in the outer Finally.
            AcadDocHandler.EnableEvents = False
            Dim objProfileSource As HMapProfile
            Dim objEnt As DBObject
            objEnt = selectSingleCurve(objTrans, objAcDoc, vbCr & "AusgangsProfil wählen: ", OpenMode.ForRead, False)
            If Not objEnt Is Nothing Then
                objProfileSource = HMapProfile.getProfileFromEnt(objTrans, objAcDoc, objEnt)

                ' The source is only read, so its transaction is dropped before the loop. The
                ' HMapProfile object stays in memory and serves as the source for every target.
                If Not objTrans Is Nothing Then
                    objTrans.Dispose()
                    objTrans = Nothing
                End If

                If Not objProfileSource Is Nothing Then
                    Do
                        ' The inner Try gives each target its own transaction. An error on one
                        ' target is swallowed, its changes are rolled back by Dispose, and the
                        ' user can go on picking.
                        Try
                            objTrans = objAcDoc.Database.TransactionManager.StartTransaction

                            objEnt = selectSingleCurve(objTrans, objAcDoc, vbCr & "ZielProfil wählen: ", OpenMode.ForRead, False)
                            If Not objEnt Is Nothing Then
                                Dim objProfileTarget As HMapProfile
                                objProfileTarget = HMapProfile.getProfileFromEnt(objTrans, objAcDoc, objEnt)
                                If Not objProfileTarget Is Nothing Then
                                    ' Saving and committing happen only if copying the properties
                                    ' reports success.
                                    If objProfileTarget.getPropertiesFromProfile(objProfileSource, True) Then
                                        If objProfileTarget.saveCacheData(objTrans, objAcDoc, True, True) Then
                                            objTrans.Commit()
                                        End If
                                    End If
                                Else
                                    TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.transferProfileStyle")
                                End If
                            Else
                                Exit Do
                            End If
                        Catch ex As Exception
                        Finally
                            If Not objTrans Is Nothing Then
                                objTrans.Dispose()
                                objTrans = Nothing
                            End If
                        End Try
                    Loop
                Else
                    ' Reached when the first pick is a curve that is not a profile. An empty first
                    ' pick logs nothing.
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.transferProfileStyle")
                End If
            End If

        Catch ex As Exception
        Finally
            If Not objTrans Is Nothing Then
                objTrans.Dispose()
                objTrans = Nothing
            End If
            If Not objAcLock Is Nothing Then
                objAcLock.Dispose()
                objAcLock = Nothing
            End If
            If Not objAcDoc Is Nothing Then
                objAcDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds profiles one at a time: it reads each picked profile's cached data and writes it
    ''' back, so the drawn profile is regenerated. Each pick commits separately.
    ''' </summary>
    Public Shared Sub updateProfile()
        Dim objAcDoc As Document = Nothing
        Dim objAcLock As DocumentLock = Nothing
        Dim objTrans As Transaction = Nothing

        Try
            objAcDoc = AcadDocHandler.AcadDoc
            objAcLock = objAcDoc.LockDocument
            AcadDocHandler.EnableEvents = False

            Do
                objTrans = objAcDoc.Database.TransactionManager.StartTransaction

                ' Returns the picked id instead of an opened object. An invalid or erased id, as
                ' from a cancelled prompt, ends the loop.
                Dim objectID As ObjectId = selectSingleCurve_asID(objTrans, objAcDoc, vbCr & "Profil wählen: ", False)
                If objectID.IsValid AndAlso Not objectID.IsErased Then
                    Dim objEnt As DBObject

                    objEnt = objTrans.GetObject(objectID, OpenMode.ForRead)
                    Dim objProfile As HMapProfile
                    objProfile = HMapProfile.getProfileFromEnt(objTrans, objAcDoc, objEnt)
                    If Not objProfile Is Nothing Then
                        ' AndAlso makes saveCacheData run only after getCacheData has succeeded.
                        ' The commit needs both to return True.
                        If objProfile.getCacheData(objTrans, objAcDoc, True) AndAlso objProfile.saveCacheData(objTrans, objAcDoc, False, True) Then
                            objTrans.Commit()
                            ' The cached selection is cleared after the update, so later users of
                            ' PGSelectedObjects do not hold on to the profile's old state.
                            HMapSelection.PGSelectedObjects = Nothing
                        Else
                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Profil konnte nicht upgedatet werden", "TORTERIO.HMap.AppGlobal.updateProfile")
                        End If
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.updateProfile")
                    End If
                Else
                    Exit Do
                End If

                ' Dropping the transaction at the end of each pass rolls back a failed update
                ' without touching profiles committed earlier.
                If Not objTrans Is Nothing Then
                    objTrans.Dispose()
                    objTrans = Nothing
                End If
            Loop
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten", ex)
        Finally
            If Not objTrans Is Nothing Then
                objTrans.Dispose()
                objTrans = Nothing
            End If
            If Not objAcLock Is Nothing Then
                objAcLock.Dispose()
                objAcLock = Nothing
            End If
            If Not objAcDoc Is Nothing Then
                objAcDoc = Nothing
            End If
            ' Gives the command line back its prompt, including after an error, before events are
            ' turned on again.
            AcSendCommandPrompt()
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Turns profiles into plain geometry through explodeProfile after a Yes/No confirmation. Each
    ''' picked profile is handled in its own transaction.
    ''' </summary>
    Public Shared Sub disableProfile()
        Dim objAcDoc As Document = Nothing
        Dim objAcLock As DocumentLock = Nothing
        Dim objTrans As Transaction = Nothing

        Try
            objAcDoc = AcadDocHandler.AcadDoc
            objAcLock = objAcDoc.LockDocument
            AcadDocHandler.EnableEvents = False

            Do
                objTrans = objAcDoc.Database.TransactionManager.StartTransaction

                Dim objEnt As DBObject
                objEnt = selectSingleCurve(objTrans, objAcDoc, vbCr & "Profil wählen: ", OpenMode.ForRead, False)
                If Not objEnt Is Nothing Then
                    Dim objProfile As HMapProfile
                    objProfile = HMapProfile.getProfileFromEnt(objTrans, objAcDoc, objEnt)
                    If Not objProfile Is Nothing Then
                        ' Answering No leaves the transaction uncommitted, so it is discarded at
                        ' the end of the pass and the profile stays unchanged.
                        If MsgBox("Profil ist nach dieser Funktion nicht mehr aktualisierbar, sind Sie sicher?", MsgBoxStyle.YesNo, "HMap-Frage") = MsgBoxResult.Yes Then
                            ' The cached data is loaded first so explodeProfile works on the
                            ' profile's current state. The commit happens only if the explode
                            ' reports success.
                            If objProfile.getCacheData(objTrans, objAcDoc, True) Then
                                If objProfile.explodeProfile(objTrans, objAcDoc) Then
                                    objTrans.Commit()
                                End If
                            Else
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Profil konnte nicht bearbeitet werden", "TORTERIO.HMap.AppGlobal.disableProfile")
                            End If
                        End If
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.disableProfile")
                    End If
                Else
                    Exit Do
                End If

                If Not objTrans Is Nothing Then
                    objTrans.Dispose()
                    objTrans = Nothing
                End If
            Loop
        Catch ex As Exception
        Finally
            If Not objTrans Is Nothing Then
                objTrans.Dispose()
                objTrans = Nothing
            End If
            If Not objAcLock Is Nothing Then
                objAcLock.Dispose()
                objAcLock = Nothing
            End If
            If Not objAcDoc Is Nothing Then
                objAcDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Moves a profile by a displacement that the user gives with two points.
    ''' </summary>
    Public Shared Sub moveProfile()
        'Stellt das Einfügepunkt des Profils auf einen andern Punkt
        Dim objAcDoc As Document = Nothing
        Dim objAcLock As DocumentLock = Nothing
        Dim objTrans As Transaction = Nothing

        Try
            objAcDoc = AcadDocHandler.AcadDoc
            objAcLock = objAcDoc.LockDocument
            AcadDocHandler.EnableEvents = False

            objTrans = objAcDoc.Database.TransactionManager.StartTransaction

            Dim objEnt As DBObject
            objEnt = selectSingleCurve(objTrans, objAcDoc, vbCrLf & "Profil wählen: ", OpenMode.ForRead, False)
            If Not objEnt Is Nothing Then
                Dim objProfile As HMapProfile
                objProfile = HMapProfile.getProfileFromEnt(objTrans, objAcDoc, objEnt)
                If Not objProfile Is Nothing Then
                    Dim prPointResult As PromptPointResult
                    ' If the first point is cancelled, nothing happens and the transaction is
                    ' rolled back in Finally.
                    prPointResult = objAcDoc.Editor.GetPoint(vbCrLf & "von Punkt: ")
                    If prPointResult.Status = PromptStatus.OK Then
                        ' Draws a dashed rubber band from the first point while the second point
                        ' is chosen.
                        Dim prPointOptions As New PromptPointOptions(vbCrLf & "nach Punkt: ")
                        prPointOptions.BasePoint = prPointResult.Value
                        prPointOptions.UseBasePoint = True
                        prPointOptions.UseDashedLine = True
                        Dim prPointResultTarget As PromptPointResult = objAcDoc.Editor.GetPoint(prPointOptions)
                        If prPointResultTarget.Status = PromptStatus.OK Then
                            'Punkt als welt koordinaten
                            Dim ptOrig As Point3d = getWcsPoint(objAcDoc, prPointResult.Value)
                            ' Both picked points go through getWcsPoint before they are
                            ' subtracted, so the displacement and InsPnt use the same coordinate
                            ' system.
                            Dim ptRef As Point3d = getWcsPoint(objAcDoc, prPointResultTarget.Value)

                            ' InsPnt is shifted by target minus origin. Example: from (10,5,0) to
                            ' (30,0,0) moves an insertion point at (100,200,0) to (120,195,0).
                            objProfile.InsPnt = objProfile.InsPnt + ptRef.GetAsVector - ptOrig.GetAsVector
                            ' The result of saveCacheData is not checked, so the commit below runs
                            ' either way.
                            objProfile.saveCacheData(objTrans, objAcDoc, True, True)
                            objTrans.Commit()
                            HMapSelection.PGSelectedObjects = Nothing
                        End If
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.updateProfile")
                End If
            End If
        Catch ex As Exception
        Finally
            If Not objTrans Is Nothing Then
                objTrans.Dispose()
                objTrans = Nothing
            End If
            If Not objAcLock Is Nothing Then
                objAcLock.Dispose()
                objAcLock = Nothing
            End If
            If Not objAcDoc Is Nothing Then
                objAcDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Writes the station distances and heights of one or more picked profiles into a
    ''' semicolon-separated text file. The drawing is only read; the transaction is never committed.
    ''' </summary>
    Public Shared Sub exportProfileToAscii()
        Dim objAcDoc As Document = Nothing
        Dim objAcLock As DocumentLock = Nothing
        Dim objTrans As Transaction = Nothing

        Try
            objAcDoc = AcadDocHandler.AcadDoc
            objAcLock = objAcDoc.LockDocument
            AcadDocHandler.EnableEvents = False

            objTrans = objAcDoc.Database.TransactionManager.StartTransaction

            'Liste aufbauen der ausgewählten Profile
            Dim colProfile As New Microsoft.VisualBasic.Collection
            ' Picks are collected until an empty pick. Non-profile picks are reported and skipped.
            Do
                Dim objEnt As DBObject
                objEnt = selectSingleCurve(objTrans, objAcDoc, vbCrLf & "Profil wählen: ", OpenMode.ForRead, False)
                If Not objEnt Is Nothing Then
                    Dim objProfile As HMapProfile
                    objProfile = HMapProfile.getProfileFromEnt(objTrans, objAcDoc, objEnt)
                    If Not objProfile Is Nothing Then
                        ' Profiles are keyed by their Key, so picking the same profile twice
                        ' exports it only once. Collection.Add would throw on a duplicate key.
                        If Not colProfile.Contains(objProfile.Key) Then
                            colProfile.Add(objProfile, objProfile.Key)
                        End If
                    Else
                        AcSendMessage(vbCr & "gewähltes Objekt ist kein Profil", True, False, True)
                    End If
                Else
                    Exit Do
                End If
            Loop

            If colProfile.Count > 0 Then
                Dim FileName As String
                FileName = ""

                ' Suggests the drawing's path with its last four characters replaced by ".txt",
                ' which expects a three-letter extension such as "plan.dwg", giving "plan.txt".
                HMapLoad.HMapMainUI.FDLG_ProfileExport_Select.FileName = Left(objAcDoc.Database.Filename, objAcDoc.Database.Filename.Length - 4) & ".txt"
                Dim dlgResult As DialogResult = HMapLoad.HMapMainUI.FDLG_ProfileExport_Select.ShowDialog()

                If dlgResult = DialogResult.OK AndAlso HMapLoad.HMapMainUI.FDLG_ProfileExport_Select.FileName <> "" Then
                    FileName = HMapLoad.HMapMainUI.FDLG_ProfileExport_Select.FileName
                End If

                If FileName <> "" Then
                    Dim bFile As Boolean = True
                    ' An existing file is overwritten only after a Yes; No skips the export
                    ' without a message.
                    If My.Computer.FileSystem.FileExists(FileName) Then bFile = MsgBox("Datei existiert bereits, überschreiben?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes

                    If bFile Then
                        Dim strAscii As String

                        'Standartheader
                        strAscii = ""
                        strAscii = strAscii & "################################################################" & vbCrLf
                        strAscii = strAscii & "# Profilausgabe in Ascii-Datei" & vbCrLf
                        ' Major and minor version numbers are padded to two digits. Example: 3 and
                        ' 7 give "03.07".
                        strAscii = strAscii & "# HMapNET Version " & Format(My.Application.Info.Version.Major, "00") & "." & Format(My.Application.Info.Version.Minor, "00") & vbCrLf
                        strAscii = strAscii & "################################################################" & vbCrLf

                        ' Each profile block starts with an empty line, then its label as one or
                        ' two lines, then one line per station.
                        For Each objProfile As HMapProfile In colProfile
                            strAscii = strAscii & vbCrLf

                            'Viele wünschen sich den Bezeichnungstext auf 2 Zeilen, weil Name und Nummer getrennt erfasst werden
                            If My.Settings.HMapPro_AsciiExportOpt_BezAs2Lines Then
                                ' With the option set, TEXT1 and TEXT2 go on separate lines;
                                ' otherwise they share one line, separated by a semicolon.
                                strAscii = strAscii & objProfile.BlRefTEXT1 & vbCrLf
                                strAscii = strAscii & objProfile.BlRefTEXT2 & vbCrLf
                            Else
                                strAscii = strAscii & objProfile.BlRefTEXT1 & ";" & objProfile.BlRefTEXT2 & vbCrLf
                            End If

                            For Each objStationInfo As HMapProfile.HMapProfilePoint In objProfile.Stations.Values
                                ' The exported distance is the station distance plus the profile's
                                ' base offset. The result is rounded to three decimals and any
                                ' comma is replaced by a period, so a comma culture gives the same
                                ' output. Example: 12.3456 + 100 gives "112.346".
                                strAscii = strAscii & Format(objStationInfo.Dist0 + objProfile.StationBaseOffset, "0.000").Replace(",", ".")
                                strAscii = strAscii & ";"
                                strAscii = strAscii & Format(objStationInfo.Height, "0.000").Replace(",", ".")
                                strAscii = strAscii & vbCrLf
                            Next
                        Next

                        ' The file is deleted first, and then WriteAllText with append False
                        ' writes the whole text in one call.
                        If My.Computer.FileSystem.FileExists(FileName) Then My.Computer.FileSystem.DeleteFile(FileName)
                        My.Computer.FileSystem.WriteAllText(FileName, strAscii, False)
                    End If
                End If
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Profil konnte nicht exportiert werden", "TORTERIO.HMap.AppGlobal.exportProfileToAscii", ex)
        Finally
            If Not objTrans Is Nothing Then
                objTrans.Dispose()
                objTrans = Nothing
            End If
            If Not objAcLock Is Nothing Then
                objAcLock.Dispose()
                objAcLock = Nothing
            End If
            If Not objAcDoc Is Nothing Then
                objAcDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user add or remove manual points on one chosen profile. The prompt switches between
    ''' an add mode and a remove mode through keywords, and each change is saved and committed in
    ''' its own transaction.
    ''' </summary>
    Public Shared Sub addManualProfilePoints()
        Dim objAcDoc As Document = Nothing
        Dim objAcLock As DocumentLock = Nothing
        Dim objTrans As Transaction = Nothing

        Try
            objAcDoc = AcadDocHandler.AcadDoc
            objAcLock = objAcDoc.LockDocument
            AcadDocHandler.EnableEvents = False

            objTrans = objAcDoc.Database.TransactionManager.StartTransaction

            Dim objEnt As DBObject
            objEnt = selectSingleCurve(objTrans, objAcDoc, vbCrLf & "Profil wählen: ", OpenMode.ForRead, False)
            Dim objProfile As HMapProfile = Nothing
            If Not objEnt Is Nothing Then
                objProfile = HMapProfile.getProfileFromEnt(objTrans, objAcDoc, objEnt)
                If objProfile Is Nothing Then
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("gewähltes Objekt ist kein updatebares Profil", "TORTERIO.HMap.AppGlobal.updateProfile")
                End If
            End If
            ' The lookup transaction is dropped once the profile object has been obtained; the
            ' editing loop below uses new transactions.
            If Not objTrans Is Nothing Then
                objTrans.Dispose()
                objTrans = Nothing
            End If

            If Not objProfile Is Nothing Then
                Dim blnDo As Boolean = True
                Dim bAdd As Boolean = True

                ' blnDo turns False when a prompt ends with any status other than a point, an
                ' entity or a keyword, for example Esc or Enter. bAdd chooses which prompt is
                ' shown.
                Do While blnDo
                    objTrans = objAcDoc.Database.TransactionManager.StartTransaction

                    If bAdd Then
                        Dim prPointOptions As New PromptPointOptions(vbCrLf & "Punkt hinzufuegen: ")
                        prPointOptions.Keywords.Add("Entfernen")
                        prPointOptions.AppendKeywordsToMessage = True

                        Dim prPointResult As PromptPointResult
                        prPointResult = objAcDoc.Editor.GetPoint(prPointOptions)
                        ' The keyword does not edit anything; it only switches the next pass to
                        ' the remove prompt.
                        If prPointResult.Status = PromptStatus.Keyword Then
                            bAdd = False
                        ElseIf prPointResult.Status = PromptStatus.OK Then
                            ' The added point is converted with getWcsPoint before it is handed to
                            ' ManualPointAdd. The commit depends only on saveCacheData.
                            Dim ptLoc As Point3d = getWcsPoint(objAcDoc, prPointResult.Value)
                            objProfile.ManualPointAdd(objTrans, objAcDoc, ptLoc)
                            If objProfile.saveCacheData(objTrans, objAcDoc, False, True) Then objTrans.Commit()
                        Else
                            blnDo = False
                        End If
                    Else
                        ' In remove mode, picking an entity gives the location; the picked entity
                        ' itself is not used.
                        Dim prEntOptions As New PromptEntityOptions("Punkt entfernen: ")
                        prEntOptions.Keywords.Add("Hinzufügen")
                        prEntOptions.AppendKeywordsToMessage = True

                        Dim prEntResult As PromptEntityResult
                        prEntResult = objAcDoc.Editor.GetEntity(prEntOptions)
                        If prEntResult.Status = PromptStatus.Keyword Then
                            bAdd = True
                        ElseIf prEntResult.Status = PromptStatus.OK Then
                            ' The pick point is passed to ManualPointRemove as returned by the
                            ' prompt.
                            Dim ptLoc As Point3d = prEntResult.PickedPoint
                            ' The commit needs both the removal and the save to succeed. Otherwise
                            ' the pass's changes are discarded when its transaction is disposed.
                            If objProfile.ManualPointRemove(objTrans, objAcDoc, ptLoc) AndAlso objProfile.saveCacheData(objTrans, objAcDoc, False, True) Then objTrans.Commit()
                        Else
                            blnDo = False
                        End If
                    End If

                    ' Each pass ends its own transaction, so a later cancel cannot undo points
                    ' that were already committed.
                    If Not objTrans Is Nothing Then
                        objTrans.Dispose()
                        objTrans = Nothing
                    End If
                Loop
            End If

        Catch ex As Exception
        Finally
            If Not objTrans Is Nothing Then
                objTrans.Dispose()
                objTrans = Nothing
            End If
            If Not objAcLock Is Nothing Then
                objAcLock.Dispose()
                objAcLock = Nothing
            End If
            If Not objAcDoc Is Nothing Then
                objAcDoc = Nothing
            End If
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

End Class
