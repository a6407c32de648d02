' Provides AutoCAD commands for grouping traffic sign blocks, logging in and out of the traffic
' database in two variants, querying, saving and deleting sign objects in that database, and
' switching sign symbols between colour and grey. The drawing commands share one pattern: they
' take the active document, lock it, run their edits in a transaction, and dispose the transaction
' and lock in Finally. Disposing a transaction that was not committed throws away its changes.
' Each login and logout routine ends by refreshing the enabled state of the panel controls. The
' database routines turn off document events while they run and restore the previous setting
' afterwards.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.DocKM.Tools.Functions
Imports TORTERIO.HMap.HMapVerkDB2.VerkehrObjFunctions
Imports TORTERIO.TORTERIOTools.TORTERIOTextLesbar
Imports F_esriFunctionsNew
Imports System.Linq
Imports TORTERIO.HMap.HMapVerkDB2
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools

Partial Public Class AppGlobal

	''' <summary>
	'''    ''' Liste erstes Group-Einfüge-Block einsetzen
	''' </summary>
	Sub drawVzGroupBlock()
		' These are declared outside the Try so that Finally can dispose whichever of them were
		' created, even when an exception is thrown part way through.
		Dim oDoc As Document = Nothing
		Dim oDocLock As DocumentLock = Nothing
		Dim oModSpaceRead As BlockTableRecord = Nothing
		Dim oTrans As Transaction = Nothing
		Try
			oDoc = AcadDocHandler.AcadDoc
			oDocLock = oDoc.LockDocument

			Dim oVzGrpRef As BlockReference = Nothing
			Dim groupBlockChosen As Boolean = False
			' Each pass runs in its own transaction. Once a group block is chosen, or Enter
			' creates a new one, later passes only ask for traffic sign blocks and add each one to
			' the same oVzGrpRef. The loop ends when no sign is selected or the group insert
			' fails.
			Do
				oTrans = oDoc.Database.TransactionManager.StartTransaction
				If groupBlockChosen = False Then
					oVzGrpRef = CType(TORTERIOAcTools.selectSingle_byGeomName(oTrans, oDoc, "bestehenden Gruppierungsblock wählen (Enter für neu erstellen): ", GetType(BlockReference).ToString, OpenMode.ForRead, True), BlockReference)
					If oVzGrpRef IsNot Nothing Then
						' The name check is case-insensitive, so "vt_vz_vz00_group_a" is accepted.
						' If another block is picked, the flag stays False, the empty transaction
						' is committed and the user is asked again for a group block.
						groupBlockChosen = TORTERIOAcTools.getBlockName(oTrans, oVzGrpRef).ToUpper.StartsWith("VT_VZ_VZ00_GROUP")
					Else
						'neuer Gruppierungsblock
						groupBlockChosen = True
					End If

				End If

				' If oVzGrpRef is still Nothing at this point, drawGroupBlRef creates the group
				' block. Its return value replaces oVzGrpRef, so the next sign joins that group.
				If groupBlockChosen Then
					Dim oVzRef As BlockReference = CType(TORTERIOAcTools.selectSingle_byGeomName(oTrans, oDoc, "Verkehrszeichenblock wählen: ", GetType(BlockReference).ToString, OpenMode.ForRead, True), BlockReference)
					If oVzRef IsNot Nothing Then


						oModSpaceRead = TORTERIOAcTools.getModelSpace(oTrans, oDoc.Database, OpenMode.ForWrite)

						Dim sBlName As String = "VT_VZ_VZ00_GROUP"
						oVzGrpRef = HMapVerkDB.HMapSkatInt.BlNames.BlInsDefItem.drawGroupBlRef(oDoc, oTrans, oModSpaceRead, sBlName, oVzRef, oVzGrpRef, Nothing, -1, False)

						If oVzGrpRef IsNot Nothing Then
							TORTERIOAcTools.setObjectDrawOrder(oDoc, oVzGrpRef.ObjectId)
						Else
							TORTERIOMessaging.MessageAdd("Fehler bei Einsetzen des Gruppierungs-Blocks ('VT_VZ_VZ00_Group')", "TORTERIO.HMap.AppGlobal.drawVzGroupBlock")
							' Leaving the loop here skips the commit, so Finally disposes this
							' pass's transaction and its changes are lost. Signs committed in
							' earlier passes stay in the drawing.
							Exit Do
						End If
					Else
						Exit Do
					End If
				End If

				' Committing each pass keeps every sign grouped so far, even if a later pass fails
				' or throws.
				oTrans.Commit()
				oTrans.Dispose()
				oTrans = Nothing
			Loop
		Catch ex As Exception
			TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.AppGlobal.drawVzGroupBlock", ex)
		Finally
			If oTrans IsNot Nothing Then
				oTrans.Dispose()
				oTrans = Nothing
			End If
			If oDocLock IsNot Nothing Then
				oDocLock.Dispose()
				oDocLock = Nothing
			End If
			' This only clears the local reference; the document itself is not closed.
			If oDoc IsNot Nothing Then oDoc = Nothing

		End Try
	End Sub

	''' <summary>
	''' Zonen-Ende-Block am gewählten Gruppierungsblock einsetzen
	''' </summary>
	Sub drawVzGroupEndBlock()
		Dim oDoc As Document = Nothing
		Dim oDocLock As DocumentLock = Nothing
		Dim oModSpaceRead As BlockTableRecord = Nothing
		Dim oTrans As Transaction = Nothing
		Try
			oDoc = AcadDocHandler.AcadDoc
			oDocLock = oDoc.LockDocument

			Dim oVzGrpRef As BlockReference = Nothing
			Dim groupBlockChosen As Boolean = False
			' groupBlockChosen is never set to True here, so every pass asks for a group block. A
			' successful insert commits and leaves the loop. A wrong block or a failed insert
			' shows a message, commits at the end of the loop and asks again. Selecting nothing
			' ends the command.
			Do
				oTrans = oDoc.Database.TransactionManager.StartTransaction
				If groupBlockChosen = False Then
					oVzGrpRef = CType(TORTERIOAcTools.selectSingle_byGeomName(oTrans, oDoc, "bestehenden Gruppierungsblock wählen: ", GetType(BlockReference).ToString, OpenMode.ForRead, True), BlockReference)
					If oVzGrpRef IsNot Nothing Then
						If TORTERIOAcTools.getBlockName(oTrans, oVzGrpRef).ToUpper.StartsWith("VT_VZ_VZ00_GROUP") Then
							oModSpaceRead = TORTERIOAcTools.getModelSpace(oTrans, oDoc.Database, OpenMode.ForWrite)
							Dim sBlFullName As String
							' The result is Nothing or empty when the block cannot be found in the
							' symbol paths, which leads to the "nicht gefunden" message below.
							sBlFullName = TORTERIOAcTools.BlockNameToFullName(oTrans, oDoc, "VT_VZ_VZ00_Group_ZoneEnd", HMapVerkDB.HMapVerkDBMain.getHMapVerkehrSymbPaths, True)

							If sBlFullName IsNot Nothing AndAlso sBlFullName.Length > 0 Then

								' The zone-end block copies the group block's position, layer,
								' scale and rotation, so it sits exactly on the group block.
								Dim rc As RetCode = TORTERIOAcTools.BlockRefInsert(oTrans, oDoc, oModSpaceRead, sBlFullName, oVzGrpRef.Position,
																							 oVzGrpRef.LayerId, oVzGrpRef.ScaleFactors, oVzGrpRef.Rotation, True)
								If rc.IsValid Then
									' After this commit, Finally still disposes the transaction;
									' that is harmless once it has been committed.
									oTrans.Commit()
									Exit Do
								Else
									TORTERIOMessaging.MessageAdd("Fehler bei Einsetzen des Zonen-Ende-Blocks ('VT_VZ_VZ00_Group_ZoneEnd')", "TORTERIO.HMap.AppGlobal.drawVzGroupEndBlock")
								End If
							Else
								TORTERIOMessaging.MessageAdd("Block 'VT_VZ_VZ00_Group_ZoneEnd' nicht gefunden", "TORTERIO.HMap.AppGlobal.drawVzGroupEndBlock")
							End If
						Else
							TORTERIOAcConn.AcSendMessage("Kein GruppierungsBlock gewählt", True, , True)
						End If

					Else
						TORTERIOAcConn.AcSendMessage("Kein Block gewählt", True, , True)
						Exit Do
					End If

				End If

				oTrans.Commit()
				oTrans.Dispose()
				oTrans = Nothing
			Loop
		Catch ex As Exception
			TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.AppGlobal.drawVzGroupEndBlock", ex)
		Finally
			If oTrans IsNot Nothing Then
				oTrans.Dispose()
				oTrans = Nothing
			End If
			If oDocLock IsNot Nothing Then
				oDocLock.Dispose()
				oDocLock = Nothing
			End If
			If oDoc IsNot Nothing Then oDoc = Nothing

		End Try
	End Sub

	''' <summary>
	''' The transaction is committed only when createObj returns an object. Otherwise Finally
	''' disposes it and anything createObj had already written is discarded.
	''' </summary>
	Public Shared Sub addVerkehrObj_ParkplatzFlaeche()
		Dim oDoc As Document = Nothing
		Dim oDocLock As DocumentLock = Nothing
		Dim oTrans As Transaction = Nothing
		Try
			oDoc = AcadDocHandler.AcadDoc
			oDocLock = oDoc.LockDocument
			oTrans = oDoc.Database.TransactionManager.StartTransaction

			Dim obj As HMapObjects.HMapVerkParkplatzFlaeche = HMapObjects.HMapVerkParkplatzFlaeche.createObj(oTrans, oDoc)
			If obj IsNot Nothing Then
				oTrans.Commit()
			End If

		Catch ex As Exception
			TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.AppGlobal.addVerkehrObj_ParkplatzFlaeche", ex)
		Finally

			If oTrans IsNot Nothing Then
				oTrans.Dispose()
				oTrans = Nothing
			End If
			If oDocLock IsNot Nothing Then
				oDocLock.Dispose()
				oDocLock = Nothing
			End If
			If oDoc IsNot Nothing Then oDoc = Nothing
		End Try
	End Sub

	Public Shared Sub explodeParkplatzFlaeche()
		explodeSig("HMapSig", True)
	End Sub

	''' <summary>
	''' A login is attempted only when the interface is installed and enabled and its DLL is not
	''' already running. The control refresh at the end runs in every case, including after an
	''' exception.
	''' </summary>
	Public Shared Sub HMapVerkDB_Login()
		Dim bLogged As Boolean = False
		Try
			If HMapVerkDB_IsInstalled() Then
				If HMapVerkDB.HMapVerkDBMain.DllIsRunning = False Then

					Dim iMaxAnzLogin As Integer = 5
					Dim i As Integer = 1

					' i starts at 1 and the loop runs while i < 5, so there are at most four
					' attempts. If getLoginData returns False, the loop stops at once; every
					' failed Login is followed by a Logout before the next try.
					While i < iMaxAnzLogin

						If HMapVerkDB.HMapVerkDBMain.getLoginData Then
							bLogged = HMapVerkDB.HMapVerkDBMain.Login
						Else
							Exit While
						End If
						i += 1
						If bLogged Then
							Exit While
						Else
							HMapVerkDB.HMapVerkDBMain.Logout()
						End If
					End While

					' This message appears once, after all attempts have failed or the login
					' dialog returned False. It is not shown when the DLL was already running.
					If bLogged = False Then
						MsgBox("Login zu VerkehrDB fehlerhaft, Abbruch", MsgBoxStyle.Critical)
					End If
				End If
			End If
		Catch ex As Exception
			MsgBox("Login zu VerkehrDB fehlerhaft (2), Abbruch", MsgBoxStyle.Critical)
		Finally
		End Try

		'Disable bzw. Enable der Bedienelemente
		setEnableState()
	End Sub
	''' <summary>
	''' The function name serves as the return variable. The result is True only when the setting
	''' reports the interface as installed and DllIsEnabled is also True.
	''' </summary>
	Private Shared Function HMapVerkDB_IsInstalled() As Boolean
		HMapVerkDB_IsInstalled = UC_HMapConfig.HMapSettings_VerkehrDBInterface.HMapVerkDB_IsInstalled
		If HMapVerkDB_IsInstalled Then
			If HMapVerkDB.HMapVerkDBMain.DllIsEnabled Then
				HMapVerkDB_IsInstalled = True
			Else
				HMapVerkDB_IsInstalled = False
			End If
		End If
	End Function

	''' <summary>
	''' myFinalize is called only when HMapVerkDB_IsInstalled is True. The controls are refreshed
	''' whether or not the logout threw.
	''' </summary>
	Public Shared Sub HMapVerkDB_LogOut()
		Try
			If HMapVerkDB_IsInstalled() Then
				HMapVerkDB.HMapVerkDBMain.myFinalize()
			End If
		Catch ex As Exception
			MsgBox("Logout von VerkehrDB fehlerhaft, Abbruch", MsgBoxStyle.Critical)
		End Try

		'Disable bzw. Enable der Bedienelemente
		setEnableState()
	End Sub

	''' <summary>
	''' Login controls are enabled only while disconnected. Logout controls, controls with any other
	''' tag and untagged controls are enabled only while connected. "HMapSkatDB_Msg" controls are
	''' always enabled. Any exception is swallowed, so a failure while refreshing the panel never
	''' reaches the caller.
	''' </summary>
	Private Shared Sub setEnableState()
		Try

			' This is True only when the interface is installed and enabled and its DLL is
			' running.
			Dim bDis As Boolean = (HMapVerkDB_IsInstalled() AndAlso HMapVerkDB.HMapVerkDBMain.DllIsRunning)

			If HMapLoad.HMapMainUI IsNot Nothing Then
				For Each c As Control In HMapLoad.HMapMainUI.PAN_HMapSkatDB.Controls
					If c.Tag IsNot Nothing Then
						Select Case c.Tag.ToString
							Case "HMapSkatDB_Login"
								c.Enabled = Not bDis
							Case "HMapSkatDB_Logout"
								c.Enabled = bDis
							Case "HMapSkatDB_Msg"
								c.Enabled = True
							Case Else
								c.Enabled = bDis
						End Select
					Else
						c.Enabled = bDis
					End If
				Next
			End If


		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' This uses the same four-attempt loop as HMapVerkDB_Login. Setting values 2 and 3 pass
	''' identical arguments to doLogin; with any other value, bLogged stays False and the attempt
	''' counts as failed.
	''' </summary>
	Public Shared Sub HMapVerkDB2_Login()
		Dim bLogged As Boolean = False
		Try

			Dim iMaxAnzLogin As Integer = 5
			Dim i As Integer = 1

			While i < iMaxAnzLogin
				If HMapVerkDB2.DBConn.getLoginData() Then
					If My.Settings.HMapVerk_UseProgVersion = 2 Then
						bLogged = HMapVerkDB2.DBConn.doLogin(VerkehrConfig.DBConn_ConnectionString, VerkehrConfig.DBConn_UserName, VerkehrConfig.DBConn_UserPWD, My.Settings.HMapSymbolDir, My.Settings.TORTERIOAcadAppsPath)
					ElseIf My.Settings.HMapVerk_UseProgVersion = 3 Then
						bLogged = HMapVerkDB2.DBConn.doLogin(VerkehrConfig.DBConn_ConnectionString, VerkehrConfig.DBConn_UserName, VerkehrConfig.DBConn_UserPWD, My.Settings.HMapSymbolDir, My.Settings.TORTERIOAcadAppsPath)
					End If
				Else
					' A False result from getLoginData ends the loop without the error message.
					bLogged = False
					Exit While
				End If

				i += 1
				If bLogged Then
					Exit While
				Else
					' Each failed attempt shows its own message and then logs out.
					' HMapVerkDB2_LogOut also refreshes the controls before the next try.
					MsgBox("Login zu VerkehrDB fehlerhaft, Abbruch", MsgBoxStyle.Critical)
					HMapVerkDB2_LogOut()
				End If
			End While

		Catch ex As Exception
			MsgBox("Login zu VerkehrDB fehlerhaft (2), Abbruch", MsgBoxStyle.Critical)
		Finally
		End Try

		'Disable bzw. Enable der Bedienelemente
		setEnableState2()
	End Sub

	Public Shared Sub HMapVerkDB2_LogOut()
		Try
			HMapVerkDB2.DBConn.doLogout()
		Catch ex As Exception
			MsgBox("Logout von VerkehrDB fehlerhaft, Abbruch", MsgBoxStyle.Critical)
		End Try

		'Disable bzw. Enable der Bedienelemente
		setEnableState2()
	End Sub

	''' <summary>
	''' The enable rules are the same as in setEnableState, but here they depend only on
	''' DBConn.LoginActive, with no installation check.
	''' </summary>
	Private Shared Sub setEnableState2()
		Try
			If HMapLoad.HMapMainUI IsNot Nothing Then
				For Each c As Control In HMapLoad.HMapMainUI.PAN_HMapSkatDB.Controls
					If c.Tag IsNot Nothing Then
						Select Case c.Tag.ToString
							Case "HMapSkatDB_Login"
								c.Enabled = Not HMapVerkDB2.DBConn.LoginActive
							Case "HMapSkatDB_Logout"
								c.Enabled = HMapVerkDB2.DBConn.LoginActive
							Case "HMapSkatDB_Msg"
								c.Enabled = True
							Case Else
								c.Enabled = HMapVerkDB2.DBConn.LoginActive
						End Select
					Else
						c.Enabled = HMapVerkDB2.DBConn.LoginActive
					End If
				Next
			End If


		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Nothing happens unless a login is active. Events are off during the query, and Finally
	''' restores their earlier value even if the query throws.
	''' </summary>
	Public Shared Sub HMapVerkDB2_VZQueryFromDB()
		Dim bEnableEvents As Boolean = AcadDocHandler.EnableEvents
		Try
			If HMapVerkDB2.DBConn.LoginActive Then
				AcadDocHandler.EnableEvents = False

				getVzFromDB(True, False, My.Settings.HMapSymbolDir, My.Settings.TORTERIOAcadAppsPath)
			End If


		Catch ex As Exception
			' An exception whose Message is empty is swallowed without a dialog.
			If ex.Message <> "" Then MsgBox("Abfragen von VerkehrDB fehlerhaft, Abbruch" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
		Finally
			AcadDocHandler.EnableEvents = bEnableEvents
		End Try
	End Sub


	''' <summary>
	''' VZ-Objekte in der DB sichern
	''' </summary>
	Public Shared Sub HMapVerkDB2_VzSave()
		' This follows the same guard and event-restore pattern as HMapVerkDB2_VZQueryFromDB, with
		' saveToDB as the only action.
		Dim bEnableEvents As Boolean = AcadDocHandler.EnableEvents
		Try
			If HMapVerkDB2.DBConn.LoginActive Then
				AcadDocHandler.EnableEvents = False

				HMapVerkDB2.DBConn.saveToDB()

			End If


		Catch ex As Exception
			If ex.Message <> "" Then MsgBox("Sichern in VerkehrDB fehlerhaft, Abbruch" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
		Finally
			AcadDocHandler.EnableEvents = bEnableEvents
		End Try

	End Sub

	''' <summary>
	''' VZ-Objekte in der DB löschen
	''' </summary>
	Public Shared Sub HMapVerkDB2_VZDelete()
		' This follows the same guard and event-restore pattern, with deleteFromDB as the only
		' action.
		Dim bEnableEvents As Boolean = AcadDocHandler.EnableEvents
		Try
			If HMapVerkDB2.DBConn.LoginActive Then
				AcadDocHandler.EnableEvents = False

				HMapVerkDB2.DBConn.deleteFromDB()

			End If

		Catch ex As Exception
			If ex.Message <> "" Then MsgBox("Löschen in VerkehrDB fehlerhaft, Abbruch" & vbNewLine & ex.Message, MsgBoxStyle.Critical)
		Finally
			AcadDocHandler.EnableEvents = bEnableEvents
		End Try

	End Sub

	Public Shared Sub HMapVerkehr_ColorToGrey()
		HMapVerkehr_convertColor(False)
	End Sub

	Public Shared Sub HMapVerkehr_GreyToColor()
		HMapVerkehr_convertColor(True)
	End Sub

	''' <summary>
	''' With ToColor True, only grey objects are converted; with False, only colour objects. Objects
	''' in any other GreyState are skipped and not counted. The single transaction is committed
	''' once, even if some conversions failed. For example, 6 grey objects with ToColor True and 5
	''' successes reports "5 Blöcke konvertiert, 1 konnten nicht konvertiert werden".
	''' </summary>
	Private Shared Sub HMapVerkehr_convertColor(ToColor As Boolean)
		' The message ID is saved first so that, at the end, only the messages added during this
		' run are shown.
		Dim msgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
		Dim oDoc As Document = Nothing
		Dim oDocLock As DocumentLock = Nothing
		Dim oTrans As Transaction = Nothing

		Dim bEnableEvents As Boolean = AcadDocHandler.EnableEvents
		' Events stay off for the whole conversion. They are switched back on after the Try, which
		' every path reaches because Catch handles all exceptions.
		AcadDocHandler.EnableEvents = False

		Try
			' This uses the MDI active document directly instead of AcadDocHandler.AcadDoc.
			oDoc = Core.Application.DocumentManager.MdiActiveDocument
			oDocLock = oDoc.LockDocument
			oTrans = oDoc.TransactionManager.StartTransaction

			' If the module is disabled, or no objects are found, the transaction is never
			' committed and Finally discards it.
			If ModuleEnabled_VerkehrDB Then

				Dim doList As HMapVerkDB2.VerkehrObjects = HMapVerkDB2.VerkehrObjFunctions.getObjectsFromDWG(oDoc, oTrans, True, False)
				If doList IsNot Nothing AndAlso doList.Count > 0 Then
					Dim cnt_succ As Integer = 0
					Dim cnt_errors As Integer = 0
					For Each oVerkObj As VerkehrObj_Base In doList.VerkehrObjArr
						If oVerkObj.isGreySymbol2D = VerkehrObj_Base.GreyState.isGrey AndAlso ToColor Then
							If oVerkObj.convertToColor2D(oDoc, oTrans, My.Settings.HMapSymbolDir, My.Settings.TORTERIOAcadAppsPath, True) Then
								cnt_succ += 1
							Else
								cnt_errors += 1
							End If
						ElseIf oVerkObj.isGreySymbol2D = VerkehrObj_Base.GreyState.isColor AndAlso Not ToColor Then
							If oVerkObj.convertToGrey2D(oDoc, oTrans, My.Settings.HMapSymbolDir, My.Settings.TORTERIOAcadAppsPath, True) Then
								cnt_succ += 1
							Else
								cnt_errors += 1
							End If
						End If
					Next
					oTrans.Commit()
					TORTERIOAcConn.AcSendMessage(vbNewLine & cnt_succ.ToString & " Blöcke konvertiert, " & cnt_errors.ToString & " konnten nicht konvertiert werden", True, True, True)
				Else
					TORTERIOMessaging.MessageAdd("Keine Verkehrszeichen in der aktuellen Zeichnung gefunden, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_convertColor")
				End If

			Else
				TORTERIOMessaging.MessageAdd("Modul VerkehrDB ist nicht aktiviert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_convertColor")
			End If

		Catch ex As Exception
			TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal", ex)
		Finally
			If oTrans IsNot Nothing Then
				oTrans.Dispose()
				oTrans = Nothing
			End If
			If oDocLock IsNot Nothing Then
				oDocLock.Dispose()
				oDocLock = Nothing
			End If
		End Try

		' Messages are shown only when this run added new ones. Messages from before the call are
		' left out because display starts from msgID.
		If msgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.ALL) Then TORTERIOTools.TORTERIOMessaging.MessagesShow(msgID, TORTERIOMessaging.MsgTypes.ALL)
		AcadDocHandler.EnableEvents = bEnableEvents
	End Sub

End Class
