' Regenerates a fence signature: short tick lines placed at regular intervals along a border curve
' and grouped in a block. createSigLines first removes the previous signature lines. It then
' builds one block definition and one model-space reference for every drawing scale in use, and
' collects the reference ids in pSigLines. The tick spacing and length are scaled per drawing
' scale, and pCalcType picks which side the ticks face, whether they alternate, or whether they
' form V pairs. The settings methods save and load pCalcType, pSigDist and pSigDist2 as defaults.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects

	Partial Public Class HMapSigZaun
		Inherits HMapSigBase

#Region "create new SigLines"

		Private Overloads Function createSigLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
			Dim bRet As Boolean = False

			' If there is no valid border id, or deleting the old lines fails, nothing is changed
			' and False is returned.
			If pBorderObjID1.IsValid Then

				If deleteSigLines(TrAct, AcadDoc) Then

					If My.Settings.HMapDebugOutput = True Then TORTERIOAcConn.AcSendMessage(vbCr & "Regen HMapObj: " & Me.Key, False, False, True)

					'create collection for SigLine objectIDs
					If pSigLines IsNot Nothing Then
						pSigLines.Dispose()
						pSigLines = Nothing
					End If
					pSigLines = New ObjectIdCollection

					'Create end points for line
					Dim BlkDef As BlockTableRecord = Nothing
					Dim InsPnt As Point3d
					Dim MoveVec As Vector3d

					' Without annotation scaling only one scale is used, derived from the drawing
					' scale. For example, a scale of 500 gives d = 0.5, so spacing and tick length
					' are halved.
					Dim dblScaleValues As Double() = {AppGlobal.HMapDWGMassstab / 1000}
					If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then
						dblScaleValues = F_HMapScaleListEdit.getAnnoScales_asValueArray(AcadDoc.Database).ToArray
					End If

					For Each d As Double In dblScaleValues

						'create points for siglines
						Dim myPts As Point3dCollection = TORTERIOAcTools.CurveToPoints(TrAct, pBorderObjID1, pSigDist * d, True, False)
						If myPts IsNot Nothing Then
							If myPts.Count >= 2 Then

								Dim MSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
								Dim myBorders As Curve = TORTERIOAcTools.getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForRead)

								Dim lyId As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapSig_ZaunSigLineLayer, My.Settings.HMapSig_ZaunSigLineLayerColor, -1, 0, "", True, True, 0)
								Dim lyId_0 As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, "0", 7, -1, 0, "", True, True, 0)


								' für Start/Ende/alle Sign jeweils Halbwinkel errechnen
								Dim halfAngleLeft As Double = 0.0
								' The ±22.5° half angles are used only by types 3 and 4, which
								' draw two ticks per point that spread into a V.
								Dim halfAngleRight As Double = 22.5 * Math.PI / 180
								Dim halfAngleLeft_Rev As Double = -22.5 * Math.PI / 180
								' Types 0 and 3 turn the tick 90° from the curve angle at the
								' point, and all other types turn it 270°, to the opposite side.
								Select Case pCalcType
									Case 0, 3
										halfAngleLeft = 90 * Math.PI / 180
									Case Else
										halfAngleLeft = 270 * Math.PI / 180
								End Select

								Dim SigLineCount As Integer = myPts.Count - 1
								For iCt As Integer = 0 To SigLineCount
									Dim curAngle_Deg As Double = TORTERIOAcTools.CurvePointAngle(myBorders, myPts(iCt))
									Dim strtAngle As Double = curAngle_Deg + halfAngleLeft
									Dim SigLine As New Line(myPts(iCt), TORTERIOAcTools.getPolarPoint(myPts(iCt), pSigDist2 * d, strtAngle))

									If SigLine IsNot Nothing Then

										' The block definition is created on the first tick of
										' each scale. Its reference is inserted at that tick's
										' start point, and MoveVec later shifts every tick by the
										' same vector, so the first point becomes the block
										' origin.
										If BlkDef Is Nothing Then

											Dim dfnName As String = CreateBlockName("HMapZaun", Hex(myBorders.Handle.Value), d)

											BlkDef = createBlockDef(TrAct, AcadDoc.Database, dfnName, AcadDoc.Database.Insunits, Nothing, True)

											InsPnt = SigLine.StartPoint
											MoveVec = SigLine.StartPoint.GetAsVector

											Dim HatchPatBlkRef As New BlockReference(InsPnt, BlkDef.ObjectId)

											If lyId.IsValid Then HatchPatBlkRef.LayerId = lyId

											pSigLines.Add(MSpace.AppendEntity(HatchPatBlkRef))
											TrAct.AddNewlyCreatedDBObject(HatchPatBlkRef, True)

											'Rescale...
											If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then F_HMapScaleListEdit.updateSymbAnnoScalable_Single(TrAct, HatchPatBlkRef, d)

										End If

										SigLine.TransformBy(Matrix3d.Displacement(MoveVec.Negate))


										' reset scale and move linework
										If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then SigLine.TransformBy(Matrix3d.Scaling(1 / d, Point3d.Origin))

										' Entities on layer 0 inside a block take on the layer of
										' the reference, so the ticks show on the signature layer.
										SigLine.LayerId = lyId_0

										' The definition may no longer be open for write after the
										' reference setup, so it is upgraded before entities are
										' appended.
										If BlkDef.IsWriteEnabled = False Then BlkDef.UpgradeOpen()

										If pCalcType = 3 OrElse pCalcType = 4 Then
											' special case hoher zaun
											Dim SigLineH As Line = CType(SigLine.Clone, Line)
											' The clone is rotated by -22.5° and the original by
											' +22.5° about the same start point, which makes the V
											' shape.
											SigLineH.TransformBy(Matrix3d.Rotation(halfAngleLeft_Rev, Vector3d.ZAxis, SigLine.StartPoint))
											SigLine.TransformBy(Matrix3d.Rotation(halfAngleRight, Vector3d.ZAxis, SigLine.StartPoint))

											BlkDef.AppendEntity(SigLine)
											TrAct.AddNewlyCreatedDBObject(SigLine, True)

											BlkDef.AppendEntity(SigLineH)
											TrAct.AddNewlyCreatedDBObject(SigLineH, True)
										Else
											BlkDef.AppendEntity(SigLine)
											TrAct.AddNewlyCreatedDBObject(SigLine, True)
										End If

									End If

									' Type 2 flips the side by 180° after every point, so the
									' ticks alternate left and right along the border.
									If pCalcType = 2 Then halfAngleLeft += Math.PI

								Next

								' pSigLines accumulates references across all scales, so once any
								' scale has added a reference the result stays True.
								bRet = pSigLines IsNot Nothing AndAlso pSigLines.Count > 0

							End If
						End If
						' Cleared so that the next scale builds its own block definition and
						' reference.
						BlkDef = Nothing

					Next

					If My.Settings.HMapDebugOutput = True Then TORTERIOAcConn.AcSendMessage(" finished", True, False, True)

				End If

			End If

			Return bRet

		End Function

