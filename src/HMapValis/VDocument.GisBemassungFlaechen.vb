Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput

Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools

Namespace HMapValis
Partial Public Class VDocument
#Region "Form und Inhalt definieren"

    ''' <summary>
    ''' erstellt eine Polyline2d aus Polyline-Daten aus GRAFIK
    ''' ** Grafik-ID muss bereits vorhanden sein in den Daten, Plausibilitäten müssen erfolgt sein**
    ''' </summary>
    ''' <param name="GrafikDataRow">Grafikdatensatz mit allen benötigten Werten ("ANZ", "PUNKT_ID", "KONSTART" und "ID")</param>
    ''' <param name="PointsTB">Tabelle mit Punkten</param>
    ''' <returns>Erstelltes Polyline oder Polyline2d</returns>
    ''' <remarks>Bindung zu Tabelle ALKIS_POLYGON. Falls rechteckig nötig (wegen VBA-Projekt), dann Tabellenprüfung einbinden</remarks>
    Private Function createPolyline2DFromGrafik(ByRef GrafikDataRow As DataRow, ByRef PointsTB As DataTable) As Curve
        Dim RetCurve As Curve = Nothing

        '  ValisROWATT(von Start bis Ende):
        '           0ANZ,                  1BESCHR,      2EBENE,       3FARBE,       4KONSTART,      5MOD,
        '   6MStIL,      7PUNKT_ID,   8SATZ,       9STIL,        10VERSION,           11ID
        Dim VerbAnz As Integer = Integer.Parse(GrafikDataRow("ANZ").ToString)
        Dim VerbPtID As Integer() = convertVArrayDataToIntArr(GrafikDataRow("PUNKT_ID"))
        'Punkte verfügbar machen, falls benötigt
        For Each PtID As Integer In VerbPtID
            ' Rows.Contains and Rows.Find need a primary key on PointsTB, or they throw. One
            ' missing ID loads all IDs of this row in one query. PointsTB is ByRef because
            ' addDbContent returns the table that replaces it for the caller.
            If Not PointsTB.Rows.Contains(PtID) Then
                Dim PtDataTmp As DataTable = getDbContentByIDs(convertIntArrToStringWithDelimiter(VerbPtID), PointsTB.TableName, "ID")
                If PtDataTmp IsNot Nothing AndAlso PtDataTmp.Rows.Count > 0 Then
                    PointsTB = addDbContent(PtDataTmp, PointsTB.TableName)
                End If
                ' A point that is not in the database either gives no curve.
                If Not PointsTB.Rows.Contains(PtID) Then Return Nothing
            End If
        Next

        Dim KonStart As Integer = Convert.ToInt32(GrafikDataRow("KONSTART")) 'Art der Verbindungslinie
        VErrHandling.debugOut("createPolyline2DFromGrafik 03: KONSTART = " & KonStart.ToString & " / Verbpunktanz = " & VerbPtID.Count.ToString)
        Select Case KonStart
            Case 1, 2, 3, 4, 5, 6, 7, 8 'normale gerade Verbindungslinien mit mehreren Punkten
                Dim NewPoly As New Polyline
                Dim PolyPtCnt As Integer = 0
                For Each PtID As Integer In VerbPtID
                    Dim PointRow As DataRow = PointsTB.Rows.Find(PtID)
                    Dim NewVGeomPnt As VGeom.VGeomPoint = VDbDataRowWrapper.getPointFromRow2D(PointRow)
                    NewPoly.AddVertexAt(PolyPtCnt, NewVGeomPnt.Pnt2D, 0, 0, 0)
                    PolyPtCnt += 1
                Next
                RetCurve = NewPoly

            ' The form depends on the number of points: 2 gives a half circle, 3 gives a
            ' three-point arc, 4 or more gives a fitted spline.
            Case 10, 11, 12 'Kreisverbindungen (auch beliebige Kurve) mit 2 Punkten und einer Mittelkreisinfo
                If VerbPtID.Count = 2 Then    'Strecke
                    Dim NewPoly As New Polyline
                    Dim PolyPtCnt As Integer = 0
                    For Each PtID As Integer In VerbPtID
                        Dim PointRow As DataRow = PointsTB.Rows.Find(PtID)
                        Dim NewVGeomPnt As VGeom.VGeomPoint = VDbDataRowWrapper.getPointFromRow2D(PointRow)
                        ' Bulge 1 is a 180° arc, so the two points become the ends of a half
                        ' circle turning counterclockwise, not a straight segment. The last
                        ' vertex's bulge has no effect unless the polyline is closed.
                        NewPoly.AddVertexAt(PolyPtCnt, NewVGeomPnt.Pnt2D, 1, 0, 0)
                        PolyPtCnt += 1
                    Next
                    RetCurve = NewPoly
                ElseIf VerbPtID.Count = 3 Then
                    Dim AcPnt2DColl As New Point2dCollection
                    For Each PtID As Integer In VerbPtID
                        Dim PointRow As DataRow = PointsTB.Rows.Find(PtID)
                        Dim NewVGeomPnt As VGeom.VGeomPoint = VDbDataRowWrapper.getPointFromRow2D(PointRow)
                        AcPnt2DColl.Add(NewVGeomPnt.Pnt2D)
                    Next
                    Dim ArcPoly As Polyline = createPolyForArc3Pnts(AcPnt2DColl(0), AcPnt2DColl(1), AcPnt2DColl(2))
                    ' Same first and last point ID, or ends closer than 0.0001, means a full
                    ' circle; createPolyForArc3Pnts returns it closed when the first and last point
                    ' coincide. Closing an arc adds the segment back to the start.
                    If VerbPtID(0) = VerbPtID(2) OrElse ArcPoly.StartPoint.DistanceTo(ArcPoly.EndPoint) < 0.0001 Then
                        ArcPoly.Closed = True
                    End If
                    RetCurve = ArcPoly
                ElseIf VerbPtID.Count >= 4 Then
                    Dim NewPoly3d As New Point3dCollection
                    For Each PtID As Integer In VerbPtID
                        Dim PointRow As DataRow = PointsTB.Rows.Find(PtID)
                        Dim NewVGeomPnt As VGeom.VGeomPoint = VDbDataRowWrapper.getPointFromRow3D(PointRow)
                        NewPoly3d.Add(NewVGeomPnt.Pnt3D)
                    Next
                    ' Create a spline using spline-fitting:
                    Dim periodic As Boolean = False
                    Dim startTans As Double = 0
                    Dim endTans As Double = 0
                    Dim FitTolerance As Double = 0
                    Dim WeightsCollection As DoubleCollection = Nothing
                    ' Curve fitting needs a Polyline2d, not a Polyline, and takes 3D points, so
                    ' the points here are read with getPointFromRow3D. Tangents, fit tolerance and
                    ' weights are all left at zero or Nothing.
                    Dim newSpoly As New Polyline2d(Poly2dType.CubicSplinePoly, NewPoly3d, startTans, periodic, endTans, FitTolerance, WeightsCollection)
                    If NewPoly3d(0).DistanceTo(NewPoly3d(NewPoly3d.Count - 1)) < 0.0001 Then
                        newSpoly.Closed = True
                    End If

                    RetCurve = newSpoly

                Else
                    ' With 0 or 1 point IDs only this message is written; RetCurve stays Nothing
                    ' here.
                    TORTERIOMessaging.MessageAdd2("KONSTART = " & KonStart.ToString & " mit Anzahl Vertizes = " & VerbPtID.Count.ToString & " nicht unterstützt. Tabelle: '" & GrafikDataRow.Table.TableName & "' / ID = " & GrafikDataRow("ID").ToString & ". Ersatzweise gerade Verbindungen erzeugt")
                End If

            Case Else
                TORTERIOMessaging.MessageAdd2("KONSTART = " & KonStart.ToString & " noch nicht unterstützt in Tabelle '" & GrafikDataRow.Table.TableName & "' / ID = " & GrafikDataRow("ID").ToString & ". Ersatzweise gerade Verbindungen erzeugt")
                'Ersatzweise einfacher PolyLine zeichnen
                Dim NewPoly As New Polyline
                Dim PolyPtCnt As Integer = 0
                For Each PtID As Integer In VerbPtID
                    Dim PointRow As DataRow = PointsTB.Rows.Find(PtID)
                    Dim NewVGeomPnt As VGeom.VGeomPoint = VDbDataRowWrapper.getPointFromRow2D(PointRow)
                    NewPoly.AddVertexAt(PolyPtCnt, NewVGeomPnt.Pnt2D, 0, 0, 0)
                    PolyPtCnt += 1
                Next
                RetCurve = NewPoly

        End Select

        Return RetCurve
    End Function

    ''' <summary>
    ''' erstellt eine Polyline2d aus Polyline-Daten aus GRAFIK
    ''' ** Grafik-ID muss bereits vorhanden sein in den Daten, Plausibilitäten müssen erfolgt sein**
    ''' </summary>
    ''' <param name="GrafikItemID">Grafik-ID, die beschrieben werden soll</param>
    ''' <param name="GrafikTB">Tabelle mit Grafikdaten, falls nicht existent, dann wird diese erzeugt und gefüllt</param>
    ''' <param name="PointsTB">Tabelle mit Punkten, falls nicht existent, dann wird diese erzeugt und gefüllt</param>
    ''' <returns>Erstelltes Polyline oder Polyline2d</returns>
    ''' <remarks>Bindung zu Tabelle ALKIS_POLYGON. Falls rechteckig nötig (wegen VBA-Projekt), dann Tabellenprüfung einbinden</remarks>
    Private Function createPolyline2DFromGrafik(ByVal GrafikItemID As Integer, ByRef GrafikTB As DataTable, ByRef PointsTB As DataTable) As Curve
        Dim RetCurve As Curve = Nothing

        ' The graphic row is loaded from the database only when it is not yet in memory. TestDR
        ' stays Nothing when the ID is not in the database at all; then Nothing is returned.
        Dim TestDR As DataRow = GrafikTB.Rows.Find(GrafikItemID)
        If TestDR Is Nothing Then
            Dim GrafikTailTBtmp As DataTable = getDbContentByIDs(GrafikItemID.ToString, GrafikTB.TableName, "ID")
            If GrafikTailTBtmp IsNot Nothing AndAlso GrafikTailTBtmp.Rows.Count > 0 Then
                GrafikTB = addDbContent(GrafikTailTBtmp, GrafikTB.TableName)
            End If
            TestDR = GrafikTB.Rows.Find(GrafikItemID)
        End If
        'nun wird eine Kopie des Wertes erstellt, so dass Find in inneren Funktionsaufruf nicht streikt
        Dim GrafikDr As DataRow = TestDR
        ' PointsTB is passed on ByRef, so points loaded inside reach the caller of this overload.
        If GrafikDr IsNot Nothing Then RetCurve = createPolyline2DFromGrafik(GrafikDr, PointsTB)

        Return RetCurve
    End Function

    ''' <summary>
    ''' erzeugt einen Kreisbogen, witgegeben sind 3 Punkte in 2d, die zusammen den Kreisbogen ergeben
    ''' </summary>
    ''' <param name="Pnt1"></param>
    ''' <param name="Pnt2"></param>
    ''' <param name="Pnt3"></param>
    ''' <returns></returns>
    Private Function createPolyForArc3Pnts(ByVal Pnt1 As Point2d, ByVal Pnt2 As Point2d, ByVal Pnt3 As Point2d) As Polyline
        Dim RetArcPoly As Polyline = Nothing
        Dim newArcPolyTmp As Polyline = Nothing

        Dim acGeomCircArc2d As CircularArc2d = Nothing
        Try
            'invalid Arc possibility
            If verifyPointsAlongLine(Pnt1, Pnt2, Pnt3) Then
                'Punkte liegen in einer Linie
                Dim newArcPoly3 As New Polyline()
                ' Pnt1 = Pnt3 is a full circle: Pnt1 and Pnt2 are the ends of its diameter, two half
                ' circles (bulge 1) of a closed polyline.
                Dim FullCircle As Boolean = Pnt1.GetDistanceTo(Pnt3) < 0.0001
                newArcPoly3.AddVertexAt(0, Pnt1, If(FullCircle, 1, 0), 0, 0)
                newArcPoly3.AddVertexAt(1, If(FullCircle, Pnt2, Pnt3), If(FullCircle, 1, 0), 0, 0)
                newArcPoly3.Closed = FullCircle
                newArcPolyTmp = newArcPoly3
            Else
                'Need to know to which site this belong ? and at which direction to go for Angle (CW or CCW)
                acGeomCircArc2d = New CircularArc2d(Pnt1, Pnt2, Pnt3)
                Dim cent As Point2d = acGeomCircArc2d.Center
                Dim startangle As Double = cent.GetVectorTo(Pnt1).Angle
                Dim endangle As Double = cent.GetVectorTo(Pnt3).Angle
                ' Bulge is tan(sweep/4), positive for counterclockwise. Examples: a quarter arc
                ' (π/2) gives tan(π/8) ≈ 0.414, and a half circle (π) gives 1. The angle
                ' difference may be negative or take the wrong side, so the result is checked
                ' against Pnt2 below.
                Dim bulge As Double = Math.Tan((endangle - startangle) / 4)

                Dim newArcPoly As New Polyline()
                newArcPoly.AddVertexAt(0, New Point2d(acGeomCircArc2d.StartPoint.X, acGeomCircArc2d.StartPoint.Y), bulge, 0, 0)
                newArcPoly.AddVertexAt(1, New Point2d(acGeomCircArc2d.EndPoint.X, acGeomCircArc2d.EndPoint.Y), 0, 0, 0)

                ' The middle point decides which of the two arcs between Pnt1 and Pnt3 is meant.
                ' It must lie within 0.0001 of the built arc, otherwise the arc is rebuilt in the
                ' opposite direction.
                Dim checkPnt2 As New Point3d(Pnt2.X, Pnt2.Y, 0)
                Dim distToChk As Double = newArcPoly.GetClosestPointTo(checkPnt2, False).DistanceTo(checkPnt2)
                If distToChk > 0.0001 Then
                    newArcPoly.Dispose()
                    ' The first arc missed Pnt2, so the arc must run the other way round: sweep
                    ' the remaining angle clockwise, with a negative bulge. Example: start angle 0
                    ' and end angle π/2 with Pnt2 at angle π gives -tan(3π/8) ≈ -2.414, a 270°
                    ' clockwise arc through Pnt2.
                    bulge = -Math.Tan(((System.Math.PI * 2) - (endangle - startangle)) / 4)
                    newArcPoly = New Polyline()
                    newArcPoly.AddVertexAt(0, New Point2d(acGeomCircArc2d.StartPoint.X, acGeomCircArc2d.StartPoint.Y), bulge, 0, 0)
                    newArcPoly.AddVertexAt(1, New Point2d(acGeomCircArc2d.EndPoint.X, acGeomCircArc2d.EndPoint.Y), 0, 0, 0)
                End If
                newArcPolyTmp = newArcPoly
            End If

            RetArcPoly = newArcPolyTmp
        Catch ex As Exception
            RetArcPoly = Nothing
        Finally
            ' The geometry arc is only a helper; it is disposed on every path, including the
            ' collinear case where it stays Nothing.
            If acGeomCircArc2d IsNot Nothing Then acGeomCircArc2d.Dispose()
        End Try
        Return RetArcPoly
    End Function

    ''' <summary>
    ''' checks whether the 3 given points are along a single line
    ''' </summary>
    ''' <param name="P1"></param>
    ''' <param name="P2"></param>
    ''' <param name="P3"></param>
    ''' <returns></returns>
    Private Function verifyPointsAlongLine(P1 As Point2d, P2 As Point2d, P3 As Point2d) As Boolean

        ' This is twice the signed triangle area (shoelace form). Example: (0,0), (1,1), (2,2)
        ' gives 0·(1−2) + 1·(2−0) + 2·(0−1) = 0. The 1e-9 limit is absolute, so its strictness
        ' depends on the size of the coordinates.
        Dim areaOfTriangle = P1.X * (P2.Y - P3.Y) + P2.X * (P3.Y - P1.Y) + P3.X * (P1.Y - P2.Y)
        If Math.Abs(areaOfTriangle) < 0.000000001 Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "GIS-Bemassung"

    ''' <summary>
    ''' Holt GIS-Bemassungen, die in der Zeichnung bereits verfügbar sind
    ''' </summary>
    ''' <param name="AcadDoc"></param>
    ''' <param name="TrAct"></param>
    ''' <param name="TableStruct"></param>
    ''' <returns>Leere Tabelle vom Typ TableStruct, oder null-Wert</returns>
    ''' <remarks></remarks>
    Private Function getGisBemassungFromDWG(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef TableStruct As DataTable) As DataTable
        Debug.Print("TimeLapAlle: " & Now.ToString)
        Dim RetTable As DataTable = Nothing

        Dim TimeLap As DateTime = Now()
        Dim VsetID As ObjectId()
        ' Only entities carrying extended data under this application name are read back.
        Dim SelSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByEEDAppName(AcadDoc.Editor, "ValisGisBemass", False, "", True)
        If SelSet IsNot Nothing AndAlso SelSet.Count > 0 Then
            VsetID = SelSet.GetObjectIds
        End If
        If VsetID IsNot Nothing AndAlso VsetID.Length > 0 Then
            ' Clone copies only the schema. V_ObjID links each read row back to its drawing
            ' entity.
            RetTable = TableStruct.Clone
            RetTable.Columns.Add("V_ObjID", GetType(ObjectId))
            For Each UnknownID As ObjectId In VsetID
                Dim DbObjTmp As DBObject = TrAct.GetObject(UnknownID, OpenMode.ForRead)
                Dim Data2In As Dictionary(Of Integer, DataRow) = getDataFromEnt_DBRowContentGIS(TrAct, DbObjTmp, RetTable)
                ' Each entity must give exactly one row; any other count is reported and that
                ' entity is skipped.
                If Data2In IsNot Nothing AndAlso Data2In.Count = 1 Then
                    Dim CleanDr As DataRow = Data2In.Values(0)
                    CleanDr("V_ObjID") = DbObjTmp.ObjectId
                    RetTable.Rows.Add(CleanDr)
                Else
                    TORTERIOMessaging.MessageAdd2("Fehler bei GIS-Datenauswertung, keine oder mehere Daten einem Objekt zugewiesen.")
                End If
            Next
        Else
        End If
        ' An empty result is returned as Nothing, just like a drawing with no matching entities.
        If RetTable IsNot Nothing AndAlso RetTable.Rows.Count <= 0 Then
            RetTable.Dispose()
            RetTable = Nothing
        End If
        '========================
        If RetTable IsNot Nothing Then Debug.Print("TimeLap: " & (Now() - TimeLap).TotalSeconds.ToString & "s ... getGisBemassungFromDWG / lines selected: " & RetTable.Rows.Count.ToString)
        Return RetTable
    End Function

    ''' <summary>
    ''' erstellt aus einer DataTable GIS-Bemaßungen Gis-Linien im DWG
    ''' </summary>
    ''' <param name="AcadDoc"></param>
    ''' <param name="TrAct"></param>
    ''' <param name="ModSp"></param>
    ''' <param name="LayID"></param>
    ''' <param name="SourceTB"></param>
    ''' <param name="BemassExistTB"></param>
    ''' <returns></returns>
    ''' <remarks>Laut Überarbeitung UML Gis im DWG vom 20.07.2021 wurde ursprüngliche Info GRAFIK-Info hier auslogiert, d.h. GRAFIK ist 
    ''' soweit vorhanden, über BEMASS korrekt bereitgestellt und in die Fkt übergeben!!!
    ''' ================================================================================
    ''' !!!! Grössenordnung für Bemass: ca. 12 Felder => Blockgenerierung mit Attributen möglich</remarks>
    Private Function createGisBemassungFromTable(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, LayID As ObjectId, ByRef SourceTB As DataTable, ByRef BemassExistTB As DataTable, ByRef PointsTB As DataTable) As Boolean
        Dim RetBool As Boolean = False
        Dim Timelap As DateTime = Now
        If AcadDoc Is Nothing OrElse TrAct Is Nothing OrElse SourceTB Is Nothing Then
            TORTERIOMessaging.MessageAdd2("Aufruf Punkte als Blöcke darstellen abgebrochen, Basisparameter bei Funktionsaufruf inkorrekt.")
            Return False
        End If
        Try
            Dim TakeCareExisting As Boolean = BemassExistTB IsNot Nothing AndAlso BemassExistTB.Rows.Count > 0
            Dim BemassDS As DataSet = Nothing
            If TakeCareExisting Then
                'Daten für eine Verknüpfung bieten
                '====================================
                BemassDS = New DataSet
                ' A DataSet refuses two tables with the same name. This matters when the drawing
                ' table was cloned from the same structure as the source.
                If BemassExistTB.TableName = SourceTB.TableName Then BemassExistTB.TableName = BemassExistTB.TableName & "_DWG"
                ' A DataTable can belong to only one DataSet, so neither table may already be in
                ' another one, or Tables.Add throws. Both stay in BemassDS after this function
                ' returns.
                BemassDS.Tables.Add(SourceTB)
                BemassDS.Tables.Add(BemassExistTB)
                ' This relation links source rows to drawing rows with the same ID; both ID
                ' columns must have the same data type. With constraints off, duplicate IDs and
                ' drawing rows with no source row are accepted.
                BemassDS.Relations.Add("TempRelation", SourceTB.Columns("ID"), BemassExistTB.Columns("ID"), False)
            Else
                'nur eintragen möglich, nix zu checken
                '=========================================
            End If

            ' This is only the empty table structure; points are fetched on demand below.
            If PointsTB Is Nothing Then PointsTB = getDBTableStructBySuffix("PUNKT")

            Timelap = Now()
            'Each Datarow (Line) -> create Block XRef
            For Each SrcRow As DataRow In SourceTB.Rows
                'check whether BEMASS exists in DWG
                Dim CreateThisRow As Boolean = True
                If TakeCareExisting Then
                    ' A source row that already has a matching entity in the drawing is not
                    ' created again.
                    Dim ChildRowColl As DataRow() = SrcRow.GetChildRows("TempRelation")
                    If ChildRowColl IsNot Nothing AndAlso ChildRowColl.Count > 0 Then
                        CreateThisRow = False
                    End If
                End If

                If CreateThisRow Then
                    Dim PrintBemassMsg As Boolean = True

                    Dim VerbAnz As Integer = Integer.Parse(SrcRow("ANZ").ToString)
                    Dim VerbPtID As Integer() = convertVArrayDataToIntArr(SrcRow("PUNKT_ID"))
                    Dim newPolyTmp As New Polyline()
                    Dim cnt As Integer = 0
                    For Each PtID As Integer In VerbPtID
                        Dim PtRow As DataRow = PointsTB.Rows.Find(PtID)
                        ' All point IDs of the row are loaded at once. If the point is still
                        ' missing afterwards, PtRow is Nothing and this row is skipped below.
                        If PtRow Is Nothing Then
                            'In dem Fall wurden nicht alle Punkte in den Memory gelesen, falls doch vorhanden, dann auch nicht alle im Polygon!!!
                            'Die Punkte sind elementar wichtig, deshalb müssen sie vorhanden sein im Memory
                            Dim PktData As DataTable = getDbContentByIDs(convertIntArrToStringWithDelimiter(VerbPtID), PointsTB.TableName, "ID")
                            If PktData IsNot Nothing AndAlso PktData.Rows.Count > 0 Then
                                PointsTB = addDbContent(PktData, PointsTB.TableName)
                            End If
                            'nochmals suchen
                            PtRow = PointsTB.Rows.Find(PtID)
                        End If
                        If PtRow Is Nothing Then Exit For

                        'Pnts in Liste eintragen
                        newPolyTmp.AddVertexAt(cnt, New Point2d(Double.Parse(PtRow("X").ToString), Double.Parse(PtRow("Y").ToString)), 0, 0, 0)
                        cnt += 1
                    Next
                    If cnt < VerbPtID.Count Then
                        TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung der Bemaßung, Punkt nicht gefunden. BemassID = " & SrcRow("ID").ToString & " / PUNKT_ID = " & VerbPtID(cnt).ToString)
                        newPolyTmp.Dispose()
                        Continue For
                    End If

                    ' Database defaults set the layer too, so they must come before LayerId, or
                    ' the layer set below would be overwritten.
                    newPolyTmp.SetDatabaseDefaults()
                    '=============================
                    newPolyTmp.LayerId = LayID
                    ' The entity is appended and registered in the transaction before
                    ' saveGisValuesToEntity stores the row data on it.
                    ModSp.AppendEntity(newPolyTmp)
                    TrAct.AddNewlyCreatedDBObject(newPolyTmp, True)

                    If Not saveGisValuesToEntity(TrAct, newPolyTmp, SrcRow, VEntType.GIS_Bemass) Then
                        Exit For
                    End If

                End If
            Next

            Debug.Print("TimeLap02: " & (Now() - Timelap).TotalSeconds.ToString & "s ... insert block incl XRecord (2).")
            ' True after the loop even when rows were skipped; False only when an exception was
            ' caught.
            RetBool = True
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Unbekannter Fehler bei 'Punkte als Blöcke darstellen'.", ex)
        End Try

        Return RetBool
    End Function

#End Region

#Region "GIS-Flächen"

    ''' <summary>
    ''' Holt GIS-Flächen, die in der Zeichnung bereits verfügbar sind
    ''' </summary>
    ''' <param name="AcadDoc"></param>
    ''' <param name="TrAct"></param>
    ''' <param name="TableStruct"></param>
    ''' <returns>Leere Tabelle vom Typ TableStruct, oder null-Wert</returns>
    ''' <remarks></remarks>
    Private Function getGisFlaecheFromDWG(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef TableStruct As DataTable) As DataTable
        Debug.Print("TimeLapAlle: " & Now.ToString)
        Dim RetTable As DataTable = Nothing

        Dim TimeLap As DateTime = Now()
        Dim VsetID As ObjectId()
        ' Only entities carrying extended data under this application name are read back.
        Dim SelSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByEEDAppName(AcadDoc.Editor, "ValisGisFlaeche", False, "", True)
        If SelSet IsNot Nothing AndAlso SelSet.Count > 0 Then
            VsetID = SelSet.GetObjectIds
        End If
        If VsetID IsNot Nothing AndAlso VsetID.Length > 0 Then
            RetTable = TableStruct.Clone
            RetTable.Columns.Add("V_ObjID", GetType(ObjectId))
            For Each UnknownID As ObjectId In VsetID
                Dim DbObjTmp As DBObject = TrAct.GetObject(UnknownID, OpenMode.ForRead)
                Dim Data2In As Dictionary(Of Integer, DataRow) = getDataFromEnt_DBRowContentGIS(TrAct, DbObjTmp, RetTable)
                If Data2In IsNot Nothing AndAlso Data2In.Count = 1 Then
                    Dim CleanDr As DataRow = Data2In.Values(0)
                    CleanDr("V_ObjID") = DbObjTmp.ObjectId
                    RetTable.Rows.Add(CleanDr)
                Else
                    TORTERIOMessaging.MessageAdd2("Fehler bei GIS-Datenauswertung, keine oder mehere Daten einem Objekt zugewiesen.")
                End If
            Next
        Else
        End If
        ' An empty result is returned as Nothing, just like a drawing with no matching entities.
        If RetTable IsNot Nothing AndAlso RetTable.Rows.Count <= 0 Then
            RetTable.Dispose()
            RetTable = Nothing
        End If
        '========================
        If RetTable IsNot Nothing Then Debug.Print("TimeLap: " & (Now() - TimeLap).TotalSeconds.ToString & "s ... getGisFlaecheFromDWG / polygons selected: " & RetTable.Rows.Count.ToString)
        Return RetTable
    End Function

    ''' <summary>
    ''' erstellt aus einer DataTable GIS-Flächen im DWG
    ''' </summary>
    ''' <param name="AcadDoc"></param>
    ''' <param name="TrAct"></param>
    ''' <param name="ModSp"></param>
    ''' <param name="VLayout"></param>
    ''' <param name="LayID"></param>
    ''' <param name="SourceTB"></param>
    ''' <param name="FlaechenExistTB"></param>
    ''' <returns></returns>
    ''' <remarks>Laut Überarbeitung UML Gis im DWG vom 20.07.2021 wurde ursprüngliche Info GRAFIK-Info hier auslogiert, d.h. GRAFIK ist 
    ''' soweit vorhanden, über BEMASS korrekt bereitgestellt und in die Fkt übergeben!!!
    ''' ================================================================================
    ''' !!!! Grössenordnung für Bemass: ca. 12 Felder => Blockgenerierung mit Attributen möglich</remarks>
    Private Function createGisFlaechenFromTable(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord,
                                             ByRef VLayout As ValisLayout, LayID As ObjectId, ByRef SourceTB As DataTable,
                                             ByRef FlaechenExistTB As DataTable, ByRef GrafikTB As DataTable, ByRef PointsTB As DataTable) As Boolean
        Dim RetBool As Boolean = True
        Dim Timelap As DateTime = Now
        If AcadDoc Is Nothing OrElse TrAct Is Nothing OrElse SourceTB Is Nothing Then
            TORTERIOMessaging.MessageAdd2("Aufruf GIS-Flächen erstellen abgebrochen, Basisparameter bei Funktionsaufruf inkorrekt.")
            Return False
        End If
        Try
            Dim TakeCareExisting As Boolean = FlaechenExistTB IsNot Nothing AndAlso FlaechenExistTB.Rows.Count > 0
            Dim FlaechenDS As DataSet = Nothing
            If TakeCareExisting Then
                'Daten für eine Verknüpfung bieten
                '====================================
                FlaechenDS = New DataSet
                ' A DataSet refuses two tables with the same name. The same single-DataSet rule as
                ' for the dimension lines applies to both tables.
                If FlaechenExistTB.TableName = SourceTB.TableName Then FlaechenExistTB.TableName = FlaechenExistTB.TableName & "_DWG"
                FlaechenDS.Tables.Add(SourceTB)
                FlaechenDS.Tables.Add(FlaechenExistTB)
                ' With constraints off, duplicate IDs and drawing rows with no source row are
                ' accepted; child rows mark areas already in the drawing.
                FlaechenDS.Relations.Add("TempRelation", SourceTB.Columns("ID"), FlaechenExistTB.Columns("ID"), False)
            Else
                'nur eintragen möglich, nix zu checken
                '=========================================
            End If

            ' These are empty structures; graphic and point rows are loaded on demand through the
            ' ByRef tables.
            If GrafikTB Is Nothing Then GrafikTB = getDBTableStructBySuffix("GRAFIK")
            If PointsTB Is Nothing Then PointsTB = getDBTableStructBySuffix("PUNKT")

            Timelap = Now()
            'Each Datarow (Line) -> create Block XRef
            For Each SrcRow As DataRow In SourceTB.Rows
                'check whether BEMASS exists in DWG
                Dim CreateThisRow As Boolean = True
                If TakeCareExisting Then
                    Dim ChildRowColl As DataRow() = SrcRow.GetChildRows("TempRelation")
                    If ChildRowColl IsNot Nothing AndAlso ChildRowColl.Count > 0 Then
                        CreateThisRow = False
                    End If
                End If

                If CreateThisRow Then
                    ' VERB_ID lists the graphic IDs whose curves together form the area boundary.
                    Dim VerbIDs As Integer() = convertVArrayDataToIntArr(SrcRow("VERB_ID"))
                    Dim CurveReferences As New DBObjectCollection
                    For Each VerbID As Integer In VerbIDs
                        Dim newPolyTmp As Curve = createPolyline2DFromGrafik(VerbID, GrafikTB, PointsTB)
                        If newPolyTmp IsNot Nothing Then
                            Dim FlArea = newPolyTmp.Area
                            CurveReferences.Add(newPolyTmp)
                        Else
                            TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung der Flächengrenze. FlächeID = " & SrcRow("ID").ToString & " / VERB_ID = " & VerbID.ToString)
                            'Anzahl der Lininen ist komplett passend, deshalb wird nachgeprüft => sonst ist keine ID angegeben!!!
                            Exit For
                        End If
                    Next
                    ' The number of built curves must equal VERB_ANZ; if it does not, the row is
                    ' skipped without a further message.
                    If CurveReferences IsNot Nothing AndAlso CurveReferences.Count = Convert.ToInt32(SrcRow("VERB_ANZ")) Then
                        'Create Polygon From Curves including Multiple Polygon Loops:
                        '=============================================================
                        Dim NewPolyTmp2 As DBObjectCollection = Region.CreateFromCurves(CurveReferences)
                        If NewPolyTmp2 IsNot Nothing AndAlso NewPolyTmp2.Count = 1 Then
                            '
                            'adding to Database
                            Dim NewEntTmp As Entity = CType(NewPolyTmp2(0), Entity)
                            NewEntTmp.LayerId = LayID

                            ' get Bemassung Model or Paper
                            '
                            Dim GetPlan As Integer = Convert.ToInt32(SrcRow("PLAN"))
                            Dim getEntSpace As BlockTableRecord = Nothing
                            Select Case GetPlan
                                Case 0
                                    'Model
                                    getEntSpace = ModSp
                                Case 1
                                    'not allowed
                                    getEntSpace = Nothing
                                Case 2
                                    'PaperSpace
                                    If VLayout IsNot Nothing Then
                                        getEntSpace = VLayout.getPaperSpaceBlRef(TrAct, OpenMode.ForWrite)
                                        ' The region is moved into layout coordinates before it is
                                        ' appended to paper space.
                                        VLayout.transformEntToLayoutCoords(NewEntTmp, GetPlan)
                                    End If
                                Case 3
                                    'Model
                                    getEntSpace = ModSp
                            End Select

                            If getEntSpace IsNot Nothing Then
                                getEntSpace.AppendEntity(NewEntTmp)
                                'adding to Transaction
                                TrAct.AddNewlyCreatedDBObject(NewEntTmp, True)
                                If Not saveGisValuesToEntity(TrAct, NewEntTmp, SrcRow, VEntType.GIS_Flaeche) Then
                                    Exit For
                                End If
                            Else
                                ' The region was never added to the database, so it is disposed
                                ' here.
                                NewEntTmp.Dispose()
                                TORTERIOMessaging.MessageAdd2("Element zeigt Eigenschaft PLAN=" & GetPlan.ToString & ", aktuell nicht möglich (0 und 1 nicht definiert, wenn 2, dann ist ein Fehler beim Layout erstellen aufgetreten.")
                            End If

                        Else
                            TORTERIOMessaging.MessageAdd2("Fehler bei Polygon-/Flächenerstellung, Anzahl aus Liniensegmenten erstelltes Polygon <> 1")
                            ' These regions were never added to the database, so they are disposed here.
                            If NewPolyTmp2 IsNot Nothing Then
                                For Each itm As Entity In NewPolyTmp2
                                    itm.Dispose()
                                Next
                            End If
                        End If
                    End If
                    ' The boundary curves were never added to the database; they are disposed
                    ' after the region has been built from them.
                    For Each itm As Entity In CurveReferences
                        itm.Dispose()
                    Next
                End If
            Next

            Debug.Print("TimeLap02: " & (Now() - Timelap).TotalSeconds.ToString & "s ... insert block incl XRecord (2).")
            ' True even when rows were skipped; False only when an exception was caught.
            RetBool = True
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Unbekannter Fehler bei 'GIS-Flächen erstellen'.", ex)
            RetBool = False
        End Try

        Return RetBool
    End Function

