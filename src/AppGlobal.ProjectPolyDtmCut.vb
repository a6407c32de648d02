' Projects selected 2D curves to 3D and writes the results into model space as 3D polylines. There
' are two modes: draping the curves over a chosen terrain model (DGM), or interpolating heights
' between nearby survey height-point blocks. projectPolyTo3D works in a transaction supplied by
' the caller and never commits or disposes it, so new entities and erasures persist only when the
' caller commits. In point mode each curve is flattened into a temporary 2D polyline, and height
' points within the tolerance are placed at their distance along it. The curve's own vertices are
' added without height, and linear interpolation along the distance fills them in.
' createDtmCutObject locks the active document and owns its own transaction, disposing both at the
' end.
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop.Common

Imports System
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Internal

Imports Autodesk.AutoCAD.BoundaryRepresentation

Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOGisConn
Imports TORTERIO.TORTERIODkmTools

Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Imports System.Data.OracleClient

Imports TORTERIO.HMap.Symbols ' includes some global symbol functions as well
Imports TORTERIO.HMap.Objects
Imports TORTERIO.TORTERIOTools

Partial Public Class AppGlobal

#Region "Adjustments"

    ''' <summary>
    ''' Projekt Linienzug auf DGM oder Punkte
    ''' </summary>
    ''' <param name="AcadDoc">AutoCAD Document</param>
    ''' <param name="TrAct">Allenfalls schon offene Transaktion</param>
    ''' <param name="LayerFromSourceobject">Layer vom Quellobjekt übernehmen</param>
    ''' <param name="eraseSourceObject">Quellobjekt löschen</param>
    ''' <param name="Tolerance">Punkt-Linienzug Zugehoerigkeit, oder zu verwendende Segmentierungsdistanz</param>
    ''' <returns>True, wenn Befehl durchgelaufen</returns>
    ''' <remarks>Projektion auf Geländemodell</remarks>
    Public Overloads Shared Function projectPolyTo3D(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByVal LayerFromSourceobject As Boolean, ByVal eraseSourceObject As Boolean, _
           ByVal Tolerance As Double, ByVal SegDist As Double) As Boolean

        ' Starts as False; it becomes True only at the explicit Return True after a completed DGM
        ' or point run, so cancelled prompts and the outer catch report False.
        projectPolyTo3D = False

        Try

            Dim ACDoc As Document = AcadDoc
            Dim ms As BlockTableRecord = Nothing

            ' set focus on Autocad to be able to get some feedback on keyboard immediately
            TORTERIOAcConn.AcSetFocus()

            ' Only polylines, lightweight polylines, lines and arcs on any layer can be picked; an
            ' empty or cancelled selection goes to the message at the end.
            Dim objSelectionSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(ACDoc.Editor, "POLYLINE,LWPOLYLINE,LINE,ARC", "*", True, True, vbCr & "Elemente zum Projizieren waehlen: ")
            If objSelectionSet IsNot Nothing AndAlso objSelectionSet.GetObjectIds.Length > 0 Then

                Dim DGMExists As Boolean = False
                ' Terrain projection is offered only when DGM functions are enabled and the
                ' drawing holds at least one DGM; otherwise param stays "Punkte" and point mode
                ' runs without asking.
                DGMExists = (DGMFunctionsEnabled() AndAlso HMapDGM.DGMCount(ACDoc) > 0)

                Dim param As String = "Punkte"

                If DGMExists Then
                    Dim kwOpts As PromptKeywordOptions = New PromptKeywordOptions(vbCr & "Projektion definieren über: ")
                    kwOpts.Keywords.Add("Punkte")
                    kwOpts.Keywords.Add("Gelaende")

                    kwOpts.AllowArbitraryInput = False
                    kwOpts.AppendKeywordsToMessage = True

                    Dim prResult As PromptResult = ACDoc.Editor.GetKeywords(kwOpts)
                    If prResult.Status = PromptStatus.OK Then
                        param = prResult.StringResult
                    Else
                        ' A cancelled keyword prompt leaves param empty, which matches neither
                        ' pattern below, so nothing is created and the function returns False.
                        param = ""
                    End If
                End If

                If param.ToUpper Like "G*" OrElse param.ToUpper Like "P*" Then

                    ' Model space is opened for write through the caller's transaction, because
                    ' new 3D polylines are appended to it in both modes.
                    ms = TORTERIOAcTools.getModelSpace(TrAct, ACDoc.Database, OpenMode.ForWrite)

                    If param.ToUpper Like "G*" Then
                        ' DGM Projektion
                        Dim dgmid As ObjectId = HMapDGM.selectDgm(TrAct, ACDoc)
                        ' An invalid or erased DGM id skips the loop and the Return True, so the
                        ' function returns False.
                        If dgmid.IsValid AndAlso Not dgmid.IsErased Then
                            For Each objid As ObjectId In objSelectionSet.GetObjectIds
                                Dim tcurve As Curve = TrAct.GetObject(objid, OpenMode.ForRead)
                                Dim layid As ObjectId = tcurve.LayerId
                                ' With LayerFromSourceobject False the result goes to the
                                ' database's current layer instead of the source curve's layer.
                                If Not LayerFromSourceobject Then layid = tcurve.Database.Clayer
                                Try
                                    ' The arc segmentation distance here comes from the
                                    ' HMapDGM_ProjectArcSegDist setting, not from the SegDist
                                    ' argument.
                                    Dim ptcol As Point3dCollection = HMapDGM.getDGMPointsFromCurve(TrAct, ACDoc, dgmid, tcurve, My.Settings.HMapDGM_ProjectArcSegDist)
                                    If ptcol IsNot Nothing AndAlso ptcol.Count > 0 Then
                                        ' The 3D polyline is closed exactly when the source curve
                                        ' is closed.
                                        Dim np3dpoly As New Polyline3d(Poly3dType.SimplePoly, ptcol, tcurve.Closed)
                                        np3dpoly.LayerId = layid
                                        ms.AppendEntity(np3dpoly)
                                        TrAct.AddNewlyCreatedDBObject(np3dpoly, True)

                                        If eraseSourceObject Then
                                            ' The curve was opened ForRead, so it must be upgraded
                                            ' to write before Erase; it is erased only after its
                                            ' replacement was added.
                                            If Not tcurve.IsWriteEnabled Then tcurve.UpgradeOpen()
                                            tcurve.Erase()
                                        End If
                                    Else
                                        ' Curves that yield no DGM points are reported by handle
                                        ' and left untouched; the loop continues with the next
                                        ' curve.
                                        TORTERIOAcConn.AcSendMessage(vbCr & "Element &h" & Hex(tcurve.Handle.Value) & " konnte nicht auf DGM projiziert werden", True, False, True)
                                    End If
                                Catch ex As System.Exception
                                    ' A failure on one curve is logged and does not stop the
                                    ' remaining curves.
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler Linienzug &h" & Hex(tcurve.Handle.Value), "TORTERIO.HMap.AppGlobal.ProjectPolyTo3D", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                                End Try
                            Next
                            Return True
                        End If
                    ElseIf param.ToUpper Like "P*" Then
                        ' Aus hmap_base, Prozedur hm_to_3d_point


                        If Tolerance < 0 Then
                            'Projektion punktweise auf Punkte (einer passenden Linienzug-Dgm) oder in der Mitte (zwischen break-lines)
                            Dim prDbSets As New PromptDistanceOptions("Toleranz fuer Abstand Punkt zu Linienzug: ")
                            prDbSets.DefaultValue = My.Settings.ProjectTo3DTolerance
                            Dim prDbRes As PromptDoubleResult = ACDoc.Editor().GetDistance(prDbSets)
                            If prDbRes.Status = PromptStatus.OK Then
                                ' The entered value is stored in the settings only when it
                                ' differs, so it becomes the default next time.
                                If My.Settings.ProjectTo3DTolerance <> prDbRes.Value Then
                                    My.Settings.ProjectTo3DTolerance = prDbRes.Value
                                    My.Settings.Save()
                                End If
                                Tolerance = prDbRes.Value
                            Else
                                'Pruefen, ob Toleranz abgefragt oder Eingaberesultat i.o. ist
                                TORTERIOMessaging.MessageAdd2("Ungültiger Wert für Toleranz, Funktion abgebrochen.", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                            End If
                        End If
                        If Tolerance >= 0 Then
                            ' Eigentliche Projektion, zuerst Segmentierungsdistanz für Arcs in Expliziten LWPolylines (und Linien) abfragen
                            If SegDist <= 0 Then
                                Dim prDbSets1 As New PromptDistanceOptions("Distanz Segmentierung von Bögen (in Linienzug): ")
                                prDbSets1.DefaultValue = My.Settings.ProjectTo3DSegmentionDist
                                ' Zero and negative distances are refused by the prompt, so an
                                ' accepted SegDist is always positive.
                                prDbSets1.AllowZero = False
                                prDbSets1.AllowNegative = False
                                Dim prDbRes1 As PromptDoubleResult = ACDoc.Editor().GetDistance(prDbSets1)
                                If prDbRes1.Status = PromptStatus.OK Then
                                    If My.Settings.ProjectTo3DSegmentionDist <> prDbRes1.Value Then
                                        My.Settings.ProjectTo3DSegmentionDist = prDbRes1.Value
                                        My.Settings.Save()
                                    End If
                                    SegDist = prDbRes1.Value
                                End If
                            End If

                            For Each objid As ObjectId In objSelectionSet.GetObjectIds
                                Dim tcurve As Curve = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, objid, OpenMode.ForRead)
                                Dim layid As ObjectId = tcurve.LayerId
                                If Not LayerFromSourceobject Then layid = tcurve.Database.Clayer

                                'Alle Kurven in Polylines segmentieren
                                Dim pnts As Point3dCollection = Nothing
                                ' Arcs are replaced by points spaced by the segmentation distance,
                                ' while straight parts keep their vertices.
                                pnts = TORTERIOCurveSegmented.CurveToPoints_SegArcsOnly(tcurve, Tolerance, If(SegDist > 0, SegDist, My.Settings.ProjectTo3DSegmentionDist))

                                ' The points are copied into an in-memory 2D Polyline, dropping Z,
                                ' so that distances and closest points are measured in plan; it is
                                ' never added to the database and is disposed after each curve.
                                Dim np3dpoly As New Polyline(pnts.Count)
                                For Each pnt As Point3d In pnts
                                    np3dpoly.AddVertexAt(np3dpoly.NumberOfVertices, New Point2d(pnt.X, pnt.Y), 0, 0, 0)
                                Next

                                If tcurve.Closed Then np3dpoly.Closed = True

                                'Fixdistanz für Fallback-Linienzug (Wenn keine Punkte vorhanden)
                                Dim maxParam As Double = np3dpoly.GetDistanceAtParameter(np3dpoly.EndParam)
                                Try

                                    'Alle Höhenpunkte finden
                                    Dim prSSetsByName As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(ACDoc.Editor, HMapSymbols.BlockNames_HOEHE, Nothing, True, False, "")

                                    If prSSetsByName IsNot Nothing AndAlso prSSetsByName.Count > 0 Then
                                        Dim pntDists As New List(Of PntDist)
                                        ' The iteration order does not matter, because the
                                        ' collected list is sorted afterwards.
                                        For i As Integer = prSSetsByName.Count - 1 To 0 Step -1
                                            Dim tObjId As ObjectId = prSSetsByName(i).ObjectId
                                            If tObjId.IsValid AndAlso Not tObjId.IsErased Then
                                                Dim tBref As BlockReference = TORTERIOAcTools.getObjectByObjectID(TrAct, tObjId, OpenMode.ForRead)
                                                If tBref IsNot Nothing Then
                                                    Dim homepnt As Point3d = tBref.Position
                                                    ' Only the XY distance between the block position
                                                    ' and its closest point on the polyline is compared
                                                    ' with the tolerance. Example: a block at (10,5) and
                                                    ' a polyline along y=0 gives 5, accepted with a
                                                    ' tolerance of 6.
                                                    Dim pntOnPoly As Point3d = np3dpoly.GetClosestPointTo(homepnt, Vector3d.ZAxis, False)
                                                    Dim homepnt2D As New Point3d(homepnt.X, homepnt.Y, 0)
                                                    Dim pntOnPoly2d As New Point3d(pntOnPoly.X, pntOnPoly.Y, 0)

                                                    If (homepnt2D.DistanceTo(pntOnPoly2d) <= Tolerance) Then

                                                        ' The height and position used for the vertex come
                                                        ' from the height-point block's own coordinates,
                                                        ' which need not equal the insertion position, so
                                                        ' the closest point is computed again from them.
                                                        Dim hpntPos As Point3d = HMapObjects.HMapBlock.getHMapBlockCoords(TrAct, ACDoc, tBref.ObjectId)
                                                        Dim closestpnt As Point3d = np3dpoly.GetClosestPointTo(hpntPos, Vector3d.ZAxis, False)

                                                        Dim uparam As Double = np3dpoly.GetDistAtPoint(closestpnt)
                                                        ' Distances within a tenth of the tolerance of
                                                        ' either end are snapped to 0 or to the full length.
                                                        ' Example: with a tolerance of 0.5, a distance of
                                                        ' 0.03 becomes 0 and one of maxParam-0.04 becomes
                                                        ' maxParam.
                                                        If Math.Abs(uparam) < Tolerance / 10.0 Then
                                                            uparam = 0
                                                        ElseIf Math.Abs(uparam - maxParam) < Tolerance / 10.0 Then
                                                            uparam = maxParam
                                                        End If
                                                        pntDists.Add(New PntDist(closestpnt.X, closestpnt.Y, hpntPos.Z, uparam))
                                                        ' On a closed or self-meeting curve, a height point
                                                        ' at the start is also added at the curve's full
                                                        ' length, measured on the source curve, so the last
                                                        ' vertex gets the same height as the first.
                                                        If uparam = 0 AndAlso (tcurve.Closed OrElse tcurve.StartPoint.DistanceTo(tcurve.EndPoint) < 0.0001) Then
                                                            'Bei geschlossenem Linienzug den Startpunkt auch als Endpunkt uebernehmen
                                                            pntDists.Add(New PntDist(closestpnt.X, closestpnt.Y, hpntPos.Z, tcurve.GetDistanceAtParameter(tcurve.EndParam)))
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next

                                        ' At least two height points are required, since
                                        ' interpolation needs a height at both ends.
                                        If pntDists.Count > 1 Then
                                            ' PntDist's own comparison decides the order; the
                                            ' vertex merge and the interpolation below treat the
                                            ' list as ordered by Dist along the polyline.
                                            pntDists.Sort()

                                            'Jede Ecke der Ursprungskurve ausrechnen
                                            Dim tVertParam As Double = np3dpoly.StartParam
                                            Dim stretchpnts As New Point3dCollection
                                            np3dpoly.GetStretchPoints(stretchpnts)
                                            For Each curpnt As Point3d In stretchpnts
                                                ' GetDistAtPoint may return an earlier occurrence
                                                ' for a point that the polyline passes twice, such
                                                ' as a start point repeated at the end. Taking the
                                                ' larger of it and the distance at the vertex
                                                ' parameter keeps the vertex at its own position
                                                ' along the line.
                                                Dim tDist As Double = np3dpoly.GetDistAtPoint(curpnt)
                                                Dim ttDist As Double = np3dpoly.GetDistanceAtParameter(tVertParam)
                                                If (ttDist > tDist) Then tDist = ttDist

                                                Dim found As Boolean = False
                                                For Each Ptd As PntDist In pntDists
                                                    ' A vertex is skipped when a height point already
                                                    ' lies within 0.0001 of its distance, so no
                                                    ' duplicate vertex is created there.
                                                    If Math.Abs(Ptd.Dist - tDist) < 0.0001 Then
                                                        found = True
                                                        Exit For
                                                    End If
                                                Next
                                                If Not found Then
                                                    ' Z = -1 marks a vertex whose height is still
                                                    ' unknown and must be interpolated.
                                                    pntDists.Add(New PntDist(curpnt.X, curpnt.Y, -1, tDist))
                                                End If
                                                tVertParam += 1
                                            Next

                                            pntDists.Sort()

                                            ' Both the first and the last entry must carry a
                                            ' measured height greater than zero; otherwise the
                                            ' curve is reported and not converted.
                                            If pntDists(0).Z > 0 AndAlso pntDists(pntDists.Count - 1).Z > 0 Then
                                                'Dist vorausgehend
                                                Dim prevHDist As PntDist = pntDists(0)
                                                Dim nextHDist As PntDist = Nothing
                                                For i As Integer = 0 To pntDists.Count - 1
                                                    Dim ActDist As PntDist = pntDists(i)
                                                    ' Entries with a measured height pass unchanged and
                                                    ' only update prevHDist; interpolated ones also
                                                    ' become prevHDist, which gives the same result
                                                    ' because the interpolation is linear.
                                                    If ActDist.Z = -1 Then
                                                        'Nächsten Z Wert finden
                                                        nextHDist = Nothing
                                                        For k As Integer = i + 1 To pntDists.Count - 1
                                                            ' The search skips -1 markers, so the next entry
                                                            ' with a real height is found; entries after i have
                                                            ' not been interpolated yet.
                                                            If pntDists(k).Z >= 0 Then
                                                                nextHDist = pntDists(k)
                                                                Exit For
                                                            End If
                                                        Next
                                                        'Höhe ausrechnen
                                                        If nextHDist IsNot Nothing Then
                                                            ' Linear interpolation by distance, where the
                                                            ' denominator equals nextHDist.Dist -
                                                            ' prevHDist.Dist. Example: previous Dist 0, Z 100,
                                                            ' next Dist 10, Z 110, current Dist 4 gives
                                                            ' 10/10*4+100 = 104.
                                                            ActDist.Z = (nextHDist.Z - prevHDist.Z) / ((ActDist.Dist - prevHDist.Dist) + (nextHDist.Dist - ActDist.Dist)) * (ActDist.Dist - prevHDist.Dist) + prevHDist.Z
                                                        Else
                                                            'Wenn kein Folgepunkt mehr, Null einsetzen
                                                            ActDist.Z = 0
                                                        End If
                                                    End If
                                                    prevHDist = ActDist
                                                Next

                                                'Neue 3Dpoly aus Polyline erzeugen
                                                Dim newPnts As New Point3dCollection
                                                ' The vertex order follows the sorted list, so
                                                ' height points and original vertices are
                                                ' interleaved by their distance along the curve.
                                                For i As Integer = 0 To pntDists.Count - 1
                                                    Dim Ptd As PntDist = pntDists(i)
                                                    newPnts.Add(New Point3d(Ptd.X, Ptd.Y, Ptd.Z))
                                                Next

                                                Dim newclosed As Boolean
                                                If (Not np3dpoly.Closed) Then
                                                    ' An open polyline whose ends meet within 0.0001 is
                                                    ' also created as closed.
                                                    newclosed = (np3dpoly.StartPoint.DistanceTo(np3dpoly.EndPoint) < 0.0001) 'Falls Start- und Endpunkt identisch
                                                Else
                                                    newclosed = True
                                                End If

                                                'Polyline3D erzeugen
                                                Dim NewPoly3D As New Polyline3d(Poly3dType.SimplePoly, newPnts, newclosed)
                                                NewPoly3D.LayerId = layid
                                                ms.AppendEntity(NewPoly3D)
                                                TrAct.AddNewlyCreatedDBObject(NewPoly3D, True)

                                                If eraseSourceObject Then
                                                    ' The source curve is erased only after its 3D
                                                    ' replacement has been added.
                                                    If Not tcurve.IsWriteEnabled Then tcurve.UpgradeOpen()
                                                    tcurve.Erase()
                                                End If

                                            Else
                                                ' The curve is left unchanged when the height at the
                                                ' start or end is missing.
                                                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Vermessungspunkte (Anfang oder Ende) fuer Linienzug &h" & Hex(tcurve.Handle.Value) & " innerhalb der Distanz nicht gefunden", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                                            End If
                                        Else
                                            ' A single height point is too few, because
                                            ' interpolation needs heights at both ends.
                                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine oder zu wenige Vermessungspunkte fuer Linienzug &h" & Hex(tcurve.Handle.Value) & " innerhalb der Distanz gefunden", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                                        End If
                                    Else
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine Vermessungspunkte fuer Linienzug &h" & Hex(tcurve.Handle.Value) & " innerhalb der Distanz gefunden", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                                    End If
                                Catch ex As System.Exception
                                    ' A failure on one curve is logged with its handle, and the
                                    ' loop continues.
                                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler Linienzug &h" & Hex(tcurve.Handle.Value), ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                                End Try
                                ' The temporary 2D polyline was never added to the database, so it
                                ' is disposed here for every curve, whatever the outcome.
                                If np3dpoly IsNot Nothing Then
                                    np3dpoly.Dispose()
                                    np3dpoly = Nothing
                                End If
                            Next

                            ' Returns True once all curves are processed, even if some of them
                            ' were only reported and not converted.
                            Return True
                        End If

                    Else
                        ' andere Projektion

                    End If

                End If
            Else
                ' Reached when the selection is empty or cancelled; the function then returns
                ' False.
                TORTERIOAcConn.AcSendMessage(vbCr & "Keine (gueltigen) Objekte gewaehlt", True, False, True)
            End If

        Catch ex As System.Exception

            ' Any unexpected error ends the whole command, and the function returns False.
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)

        End Try

    End Function
