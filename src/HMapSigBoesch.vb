' Draws a slope symbol between two border curves: short lines run from points spaced along the
' first curve toward the second curve, alternating long and short, in groups of three that can be
' thinned out. createSig asks for both curves, loads defaults, then calls saveCacheData, which
' rebuilds the lines through deleteSigLines and createSigLines and writes the settings as xdata.
' getCacheData reads those settings back from the first stored block reference. The methods share
' the border ids, pSigLines (block references, one per scale factor) and the fields pCalcType,
' pLenType, pStep, pSigDist, pSigLenLong and pSigLenShort.
Option Explicit On

Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports TORTERIO.TORTERIOAcadConn

Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects

	Partial Public Class HMapSigBoesch
		Inherits HMapObjects.HMapSigBase

		''' <summary>
		''' Returns True only when geometry loads and a "HMapSig" xdata group parses. It reads the
		''' xdata of the first entry in pSigLines, which saveCacheData writes.
		''' </summary>
		Public Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ReInit As Boolean) As Boolean
			getCacheData = False
			If getAllGeom(TrAct, AcadDoc, ReInit) Then
				Dim acDB As DBObject = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pSigLines.Item(0), OpenMode.ForRead)
				If Not acDB Is Nothing AndAlso Not acDB.XData Is Nothing Then
					Dim xData() As TypedValue = acDB.XData.AsArray()
					For i As Integer = 0 To xData.GetUpperBound(0)
						With xData(i)
							' Offsets from i follow the layout written in saveCacheData: i+1 key,
							' i+2 type name, i+3 code, i+4 distance, i+5 and i+6 fixed shorts, i+7
							' long length, i+8 short length.
							If .TypeCode = 1001 AndAlso .Value.ToString = "HMapSig" Then
								Try
									' The code is stored as a string, so Val parses it. A missing
									' index throws and is handled by the Catch.
									Dim subtype As Integer = CInt(Val(xData(i + 3).Value))
									' Splits code into step and subtype: 23 gives pStep 2 and
									' subtype 3. A code below 10 leaves pStep unchanged.
									If subtype >= 10 Then
										pStep = Int(subtype / 10)
										subtype -= pStep * 10
									End If
									' Subtypes 0 and 2 map to Schichtlinie and 1 and 3 to
									' Fallinie. Any other value, including 4 and 5, maps to
									' variabel.
									Select Case subtype
										Case 0, 2
											pCalcType = CalcTypes.Schichtlinie
										Case 1, 3
											pCalcType = CalcTypes.Fallinie
										Case Else
											pCalcType = CalcTypes.variabel
									End Select
									' Even subtypes 0 and 4 and odd 1 mean constant length. 2, 3
									' and 5 mean Abstand, so lines end at the second border.
									If subtype = 0 OrElse subtype = 1 OrElse subtype = 4 Then
										pLenType = LenTypes.constant
									Else
										pLenType = LenTypes.Abstand
									End If
									pSigDist = xData(i + 4).Value
									' Older xdata may lack the two lengths, so the saved user
									' defaults fill them in.
									If xData.GetUpperBound(0) >= i + 7 Then
										pSigLenLong = xData(i + 7).Value
									Else
										pSigLenLong = My.Settings.HMapSig_BoeschDistLong
									End If
									If xData.GetUpperBound(0) >= i + 8 Then
										pSigLenShort = xData(i + 8).Value
									Else
										pSigLenShort = My.Settings.HMapSig_BoeschDistShort
									End If
									getCacheData = True
								Catch ex As Exception
									TORTERIOMessaging.MessageAdd("Daten der Signatur nicht konsistent, Detailinformation Abrufen wurde abgebrochen (SignaturID: '" & Key & "', Element-Handle: '" & Hex(pSigLines.Item(0).Handle.Value) & "')", "TORTERIO.HMap.HMapObjects.HMapSigBoesch.getCacheData",
																 ex, TORTERIOMessaging.MsgTypes.Err_Exception, False, Nothing)
									' A malformed group does not stop the search, and a later
									' "HMapSig" group can still succeed.
									Continue For
								End Try
								' Only the first group that parses is used.
								Exit For
							End If
						End With
					Next i
				End If
			End If
		End Function

		Public Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
			' Stays True when the borders are invalid. No lines built or an exception
			' while writing xdata sets False.
			saveCacheData = True
			'write xdata, if any
			If pBorderObjID1.IsValid AndAlso pBorderObjID2.IsValid Then
				'delete old signature
				deleteSigLines(TrAct, AcadDoc)
				'create new signature
				If createSigLines(TrAct, AcadDoc) Then
					'write xdata
					Dim xDataTyp(2) As Short
					Dim xDataVal(2) As Object
					Dim xDataTyp2(8) As Short
					Dim xDataVal2(8) As Object
					Try
						xDataTyp(0) = 1001
						xDataVal(0) = Key
						xDataTyp(1) = 1071
						xDataVal(1) = SigEntityType.Border1
						xDataTyp(2) = 1070
						xDataVal(2) = 1
						' Both borders are tagged with the key and their role, so the symbol can
						' be traced from either curve.
						CType(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(xDataTyp, xDataVal)
						If pBorderObjID2.IsValid Then
							xDataTyp(1) = 1071
							xDataVal(1) = SigEntityType.Border2
							CType(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID2, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(xDataTyp, xDataVal)
						End If
						' Each block reference gets two xdata groups: one under the key, and one
						' under "HMapSig" that holds the settings getCacheData reads back.
						If Not pSigLines Is Nothing AndAlso pSigLines.Count > 0 Then
							xDataTyp(0) = 1001
							xDataVal(0) = Key
							xDataTyp(1) = 1071
							xDataVal(1) = SigEntityType.SubEnt
							xDataTyp(2) = 1070
							xDataVal(2) = 2
							xDataTyp2(0) = 1001
							xDataVal2(0) = "HMapSig"
							xDataTyp2(1) = 1000
							xDataVal2(1) = Key
							xDataTyp2(2) = 1000
							xDataVal2(2) = "HMapBoesch"
							xDataTyp2(3) = 1000
							' Encodes pStep * 10 + subtype, the inverse of getCacheData: pStep 2
							' with Fallinie and Abstand gives "23".
							Select Case pCalcType
								Case CalcTypes.Schichtlinie
									If pLenType = LenTypes.constant Then
										xDataVal2(3) = (pStep * 10).ToString()
									Else
										xDataVal2(3) = (pStep * 10 + 2).ToString()
									End If
								Case CalcTypes.Fallinie
									If pLenType = LenTypes.constant Then
										xDataVal2(3) = (pStep * 10 + 1).ToString()
									Else
										xDataVal2(3) = (pStep * 10 + 3).ToString()
									End If
								Case Else
									If pLenType = LenTypes.constant Then
										xDataVal2(3) = (pStep * 10 + 4).ToString()
									Else
										xDataVal2(3) = (pStep * 10 + 5).ToString()
									End If
							End Select
							xDataTyp2(4) = 1040
							xDataVal2(4) = pSigDist
							xDataTyp2(5) = 1070
							xDataVal2(5) = 0
							xDataTyp2(6) = 1070
							xDataVal2(6) = 4
							xDataTyp2(7) = 1040
							xDataVal2(7) = pSigLenLong
							xDataTyp2(8) = 1040
							xDataVal2(8) = pSigLenShort
							' Each block reference in pSigLines, one per scale factor, receives
							' the same two groups.
							For Each mID As ObjectId In pSigLines
								CType(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, mID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(xDataTyp, xDataVal)
								CType(TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, mID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(xDataTyp2, xDataVal2)
							Next
						End If
					Catch ex As Exception
						TORTERIOMessaging.MessageAdd("Schreiben der Signatur-Detailinformation wurde abgebrochen (SignaturID: '" & Key & "')", "TORTERIO.HMap.HMapObjects.HMapSigBoesch.saveCacheData",
															 ex, TORTERIOMessaging.MsgTypes.Err_Exception, False, Nothing)
						saveCacheData = False
					End Try
				Else
					TORTERIOMessaging.MessageAdd("Es konnten keine Signaturlinien generiert werden", "TORTERIO.HMap.HMapObjects.HMapSigBoesch.saveCacheData", Nothing, TORTERIOMessaging.MsgTypes.Err_Exception, False, Nothing)
					saveCacheData = False
				End If
			End If
		End Function

		''' <summary>
		''' Returns Nothing if the user cancels either pick, picks the same curve twice, or saving
		''' fails. Errors are reported, not thrown.
		''' </summary>
		Public Shared Function createSig(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As HMapObjects.HMapSigBoesch
			createSig = Nothing
			Try
				'waehlen:
				Dim sbCrv As Curve = TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Böschungsoberkante wählen: ", OpenMode.ForRead, False)
				If Not sbCrv Is Nothing Then
					Dim sKrv As Curve = TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, vbCr & "Böschungsunterkante wählen: ", OpenMode.ForRead, False)
					If Not sKrv Is Nothing Then
						' Handles are compared because both picks return separately opened curve
						' objects.
						If sKrv.Handle.Value = sbCrv.Handle.Value Then
							TORTERIOMessaging.MessageAdd("Böschungsunter- und -oberkante dürfen nicht das gleiche Element sein", "TORTERIO.HMap.HMapObjects.HMapSigBoesch.CreateSig", Nothing, TORTERIOMessaging.MsgTypes.Err_Exception, False, Nothing)
						Else
							' The key comes from the first curve's handle, so it stays unique per
							' upper border.
							Dim HMapSigObj As New HMapSigBoesch(sbCrv.ObjectId, CreateSigKey("HMapBoesch", Hex(sbCrv.Handle.Value)))
							' Settings start from the saved user defaults before the first build.
							If Not HMapSigObj Is Nothing AndAlso HMapSigObj.getDefaults() Then
								HMapSigObj.pBorderObjID1 = sbCrv.ObjectId
								HMapSigObj.pBorderObjID2 = sKrv.ObjectId
								If HMapSigObj.saveCacheData(TrAct, AcadDoc) Then
									createSig = HMapSigObj
								End If
							End If
						End If
					End If
				End If
			Catch ex As Exception
				TORTERIOMessaging.MessageAdd("Erzeugen der Signatur wurde abgebrochen", "TORTERIO.HMap.HMapObjects.HMapSigBoesch.createSig", ex, TORTERIOMessaging.MsgTypes.Err_Exception, False, Nothing)
			End Try
		End Function

		''' <summary>
		''' Rebuilds all symbol geometry. For each scale factor it fills one new block definition
		''' and inserts one block reference into model space. It returns True once pSigLines holds
		''' any reference.
		''' </summary>
		Private Function createSigLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
			createSigLines = False
			If pBorderObjID1.IsValid AndAlso pBorderObjID2.IsValid AndAlso deleteSigLines(TrAct, AcadDoc) Then
				'create
				If My.Settings.HMapDebugOutput Then
					TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCr & "Regen HMapObj: " & Key, False, False, True)
				End If
				' The old id collection is disposed and replaced, so ids from earlier builds never
				' stay in pSigLines.
				If Not pSigLines Is Nothing Then
					pSigLines.Dispose()
					pSigLines = Nothing
				End If
				pSigLines = New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection()

				Dim BlkSigLine As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = Nothing
				Dim vektor As Geometry.Vector3d

				' Without annotation scaling there is a single factor: a drawing scale of 500
				' gives 0.5, which scales spacing and lengths.
				Dim scaleFactors As Double() = New Double() {AppGlobal.HMapDWGMassstab / 1000}
				If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
					scaleFactors = F_HMapScaleListEdit.getAnnoScales_asValueArray(AcadDoc.Database).ToArray
				End If

				For Each scaleFactor As Double In scaleFactors
					' Sample points along the first border with spacing pSigDist * scaleFactor.
					' With fewer than two points nothing is drawn for this factor.
					Dim pointsVirt As Geometry.Point3dCollection = TORTERIOAcadConn.TORTERIOAcTools.CurveToPoints(TrAct, pBorderObjID1, pSigDist * scaleFactor, True, False)
					Dim pointsReal As Geometry.Point3dCollection = Nothing
					If Not pointsVirt Is Nothing AndAlso pointsVirt.Count >= 2 Then
						Dim AcadSpace As DatabaseServices.BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
						Dim curveVirt As DatabaseServices.Curve = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForRead)
						Dim curveReal As DatabaseServices.Curve = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID2, OpenMode.ForRead)
						Dim SigLayerID As ObjectId = TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapSig_BoeschSigLineLayer, My.Settings.HMapSig_BoeschSigLineLayerColor, -1, 0, "", True, True, 0)
						Dim GrundLayerID1 As ObjectId = TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, "0", 7, -1, 0, "", True, True, 0)
						Dim Drehwinkel As Double = 0
						' The middle sample point (index 3 of 7, since Int(3.5) = 3) decides on
						' which side the lines point.
						Dim Basispunkt2 As Point3d = pointsVirt.Item(Int(pointsVirt.Count / 2))
						Dim sigPoint As Point3d = curveReal.GetClosestPointTo(Basispunkt2, True)
						' Two test points lie pSigDist/10 away at angles of π/2 and 3π/2.
						' Whichever is nearer to the second border picks the rotation that
						' Schichtlinie adds to the curve angle.
						Dim sdPoint1 As Point3d = TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(Basispunkt2, pSigDist / 10, Math.PI / 2)
						Dim sdPoint2 As Point3d = TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(Basispunkt2, pSigDist / 10, Math.PI * 3 / 2)
						If sigPoint.DistanceTo(sdPoint1) < sigPoint.DistanceTo(sdPoint2) Then
							Drehwinkel = Math.PI / 2
						Else
							Drehwinkel = Math.PI * 3 / 2
						End If
						Dim startAngleReal As Double = 0 'Winkel zu Punkt auf Oberkante (bei echter Länge)
						Dim endAngleReal As Double = 0 'Winkel zu Punkt auf Unterkante (bei echter Länge)
						Dim changeAngleReal As Double = 0 'Winkeländerung zwischen Linien
						' Fallinie splits the second border into the same number of points. It
						' then turns the line angle evenly from a start angle to an end angle.
						If pCalcType = CalcTypes.Fallinie Then
							pointsReal = TORTERIOAcadConn.TORTERIOCurveSegmented.CurveToPoints(TrAct, pBorderObjID2, pointsVirt.Count - 1, False)
							' If the curves run in opposite directions, the first point is paired
							' with the far end of the second border.
							If pointsVirt.Item(0).DistanceTo(pointsReal.Item(0)) < pointsVirt.Item(pointsVirt.Count - 1).DistanceTo(pointsReal.Item(0)) Then
								startAngleReal = TORTERIOAcadConn.TORTERIOAcTools.getAngle(pointsVirt.Item(0), pointsReal.Item(0))
								endAngleReal = TORTERIOAcadConn.TORTERIOAcTools.getAngle(pointsVirt.Item(pointsVirt.Count - 1), pointsReal.Item(pointsReal.Count - 1))
							Else
								startAngleReal = TORTERIOAcadConn.TORTERIOAcTools.getAngle(pointsVirt.Item(0), pointsReal.Item(pointsReal.Count - 1))
								endAngleReal = TORTERIOAcadConn.TORTERIOAcTools.getAngle(pointsVirt.Item(pointsVirt.Count - 1), pointsReal.Item(0))
							End If
							' The start angle is normalised into 0..2π, and the end angle is
							' raised to at least the start angle.
							Do While startAngleReal > Math.PI * 2
								startAngleReal -= Math.PI * 2
							Loop
							Do While startAngleReal < 0
								startAngleReal += Math.PI * 2
							Loop
							Do While endAngleReal > Math.PI * 2
								endAngleReal -= Math.PI * 2
							Loop
							Do While endAngleReal < startAngleReal
								endAngleReal += Math.PI * 2
							Loop
							Dim delta As Double = endAngleReal - startAngleReal
							' This keeps the turn on the shorter side. Start 10° and end 350° give
							' delta 340°, which becomes -20°.
							If delta > Math.PI Then delta -= Math.PI * 2
							' Divided by Count-1, so the last line turns the full delta.
							changeAngleReal = delta / (pointsVirt.Count - 1)
						ElseIf pCalcType = CalcTypes.variabel Then
							' Variabel pairs point i on each border directly. The second list is
							' reversed when its far end is nearer the first point, so the pairs
							' don't cross.
							pointsReal = TORTERIOAcadConn.TORTERIOCurveSegmented.CurveToPoints(TrAct, pBorderObjID2, pointsVirt.Count - 1, False)
							If pointsVirt.Item(0).DistanceTo(pointsReal.Item(0)) > pointsVirt.Item(0).DistanceTo(pointsReal.Item(pointsReal.Count - 1)) Then
								'kreuzend - drehen
								Dim colNew As New Geometry.Point3dCollection
								For i As Integer = pointsReal.Count - 1 To 0 Step -1
									colNew.Add(pointsReal.Item(i))
								Next
								pointsReal = colNew
							End If
						End If

						' fastFirst alternates line lengths. A line drawn while it is True stays
						' long, and the next one is shortened.
						Dim fastFirst As Boolean = True 'first line is computed alternate to all following lines
						Dim stepGroup As Integer = 0
						Dim cntStep As Integer = 0
						For i As Integer = 0 To pointsVirt.Count - 1

							'erst Signaturlinie generieren
							Dim Entity As DatabaseServices.Line = Nothing
							' Lines are drawn only in step group 0. With pStep 2, three points are
							' drawn, the next six skipped, then three drawn again.
							If stepGroup = 0 OrElse pStep = 0 Then
								Select Case pCalcType
									Case CalcTypes.Schichtlinie
										Dim pVirt As Geometry.Point3d = pointsVirt.Item(i)
										' The line runs at the curve's local angle plus the
										' rotation picked above, with the full long length.
										Dim pReal As Geometry.Point3d = TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(pointsVirt.Item(i), pSigLenLong * scaleFactor, TORTERIOAcadConn.TORTERIOAcTools.CurvePointAngle(curveVirt, pointsVirt.Item(i)) + Drehwinkel)
										Entity = New DatabaseServices.Line(pVirt, pReal)
									Case CalcTypes.Fallinie
										Dim pEndVirt As Geometry.Point3d = pointsVirt.Item(i)
										Dim pEndReal As Geometry.Point3d = TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(pointsVirt.Item(i), pSigLenLong * scaleFactor, startAngleReal + (changeAngleReal * i))
										Entity = New DatabaseServices.Line(pEndVirt, pEndReal)
									Case CalcTypes.variabel
										' The line runs from point i toward its partner and is
										' then set to the long length.
										Entity = New DatabaseServices.Line(pointsVirt.Item(i), pointsReal.Item(i)) 'punkte sind parallel versetzte Punkte - also direkt verbinden
										TORTERIOAcadConn.TORTERIOAcTools.LineSetLength(Entity, pSigLenLong * scaleFactor)
								End Select
							End If

							If Not Entity Is Nothing Then
								'Schnittpunkt mit Ende suchen
								Dim intPoints As Geometry.Point3dCollection = Nothing
								' Any non-zero Z extent uses the overload that takes a plane. Flat
								' curves use the plain intersection.
								If curveVirt.GeometricExtents.MaxPoint.Z <> 0.0 OrElse curveReal.GeometricExtents.MaxPoint.Z <> 0.0 Then
									'koordinatenebene verlassen, könnte Pline sein, las Plane-Methode verwenden
									Dim intPlane As New Geometry.Plane
									intPoints = TORTERIOAcadConn.TORTERIOAcTools.getIntersectPoints(Entity, curveReal, Intersect.ExtendThis, intPlane)
								Else
									'normale Koordinatenebene
									intPoints = TORTERIOAcadConn.TORTERIOAcTools.getIntersectPoints(Entity, curveReal, Intersect.ExtendThis)
								End If
								If Not intPoints Is Nothing AndAlso intPoints.Count > 0 Then
									' The line is extended for the search, and the intersection
									' nearest its start is used.
									Dim nextEndPoint As Geometry.Point3d = TORTERIOAcadConn.TORTERIOAcTools.getNearestPointInCollection(Entity.StartPoint, intPoints)
									Dim flagOK As Boolean = True
									' With Abstand every line is cut at the second border. With
									' constant length it is cut only if the border is nearer than
									' the long length.
									If pLenType <> LenTypes.Abstand Then
										flagOK = Entity.StartPoint.DistanceTo(nextEndPoint) < (pSigLenLong * scaleFactor)
									End If
									If flagOK Then
										Entity.EndPoint = nextEndPoint
									Else
										' If the border is farther away but lies in the other
										' direction, the line is turned 180° about its start so it
										' faces the border.
										If pLenType = LenTypes.constant AndAlso Math.Abs(TORTERIOAcadConn.TORTERIOAcTools.getAngle(Entity.StartPoint, Entity.EndPoint) - TORTERIOAcadConn.TORTERIOAcTools.getAngle(Entity.StartPoint, nextEndPoint)) > 0.0001 Then
											Entity.TransformBy(Geometry.Matrix3d.Rotation(Math.PI, New Geometry.Vector3d(0, 0, 1), Entity.StartPoint))
										End If
									End If
									If fastFirst Then
										fastFirst = False
									Else
										' Shortened by the ratio short/long about its start: long
										' 4 and short 2 halve the line.
										Entity.EndPoint = Entity.EndPoint.ScaleBy(CDbl(pSigLenShort / pSigLenLong), Entity.StartPoint)
										fastFirst = True
									End If
								Else
									' Lines that miss the second border are discarded and don't
									' toggle fastFirst.
									Entity.Dispose()
									Entity = Nothing
								End If
							End If

							If Not Entity Is Nothing Then
								'In Blöcke packen
								If BlkSigLine Is Nothing Then
									' The block name includes the scale factor, so each factor
									' gets its own definition.
									Dim blkName As String = CreateBlockName("HMapBoesch", Hex(curveVirt.Handle.Value), scaleFactor) 'Entstehungssignatur wird dran gehängt
									BlkSigLine = createBlockDef(TrAct, AcadDoc.Database, blkName, AcadDoc.Database.Insunits, Nothing, True)
									Dim Ipoint As Geometry.Point3d = Entity.StartPoint
									' The first line's start point becomes the insertion point,
									' and every line in this block is moved by its negative to sit
									' relative to it.
									vektor = Entity.StartPoint.GetAsVector
									Dim blkRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = New DatabaseServices.BlockReference(Ipoint, BlkSigLine.ObjectId)
									If SigLayerID.IsValid Then blkRef.LayerId = SigLayerID
									pSigLines.Add(AcadSpace.AppendEntity(blkRef))
									TrAct.AddNewlyCreatedDBObject(blkRef, True)
									If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then F_HMapScaleListEdit.updateSymbAnnoScalable_Single(TrAct, blkRef, scaleFactor)
								End If
								Entity.TransformBy(Geometry.Matrix3d.Displacement(vektor.Negate()))
								' With annotation scaling the reference carries the scale, so the
								' geometry is stored at scale 1.
								If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then Entity.TransformBy(Geometry.Matrix3d.Scaling(1 / scaleFactor, Point3d.Origin))
								' Geometry inside the block goes on layer 0, while the reference
								' itself uses the symbol layer.
								Entity.LayerId = GrundLayerID1
								If Not BlkSigLine.IsWriteEnabled Then BlkSigLine.UpgradeOpen()
								BlkSigLine.AppendEntity(Entity)
								TrAct.AddNewlyCreatedDBObject(Entity, True)
							End If

							' Every sample point counts, drawn or not. After three points the step
							' group advances and wraps after pStep + 1 groups.
							cntStep += 1
							If cntStep = 3 Then
								If pStep > 0 Then
									stepGroup += 1
									If stepGroup Mod (pStep + 1) = 0 Then
										fastFirst = True 'needed for fast lines
										stepGroup = 0
									End If
								End If
								cntStep = 0
							End If 'cntStep=3
						Next
						' Set on each factor that has points, so it stays True once any reference
						' exists.
						createSigLines = Not pSigLines Is Nothing AndAlso pSigLines.Count > 0
					End If
					' Clearing this makes the next scale factor create a new block.
					BlkSigLine = Nothing
				Next 'scaleFactor
				If My.Settings.HMapDebugOutput Then
					TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(" finished", True, False, True)
				End If
			End If
		End Function

		''' <summary>
		''' Stores the current values, read through the public properties, as user defaults. Returns
		''' False only if writing or saving the settings throws.
		''' </summary>
		Public Function savePropertiesAsDefaults() As Boolean
			savePropertiesAsDefaults = True
			Try
				My.Settings.HMapSig_BoeschCalcType = CalcType
				My.Settings.HMapSig_BoeschDist = SigDist
				My.Settings.HMapSig_BoeschDistLong = SigLenLong
				My.Settings.HMapSig_BoeschDistShort = SigLenShort
				My.Settings.HMapSig_BoeschStep = SigStep
				My.Settings.HMapSig_BoeschLenType = SigLenType
				My.Settings.Save()
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Same as the instance version, but reads the fields of the given object directly.
		''' </summary>
		Public Shared Function savePropertiesAsDefaults(ByRef BoeschObj As HMapObjects.HMapSigBoesch) As Boolean
			savePropertiesAsDefaults = True
			Try
				My.Settings.HMapSig_BoeschCalcType = BoeschObj.pCalcType
				My.Settings.HMapSig_BoeschDist = BoeschObj.pSigDist
				My.Settings.HMapSig_BoeschDistLong = BoeschObj.pSigLenLong
				My.Settings.HMapSig_BoeschDistShort = BoeschObj.pSigLenShort
				My.Settings.HMapSig_BoeschStep = BoeschObj.pStep
				My.Settings.HMapSig_BoeschLenType = BoeschObj.pLenType
				My.Settings.Save()
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Loads the user defaults into the fields and always returns True. createSig relies on
		''' this before the first build.
		''' </summary>
		Public Function getDefaults() As Boolean
			pSigDist = My.Settings.HMapSig_BoeschDist
			pSigLenLong = My.Settings.HMapSig_BoeschDistLong
			pSigLenShort = My.Settings.HMapSig_BoeschDistShort
			pCalcType = My.Settings.HMapSig_BoeschCalcType
			pStep = My.Settings.HMapSig_BoeschStep
			pLenType = My.Settings.HMapSig_BoeschLenType
			Return True
		End Function

	End Class

End Class
