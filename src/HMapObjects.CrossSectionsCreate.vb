' Builds a set of cross sections along a polyline axis picked by the user and draws them into a
' block. createNew runs as a chain of stages guarded by one myOK flag, and once a stage fails
' every later stage is skipped. The stages are: pick and flatten the axis, prompt for the station
' range, interval, widths and base point, then create or empty the target block. After that it
' makes one QPCrossSectionItem per station, gives each item the drawing's DGM ids, and has each
' item draw its lines and diagrams into the block record. The -1 field values mean "unset", and
' they decide which prompt defaults are offered.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Imports System.Runtime.CompilerServices

Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects


#Region "HMapSignatures"


	Partial Public Class HMapCrossSections
		Inherits HMapObjectBase

		''' <summary>
		''' Starting station
		''' </summary>
		Public pStartStation As Double = -1
		''' <summary>
		''' End station
		''' </summary>
		Public pEndStation As Double = -1
		''' <summary>
		''' Distance of cross sections
		''' </summary>
		Public pIntervalDistance As Double = -1
		''' <summary>
		''' Width of cross section (left and right)
		''' </summary>
		Public pWidthLeft As Double = -1
		''' <summary>
		''' Width of cross section (left and right)
		''' </summary>
		Public pWidthRight As Double = -1
		''' <summary>
		''' Distance between diagrams in X-direction
		''' </summary>
		Public pDiagramDistX As Double = -1
		''' <summary>
		''' Distance between diagrams in Y-direction
		''' </summary>
		Public pDiagramDistY As Double = -1


		Public Sub New(ByRef ParentClassType As Type)
			MyBase.New(ParentClassType)
		End Sub

		''' <summary>
		''' Disposes the slave id collection and clears it before running the base finalization, so
		''' a second call finds Nothing and skips the Dispose.
		''' </summary>
		Public Overloads Sub myFinalizes()

			If pSlaveObjectIDs IsNot Nothing Then
				pSlaveObjectIDs.Dispose()
				pSlaveObjectIDs = Nothing
			End If

			Me.myFinalize()
		End Sub


		''' <summary>
		''' Puts every parameter back to the -1 "unset" value, which createNew reads as "use the
		''' built-in default".
		''' </summary>
		Public Function getDefaults() As Boolean
			Dim myret As Boolean = True

			Try
				pStartStation = -1
				pEndStation = -1
				pIntervalDistance = -1
				pWidthLeft = -1
				pWidthRight = -1
				pDiagramDistX = -1
				pDiagramDistY = -1

			Catch ex As System.Exception
				myret = False
			End Try

			Return myret

		End Function


#Region "create CrossSection object"


		Public Shared Function createNew(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As HMapCrossSections

			' create new CrossSections object

			Dim CurSects As HMapCrossSections = Nothing

			Dim myOK As Boolean = True
			Dim myMsg As String = ""

			Dim myAlignCurve As Curve = Nothing
			Dim myAlignCurveProj As Curve = Nothing

			' get axis alignment curve
			myAlignCurve = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Achse wählen: ", OpenMode.ForRead, False)

			' Only entities whose COM object name contains POLY are accepted, so lines and arcs
			' are rejected. All stations are measured on the copy projected onto the Z=0 plane, so
			' an inclined axis still yields its plan length.
			If myAlignCurve IsNot Nothing AndAlso CType(myAlignCurve.AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).ObjectName.ToUpper Like "*POLY*" Then
				' get Proj to Z=0
				myAlignCurveProj = myAlignCurve.GetProjectedCurve(New Plane(), New Vector3d(0, 0, 1))

				' new cross sections object
				CurSects = New HMapObjects.HMapCrossSections(GetType(HMapObjects.HMapCrossSections))

				' Compares only the start and end heights of the unprojected curve. A mismatch
				' only prints a warning and the command goes on.
				If Math.Abs(myAlignCurve.StartPoint.Z - myAlignCurve.EndPoint.Z) > 0.0001 Then
					TORTERIOAcConn.AcSendMessage(vbCrLf & "Das Achselement sollte auf Z=0 gezeichnet sein, anderenfalls kommen ungültige Längen im Profil zustande", True, False, True)
				End If


				myOK = True
			Else
				TORTERIOMessaging.MessageAdd2("Kein od. kein gültiges Element für Achse gewählt, Funktion abgebrochen", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
				myOK = False
			End If

			If myOK = True Then


				' start and end station for intervals
				Dim pDistOpts0 As New PromptDistanceOptions("Start der Intervallrechnung bei Station: ")
				pDistOpts0.UseDefaultValue = True
				pDistOpts0.AllowNegative = False
				pDistOpts0.AllowNone = False
				pDistOpts0.AllowZero = True

				' CurSects was just constructed, so pStartStation is still -1 here and the default
				' resolves to 0. The other branches only matter if the fields were already set.
				If CurSects.pStartStation < 0 Then
					pDistOpts0.DefaultValue = 0
				ElseIf CurSects.pStartStation > myAlignCurveProj.GetDistanceAtParameter(myAlignCurveProj.EndParam) Then
					pDistOpts0.DefaultValue = 0
				Else
					pDistOpts0.DefaultValue = CurSects.pStartStation
				End If

				Dim myDistRes0 As PromptDoubleResult = AcadDoc.Editor.GetDistance(pDistOpts0)

				' The start must lie strictly before the end of the projected axis. On an axis 250
				' long, 249.9 is accepted and 250 aborts.
				If myDistRes0 IsNot Nothing AndAlso myDistRes0.Status = PromptStatus.OK AndAlso myDistRes0.Value < myAlignCurveProj.GetDistanceAtParameter(myAlignCurveProj.EndParam) Then
					CurSects.pStartStation = myDistRes0.Value
				Else
					TORTERIOMessaging.MessageAdd2("Eingabe für Start/Station der Intervallrechnung ungültig, Funktion abgebrochen", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
					myOK = False
				End If

			End If

			If myOK = True Then

				Dim pDistOpts01 As New PromptDistanceOptions("Ende der Intervallrechnung bei Station: ")
				pDistOpts01.UseDefaultValue = True
				pDistOpts01.AllowNegative = False
				pDistOpts01.AllowNone = False
				pDistOpts01.AllowZero = False
				If CurSects.pEndStation < 0 Then
					pDistOpts01.DefaultValue = myAlignCurveProj.GetDistanceAtParameter(myAlignCurveProj.EndParam)
				ElseIf CurSects.pEndStation > myAlignCurveProj.GetDistanceAtParameter(myAlignCurveProj.EndParam) Then
					pDistOpts01.DefaultValue = myAlignCurveProj.GetDistanceAtParameter(myAlignCurveProj.EndParam)
				Else
					pDistOpts01.DefaultValue = CurSects.pEndStation
				End If

				Dim myDistRes01 As PromptDoubleResult = AcadDoc.Editor.GetDistance(pDistOpts01)

				' Unlike the start, the end may equal the axis length exactly. No check against
				' the start is made here, but a start past the end yields no stations later and
				' ends in the Count check.
				If myDistRes01 IsNot Nothing AndAlso myDistRes01.Status = PromptStatus.OK AndAlso myDistRes01.Value <= myAlignCurveProj.GetDistanceAtParameter(myAlignCurveProj.EndParam) Then
					CurSects.pEndStation = myDistRes01.Value
				Else
					TORTERIOMessaging.MessageAdd2("Eingabe für Ende/Station der Intervallrechnung ungültig, Funktion abgebrochen", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
					myOK = False
				End If

			End If

			If myOK = True Then

				' für Intervallrechnung
				Dim pDistOpts1 As New PromptDistanceOptions("Abstand Querprofile auf Achse: ")
				pDistOpts1.UseDefaultValue = True
				pDistOpts1.AllowNegative = False
				pDistOpts1.AllowNone = False
				pDistOpts1.AllowZero = False
				' An interval of 10 drawing units is offered when none is set, and AllowZero=False
				' keeps the step used by the station loop nonzero.
				If CurSects.pIntervalDistance < 0 Then
					pDistOpts1.DefaultValue = 10
				Else
					pDistOpts1.DefaultValue = CurSects.pIntervalDistance
				End If

				Dim myDistRes1 As PromptDoubleResult = AcadDoc.Editor.GetDistance(pDistOpts1)

				If myDistRes1 IsNot Nothing AndAlso myDistRes1.Status = PromptStatus.OK Then
					CurSects.pIntervalDistance = myDistRes1.Value
				Else
					TORTERIOMessaging.MessageAdd2("Eingabe für Intervall ungültig, Funktion abgebrochen", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
					myOK = False
				End If

			End If

			If myOK = True Then

				' Breite links
				Dim pDistOpts0 As New PromptDistanceOptions("Breite links: ")
				pDistOpts0.UseDefaultValue = True
				pDistOpts0.AllowNegative = False
				pDistOpts0.AllowNone = False
				pDistOpts0.AllowZero = False
				' Uses <= 0 rather than < 0, so a stored width of 0 also falls back to the default
				' of 10.
				If CurSects.pWidthLeft <= 0 Then
					pDistOpts0.DefaultValue = 10
				Else
					pDistOpts0.DefaultValue = CurSects.pWidthLeft
				End If

				Dim myDistRes0 As PromptDoubleResult = AcadDoc.Editor.GetDistance(pDistOpts0)

				If myDistRes0 IsNot Nothing AndAlso myDistRes0.Status = PromptStatus.OK Then
					CurSects.pWidthLeft = myDistRes0.Value
				Else
					TORTERIOMessaging.MessageAdd2("Eingabe für Breite links ungültig, Funktion abgebrochen", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
					myOK = False
				End If

			End If


			If myOK = True Then

				' Breite rechts
				Dim pDistOpts1 As New PromptDistanceOptions("Breite rechts: ")
				pDistOpts1.AllowNegative = False
				pDistOpts1.AllowNone = False
				pDistOpts1.AllowZero = False
				pDistOpts1.UseDefaultValue = True
				If CurSects.pWidthRight <= 0 Then
					pDistOpts1.DefaultValue = 10
				Else
					pDistOpts1.DefaultValue = CurSects.pWidthRight
				End If

				Dim myDistRes1 As PromptDoubleResult = AcadDoc.Editor.GetDistance(pDistOpts1)

				If myDistRes1 IsNot Nothing AndAlso myDistRes1.Status = PromptStatus.OK Then
					CurSects.pWidthRight = myDistRes1.Value
				Else
					TORTERIOMessaging.MessageAdd2("Eingabe für Breite rechts ungültig, Funktion abgebrochen", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
					myOK = False
				End If

			End If

			If myOK = True Then

				' Reset first so that cancelling the point prompt aborts, because only a
				' successful pick sets the flag back to True.
				myOK = False

				Dim myPnt As New Point3d
				Dim isOk As Boolean = False
				Call TORTERIOAcTools.getPoint(AcadDoc.Editor, vbCr & "Basispunkt des Profils: ", myPnt, isOk, -1, False)

				If isOk Then
					myPnt = TORTERIOAcTools.getWcsPoint(AcadDoc, myPnt)
					' The picked point is converted to WCS and flattened to Z=0, so it matches the
					' projected axis and is used as the block reference's insertion point.
					myPnt = New Point3d(myPnt.X, myPnt.Y, 0)
					CurSects.pInsPnt = myPnt
					myOK = True
				End If
			End If


			If myOK = True Then

				' set x/y distance of diagrams
				CurSects.pDiagramDistX = 10
				CurSects.pDiagramDistY = 10

			End If

			Dim cBlkRecord As BlockTableRecord = Nothing

			If myOK = True Then
				' With a valid existing reference, its block definition is emptied and refilled.
				' This replaces the geometry without creating a new definition or reference.
				If CurSects.ObjID.IsValid Then

					' ******************************
					' use existing block to insert
					Dim myExistingBlock As BlockReference = CType(TrAct.GetObject(CurSects.ObjID, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.BlockReference)

					cBlkRecord = TrAct.GetObject(myExistingBlock.BlockTableRecord, OpenMode.ForWrite)

					' erase all objects in BlockTableRecord
					For Each B As ObjectId In cBlkRecord
						' Ids that are already erased are skipped, because reopening them for
						' write would fail.
						If B.IsValid = True AndAlso B.IsErased = False Then
							Dim tbrObj As Autodesk.AutoCAD.DatabaseServices.DBObject
							tbrObj = TrAct.GetObject(B, OpenMode.ForWrite)
							tbrObj.Erase()
						End If
					Next

				Else

					' define tempory Block for CrossSections
					Dim pBlkRecord As New BlockTableRecord()
					' The definition name combines the axis handle with a timestamp, so repeated
					' runs on the same axis get distinct block names.
					pBlkRecord.Name = CreateBlockDefName(myAlignCurve.Handle.ToString)

					Dim acBlkTbl As BlockTable
					acBlkTbl = TrAct.GetObject(AcadDoc.Database.BlockTableId, OpenMode.ForWrite)
					acBlkTbl.Add(pBlkRecord)
					TrAct.AddNewlyCreatedDBObject(pBlkRecord, True)

					' append blockRef in space
					Dim acBlkTblRec As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)

					Dim MSpaceBlockRef As New BlockReference(CurSects.pInsPnt, pBlkRecord.ObjectId)

					Dim lyName As String = My.Settings.HMapCrossSectionView_Layer
					Dim lyId As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, lyName, 7, -1, 0, "", True, True, 0)
					If lyId.IsValid Then MSpaceBlockRef.LayerId = lyId

					acBlkTblRec.AppendEntity(MSpaceBlockRef)
					TrAct.AddNewlyCreatedDBObject(MSpaceBlockRef, True)
					' The new reference's id is stored on the object, which links it to the drawn
					' block.
					CurSects.pObjID = MSpaceBlockRef.ObjectId

					cBlkRecord = pBlkRecord

				End If
			End If

			' create QPCrossSections
			Dim QPCrossSections As New Generic.SortedList(Of Double, HMapCrossSections.QPCrossSectionItem)


			If myOK = True Then

				Dim myAlign As Curve = myAlignCurveProj

				Dim myAnz As Integer
				Dim curDist As Double
				Dim alignCrvMaxLen As Double = myAlign.GetDistanceAtParameter(myAlign.EndParam)

				' check EndStation (might have been skipped since cboData.DropDownList was used instead of txtData.validDblVal)
				Dim myStartStationValue As Double = CurSects.pStartStation
				Dim myEndStationValue As Double = CurSects.pEndStation

				' Clamps the end station to the projected length, because the station loop runs up
				' to this value.
				If myEndStationValue > alignCrvMaxLen Then myEndStationValue = alignCrvMaxLen

				' crossSection-Objektnummer
				myAnz = 0

				' Stations run from start to end in interval steps, and the end is included only
				' if it falls on a step. For example, start 0, end 25 and interval 10 give
				' stations 0, 10 and 20. The station is also the key of the sorted list.
				For curDist = myStartStationValue To myEndStationValue Step CurSects.pIntervalDistance
					If curDist <= alignCrvMaxLen Then
						Try
							' A failing item, including a duplicate station key in Add, is logged
							' and skipped. myAnz grows only on success, so item numbers stay
							' consecutive.
							Dim QPCrossSection As New HMapCrossSections.QPCrossSectionItem(myAlign, myAnz, curDist, CurSects.pWidthLeft, CurSects.pWidthRight)

							If QPCrossSection IsNot Nothing Then
								QPCrossSections.Add(curDist, QPCrossSection)
								myAnz += 1
							End If
						Catch ex As System.Exception
							TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung QPCrossSectionItem für Station " & curDist.ToString, ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
						End Try
					End If
				Next

				' The command continues only if at least one station produced an item.
				myOK = (QPCrossSections.Count > 0)

			End If

			Dim myDgmColl As ObjectIdCollection = Nothing

			' create Bisamdiagramms
			If myOK = True Then

				' get Dgms
				myDgmColl = HMapDGM.getDgms(AcadDoc, TrAct)


				' Every item receives the same DGM id collection. With no DGMs in the drawing,
				' nothing is drawn, although the block and its reference created above remain.
				If myDgmColl IsNot Nothing AndAlso myDgmColl.Count > 0 Then
					' asign Dgm'IDs to each crossSectionItem
					For Each QPCrossSection As HMapCrossSections.QPCrossSectionItem In QPCrossSections.Values
						QPCrossSection.setDgmIDs(myDgmColl)
					Next
				Else
					TORTERIOMessaging.MessageAdd2("Keine DGM's in der aktuellen DWG gefunden, Funktion abgebrochen.", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
					myOK = False
				End If

			End If


			If myOK Then

				For Each QPCrossSection As HMapCrossSections.QPCrossSectionItem In QPCrossSections.Values

					' Diagrams are created only for items whose section lines were drawn
					' successfully, and all of them go into the one block record.
					If QPCrossSection.createQPLinesOnAlignment(TrAct, cBlkRecord, CurSects.pInsPnt) = True Then
						' create dgmms
						QPCrossSection.createDiagrams(TrAct, cBlkRecord)
					End If


				Next

			End If

			' The projected curve is a free object that no transaction owns, so it is disposed
			' here. The returned object is Nothing if no valid axis was picked.
			If myAlignCurveProj IsNot Nothing Then myAlignCurveProj.Dispose()

			Return CurSects

		End Function

#End Region


#Region "CreateKey for HMap CrossSections"
		''' <summary>
		''' Create a key for a new CrossSection object;
		''' </summary>
		''' <param name="HandleStr">Handle of axis element</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overloads Shared Function CreateKeyPrim(ByVal HandleStr As String) As String
			' Key format: prefix, handle and a timestamp to ten-thousandths of a second. Two calls
			' within the same tick give identical strings.
			Return "HMapCrossSV$" & HandleStr & "$" & Format(Now, "yyyyMMddHHmmssffff")
		End Function


		''' <summary>
		''' Gives the same format as CreateKeyPrim, so a block name and a key built in the same tick
		''' are equal.
		''' </summary>
		Public Overloads Shared Function CreateBlockDefName(ByVal AlignmentHandleStr As String) As String
			Return "HMapCrossSV$" & AlignmentHandleStr & "$" & Format(Now, "yyyyMMddHHmmssffff")
		End Function


#End Region


	End Class

#End Region

	Partial Public Class HMapProfile
		Inherits HMapObjectBase

		''' <summary>
		''' Kilometer
		''' </summary>
		''' <remarks></remarks>
		Friend ReadOnly Property Stations() As Generic.SortedList(Of Double, HMapProfile.HMapProfilePoint)
			Get
				' Returns the backing list itself, so callers see and share any later changes to
				' it.
				Return pStations
			End Get
		End Property


	End Class


End Class
