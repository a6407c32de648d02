Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools

Partial Public Class HMapObjects

    Partial Public Class HMapSigMauer

        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            ' Registers the wall signature under its own type with the given object id and key.
            MyBase.New(GetType(HMapSigMauer), ObjID, Key)
        End Sub

        ''' <summary>Loads type and distances from the saved settings. Always returns True.</summary>
        Public Overloads Function getDefaults() As Boolean
            ' Only the type and the two distances are loaded, so all other fields keep their
            ' current values.
            pCalcType = My.Settings.HMapSig_MauerCalcType
            pSigDist = My.Settings.HMapSig_MauerDist
            pSigDist2 = My.Settings.HMapSig_MauerDist2
            Return True
        End Function

        Public Overloads Function savePropertiesAsDefaults() As Boolean
            ' The instance form passes itself to the shared overload, so both forms write the same
            ' three settings.
            Return savePropertiesAsDefaults(Me)
        End Function

        Public Overloads Shared Function savePropertiesAsDefaults(ByRef MauerObj As HMapSigMauer) As Boolean
            ' Any exception while writing or saving the settings gives False. Values assigned
            ' before a failing Save may still have changed in memory.
            Try
                My.Settings.HMapSig_MauerCalcType = MauerObj.pCalcType
                My.Settings.HMapSig_MauerDist = MauerObj.pSigDist
                My.Settings.HMapSig_MauerDist2 = MauerObj.pSigDist2
                My.Settings.Save()
            Catch ex As System.Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Draws the wall hatch between edge 1 and edge 2: every SigDist (mm at plot) a group of four
        ''' lines SigDist2 apart, from edge 1 across to edge 2; type 0 and 1 tilt them by +15° / -15°,
        ''' type 2 draws them perpendicular. One block per scale (annotation scales when active).
        ''' Returns True when at least one line was drawn.
        ''' </summary>
        Private Function createSigLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            Dim bRet As Boolean = False
            ' Because OrElse short-circuits, the old lines are deleted only when both edge ids are
            ' valid. If the deletion fails, nothing new is drawn.
            If Not pBorderObjID1.IsValid OrElse Not pBorderObjID2.IsValid OrElse Not deleteSigLines(TrAct, AcadDoc) Then Return False
            If My.Settings.HMapDebugOutput = True Then TORTERIOAcConn.AcSendMessage(vbCr & "Regen HMapObj: " & Me.Key, False, False, True)
            ' Collects only the ids of the block references placed in model space, not the lines
            ' inside the blocks.
            pSigLines = New ObjectIdCollection

            ' The tilt is in radians; 15° is about 0.2618. Type 2, or any other value, leaves it
            ' at 0, which gives perpendicular lines.
            Dim tilt As Double = 0.0
            Select Case pCalcType
                Case 0 : tilt = 15 * Math.PI / 180
                Case 1 : tilt = -15 * Math.PI / 180
            End Select

            ' d turns mm at plot into drawing units. At a scale of 500, d is 0.5, so a SigDist of
            ' 10 places groups 5 units apart.
            Dim dblScaleValues As Double() = {AppGlobal.HMapDWGMassstab / 1000}
            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then
                ' With annotation scaling active, one pass runs per annotation scale, and each
                ' pass builds its own block.
                dblScaleValues = F_HMapScaleListEdit.getAnnoScales_asValueArray(AcadDoc.Database).ToArray
            End If

            Dim border1 As Curve = CType(getObjectByObjectID(TrAct, pBorderObjID1, OpenMode.ForRead), Curve)
            ' Edge 2 is flattened onto pPlaneXY so that the ray starting at z = 0 can meet it in
            ' plan.
            Dim border2 As Curve = CType(getObjectByObjectID(TrAct, pBorderObjID2, OpenMode.ForRead), Curve).GetOrthoProjectedCurve(pPlaneXY)
            Dim MSpace As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
            Dim lyId As ObjectId = createLayer(TrAct, AcadDoc.Database, My.Settings.HMapSig_MauerSigLineLayer, My.Settings.HMapSig_MauerSigLineLayerColor, -1, 0, "", True, True, 0)
            Dim lyId_0 As ObjectId = createLayer(TrAct, AcadDoc.Database, "0", 7, -1, 0, "", True, True, 0)
            ' The length of edge 1 from start to end is the limit of the walk along it.
            Dim len1 As Double = border1.GetDistanceAtParameter(border1.EndParam)

            For Each d As Double In dblScaleValues
                Dim BlkDef As BlockTableRecord = Nothing
                Dim MoveVec As Vector3d
                Dim groupStart As Double = 0.0
                ' The check on pSigDist * d stops an endless loop when the distance or the scale
                ' is zero or negative.
                While groupStart <= len1 AndAlso pSigDist * d > 0
                    For k As Integer = 0 To 3
                        ' For example, with groupStart 0, SigDist2 1 and d 0.5, the lines sit at
                        ' 0, 0.5, 1.0 and 1.5.
                        Dim dist As Double = groupStart + k * pSigDist2 * d
                        ' Once a line would fall past the end of edge 1, the rest of that group is
                        ' dropped.
                        If dist > len1 Then Exit For
                        Dim p1 As Point3d = border1.GetPointAtDist(dist)
                        p1 = New Point3d(p1.X, p1.Y, 0)
                        Dim dir As Vector3d = border1.GetFirstDerivative(border1.GetParameterAtDistance(dist))
                        ' The tangent angle plus 90° gives the left-hand normal, and the tilt is
                        ' then added. For an edge along +X with type 0, this gives 105°.
                        Dim ang As Double = Math.Atan2(dir.Y, dir.X) + Math.PI / 2 + tilt
                        ' The unit line only carries the direction. Intersect.ExtendThis extends
                        ' it both ways, so hits behind p1 also count.
                        Dim ray As New Line(p1, getPolarPoint(p1, 1.0, ang))
                        Dim hits As New Point3dCollection
                        ray.IntersectWith(border2, Intersect.ExtendThis, hits, IntPtr.Zero, IntPtr.Zero)
                        ray.Dispose()
                        If hits.Count = 0 Then Continue For
                        ' When edge 2 is crossed more than once, the hit nearest to p1 is kept.
                        Dim p2 As Point3d = hits(0)
                        For Each h As Point3d In hits
                            If h.DistanceTo(p1) < p2.DistanceTo(p1) Then p2 = h
                        Next
                        If p2.DistanceTo(p1) < Tolerance.Global.EqualPoint Then Continue For
                        Dim SigLine As New Line(p1, p2)
                        ' The block is made only when the first line of a scale is drawn, so a
                        ' scale without lines gets no block. Its name comes from the hex handle of
                        ' edge 1 and the scale.
                        If BlkDef Is Nothing Then
                            BlkDef = createBlockDef(TrAct, AcadDoc.Database, CreateBlockName("HMapMauer", Hex(border1.Handle.Value), d), AcadDoc.Database.Insunits, Nothing, True)
                            ' The first point becomes the insertion point, and every line is moved
                            ' by minus this vector into block coordinates.
                            MoveVec = p1.GetAsVector
                            Dim BlRef As New BlockReference(p1, BlkDef.ObjectId)
                            If lyId.IsValid Then BlRef.LayerId = lyId
                            pSigLines.Add(MSpace.AppendEntity(BlRef))
                            TrAct.AddNewlyCreatedDBObject(BlRef, True)
                            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then F_HMapScaleListEdit.updateSymbAnnoScalable_Single(TrAct, BlRef, d)
                        End If
                        SigLine.TransformBy(Matrix3d.Displacement(MoveVec.Negate))
                        ' Under annotation scaling, the geometry is stored at 1/d, doubled for d =
                        ' 0.5, so that the annotative scale restores its size.
                        If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True Then SigLine.TransformBy(Matrix3d.Scaling(1 / d, Point3d.Origin))
                        ' Lines on layer 0 inside a block display with the layer of the block
                        ' reference.
                        SigLine.LayerId = lyId_0
                        ' The block definition may come back read-only, so it is opened for write
                        ' before the append.
                        If BlkDef.IsWriteEnabled = False Then BlkDef.UpgradeOpen()
                        BlkDef.AppendEntity(SigLine)
                        TrAct.AddNewlyCreatedDBObject(SigLine, True)
                        bRet = True
                    Next
                    ' The next group starts SigDist * d after the start of this one, measured from
                    ' group start to group start.
                    groupStart += pSigDist * d
                End While
            Next
            ' This is False when every ray missed edge 2 or gave a zero-length line.
            Return bRet
        End Function

    End Class

End Class