#End Region

		''' <summary>
		''' Writes the three signature parameters to the user settings and saves them. It returns
		''' False if saving throws.
		''' </summary>
		Public Overloads Function savePropertiesAsDefaults() As Boolean

			Dim myRet As Boolean = True

			' save properties as new default values
			Try
				My.Settings.HMapSig_ZaunCalcType = Me.pCalcType
				My.Settings.HMapSig_ZaunDist = Me.pSigDist
				My.Settings.HMapSig_ZaunDist2 = Me.pSigDist2
				My.Settings.Save()

			Catch ex As System.Exception
				myRet = False
			End Try

			Return myRet


		End Function

		''' <summary>
		''' Shared variant of the instance method: it stores the given fence object's parameters
		''' instead.
		''' </summary>
		Public Overloads Shared Function savePropertiesAsDefaults(ByRef ZaunObj As HMapObjects.HMapSigZaun) As Boolean

			Dim myRet As Boolean = True

			' save properties as new default values
			Try
				My.Settings.HMapSig_ZaunCalcType = ZaunObj.pCalcType
				My.Settings.HMapSig_ZaunDist = ZaunObj.pSigDist
				My.Settings.HMapSig_ZaunDist2 = ZaunObj.pSigDist2
				My.Settings.Save()

			Catch ex As System.Exception
				myRet = False
			End Try

			Return myRet


		End Function


		''' <summary>
		''' Loads the three parameters from the user settings, which reverses
		''' savePropertiesAsDefaults. It always returns True.
		''' </summary>
		Public Overloads Function getDefaults() As Boolean

			Me.pCalcType = My.Settings.HMapSig_ZaunCalcType
			Me.pSigDist = My.Settings.HMapSig_ZaunDist
			Me.pSigDist2 = My.Settings.HMapSig_ZaunDist2

			Return True

		End Function


	End Class

End Class
