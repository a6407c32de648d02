' Draws the frame, band rows, tick marks, grid lines and heading of a cross-section diagram into a
' block table record inside an open transaction. Both methods build every entity in diagram-local
' coordinates derived from DiagExtents and the item's spacing settings, append it to DestBlTabRec,
' register it with TrAct and then move it into place with MoveMat. createDiagram_Axis works
' outward from the frame: first the border and dash-dot axis, then the band rows below the frame
' and elevation ticks up both sides. It then draws distance ticks and grid lines running left and
' right from the axis, optionally stopped at the profile lines. createDiagram_Title adds the
' heading text above the axis.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Colors

Imports HMapVerkDB
Imports HMapVerkDB.HMapOptions
Imports HMapVerkDB.ProfileDrawing.ProfileCalculator
Imports HMapVerkDB.Globals

Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools

Partial Public Class HMapObjects
    Partial Public Class HMapCrossSections
        Inherits HMapObjects.HMapObjectBase

        Partial Public Class QPCrossSectionItem

            ''' <summary>
            ''' The horizontal origin is the axis at MinPoint.X + pDistLeft: distances run negative
            ''' to the left over pDistLeft and positive to the right over pDistRight. Vertical
            ''' positions are offsets added to MinPoint.Y, and elevation labels add ElevMin to them.
            ''' ProfileLines is only read when RasterLinesToProfile is set, and its items are
            ''' enumerated as Polyline. The grid lines are moved by MoveMat before they are
            ''' intersected with it, so the profiles must already sit in the moved position.
            ''' </summary>
            Private Sub createDiagram_Axis(ByRef TrAct As Transaction, ByRef DestBlTabRec As BlockTableRecord,
                                           ByRef DiagExtents As Extents3d, ByVal ElevMin As Double, ByRef MoveMat As Matrix3d,
                                           ByRef ProfileLines As Teigha.DatabaseServices.DBObjectCollection)

                'Positionslinie X
                Dim PosLineX As New Line(DiagExtents.MinPoint, New Point3d(DiagExtents.MinPoint.X, DiagExtents.MaxPoint.Y, 0))
                ' Every entity in this method goes onto the layer returned by
                ' getLayer_QPDiagramAxis, fetched again for each one. Only left, right and bottom
                ' edges are drawn; no line runs along the top of the extents.
                PosLineX.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                DestBlTabRec.AppendEntity(PosLineX)
                TrAct.AddNewlyCreatedDBObject(PosLineX, True)

                'Positionslinie Y
                Dim PosLineY As New Line(New Point3d(DiagExtents.MaxPoint.X, DiagExtents.MinPoint.Y, 0), DiagExtents.MaxPoint)
                PosLineY.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                DestBlTabRec.AppendEntity(PosLineY)
                TrAct.AddNewlyCreatedDBObject(PosLineY, True)

                'Tragbandumrandung unten
                Dim BandBorderLine As New Line(DiagExtents.MinPoint, New Point3d(DiagExtents.MaxPoint.X, DiagExtents.MinPoint.Y, 0))
                BandBorderLine.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                DestBlTabRec.AppendEntity(BandBorderLine)
                TrAct.AddNewlyCreatedDBObject(BandBorderLine, True)

                'Strichpunktlinie Achse
                Dim AxisLine As New Line(New Point3d(DiagExtents.MinPoint.X + pDistLeft, DiagExtents.MinPoint.Y, 0),
                                   New Point3d(DiagExtents.MinPoint.X + pDistLeft, DiagExtents.MaxPoint.Y, 0))
                ' The dash-dot axis sits pDistLeft to the right of the left edge and marks
                ' distance zero.
                AxisLine.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                Dim lineTypeName As String = loadLineType(DestBlTabRec.Database, TrAct, "ISHOOC_STRICHPUNKT")
                ' When loadLineType returns null or empty the axis is still drawn, just without
                ' the dash-dot pattern.
                If Not String.IsNullOrEmpty(lineTypeName) Then AxisLine.Linetype = lineTypeName
                ' A scale of 0.1 shrinks the dash-dot pattern to a tenth of its defined dash
                ' lengths.
                AxisLine.LinetypeScale = 0.1
                DestBlTabRec.AppendEntity(AxisLine)
                TrAct.AddNewlyCreatedDBObject(AxisLine, True)

                ' The four frame lines are already appended and registered, so moving them here
                ' changes the database entities in place.
                PosLineX.TransformBy(MoveMat)
                PosLineY.TransformBy(MoveMat)
                BandBorderLine.TransformBy(MoveMat)
                AxisLine.TransformBy(MoveMat)

                '-------------------------------------------------------------------
                Dim YpointBand As Double = (-BandTitleHeight / 3) - BandTitleHeight
                ' Starts one row above YpointBand because the loop subtracts a row height before
                ' drawing, so the first row's top lands exactly on YpointBand.
                Dim YpointBandVert As Double = YpointBand + BandTitleHeight
                ' Runs pDgmIDs.Count + 1 times: index -1 is the distance row, whose centre later
                ' takes the distance labels, and every further index adds one elevation row per
                ' id. With no ids only the distance row is drawn.
                For index As Integer = -1 To Me.pDgmIDs.Count - 1
                    'Hintergrund Längsachsenbereiche zeichenen
                    YpointBandVert -= BandTitleHeight
                    Dim DgmTitlePoly As New Polyline
                    ' Each row is a closed rectangle that reaches BandTitleWidth left of the
                    ' frame, where the title text sits, and ends at the right frame edge.
                    DgmTitlePoly.AddVertexAt(0, New Point2d(DiagExtents.MinPoint.X - BandTitleWidth, YpointBandVert), 0, 0, 0)
                    DgmTitlePoly.AddVertexAt(1, New Point2d(DiagExtents.MaxPoint.X, YpointBandVert), 0, 0, 0)
                    DgmTitlePoly.AddVertexAt(2, New Point2d(DiagExtents.MaxPoint.X, YpointBandVert - BandTitleHeight), 0, 0, 0)
                    DgmTitlePoly.AddVertexAt(3, New Point2d(DiagExtents.MinPoint.X - BandTitleWidth, YpointBandVert - BandTitleHeight), 0, 0, 0)
                    DgmTitlePoly.Closed = True
                    DgmTitlePoly.TransformBy(MoveMat)
                    DgmTitlePoly.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    DestBlTabRec.AppendEntity(DgmTitlePoly)
                    TrAct.AddNewlyCreatedDBObject(DgmTitlePoly, True)

                    'Titel einfügen
                    Dim DgmTextTxt As New DBText
                    DgmTextTxt.HorizontalMode = TextHorizontalMode.TextLeft
                    DgmTextTxt.VerticalMode = TextVerticalMode.TextVerticalMid
                    ' The text is left-aligned a third of TextSizeTitle in from the rectangle's
                    ' left edge and centred on the row's middle, half a row below YpointBandVert.
                    Call setPositionPoint(DgmTextTxt, New Point3d(DiagExtents.MinPoint.X - BandTitleWidth + (TextSizeTitle / 3),
                                                              YpointBandVert - (BandTitleHeight / 2), 0))
                    DgmTextTxt.Height = BandTextSize
                    ' The distance row keeps a fixed label and the default colour; each elevation
                    ' row takes the colour getDgmColor returns for the handle string of its id.
                    If index = -1 Then
                        DgmTextTxt.TextString = "Abstand"
                    Else
                        DgmTextTxt.TextString = "Höhe"
                        DgmTextTxt.Color = getDgmColor(TrAct, DestBlTabRec.Database, Me.pDgmIDs(index).Handle.ToString)
                    End If

                    DestBlTabRec.AppendEntity(DgmTextTxt)
                    TrAct.AddNewlyCreatedDBObject(DgmTextTxt, True)

                    ' The text is moved after being registered while the rectangle above was moved
                    ' before; the matrix acts on the entity either way, so both end up in the same
                    ' place.
                    DgmTextTxt.TransformBy(MoveMat)
                Next

                'Raster einzeichnen
                'Linien zeichnen in X-Richtung: Höhe
                Dim RasterMinY As Double = DiagExtents.MinPoint.Y
                Dim RasterMaxY As Double = DiagExtents.MaxPoint.Y
                ' RasterPos runs from MinPoint.Y to MaxPoint.Y and is added to MinPoint.Y for each
                ' tick. With MinPoint.Y 0, MaxPoint.Y 10 and a step of 2 the ticks fall at 0, 2,
                ' 4, 6, 8 and 10, both ends included by the <= test.
                Dim RasterStep As Double = TicsDistYMinor
                Dim RasterMax As Boolean
                ' The sign of the step picks the loop test: a positive step climbs while the
                ' position is at most the end, a negative one descends while it is at least the
                ' end. Every tick loop below uses the same pattern.
                If RasterStep >= 0 Then RasterMax = True Else RasterMax = False
                Dim RasterPos As Double = RasterMinY
                While ((RasterMax = True And RasterPos <= RasterMaxY) Or (RasterMax = False And RasterPos >= RasterMaxY))

                    'Posi Punkte unten
                    Dim pos1 As New Point3d(DiagExtents.MinPoint.X, DiagExtents.MinPoint.Y + RasterPos, 0)
                    ' The left tick points outward from the left frame edge by TicsSizeMinor; the
                    ' matching right tick below points outward from the right edge.
                    Dim pos2 As New Point3d(DiagExtents.MinPoint.X - TicsSizeMinor, DiagExtents.MinPoint.Y + RasterPos, 0)
                    Dim PosLineUnten As New Line(pos1, pos2)
                    PosLineUnten.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    PosLineUnten.ColorIndex = TicsColorMinor
                    DestBlTabRec.AppendEntity(PosLineUnten)
                    TrAct.AddNewlyCreatedDBObject(PosLineUnten, True)

                    PosLineUnten.TransformBy(MoveMat)

                    'Posi Punkte oben
                    Dim pos1b As New Point3d(DiagExtents.MaxPoint.X, DiagExtents.MinPoint.Y + RasterPos, 0)
                    Dim pos2b As New Point3d(DiagExtents.MaxPoint.X + TicsSizeMinor, DiagExtents.MinPoint.Y + RasterPos, 0)
                    Dim PosLineOben As New Line(pos1b, pos2b)
                    PosLineOben.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    PosLineOben.ColorIndex = TicsColorMinor
                    DestBlTabRec.AppendEntity(PosLineOben)
                    TrAct.AddNewlyCreatedDBObject(PosLineOben, True)

                    PosLineOben.TransformBy(MoveMat)

                    RasterPos += RasterStep
                End While

                Dim MajorMax As Boolean
                ' The major elevation pass repeats the minor one with TicsDistYMajor and
                ' TicsSizeMajor and adds a label on each side.
                Dim MajorStep As Double = TicsDistYMajor
                Dim MajorMinY As Double = DiagExtents.MinPoint.Y
                Dim MajorMaxY As Double = DiagExtents.MaxPoint.Y

                If MajorStep >= 0 Then MajorMax = True Else MajorMax = False
                Dim MajorPos As Double = MajorMinY
                While ((MajorMax = True And MajorPos <= MajorMaxY) Or (MajorMax = False And MajorPos >= MajorMaxY))

                    'Posi Punkte unten
                    Dim pos1 As New Point3d(DiagExtents.MinPoint.X, DiagExtents.MinPoint.Y + MajorPos, 0)
                    Dim pos2 As New Point3d(DiagExtents.MinPoint.X - TicsSizeMajor, DiagExtents.MinPoint.Y + MajorPos, 0)
                    Dim PosLineUnten As New Line(pos1, pos2)
                    PosLineUnten.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    PosLineUnten.ColorIndex = TicsColorMajor
                    DestBlTabRec.AppendEntity(PosLineUnten)
                    TrAct.AddNewlyCreatedDBObject(PosLineUnten, True)

                    PosLineUnten.TransformBy(MoveMat)

                    'Höhenangabe einfügen
                    Dim DistText2 As New DBText
                    DistText2.HorizontalMode = TextHorizontalMode.TextRight
                    DistText2.VerticalMode = TextVerticalMode.TextVerticalMid
                    ' The label is right-aligned one text height to the left of the tick's outer
                    ' end, leaving a gap between text and tick.
                    Call setPositionPoint(DistText2, pos2 + New Vector3d(-1 * TicsTextSizeMajor, 0, 0))
                    DistText2.Height = TicsTextSizeMajor
                    ' The label shows the elevation, not the drawing offset: ElevMin 312.4 and
                    ' MajorPos 5 give 317.4. The #0.## pattern keeps at most two decimals and at
                    ' least one integer digit, so 0.5 shows as 0.5 and 317.456 as 317.46.
                    DistText2.TextString = Format(ElevMin + MajorPos, "#0.##")
                    DestBlTabRec.AppendEntity(DistText2)
                    TrAct.AddNewlyCreatedDBObject(DistText2, True)

                    DistText2.TransformBy(MoveMat)

                    'Posi Punkte oben
                    Dim pos1b As New Point3d(DiagExtents.MaxPoint.X, DiagExtents.MinPoint.Y + MajorPos, 0)
                    Dim pos2b As New Point3d(DiagExtents.MaxPoint.X + TicsSizeMajor, DiagExtents.MinPoint.Y + MajorPos, 0)
                    Dim PosLineOben As New Line(pos1b, pos2b)
                    PosLineOben.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    PosLineOben.ColorIndex = TicsColorMajor
                    DestBlTabRec.AppendEntity(PosLineOben)
                    TrAct.AddNewlyCreatedDBObject(PosLineOben, True)

                    PosLineOben.TransformBy(MoveMat)

                    'Höhenangabe einfügen
                    Dim DistText3 As New DBText
                    DistText3.HorizontalMode = TextHorizontalMode.TextLeft
                    DistText3.VerticalMode = TextVerticalMode.TextVerticalMid
                    ' Mirrors the left label: left-aligned one text height past the right tick's
                    ' outer end.
                    Call setPositionPoint(DistText3, pos2b + New Vector3d(TicsTextSizeMajor, 0, 0))
                    DistText3.Height = TicsTextSizeMajor
                    DistText3.TextString = Format(ElevMin + MajorPos, "#0.##")
                    DestBlTabRec.AppendEntity(DistText3)
                    TrAct.AddNewlyCreatedDBObject(DistText3, True)

                    DistText3.TransformBy(MoveMat)

                    MajorPos += MajorStep
                End While


                'Linien zeichnen in X-Richtung: Entfernung

                'linker Teil
                Dim LeftMinorEnd As Double = -1 * pDistLeft
                ' The left side runs from the axis at 0 toward -pDistLeft with a negated step, so
                ' a positive TicsDistXMinor walks leftwards. With pDistLeft 12 and a step of 2 the
                ' positions are 0, -2 … -12, reaching from the axis to the left frame edge.
                Dim LeftMinorStep As Double = -1 * TicsDistXMinor
                Dim LeftMinorMax As Boolean
                If LeftMinorStep >= 0 Then LeftMinorMax = True Else LeftMinorMax = False
                Dim LeftMinorPos As Double = 0
                While ((LeftMinorMax = True And LeftMinorPos <= LeftMinorEnd) Or (LeftMinorMax = False And LeftMinorPos >= LeftMinorEnd))
                    'Posi Punkte unten
                    Dim pos1 As New Point3d(DiagExtents.MinPoint.X + pDistLeft + LeftMinorPos, DiagExtents.MinPoint.Y, 0)
                    ' Bottom ticks point down from the frame bottom by TicsSizeMinor.
                    Dim pos2 As New Point3d(DiagExtents.MinPoint.X + pDistLeft + LeftMinorPos, DiagExtents.MinPoint.Y - TicsSizeMinor, 0)
                    Dim PosLineUnten As New Line(pos1, pos2)
                    PosLineUnten.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    PosLineUnten.ColorIndex = TicsColorMinor
                    DestBlTabRec.AppendEntity(PosLineUnten)
                    TrAct.AddNewlyCreatedDBObject(PosLineUnten, True)
                    PosLineUnten.TransformBy(MoveMat)

                    ' Full-height minor grid lines are drawn only when RasterLinesMajorOnly is
                    ' False; the bottom tick above is drawn either way.
                    If RasterLinesMajorOnly = False Then
                        'Posi Punkte oben
                        pos2 = New Point3d(DiagExtents.MinPoint.X + pDistLeft + LeftMinorPos, DiagExtents.MaxPoint.Y, 0)
                        Dim PosLineOben As New Line(pos1, pos2)
                        PosLineOben.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                        ' The grid line is moved before it is added and before the intersection
                        ' test, so its coordinates match ProfileLines in the moved position.
                        PosLineOben.TransformBy(MoveMat)

                        PosLineOben.ColorIndex = TicsColorMinor

                        ' With RasterLinesToProfile set, the line is shortened so it stops where
                        ' it meets the profiles instead of at the frame top.
                        If RasterLinesToProfile Then
                            Dim tmpPos As Point3d = PosLineOben.StartPoint
                            For Each proLine As Polyline In ProfileLines
                                Dim PointColl As New Point3dCollection()
                                ' Intersect.OnBothOperands only reports points lying on both the
                                ' grid line and the polyline, so profiles that do not reach this x
                                ' give no points.
                                PosLineOben.IntersectWith(proLine, Intersect.OnBothOperands, PointColl, 0, 0)

                                ' Only a polyline crossed exactly once counts; those giving zero
                                ' or several points are ignored. Among the counted crossings the
                                ' highest Y wins, so with crossings at y 4 and 7 the line ends at
                                ' 7.
                                If (Not PointColl Is Nothing) AndAlso (PointColl.Count = 1) Then
                                    Dim crossPos As Point3d = PointColl.Item(0)
                                    If crossPos.Y > tmpPos.Y Then tmpPos = crossPos
                                End If
                            Next

                            ' With no crossing, tmpPos is still the line's start point and its distance is zero, so
                            ' the line keeps its full height up to the frame top.
                            If tmpPos.DistanceTo(PosLineOben.StartPoint) > cTolerance Then
                                PosLineOben.EndPoint = tmpPos
                            End If
                        End If

                        DestBlTabRec.AppendEntity(PosLineOben)
                        TrAct.AddNewlyCreatedDBObject(PosLineOben, True)
                    End If

                    ' Adds the negated step, moving one minor interval further left.
                    LeftMinorPos += LeftMinorStep
                End While

                ' The major left pass mirrors the minor one with TicsDistXMajor, but its
                ' full-height grid line is drawn whatever RasterLinesMajorOnly says, and each
                ' position also gets a distance label.
                Dim LeftMajorEnd As Double = -1 * pDistLeft
                Dim LeftMajorStep As Double = -1 * TicsDistXMajor
                Dim LeftMajorMax As Boolean
                If LeftMajorStep >= 0 Then LeftMajorMax = True Else LeftMajorMax = False
                Dim LeftMajorPos As Double = 0
                While ((LeftMajorMax = True And LeftMajorPos <= LeftMajorEnd) Or (LeftMajorMax = False And LeftMajorPos >= LeftMajorEnd))
                    'Posi Punkte unten
                    Dim pos1 As New Point3d(DiagExtents.MinPoint.X + pDistLeft + LeftMajorPos, DiagExtents.MinPoint.Y, 0)
                    Dim pos2 As New Point3d(DiagExtents.MinPoint.X + pDistLeft + LeftMajorPos, DiagExtents.MinPoint.Y - TicsSizeMajor, 0)
                    Dim PosLineUnten As New Line(pos1, pos2)
                    PosLineUnten.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    PosLineUnten.ColorIndex = TicsColorMajor
                    DestBlTabRec.AppendEntity(PosLineUnten)
                    TrAct.AddNewlyCreatedDBObject(PosLineUnten, True)
                    PosLineUnten.TransformBy(MoveMat)

                    'Posi Punkte oben
                    pos2 = New Point3d(DiagExtents.MinPoint.X + pDistLeft + LeftMajorPos, DiagExtents.MaxPoint.Y, 0)
                    Dim PosLineOben As New Line(pos1, pos2)
                    PosLineOben.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    PosLineOben.TransformBy(MoveMat)

                    PosLineOben.ColorIndex = TicsColorMajor

                    If RasterLinesToProfile Then
                        Dim tmpPos As Point3d = PosLineOben.StartPoint
                        For Each proLine As Polyline In ProfileLines
                            Dim PointColl As New Point3dCollection()
                            PosLineOben.IntersectWith(proLine, Intersect.OnBothOperands, PointColl, 0, 0)

                            If (Not PointColl Is Nothing) AndAlso (PointColl.Count = 1) Then
                                Dim crossPos As Point3d = PointColl.Item(0)
                                If crossPos.Y > tmpPos.Y Then tmpPos = crossPos
                            End If
                        Next

                        ' A crossing within cTolerance of the bottom point also leaves the line at
                        ' full height.
                        If tmpPos.DistanceTo(PosLineOben.StartPoint) > cTolerance Then
                            PosLineOben.EndPoint = tmpPos
                        End If
                    End If

                    DestBlTabRec.AppendEntity(PosLineOben)
                    TrAct.AddNewlyCreatedDBObject(PosLineOben, True)

                    'Distanzangabe einfügen
                    Dim DistText4 As New DBText
                    DistText4.HorizontalMode = TextHorizontalMode.TextCenter
                    DistText4.VerticalMode = TextVerticalMode.TextVerticalMid
                    ' Distance labels are centred in the distance row at YpointBand minus half a
                    ' row; with BandTitleHeight 3 that is -5.5, the middle of the row spanning -4
                    ' to -7.
                    Call setPositionPoint(DistText4, New Point3d(DiagExtents.MinPoint.X + pDistLeft + LeftMajorPos, YpointBand - BandTitleHeight / 2, 0))
                    DistText4.Height = TicsTextSizeMajor
                    ' Left-side labels carry the negative position, so with a major step of 5 the
                    ' axis reads 0 and the labels to its left read -5, -10 and so on.
                    DistText4.TextString = Format(LeftMajorPos, "#0.##")
                    DestBlTabRec.AppendEntity(DistText4)
                    TrAct.AddNewlyCreatedDBObject(DistText4, True)

                    DistText4.TransformBy(MoveMat)

                    LeftMajorPos += LeftMajorStep
                End While


                'rechter Teil
                Dim RightMinorEnd As Double = pDistRight
                ' The right side climbs from the axis at 0 to pDistRight with the positive step;
                ' with pDistRight 8 and a step of 2 the positions are 0, 2, 4, 6 and 8.
                Dim RightMinorStep As Double = TicsDistXMinor
                Dim RightMinorMax As Boolean
                If RightMinorStep >= 0 Then RightMinorMax = True Else RightMinorMax = False
                Dim RightMinorPos As Double = 0
                While ((RightMinorMax = True And RightMinorPos <= RightMinorEnd) Or (RightMinorMax = False And RightMinorPos >= RightMinorEnd))

                    Dim pos1 As New Point3d(DiagExtents.MinPoint.X + pDistLeft + RightMinorPos, DiagExtents.MinPoint.Y, 0)
                    Dim pos2 As New Point3d(DiagExtents.MinPoint.X + pDistLeft + RightMinorPos, DiagExtents.MinPoint.Y - TicsSizeMinor, 0)
                    Dim PosLineUnten As New Line(pos1, pos2)
                    PosLineUnten.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    PosLineUnten.ColorIndex = TicsColorMinor
                    DestBlTabRec.AppendEntity(PosLineUnten)
                    TrAct.AddNewlyCreatedDBObject(PosLineUnten, True)
                    PosLineUnten.TransformBy(MoveMat)

                    ' Same rule as on the left: full-height minor grid lines only when
                    ' RasterLinesMajorOnly is False.
                    If RasterLinesMajorOnly = False Then
                        'Posi Punkte oben
                        pos2 = New Point3d(DiagExtents.MinPoint.X + pDistLeft + RightMinorPos, DiagExtents.MaxPoint.Y, 0)
                        Dim PosLineOben As New Line(pos1, pos2)
                        PosLineOben.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                        PosLineOben.TransformBy(MoveMat)

                        PosLineOben.ColorIndex = TicsColorMinor

                        If RasterLinesToProfile Then
                            Dim tmpPos As Point3d = PosLineOben.StartPoint
                            For Each proLine As Polyline In ProfileLines
                                Dim PointColl As New Point3dCollection()
                                PosLineOben.IntersectWith(proLine, Intersect.OnBothOperands, PointColl, 0, 0)

                                If (Not PointColl Is Nothing) AndAlso (PointColl.Count = 1) Then
                                    Dim crossPos As Point3d = PointColl.Item(0)
                                    If crossPos.Y > tmpPos.Y Then tmpPos = crossPos
                                End If
                            Next

                            If tmpPos.DistanceTo(PosLineOben.StartPoint) > cTolerance Then
                                PosLineOben.EndPoint = tmpPos
                            End If
                        End If

                        DestBlTabRec.AppendEntity(PosLineOben)
                        TrAct.AddNewlyCreatedDBObject(PosLineOben, True)
                    End If

                    RightMinorPos += RightMinorStep
                End While

                Dim RightMajorEnd As Double = pDistRight
                ' The major right pass draws ticks, a grid line stopped at the profiles like the
                ' others, and a distance label in the distance row.
                Dim RightMajorStep As Double = TicsDistXMajor

                Dim RightMajorMax As Boolean
                If RightMajorStep >= 0 Then RightMajorMax = True Else RightMajorMax = False
                Dim RightMajorPos As Double = 0
                While ((RightMajorMax = True And RightMajorPos <= RightMajorEnd) Or (RightMajorMax = False And RightMajorPos >= RightMajorEnd))

                    Dim pos1 As New Point3d(DiagExtents.MinPoint.X + pDistLeft + RightMajorPos, DiagExtents.MinPoint.Y, 0)
                    Dim pos2 As New Point3d(DiagExtents.MinPoint.X + pDistLeft + RightMajorPos, DiagExtents.MinPoint.Y - TicsSizeMajor, 0)
                    Dim PosLineUnten As New Line(pos1, pos2)
                    PosLineUnten.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    PosLineUnten.ColorIndex = TicsColorMajor
                    DestBlTabRec.AppendEntity(PosLineUnten)
                    TrAct.AddNewlyCreatedDBObject(PosLineUnten, True)
                    PosLineUnten.TransformBy(MoveMat)

                    'Posi Punkte oben
                    pos2 = New Point3d(DiagExtents.MinPoint.X + pDistLeft + RightMajorPos, DiagExtents.MaxPoint.Y, 0)
                    Dim PosLineOben As New Line(pos1, pos2)
                    PosLineOben.LayerId = getLayer_QPDiagramAxis(TrAct, DestBlTabRec.Database)
                    PosLineOben.TransformBy(MoveMat)

                    PosLineOben.ColorIndex = TicsColorMajor

                    If RasterLinesToProfile Then
                        Dim tmpPos As Point3d = PosLineOben.StartPoint
                        For Each proLine As Polyline In ProfileLines
                            Dim PointColl As New Point3dCollection()
                            PosLineOben.IntersectWith(proLine, Intersect.OnBothOperands, PointColl, 0, 0)

                            If (Not PointColl Is Nothing) AndAlso (PointColl.Count = 1) Then
                                Dim crossPos As Point3d = PointColl.Item(0)
                                If crossPos.Y > tmpPos.Y Then tmpPos = crossPos
                            End If
                        Next

                        If tmpPos.DistanceTo(PosLineOben.StartPoint) > cTolerance Then
                            PosLineOben.EndPoint = tmpPos
                        End If
                    End If

                    DestBlTabRec.AppendEntity(PosLineOben)
                    TrAct.AddNewlyCreatedDBObject(PosLineOben, True)

                    Dim DistText5 As New DBText
                    DistText5.HorizontalMode = TextHorizontalMode.TextCenter
                    DistText5.VerticalMode = TextVerticalMode.TextVerticalMid
                    Call setPositionPoint(DistText5, New Point3d(DiagExtents.MinPoint.X + pDistLeft + RightMajorPos, YpointBand - BandTitleHeight / 2, 0))
                    DistText5.Height = TicsTextSizeMajor
                    ' Right-side labels are positive, for example 0, 5, 10 for a major step of 5.
                    DistText5.TextString = Format(RightMajorPos, "#0.##")
                    DestBlTabRec.AppendEntity(DistText5)
                    TrAct.AddNewlyCreatedDBObject(DistText5, True)

                    DistText5.TransformBy(MoveMat)

                    RightMajorPos += RightMajorStep
                End While
            End Sub

            ''' <summary>
            ''' Places the heading over the axis rather than the frame's centre: centred at x =
            ''' MinPoint.X + pDistLeft, with its baseline 0.3 of TextSizeTitle above the frame top.
            ''' </summary>
            Private Sub createDiagram_Title(ByRef TrAct As Transaction, ByRef DestBlTabRec As BlockTableRecord, ByRef DiagExtents As Extents3d,
                                            ByVal ElevMin As Double, ByRef MoveMat As Matrix3d)

                Dim TitleStart As New Point3d(DiagExtents.MinPoint.X + pDistLeft, DiagExtents.MaxPoint.Y + TextSizeTitle * 0.3, 0)
                Dim DgmTitleTxt As New DBText
                DgmTitleTxt.HorizontalMode = TextHorizontalMode.TextCenter
                DgmTitleTxt.VerticalMode = TextVerticalMode.TextBase
                Call setPositionPoint(DgmTitleTxt, TitleStart)
                DgmTitleTxt.Height = TextSizeTitle
                ' The heading joins getQpIdString and getQpStaString with " / " between them.
                DgmTitleTxt.TextString = (Me.getQpIdString & " / " & Me.getQpStaString)
                DestBlTabRec.AppendEntity(DgmTitleTxt)
                TrAct.AddNewlyCreatedDBObject(DgmTitleTxt, True)
                DgmTitleTxt.TransformBy(MoveMat)
            End Sub

        End Class

    End Class

End Class
