' Menu commands that build and edit terrain models (DGM) in the active AutoCAD drawing from
' objects the user selects. Each command reads the model name from the main UI combo box, locks
' the document, prompts for a selection and reads the selected objects inside a transaction. It
' then hands the collected data to HMapDGM or TORTERIODgmRaster. The first two commands pack
' points into a flat X,Y,Z double array for HMapDGM.DGMAddPoints. The third builds a raster model
' from a Point3dCollection, with optional per-point radii from getRadiusFromBlock, and the rest
' erase raster models or add island boundaries to a picked model.
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports System
Imports System.Text
Imports System.Resources
Imports TORTERIO.HMap.Symbols
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools

Partial Public Class AppGlobal
	'--- Bereich Benutzeroberflachen ----------------------------------------------

	'--- Bereich Menuefunktionen --------------------------------------------------
	Public Shared Sub createDgmByPoints(Optional ByRef HMapSourceProperties As HMapObjects.HMapDGM = Nothing)
		' Builds or extends the named model from height-point blocks: their cached X, Y and Z are
		' read in one transaction, packed into a flat array and passed to HMapDGM. An unsaved
		' drawing has no file name, which sends control to the final Else.
		Dim mstrPathName As String = AcadDocHandler.AcadDocDB.Filename
		If mstrPathName IsNot Nothing AndAlso mstrPathName.Length > 0 Then
			Dim tmpDgmInitAvailable As Boolean = False
			' Init must succeed before any other HMapDGM call, so its result gates the whole
			' command.
			tmpDgmInitAvailable = HMapDGM.Init(AcadDocHandler.AcadAppCOM)	'4.6.0.9 Umstellung HMapGui
			If tmpDgmInitAvailable Then
				Dim DGMName As String = pHMapMainUI.COMB_DGMName.Text
				If DGMName IsNot Nothing AndAlso DGMName.Trim.Length > 0 Then
					Dim ThisDocument As Document = AcadDocHandler.AcadDoc
					' The lock is taken before the selection prompt and is released only at the
					' end of this branch, after the model has been updated.
					Dim DocumentLocker As DocumentLock = ThisDocument.LockDocument
					Dim TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing

					' Only references to the block names in HMapSymbols.BlockNames_HOEHE can be
					' picked.
					Dim selSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(ThisDocument.Editor, HMapSymbols.BlockNames_HOEHE, Nothing, True, True, vbCr & "Punkte für DGM wählen: ")
					If selSet IsNot Nothing AndAlso selSet.GetObjectIds.Length > 0 Then
						Dim hdBlocks As New Collection
						' Exceptions here are swallowed, so blocks cached before a failure stay in
						' hdBlocks and are still used below.
						Try
							TrAct = ThisDocument.Database.TransactionManager.StartTransaction
							For Each id As ObjectId In selSet.GetObjectIds
								Dim hdBlock As HMapObjects.HMapBlock = New HMapObjects.HMapBlock(id)
								If hdBlock IsNot Nothing Then
									' Blocks whose cache data cannot be read are skipped without a
									' message.
									If hdBlock.getCacheData(TrAct) Then hdBlocks.Add(hdBlock)
								End If
							Next
							TrAct.Commit()
						Catch ex As Exception
						Finally
							If TrAct IsNot Nothing Then
								TrAct.Dispose()
								TrAct = Nothing
							End If
						End Try

						If hdBlocks.Count > 0 Then
							Dim DGMListOfPoints() As Double = {}
							For Each hdBlock As HMapObjects.HMapBlock In hdBlocks
								' When the ignore-Z0 setting is on, points with an absolute Z of
								' 0.0001 or less are dropped; e.g. Z = 0.00005 is skipped and Z =
								' 0.001 is kept.
								If (Not HMapDGM.HMapDGM_Properties.HMapDGM_DGMIgnoreZ0()) OrElse (Math.Abs(hdBlock.PntZ) > 0.0001) Then
									' The array grows by one triple per point. Starting from {},
									' the upper bound is -1, so the first ReDim gives bound 2 and
									' indices 0, 1 and 2 receive X, Y and Z; the second gives
									' bound 5 and fills indices 3, 4 and 5.
									ReDim Preserve DGMListOfPoints(DGMListOfPoints.GetUpperBound(0) + 3)
									DGMListOfPoints(DGMListOfPoints.GetUpperBound(0) - 2) = hdBlock.PntX
									DGMListOfPoints(DGMListOfPoints.GetUpperBound(0) - 1) = hdBlock.PntY
									DGMListOfPoints(DGMListOfPoints.GetUpperBound(0) - 0) = hdBlock.PntZ
								End If
							Next
							' The model object is kept untyped and passed straight to
							' DGMAddPoints; Nothing counts as failure to obtain it. If the filter
							' removed every point, an empty array is still passed on.
							Dim DGM As Object = HMapDGM.DGMGetCreate(ThisDocument, DGMName, DGMName, True)
							If DGM IsNot Nothing Then
								' Success needs no message; only a False result is reported.
								If HMapDGM.DGMAddPoints(ThisDocument, DGM, DGMListOfPoints) Then
								Else
									TORTERIOAcConn.AcSendMessage("Punkte konnten nicht an das DGM übergeben werden, Abbruch", True, False, True)
								End If
							Else
								TORTERIOAcConn.AcSendMessage("DGM konnte nicht erstellt werden, Abbruch", True, False, True)
							End If
						Else
							TORTERIOAcConn.AcSendMessage("keine Punkte zur Erstellung eines DGM's verfügbar, Abbruch", True, False, True)
						End If
					Else
						TORTERIOAcConn.AcSendMessage("keine Punkte zur Erstellung eines DGM's verfügbar, Abbruch", True, False, True)
					End If
					If TrAct IsNot Nothing Then
						TrAct.Dispose()
						TrAct = Nothing
					End If
					If DocumentLocker IsNot Nothing Then
						DocumentLocker.Dispose()
						DocumentLocker = Nothing
					End If
				Else
					TORTERIOAcConn.AcSendMessage("kein Name fuer DGM angegeben", True, False, True)
				End If
			Else
				If mstrPathName Is Nothing OrElse mstrPathName.Length = 0 Then
					TORTERIOAcConn.AcSendMessage("Zeichnung muss einen gültigen Namen haben (Speichern unter...)", True, False, True)
				Else
					TORTERIOAcConn.AcSendMessage("DGM-Funktionen nicht aktiv, Abbruch", True, False, True)
				End If
			End If
		Else
			' Reached for an unsaved drawing; this message goes through the messaging service
			' rather than the command line.
			TORTERIOMessaging.MessageAdd2("Function not supported: 'createDgmByPoints'", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
		End If
	End Sub
	Public Shared Sub createDgmByPoints2()
		' Variant that reads heights from attributes. Any block may be picked; Z comes from the
		' first attribute whose tag is in a user-typed list, and X and Y come from the block's
		' insertion point. Unlike the first command, Init runs before the file name is checked.
		Dim mstrPathName As String = AcadDocHandler.AcadDocDB.Filename
		Dim tmpDgmInitAvailable As Boolean = False
		tmpDgmInitAvailable = HMapDGM.Init(AcadDocHandler.AcadAppCOM)	'4.6.0.9 Umstellung HMapGui
		'4.5.3.2
		If mstrPathName IsNot Nothing AndAlso mstrPathName.Length > 0 AndAlso
		tmpDgmInitAvailable Then
			Dim DGMName As String = pHMapMainUI.COMB_DGMName.Text
			If DGMName IsNot Nothing AndAlso DGMName.Trim.Length > 0 Then
				Dim act_doc As Document = AcadDocHandler.AcadDoc
				Dim result As Autodesk.AutoCAD.EditorInput.PromptResult = act_doc.Editor.GetString(vbCrLf & "Attributsbezeichnungen fuer Hoehenattribut: ")
				' A cancelled prompt or blank input ends the command without a message.
				If result.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
					If result.StringResult.Trim.Length > 0 Then
						' Commas and semicolons both act as tag separators.
						Dim stmp As String() = Split(result.StringResult.Trim.Replace(",", ";"), ";")
						Dim sAttributeTagsFilter As String = ""
						For Each s As String In stmp
							If s.Trim.Length > 0 Then
								sAttributeTagsFilter &= ";" & s.Trim
							End If
						Next
						' The filter is upper-cased and wrapped in semicolons so that Contains
						' matches whole tags only; e.g. input "hoehe, z" becomes ";HOEHE;Z;",
						' which contains ";Z;" but not ";ZZ;".
						sAttributeTagsFilter = sAttributeTagsFilter.ToUpper & ";"

						Dim DocumentLocker As DocumentLock = act_doc.LockDocument
						Dim TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
						' The "*" pattern allows references to any block name.
						Dim selSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(act_doc.Editor, "*", Nothing, True, True, vbCr & "Punkte für DGM wählen: ")
						If selSet IsNot Nothing AndAlso selSet.GetObjectIds.Length > 0 Then
							Dim hdBlocksToHDPntCollection As New Autodesk.AutoCAD.Geometry.Point3dCollection
							' Exceptions are swallowed, and the points collected before the
							' failure are kept. This transaction only reads and is disposed
							' without Commit.
							Try
								TrAct = AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction
								For Each id As ObjectId In selSet.GetObjectIds
									'4.6.0.7
									Dim Block As BlockReference = TORTERIOAcTools.getObjectByObjectID(TrAct, id, OpenMode.ForRead)
									' Blocks without attributes contribute no point.
									If Block.AttributeCollection IsNot Nothing AndAlso Block.AttributeCollection.Count > 0 Then
										For Each attID As ObjectId In Block.AttributeCollection
											Dim tmpAttRef As AttributeReference = TORTERIOAcTools.getObjectByObjectID(TrAct, attID, OpenMode.ForRead)
											If sAttributeTagsFilter.Contains(";" & tmpAttRef.Tag.ToUpper & ";") Then
												' Val reads the leading number after commas become
												' dots: "12,5" gives 12.5, and text without a
												' leading number gives 0, which the ignore-Z0 filter
												' may then drop.
												hdBlocksToHDPntCollection.Add(New Autodesk.AutoCAD.Geometry.Point3d(Block.Position.X, Block.Position.Y, Val(tmpAttRef.TextString.Replace(",", "."))))
												' Stopping at the first matching attribute means
												' each block yields at most one point.
												Exit For
											End If
										Next
									End If
								Next
							Catch ex As Exception
							Finally
								If TrAct IsNot Nothing Then
									TrAct.Dispose()
									TrAct = Nothing
								End If
							End Try

							If hdBlocksToHDPntCollection.Count > 0 Then
								Dim DGMListOfPoints() As Double = {}
								For Each pnt As Autodesk.AutoCAD.Geometry.Point3d In hdBlocksToHDPntCollection
									' Same ignore-Z0 filter and triple packing as in
									' createDgmByPoints.
									If (Not HMapDGM.HMapDGM_Properties.HMapDGM_DGMIgnoreZ0()) OrElse (Math.Abs(pnt.Z) > 0.0001) Then
										ReDim Preserve DGMListOfPoints(DGMListOfPoints.GetUpperBound(0) + 3)
										DGMListOfPoints(DGMListOfPoints.GetUpperBound(0) - 2) = pnt.X
										DGMListOfPoints(DGMListOfPoints.GetUpperBound(0) - 1) = pnt.Y
										DGMListOfPoints(DGMListOfPoints.GetUpperBound(0) - 0) = pnt.Z
									End If
								Next
								Dim DGM As Object = HMapDGM.DGMGetCreate(act_doc, DGMName, DGMName, True)
								If DGM IsNot Nothing Then
									If HMapDGM.DGMAddPoints(act_doc, DGM, DGMListOfPoints) Then
									Else
										TORTERIOAcConn.AcSendMessage("Punkte konnten nicht an das DGM übergeben werden, Abbruch", True, False, True)
									End If
								Else
									TORTERIOAcConn.AcSendMessage("DGM konnte nicht erstellt werden, Abbruch", True, False, True)
								End If
							Else
								TORTERIOAcConn.AcSendMessage("keine Punkte zur Erstellung eines DGM's verfügbar, Abbruch", True, False, True)
							End If
						Else
							TORTERIOAcConn.AcSendMessage("keine Punkte zur Erstellung eines DGM's verfügbar, Abbruch", True, False, True)
						End If
						If TrAct IsNot Nothing Then
							TrAct.Dispose()
							TrAct = Nothing
						End If
						If DocumentLocker IsNot Nothing Then
							DocumentLocker.Dispose()
							DocumentLocker = Nothing
						End If
					End If
				End If
			Else
				TORTERIOAcConn.AcSendMessage("kein Name fuer DGM angegeben", True, False, True)
			End If
		Else
			If mstrPathName Is Nothing OrElse mstrPathName.Length = 0 Then
				TORTERIOAcConn.AcSendMessage("Zeichnung muss einen gültigen Namen haben (Speichern unter...)", True, False, True)
			ElseIf Not tmpDgmInitAvailable Then
				TORTERIOAcConn.AcSendMessage("DGM-Funktionen nicht aktiv, Abbruch", True, False, True)
			End If
		End If
	End Sub
	Public Shared Sub createDgmByPoints3(ByVal transferBlockCircleRadiusToDGM As Boolean)
		' Builds a raster model through TORTERIODgmRaster from any selected blocks. This command
		' checks neither the drawing's file name nor HMapDGM.Init.
		Dim DGMName As String = pHMapMainUI.COMB_DGMName.Text
		If DGMName IsNot Nothing AndAlso DGMName.Trim.Length > 0 Then
			Dim act_doc As Document = AcadDocHandler.AcadDoc
			Dim DocumentLocker As DocumentLock = act_doc.LockDocument
			Dim TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing

			Dim tmpDGMSourcePoints As New Autodesk.AutoCAD.Geometry.Point3dCollection
			' The radius collection exists only when radii are requested; otherwise Nothing is
			' passed to the raster constructor.
			Dim tmpDGMSourceCircleRadius As Autodesk.AutoCAD.Geometry.DoubleCollection = Nothing
			If transferBlockCircleRadiusToDGM Then
				tmpDGMSourceCircleRadius = New Autodesk.AutoCAD.Geometry.DoubleCollection
			End If

			'---- getObjectiveBlocks
			Dim selSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(act_doc.Editor, "*", "*", True, True, "Blöcke für RasterDGM wählen: ")
			If selSet IsNot Nothing AndAlso selSet.Count > 0 Then
				Try
					TrAct = act_doc.Database.TransactionManager.StartTransaction
					For Each id As ObjectId In selSet.GetObjectIds
						Dim tmpBlk As BlockReference = TryCast(TrAct.GetObject(id, OpenMode.ForRead), BlockReference)
						' Known height blocks supply their cached X, Y and Z. Any other block
						' supplies its insertion point, whose Z becomes the height.
						If HMapSymbols.torteRioMapKnownBlock(tmpBlk.Name, False, True) Then
							Dim hdBlock As HMapObjects.HMapBlock = New HMapObjects.HMapBlock(id)
							If hdBlock IsNot Nothing Then
								' A radius is added only together with its point, which keeps the
								' two collections index-aligned: radius i belongs to point i.
								If hdBlock.getCacheData(TrAct) Then
									tmpDGMSourcePoints.Add(New Autodesk.AutoCAD.Geometry.Point3d(hdBlock.PntX, hdBlock.PntY, hdBlock.PntZ))
									'4.6.4.0
									If transferBlockCircleRadiusToDGM Then tmpDGMSourceCircleRadius.Add(getRadiusFromBlock(TrAct, id))
								End If
							End If
						Else
							tmpDGMSourcePoints.Add(tmpBlk.Position)
							If transferBlockCircleRadiusToDGM Then tmpDGMSourceCircleRadius.Add(getRadiusFromBlock(TrAct, id))
						End If
					Next
				Catch ex As Exception
					TORTERIOMessaging.MessageAdd2("Fehler bei Blockauswertung", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
					' Clearing both collections after any error makes the create step below report
					' that no points are available, instead of building from a partial set.
					tmpDGMSourcePoints = Nothing
					tmpDGMSourceCircleRadius = Nothing
				Finally
					If TrAct IsNot Nothing Then
						TrAct.Dispose()
						TrAct = Nothing
					End If
				End Try
			Else
				TORTERIOMessaging.MessageAdd2("keine Punkte zur Erstellung eines DGM's verfügbar, Abbruch", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
			End If

			'---- create DGM
			If tmpDGMSourcePoints IsNot Nothing AndAlso tmpDGMSourcePoints.Count > 0 Then
				Try
					' The reading transaction was disposed and set to Nothing in Finally, so a
					' fresh one is started here.
					If TrAct Is Nothing OrElse TrAct.IsDisposed Then
						TrAct = act_doc.Database.TransactionManager.StartTransaction
					End If
					' The first selected point, with Z set to 0, serves as the raster's start
					' point.
					Dim tmpStartPoint As New Autodesk.AutoCAD.Geometry.Point3d(tmpDGMSourcePoints.Item(0).X, tmpDGMSourcePoints.Item(0).Y, 0)
					Dim myDGM As TORTERIOAcadConn.TORTERIODgmRaster = New TORTERIOAcadConn.TORTERIODgmRaster(act_doc.Database, TrAct, DGMName, tmpStartPoint, "", "", tmpDGMSourcePoints, tmpDGMSourceCircleRadius)
					If myDGM IsNot Nothing Then
						myDGM.ShowContour = True
						' Commit follows the ShowContour setting in the same transaction as the
						' creation. On an exception the transaction is disposed without Commit.
						TrAct.Commit()
					Else
						TORTERIOMessaging.MessageAdd2("Kein RasterDGM erstellt, Abbruch", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
					End If
				Catch ex As Exception
					TORTERIOMessaging.MessageAdd2("Unbekannter Fehler beim Erstellen des Raster-DGM", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
				Finally
					If TrAct IsNot Nothing Then
						TrAct.Dispose()
						TrAct = Nothing
					End If
				End Try
			Else
				TORTERIOMessaging.MessageAdd2("keine Punkte zur Erstellung eines DGM's verfügbar, Abbruch", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
			End If

			' Errors while releasing the lock are ignored.
			Try
				If DocumentLocker IsNot Nothing Then
					DocumentLocker.Dispose()
					DocumentLocker = Nothing
				End If
			Catch ex As Exception
			End Try
		Else
			TORTERIOAcConn.AcSendMessage("kein (gültiger) Name fuer DGM angegeben", True, False, True)
		End If
	End Sub

	Private Shared Function getRadiusFromBlock(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal ObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId) As Double
		' Returns the largest circle radius in the block definition, multiplied by the reference's
		' X scale factor; e.g. circles of radius 0.5 and 1.2 with X scale 2 give 2.4. No circle, a
		' non-block object or any error gives 0. Only entities placed directly in the definition
		' are checked, and the Y and Z scales play no part.
		getRadiusFromBlock = 0
		Try
			Dim tmpBlk As Autodesk.AutoCAD.DatabaseServices.BlockReference = TryCast(TrAct.GetObject(ObjID, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockReference)
			If tmpBlk IsNot Nothing Then
				Dim tmpBlkTblRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = TrAct.GetObject(tmpBlk.BlockTableRecord, OpenMode.ForRead)
				'4.6.4.2
				For Each curOBJID As Autodesk.AutoCAD.DatabaseServices.ObjectId In tmpBlkTblRec
					' The DXF class name is checked before opening, so entities other than circles
					' are never opened.
					If curOBJID.ObjectClass.DxfName = "CIRCLE" Then
						Dim tmpCircle As Autodesk.AutoCAD.DatabaseServices.Circle = TrAct.GetObject(curOBJID, OpenMode.ForRead)
						If getRadiusFromBlock < (tmpCircle.Radius * tmpBlk.ScaleFactors.X) Then getRadiusFromBlock = (tmpCircle.Radius * tmpBlk.ScaleFactors.X)
					End If
				Next
			End If
		Catch ex As Exception
			getRadiusFromBlock = 0
		End Try
	End Function
	Public Shared Sub eraseDgmByPoints3()
		' Erases the raster models the user picks. The UI name must be non-empty for the command
		' to run, but the selection decides what is erased.
		Dim DGMName As String = pHMapMainUI.COMB_DGMName.Text
		If DGMName IsNot Nothing AndAlso DGMName.Trim.Length > 0 Then
			Dim act_doc As Document = AcadDocHandler.AcadDoc
			Dim DocumentLocker As DocumentLock = Nothing
			Dim TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
			Try
				DocumentLocker = act_doc.LockDocument
				' All erasures share this one transaction, which is committed after the loop; an
				' exception on any model discards the erasures of every model in this run.
				TrAct = act_doc.Database.TransactionManager.StartTransaction
				Dim DGMNamePattern As String = "TORTERIODgmRaster_*"   '4.6.4.2
				' Only block references whose names start with "TORTERIODgmRaster_" can be
				' selected.
				Dim selSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(act_doc.Editor, DGMNamePattern, "*", True, True, "Raster-DGM wählen: ")
				If selSet IsNot Nothing AndAlso selSet.GetObjectIds.Length > 0 Then
					For Each id As ObjectId In selSet.GetObjectIds
						' Invalid or already erased ids are skipped.
						If id.IsValid AndAlso Not id.IsErased Then
							Dim myDGM As New TORTERIOAcadConn.TORTERIODgmRaster(TrAct, id, False)
							' Only wrappers reporting isValid are erased; other selected
							' references are left alone.
							If myDGM IsNot Nothing AndAlso myDGM.isValid Then
								myDGM.eraseDGM(TrAct)
							End If
						End If
					Next
				End If
				TrAct.Commit()
			Catch ex As Exception
				TORTERIOMessaging.MessageAdd2("Fehler beim Löschen des Raster-DGM", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
			Finally
				If TrAct IsNot Nothing Then
					TrAct.Dispose()
					TrAct = Nothing
				End If
				If DocumentLocker IsNot Nothing Then
					DocumentLocker.Dispose()
					DocumentLocker = Nothing
				End If
			End Try
		Else
			TORTERIOAcConn.AcSendMessage("kein (gültiger) Name fuer DGM angegeben", True, False, True)
		End If
	End Sub


	'4.6.5.5
	Public Shared Sub createDgmIslands()
		' Adds island boundaries to a model the user picks. Without a saved drawing, a successful
		' Init or a UI name, the command returns without a message.
		Dim mstrPathName As String = AcadDocHandler.AcadDocDB.Filename
		Dim tmpDgmInitAvailable As Boolean = False
		If mstrPathName IsNot Nothing AndAlso mstrPathName.Length > 0 Then
			tmpDgmInitAvailable = HMapDGM.Init(AcadDocHandler.AcadAppCOM)	'4.6.0.9 Umstellung HMapGui
		End If

		If tmpDgmInitAvailable Then
			Dim DGMName As String = pHMapMainUI.COMB_DGMName.Text
			If DGMName IsNot Nothing AndAlso DGMName.Trim.Length > 0 Then
				Dim ThisDocument As Document = AcadDocHandler.AcadDoc
				Dim DocumentLocker As DocumentLock = Nothing
				Dim TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing

				Try
					DocumentLocker = ThisDocument.LockDocument
					TrAct = ThisDocument.TransactionManager.StartTransaction
					' selectDgm returns an ObjectId; a null or erased id means no model was
					' picked.
					Dim objidDGM As ObjectId = HMapDGM.selectDgm(TrAct, ThisDocument)
					If objidDGM.IsValid AndAlso Not objidDGM.IsErased Then
						' The curves are picked in the same transaction that HMapDGM then
						' receives.
						Dim objids As ObjectIdCollection = TORTERIOAcTools.selectMultipleCurves(TrAct, ThisDocument, "Inselpolylinien selektieren: ", "*", True, OpenMode.ForRead, True, False, True, False)
						If objids IsNot Nothing AndAlso objids.Count > 0 Then
							' Commit happens only on success. On False or an exception the
							' transaction is disposed without Commit, so the changes made through
							' it are discarded.
							If HMapDGM.setDGMBorder_AddIslands(TrAct, objidDGM, objids) Then
								TrAct.Commit()
							Else
								TORTERIOAcConn.AcSendMessage("DGM konnte nicht erstellt werden (1), Abbruch", True, False, True)
							End If
						Else
							TORTERIOAcConn.AcSendMessage("Keine (gültigen) Grenzelemente gewählt, Abbruch", True, False, True)
						End If
					Else
						TORTERIOAcConn.AcSendMessage("Kein DGM gewählt, Abbruch", True, False, True)
					End If
				Catch ex As Exception
					TORTERIOMessaging.MessageAdd("Fehler bei Gelaendeerstellung aus Flaechen", "TORTERIO.HMap.AppGlobal.createDgmIslands", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
				Finally
					If TrAct IsNot Nothing Then
						TrAct.Dispose()
						TrAct = Nothing
					End If
					If DocumentLocker IsNot Nothing Then
						DocumentLocker.Dispose()
						DocumentLocker = Nothing
					End If
				End Try
			End If
		End If
	End Sub
	Public Shared Sub createDGMIslandsOfIslands()
		' Same flow and gates as createDgmIslands, except that setDGMBorder_AddIslandIslands
		' receives the picked curves and the failure message differs.
		Dim mstrPathName As String = AcadDocHandler.AcadDocDB.Filename
		Dim tmpDgmInitAvailable As Boolean = False
		If mstrPathName IsNot Nothing AndAlso mstrPathName.Length > 0 Then
			tmpDgmInitAvailable = HMapDGM.Init(AcadDocHandler.AcadAppCOM)	'4.6.0.9 Umstellung HMapGui
		End If

		If tmpDgmInitAvailable Then
			Dim DGMName As String = pHMapMainUI.COMB_DGMName.Text
			If DGMName IsNot Nothing AndAlso DGMName.Trim.Length > 0 Then
				Dim ThisDocument As Document = AcadDocHandler.AcadDoc
				Dim DocumentLocker As DocumentLock = Nothing
				Dim TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing

				Try
					DocumentLocker = ThisDocument.LockDocument
					TrAct = ThisDocument.TransactionManager.StartTransaction
					Dim objidDGM As ObjectId = HMapDGM.selectDgm(TrAct, ThisDocument)
					If objidDGM.IsValid AndAlso Not objidDGM.IsErased Then
						Dim objids As ObjectIdCollection = TORTERIOAcTools.selectMultipleCurves(TrAct, ThisDocument, "Insel-Insel-Polylinien selektieren: ", "*", True, OpenMode.ForRead, True, False, True, False)
						If objids IsNot Nothing AndAlso objids.Count > 0 Then
							' Commit only when HMapDGM reports success; otherwise the
							' transaction's changes are discarded in Finally.
							If HMapDGM.setDGMBorder_AddIslandIslands(TrAct, objidDGM, objids) Then
								TrAct.Commit()
							Else
								TORTERIOAcConn.AcSendMessage("Fehler bei Einrechnen von Insel-Insel-Objekten, Abbruch", True, False, True)
							End If
						Else
							TORTERIOAcConn.AcSendMessage("Keine (gültigen) Grenzelemente gewählt, Abbruch", True, False, True)
						End If
					Else
						TORTERIOAcConn.AcSendMessage("Kein DGM gewählt, Abbruch", True, False, True)
					End If
				Catch ex As Exception
					TORTERIOMessaging.MessageAdd("Fehler bei Gelaendeerstellung aus Flaechen", "TORTERIO.HMap.AppGlobal.createDGMIslandsOfIslands", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
				Finally
					If TrAct IsNot Nothing Then
						TrAct.Dispose()
						TrAct = Nothing
					End If
					If DocumentLocker IsNot Nothing Then
						DocumentLocker.Dispose()
						DocumentLocker = Nothing
					End If
				End Try
			End If
		End If
	End Sub

End Class
