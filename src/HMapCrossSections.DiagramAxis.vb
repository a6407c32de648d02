' Draws the axis frame of one cross-section diagram into a block table record inside the caller's
' transaction. It creates the left and right borders, the baseline, a dash-dot line at the null
' point, a stack of labelled band rectangles below the diagram, and minor and major tics with grid
' lines and value labels on both axes. Every entity is built in unmoved diagram coordinates taken
' from DiagExtents and then shifted by MoveMat, either just before or just after it is appended.
' Horizontal positions are counted from the null point at MinPoint.X + pDistLeft, leftward to
' -pDistLeft and rightward to pDistRight, while vertical labels add ElevMin to the tic offset.
' When RasterLinesToProfile is set, vertical grid lines are cut off where they meet the profile
' polylines passed in ProfileLines.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices

Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOGisConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools

Imports TORTERIO.HMap.Appl
Partial Public Class HMapObjects
#Region "DGM-QuerProfile"
    Partial Public Class HMapCrossSections
        Inherits HMapObjectBase

        Partial Public Class QPCrossSectionItem

            ''' <summary>
            ''' Expects DiagExtents in unmoved diagram coordinates with the elevation axis starting
            ''' at MinPoint.Y. Each line, polyline and text is created there, appended to
            ''' DestBlTabRec, registered with TrAct and moved by MoveMat. ProfileLines is only read
            ''' for clipping grid lines, ElevMin only feeds the vertical label values, and the
            ''' method returns nothing.
            ''' </summary>
            Private Sub createDiagram_Axis(
                    ByRef TrAct As Transaction,
                    ByRef DestBlTabRec As BlockTableRecord,
                    ByRef DiagExtents As Extents3d,
                    ByVal ElevMin As Double,
                    ByRef MoveMat As Matrix3d,
                    ByRef ProfileLines As DBObjectCollection)

                '1. Nulllinie markieren
                Dim ZeroLine As New Line(DiagExtents.MinPoint,
                                         New Geometry.Point3d(DiagExtents.MinPoint.X,
                                                              DiagExtents.MaxPoint.Y,
                                                              0.0))
                ' Every line and band rectangle in this method gets its layer from
                ' getLayer_QPDiagramAxis with the target database, so they all share that one
                ' layer; the text objects below are given no layer here.
                ZeroLine.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)

                ' The entity is appended to the block table record first and only then registered
                ' with AddNewlyCreatedDBObject, so the transaction owns it and commits or discards
                ' it together with everything else; every object in this method follows the same
                ' two steps.
                DestBlTabRec.AppendEntity(ZeroLine)
                TrAct.AddNewlyCreatedDBObject(ZeroLine, True)

                '2. Endlinie markieren
                Dim EndLine As New Line(New Geometry.Point3d(DiagExtents.MaxPoint.X,
                                                             DiagExtents.MinPoint.Y,
                                                             0.0),
                                        DiagExtents.MaxPoint)
                EndLine.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)

                DestBlTabRec.AppendEntity(EndLine)
                TrAct.AddNewlyCreatedDBObject(EndLine, True)

                '3. Hauptachse markieren
                Dim MainAxisLine As New Line(DiagExtents.MinPoint,
                                             New Geometry.Point3d(DiagExtents.MaxPoint.X,
                                                                  DiagExtents.MinPoint.Y,
                                                                  0.0))
                MainAxisLine.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)

                DestBlTabRec.AppendEntity(MainAxisLine)
                TrAct.AddNewlyCreatedDBObject(MainAxisLine, True)

                '4. Nullpunkt markieren 
                Dim NullPunktLine As New Line(New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft, DiagExtents.MinPoint.Y, 0.0),
                                              New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft, DiagExtents.MaxPoint.Y, 0.0)
                                              )
                NullPunktLine.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)

                ' loadLineType returns a linetype name; when it comes back null or empty the line
                ' keeps the linetype it was created with, so the null point line is still drawn,
                ' only without the dash-dot pattern.
                Dim NullPunktLineType As String = loadLineType(DestBlTabRec.Database, TrAct, "ISHOOC_STRICHPUNKT")
                If Not String.IsNullOrEmpty(NullPunktLineType) Then NullPunktLine.Linetype = NullPunktLineType
                ' A scale of 0.1 draws the dash-dot pattern at a tenth of its defined dash and gap
                ' lengths, so it stays visible on short diagram heights.
                NullPunktLine.LinetypeScale = 0.1

                DestBlTabRec.AppendEntity(NullPunktLine)
                TrAct.AddNewlyCreatedDBObject(NullPunktLine, True)

                '5. Koordinatensystem an Anfangsposition verschoben
                ZeroLine.TransformBy(MoveMat)
                ' The four frame lines are already appended, but they are still open for write in
                ' TrAct, so moving them after appending is allowed and gives the same result as
                ' moving them first.
                EndLine.TransformBy(MoveMat)
                MainAxisLine.TransformBy(MoveMat)
                NullPunktLine.TransformBy(MoveMat)

                '6. Label und Balken für Höhenbänder
                Dim BandTitleStartY As Double = -BandTitleHeight / 3.0 - BandTitleHeight
                ' Band positions are absolute Y values and are not added to
                ' DiagExtents.MinPoint.Y. With BandTitleHeight 3, BandTitleStartY is -1 - 3 = -4
                ' and BandDataStartY starts at -1, one third of a band height below Y = 0.
                Dim BandDataStartY As Double = BandTitleStartY + BandTitleHeight
                ' Runs pDgmIDs.Count + 1 times: i = -1 draws the distance band and each later i
                ' draws one height band. BandDataStartY drops by BandTitleHeight before each
                ' rectangle, so with height 3 the bands span -4 to -7, -7 to -10 and so on,
                ' stacked downward without gaps.
                For i As Integer = -1 To pDgmIDs.Count - 1
                    BandDataStartY -= BandTitleHeight

                    Dim RefBandRect As New Polyline
                    ' The rectangle reaches BandTitleWidth past the left border to hold the title
                    ' and ends at the right border. Vertices go clockwise from top-left, and
                    ' Closed adds the edge from the last vertex back to the first.
                    RefBandRect.AddVertexAt(0, New Geometry.Point2d(DiagExtents.MinPoint.X - BandTitleWidth,
                                                 BandDataStartY),
                            0, 0, 0)
                    RefBandRect.AddVertexAt(1, New Geometry.Point2d(DiagExtents.MaxPoint.X,
                                                 BandDataStartY),
                            0, 0, 0)
                    RefBandRect.AddVertexAt(2, New Geometry.Point2d(DiagExtents.MaxPoint.X,
                                                 BandDataStartY - BandTitleHeight),
                            0, 0, 0)
                    RefBandRect.AddVertexAt(3, New Geometry.Point2d(DiagExtents.MinPoint.X - BandTitleWidth,
                                                 BandDataStartY - BandTitleHeight),
                            0, 0, 0)
                    RefBandRect.Closed = True

                    ' The polyline is moved before it is appended, whereas the lines and texts are
                    ' moved after; both orders give the same final geometry.
                    RefBandRect.TransformBy(MoveMat)

                    RefBandRect.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)

                    DestBlTabRec.AppendEntity(RefBandRect)
                    TrAct.AddNewlyCreatedDBObject(RefBandRect, True)

                    Dim qpBandLabel As New DBText
                    qpBandLabel.HorizontalMode = TextHorizontalMode.TextLeft
                    qpBandLabel.VerticalMode = TextVerticalMode.TextVerticalMid
                    ' The label is left-aligned and vertically centred in its band. X sits
                    ' TextSizeTitle/3 inside the title area and Y halfway between the band's top
                    ' and bottom; the inset uses TextSizeTitle while the text height uses
                    ' BandTextSize.
                    setPositionPoint(qpBandLabel, New Geometry.Point3d(DiagExtents.MinPoint.X - BandTitleWidth + TextSizeTitle / 3.0,
                                          BandDataStartY - BandTitleHeight / 2.0,
                                          0.0))
                    qpBandLabel.Height = BandTextSize
                    ' i = -1 is the distance band. Every height band carries the same text, so
                    ' only the colour, looked up by getDgmColor with the handle of pDgmIDs(i) as a
                    ' string, tells those bands apart.
                    If i = -1 Then
                        qpBandLabel.TextString = "Abstand"
                    Else
                        '175083: kursiv-Code raus
                        qpBandLabel.TextString = "Höhe"
                        '175083: Farbe jetzt global gesetzt
                        qpBandLabel.Color = getDgmColor(TrAct, DestBlTabRec.Database, pDgmIDs(i).Handle.ToString)
                    End If
                    DestBlTabRec.AppendEntity(qpBandLabel)
                    TrAct.AddNewlyCreatedDBObject(qpBandLabel, True)

                    qpBandLabel.TransformBy(MoveMat)

                Next

                '7. Achsenbeschriftung

                'Y-Achse feiner Tic
                For i As Double = DiagExtents.MinPoint.Y To DiagExtents.MaxPoint.Y Step TicsDistYMinor
                    ' Minor Y tics. i starts at MinPoint.Y and is also added to MinPoint.Y, so
                    ' with MinPoint.Y at 0 the tic Y equals i. For a range of 0 to 10 with step 3,
                    ' tics sit at 0, 3, 6 and 9; the top value 10 gets a tic only when the step
                    ' divides the range.
                    Dim sPoint As New Geometry.Point3d(DiagExtents.MinPoint.X,
                                             DiagExtents.MinPoint.Y + i,
                                             0)
                    ' Tics point outward from the diagram: to the left of the left border here,
                    ' and to the right of the right border on the opposite side below.
                    Dim ePoint As New Geometry.Point3d(DiagExtents.MinPoint.X - TicsSizeMinor,
                                             DiagExtents.MinPoint.Y + i,
                                             0)
                    Dim YPointLine As Line = New Line(sPoint, ePoint)
                    YPointLine.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    YPointLine.ColorIndex = TicsColorMinor
                    DestBlTabRec.AppendEntity(YPointLine)
                    TrAct.AddNewlyCreatedDBObject(YPointLine, True)

                    YPointLine.TransformBy(MoveMat)

                    'gegenüberliegende Seite markieren
                    Dim sPointOPP As New Geometry.Point3d(DiagExtents.MaxPoint.X,
                                                          DiagExtents.MinPoint.Y + i,
                                                          0)
                    Dim ePointOPP As New Geometry.Point3d(DiagExtents.MaxPoint.X + TicsSizeMinor,
                                                          DiagExtents.MinPoint.Y + i,
                                                          0)
                    Dim YPointLineOPP As Line = New Line(sPointOPP, ePointOPP)
                    YPointLineOPP.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    YPointLineOPP.ColorIndex = TicsColorMinor
                    DestBlTabRec.AppendEntity(YPointLineOPP)
                    TrAct.AddNewlyCreatedDBObject(YPointLineOPP, True)

                    YPointLineOPP.TransformBy(MoveMat)

                Next

                'Y-Achse grober Tic
                For i As Double = DiagExtents.MinPoint.Y To DiagExtents.MaxPoint.Y Step TicsDistYMajor
                    ' Major Y tics walk the same range with TicsDistYMajor. Where both steps hit
                    ' the same Y, for example every fifth position with steps 1 and 5, a minor and
                    ' a major tic are created at that spot.
                    Dim sPoint As New Geometry.Point3d(DiagExtents.MinPoint.X,
                                                       DiagExtents.MinPoint.Y + i,
                                                       0)
                    Dim ePoint As New Geometry.Point3d(DiagExtents.MinPoint.X - TicsSizeMajor,
                                                       DiagExtents.MinPoint.Y + i,
                                                       0)
                    Dim YPointLine As Line = New Line(sPoint, ePoint)
                    YPointLine.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    YPointLine.ColorIndex = TicsColorMajor
                    DestBlTabRec.AppendEntity(YPointLine)
                    TrAct.AddNewlyCreatedDBObject(YPointLine, True)

                    YPointLine.TransformBy(MoveMat)

                    'Beschriftung
                    Dim YText As New DBText
                    YText.HorizontalMode = TextHorizontalMode.TextRight
                    YText.VerticalMode = TextVerticalMode.TextVerticalMid
                    ' The label is right-aligned one text height further left than the tic end, so
                    ' longer numbers grow away from the diagram instead of into it.
                    setPositionPoint(YText, ePoint + New Vector3d(-1 * TicsTextSizeMajor,
                                                                  0,
                                                                  0))
                    YText.Height = TicsTextSizeMajor
                    ' The value is an elevation: ElevMin plus the offset i, formatted with "#0.##"
                    ' as at least one integer digit and at most two decimals; ElevMin 312.5 and i
                    ' 2 give "314.5".
                    YText.TextString = Format(ElevMin + i, "#0.##")
                    DestBlTabRec.AppendEntity(YText)
                    TrAct.AddNewlyCreatedDBObject(YText, True)

                    YText.TransformBy(MoveMat)

                    'gegenüberliegende Seite markieren
                    Dim sPointOPP As New Geometry.Point3d(DiagExtents.MaxPoint.X,
                                                          DiagExtents.MinPoint.Y + i,
                                                          0)
                    Dim ePointOPP As New Geometry.Point3d(DiagExtents.MaxPoint.X + TicsSizeMajor,
                                                          DiagExtents.MinPoint.Y + i,
                                                          0)
                    Dim YPointLineOPP As Line = New Line(sPointOPP, ePointOPP)
                    YPointLineOPP.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    YPointLineOPP.ColorIndex = TicsColorMajor
                    DestBlTabRec.AppendEntity(YPointLineOPP)
                    TrAct.AddNewlyCreatedDBObject(YPointLineOPP, True)
                    YPointLineOPP.TransformBy(MoveMat)

                    'Beschriftung OPP
                    Dim YTextOPP As New DBText
                    YTextOPP.HorizontalMode = TextHorizontalMode.TextLeft
                    YTextOPP.VerticalMode = TextVerticalMode.TextVerticalMid
                    ' Mirrors the left label: left-aligned one text height to the right of the tic
                    ' end, showing the same elevation.
                    setPositionPoint(YTextOPP, ePointOPP + New Vector3d(TicsTextSizeMajor, 0, 0))
                    YTextOPP.Height = TicsTextSizeMajor
                    YTextOPP.TextString = Format(ElevMin + i, "#0.##")
                    DestBlTabRec.AppendEntity(YTextOPP)
                    TrAct.AddNewlyCreatedDBObject(YTextOPP, True)
                    YTextOPP.TransformBy(MoveMat)

                Next

                'X-Achse 
                '. rückwärtig feiner Tic Nullpunkt
                For i As Double = 0 To -1 * pDistLeft Step -1 * TicsDistXMinor
                    'unterer Anschlussabschnitt
                    Dim sPoint As New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                             DiagExtents.MinPoint.Y,
                                             0)
                    ' Minor X tics start at the null point (i = 0) and step leftward. With
                    ' pDistLeft 12 and TicsDistXMinor 5, i is 0, -5 and -10, and the tics land at
                    ' MinPoint.X + 12, + 7 and + 2. Because the step is negative, the loop ends
                    ' once i falls below -pDistLeft.
                    Dim ePoint As New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                             DiagExtents.MinPoint.Y - TicsSizeMinor,
                                             0)
                    Dim XPointLine As Line = New Line(sPoint, ePoint)
                    XPointLine.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    XPointLine.ColorIndex = TicsColorMinor
                    DestBlTabRec.AppendEntity(XPointLine)
                    TrAct.AddNewlyCreatedDBObject(XPointLine, True)
                    XPointLine.TransformBy(MoveMat)

                    'oberer Anschlussabschnitt
                    If RasterLinesMajorOnly = False Then
                        ' The grid line runs from the baseline up to the top border. Minor
                        ' positions get one only when RasterLinesMajorOnly is False, whereas the
                        ' major loops below draw theirs in every case.
                        ePoint = New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                             DiagExtents.MaxPoint.Y,
                                             0)
                        Dim XPointLineTOP As Line = New Line(sPoint, ePoint)
                        XPointLineTOP.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                        ' The grid line is moved before IntersectWith, so the test against
                        ' ProfileLines runs in the space MoveMat maps into. Unlike the tic above
                        ' it, it is appended only after clipping.
                        XPointLineTOP.TransformBy(MoveMat)

                        XPointLineTOP.ColorIndex = TicsColorMinor

                        If RasterLinesToProfile Then
                            ' EndPoint starts at the grid line's foot. Each profile polyline that
                            ' crosses the line exactly once may raise it, and the highest such
                            ' crossing wins; a polyline crossing twice or more, or not at all, is
                            ' ignored.
                            Dim EndPoint As Geometry.Point3d = XPointLineTOP.StartPoint
                            ' For Each converts every item to Polyline, so ProfileLines must hold
                            ' only Polyline objects, or this loop throws an InvalidCastException.
                            For Each DgmLine As Polyline In ProfileLines
                                Dim ISects As New Point3dCollection
                                XPointLineTOP.IntersectWith(DgmLine, Intersect.OnBothOperands, ISects, 0, 0)
                                ' The strict Y comparison keeps the crossing farthest up; a
                                ' crossing at or below the current EndPoint never replaces it.
                                If ISects IsNot Nothing AndAlso ISects.Count = 1 Then
                                    If ISects.Item(0).Y > EndPoint.Y Then EndPoint = ISects.Item(0)
                                End If
                            Next
                            ' If no profile line qualified, EndPoint stays at the start point, and the grid
                            ' line keeps its full height up to MaxPoint.Y.
                            If EndPoint.DistanceTo(XPointLineTOP.StartPoint) > cTolerance Then XPointLineTOP.EndPoint = EndPoint
                        End If

                        DestBlTabRec.AppendEntity(XPointLineTOP)
                        TrAct.AddNewlyCreatedDBObject(XPointLineTOP, True)
                    End If

                Next

                '. rückwärtig großer Tic Nullpunkt
                For i As Double = 0 To -1 * pDistLeft Step -1 * TicsDistXMajor
                    'unterer Anschlussabschnitt
                    Dim sPoint As New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                             DiagExtents.MinPoint.Y,
                                             0)
                    ' Major tics use the same leftward positions with TicsDistXMajor and the
                    ' longer TicsSizeMajor, and every major position also gets a grid line and a
                    ' distance label.
                    Dim ePoint As New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                             DiagExtents.MinPoint.Y - TicsSizeMajor,
                                             0)
                    Dim XPointLine As Line = New Line(sPoint, ePoint)
                    XPointLine.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    XPointLine.ColorIndex = TicsColorMajor
                    DestBlTabRec.AppendEntity(XPointLine)
                    TrAct.AddNewlyCreatedDBObject(XPointLine, True)
                    XPointLine.TransformBy(MoveMat)

                    'oberer Anschlussabschnitt 
                    ePoint = New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                         DiagExtents.MaxPoint.Y,
                                         0)
                    Dim XPointLineTOP As Line = New Line(sPoint, ePoint)
                    XPointLineTOP.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    ' As in the minor loop, the grid line is moved before clipping, so the
                    ' intersections with ProfileLines are found in moved coordinates.
                    XPointLineTOP.TransformBy(MoveMat)

                    XPointLineTOP.ColorIndex = TicsColorMajor

                    If RasterLinesToProfile Then
                        Dim EndPoint As Geometry.Point3d = XPointLineTOP.StartPoint
                        For Each DgmLine As Polyline In ProfileLines
                            Dim ISects As New Point3dCollection
                            XPointLineTOP.IntersectWith(DgmLine, Intersect.OnBothOperands, ISects, 0, 0)
                            If ISects IsNot Nothing AndAlso ISects.Count = 1 Then
                                If ISects.Item(0).Y > EndPoint.Y Then EndPoint = ISects.Item(0)
                            End If
                        Next
                        ' Shortening needs EndPoint to lie more than cTolerance from the foot, so
                        ' a crossing right at the baseline also leaves the grid line at full
                        ' height.
                        If EndPoint.DistanceTo(XPointLineTOP.StartPoint) > cTolerance Then XPointLineTOP.EndPoint = EndPoint
                    End If

                    DestBlTabRec.AppendEntity(XPointLineTOP)
                    TrAct.AddNewlyCreatedDBObject(XPointLineTOP, True)

                    'Beschriftung 
                    Dim XText As New DBText
                    XText.HorizontalMode = TextHorizontalMode.TextCenter
                    XText.VerticalMode = TextVerticalMode.TextVerticalMid
                    ' Distance labels are centred on the tic X at BandTitleStartY -
                    ' BandTitleHeight/2, the middle of the first band, the one labelled "Abstand";
                    ' with BandTitleHeight 3 that is -5.5, inside the band from -4 to -7.
                    setPositionPoint(XText, New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                          BandTitleStartY - BandTitleHeight / 2.0,
                                          0.0))
                    XText.Height = TicsTextSizeMajor
                    ' Left of the null point the label is i itself, so it reads as a negative
                    ' distance, for example "-10" for i = -10, and "0" at the null point.
                    XText.TextString = Format(i, "#0.##")
                    DestBlTabRec.AppendEntity(XText)
                    TrAct.AddNewlyCreatedDBObject(XText, True)
                    XText.TransformBy(MoveMat)

                Next

                'X-Achse
                '. vorwärtig feiner Tic Nullpunkt
                For i As Double = 0 To pDistRight Step TicsDistXMinor
                    'unterer Anschlussabschnitt
                    Dim sPoint As New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                             DiagExtents.MinPoint.Y,
                                             0)
                    ' Forward minor tics step right from the null point up to pDistRight. This
                    ' loop and the backward one both include i = 0, so the null point gets a minor
                    ' tic from each.
                    Dim ePoint As New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                             DiagExtents.MinPoint.Y - TicsSizeMinor,
                                             0)
                    Dim XPointLine As Line = New Line(sPoint, ePoint)
                    XPointLine.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    XPointLine.ColorIndex = TicsColorMinor
                    DestBlTabRec.AppendEntity(XPointLine)
                    TrAct.AddNewlyCreatedDBObject(XPointLine, True)
                    XPointLine.TransformBy(MoveMat)

                    'oberer Anschlussabschnitt
                    If RasterLinesMajorOnly = False Then
                        ' An optional minor grid line on the right side, clipped against the
                        ' profiles in the same way as its leftward counterpart.
                        ePoint = New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                                 DiagExtents.MaxPoint.Y,
                                                 0)
                        Dim XPointLineTOP As Line = New Line(sPoint, ePoint)
                        XPointLineTOP.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                        XPointLineTOP.TransformBy(MoveMat)

                        XPointLineTOP.ColorIndex = TicsColorMinor

                        If RasterLinesToProfile Then
                            Dim EndPoint As Geometry.Point3d = XPointLineTOP.StartPoint
                            For Each DgmLine As Polyline In ProfileLines
                                Dim ISects As New Point3dCollection
                                XPointLineTOP.IntersectWith(DgmLine, Intersect.OnBothOperands, ISects, 0, 0)
                                If ISects IsNot Nothing AndAlso ISects.Count = 1 Then
                                    If ISects.Item(0).Y > EndPoint.Y Then EndPoint = ISects.Item(0)
                                End If
                            Next
                            If EndPoint.DistanceTo(XPointLineTOP.StartPoint) > cTolerance Then XPointLineTOP.EndPoint = EndPoint
                        End If

                        DestBlTabRec.AppendEntity(XPointLineTOP)
                        TrAct.AddNewlyCreatedDBObject(XPointLineTOP, True)
                    End If

                Next

                'X-Achse 
                '. vorwärtig großer Tic Nullpunkt
                For i As Double = 0 To pDistRight Step TicsDistXMajor
                    'unterer Anschlussabschnitt
                    Dim sPoint As New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                             DiagExtents.MinPoint.Y,
                                             0)
                    ' Forward major tics. When pDistLeft and pDistRight are not negative, this
                    ' loop and the backward major loop both run for i = 0, so the null point
                    ' receives two major tics, two grid lines and two "0" labels.
                    Dim ePoint As New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                             DiagExtents.MinPoint.Y - TicsSizeMajor,
                                             0)
                    Dim XPointLine As Line = New Line(sPoint, ePoint)
                    XPointLine.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    XPointLine.ColorIndex = TicsColorMajor
                    DestBlTabRec.AppendEntity(XPointLine)
                    TrAct.AddNewlyCreatedDBObject(XPointLine, True)
                    XPointLine.TransformBy(MoveMat)

                    'oberer Anschlussabschnitt
                    ePoint = New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                                 DiagExtents.MaxPoint.Y,
                                                 0)
                    Dim XPointLineTOP As Line = New Line(sPoint, ePoint)
                    XPointLineTOP.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    XPointLineTOP.TransformBy(MoveMat)

                    XPointLineTOP.ColorIndex = TicsColorMajor

                    ' With RasterLinesToProfile off, every major grid line keeps its full height
                    ' up to the top border at MaxPoint.Y.
                    If RasterLinesToProfile Then
                        Dim EndPoint As Geometry.Point3d = XPointLineTOP.StartPoint
                        For Each DgmLine As Polyline In ProfileLines
                            Dim ISects As New Point3dCollection
                            XPointLineTOP.IntersectWith(DgmLine, Intersect.OnBothOperands, ISects, 0, 0)
                            If ISects IsNot Nothing AndAlso ISects.Count = 1 Then
                                If ISects.Item(0).Y > EndPoint.Y Then EndPoint = ISects.Item(0)
                            End If
                        Next
                        If EndPoint.DistanceTo(XPointLineTOP.StartPoint) > cTolerance Then XPointLineTOP.EndPoint = EndPoint
                    End If

                    DestBlTabRec.AppendEntity(XPointLineTOP)
                    TrAct.AddNewlyCreatedDBObject(XPointLineTOP, True)

                    'Beschriftung 
                    Dim XText As New DBText
                    XText.HorizontalMode = TextHorizontalMode.TextCenter
                    XText.VerticalMode = TextVerticalMode.TextVerticalMid
                    ' Uses the same band-centred Y as the leftward labels, so all distance values
                    ' form a single row inside the first band.
                    setPositionPoint(XText, New Geometry.Point3d(DiagExtents.MinPoint.X + pDistLeft + i,
                                          BandTitleStartY - BandTitleHeight / 2.0,
                                          0.0))

                    XText.Height = TicsTextSizeMajor
                    ' Right of the null point the labels are positive offsets, for example 0, 5
                    ' and 10 with step 5. "#0.##" drops trailing zeros, so 2.5 shows as "2.5" and
                    ' 10 as "10".
                    XText.TextString = Format(i, "#0.##")
                    DestBlTabRec.AppendEntity(XText)
                    TrAct.AddNewlyCreatedDBObject(XText, True)
                    XText.TransformBy(MoveMat)

                Next
            End Sub
        End Class

    End Class
#End Region
End Class