#End Region

#Region "Data2Ent - Bearbeitung"
    ''' <summary>
    ''' Übernahme aller GIS-Ent-Parameter in einem Transaction und allen anderen Parametern
    ''' </summary>
    ''' <param name="TrAct"></param>
    ''' <param name="Ent"></param>
    ''' <param name="Row"></param>
    ''' <param name="EntType"></param>
    ''' <returns></returns>
    ''' <remarks>besser wäre hier eine Übernahme von DB-Parametern in der Form von DataTableStruct-gesicherten Parametern</remarks>
    Public Function saveGisValuesToEntity(ByRef TrAct As Transaction, ByRef Ent As Entity, ByRef Row As DataRow, EntType As VEntType) As Boolean
        Dim RetBool As Boolean = True
        saveDataToEnt_isGisEnt(TrAct, Ent, Row)
        saveDataToEnt_ValisEntType(TrAct, Ent, Row, EntType)
        saveDataToEnt_DBTableName(TrAct, Ent, Row)
        ' For DISPREP_Generic only the GIS marker, type and table name are stored, without the row
        ' content.
        If EntType <> VEntType.DISPREP_Generic Then
            'für dispRep wird in dieser Ebene nur der GIS-Ent-Wert übergeben, aber GRAFIKinfo nicht übertragen. Dies ist identisch mit einer GIS-Bemaßung, die Data werden über Ref GISEntity zugeordet
            saveDataToEnt_DBRowContentGIS(TrAct, Ent, Row)
        End If

        Return RetBool
    End Function

    ''' <summary>
    ''' Übernahme aller Texte in der ATT-Konvention (ohne Interaktion in der Zeichnung)
    ''' </summary>
    ''' <param name="TrAct"></param>
    ''' <param name="Ent"></param>
    ''' <param name="Row"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function saveAttValuesToEntity(ByRef TrAct As Transaction, ByRef Ent As Entity, ByRef Row As DataRow) As Boolean
        Dim RetBool As Boolean = True
        saveDataToEnt_DBTableName(TrAct, Ent, Row)
        'BAtt übertragen
        saveDataToEnt_DBRowContentATT(TrAct, Ent, Row)
        Return RetBool
    End Function

    ''' <summary>
    ''' Übernahme von Platzhalttext-DispRep-Zuweisungen
    ''' </summary>
    ''' <param name="TrAct"></param>
    ''' <param name="Ent"></param>
    ''' <param name="GisEntHandle"></param>
    ''' <param name="Row"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function saveDispRepValuesToEntity(ByRef TrAct As Transaction, ByRef Ent As Entity, ByRef GisEntHandle As Handle, ByRef Row As DataRow) As Boolean
        Return saveDataToEnt_isDispRepEnt(TrAct, Ent, GisEntHandle, Row)
    End Function

#End Region

End Class
End Namespace