#End Region

#Region "DtmBooleanCut"
    ''' <summary>
    ''' Schneidet mit einer geschlossenen Polyline ein Gelände, welches mit Hilde der (Bruch-)Kanten ein DgmStat erhält
    ''' </summary>
    Public Shared Sub createDtmCutObject()

        Dim AcadDoc As Document = Nothing
        Dim dockLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
        Dim TrAct As Transaction = Nothing

        Try
            AcadDoc = AcadDocHandler.AcadDoc
            ' The document must be locked before a transaction can be started on it; the lock is
            ' released in Finally.
            dockLock = AcadDoc.LockDocument  'Lock the document - otherwise no transaction creation is possible
            ' This command owns its transaction, unlike projectPolyTo3D, so it commits or discards
            ' the changes itself.
            TrAct = AcadDoc.Database.TransactionManager.StartTransaction()

            ' The user picks the terrain model first, and an invalid id ends the command with a
            ' message.
            Dim dgmId As ObjectId = HMapDGM.selectDgm(TrAct, AcadDoc)
            If dgmId.IsValid Then
                'Polylinie wählen
                Dim outerPolyCrv As Curve = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, "Basispolylinie (geschlossen) selektieren", OpenMode.ForRead, True)
                ' Only a closed curve is accepted as the outer boundary of the cut.
                If outerPolyCrv IsNot Nothing AndAlso outerPolyCrv.Closed Then

                    ' Breaklines inside the boundary are collected as object ids, and an empty
                    ' result ends the command silently.
                    Dim socOlAllBreaklines As ObjectIdCollection = TORTERIOAcTools.selectMultipleCurves(TrAct, AcadDoc, "Bruchkanten innerhalb Aussengrenze: ", "*", True, OpenMode.ForRead, True, False, True, False)
                    If socOlAllBreaklines IsNot Nothing AndAlso socOlAllBreaklines.Count > 0 Then


                        Dim newDgmPosID As ObjectId
                        ' The commit happens only when newDgmPosID is valid; otherwise the Dispose
                        ' in Finally ends the transaction uncommitted, discarding all its changes.
                        If newDgmPosID.IsValid Then
                            'Alles OK comitten
                            TrAct.Commit()
                        End If
                    End If
                Else
                    TORTERIOMessaging.MessageAdd("Keine Polylinie (geschlossen) angegeben oder Selektion fehlerhaft", "TORTERIO.HMap.AppGlobal.createDtmCutObject", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                End If
            Else
                TORTERIOMessaging.MessageAdd("Kein Gelände angegeben oder Selektion fehlerhaft", "TORTERIO.HMap.AppGlobal.createDtmCutObject", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
            End If


        Catch ex As System.Exception
            'Fehlermeldung nur im Befehl?
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler", "TORTERIO.HMap.AppGlobal.createDtmCutObject", ex, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
        Finally
            ' The transaction is disposed before the document lock, so no open transaction remains
            ' once the document is unlocked.
            If TrAct IsNot Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If
            If dockLock IsNot Nothing Then
                dockLock.Dispose()
                dockLock = Nothing
            End If
        End Try
    End Sub


#End Region

End Class
