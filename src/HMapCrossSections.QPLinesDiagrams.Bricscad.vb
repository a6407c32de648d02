Imports System.Collections.Generic
Imports System.Windows.Forms

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports Teigha.Geometry
Imports Teigha.BoundaryRepresentation
Imports Teigha.BoundaryRepresentation.Tolerance
Imports Teigha.DatabaseServices
Imports Teigha.Colors
Imports Teigha.Runtime


Imports System.Math

Imports TORTERIO.TORTERIOOracleDBConnector
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOMapObjects
Imports TORTERIO.TORTERIOAcadConn

Partial Public Class HMapObjects

    Partial Public Class HMapCrossSections
        Inherits HMapObjectBase

        Partial Public Class QPCrossSectionItem

            ''' <summary>
            ''' Draws this section's line from pPntLeft to pPntRight, labels its left end with the
            ''' section number and its right end with the station, and then moves all three entities
            ''' by the negative of DestBlInsPnt so that their coordinates are relative to the
            ''' block's insertion point. It returns True on success. On an exception it reports the
            ''' error and returns False, and any entities appended before the failure are not
            ''' removed here.
            ''' </summary>
            Public Function createQPLinesOnAlignment(ByRef TrAct As Transaction, ByRef DestBlTabRec As BlockTableRecord, ByVal DestBlInsPnt As Point3d) As Boolean
                Dim ret As Boolean = False
                Try
                    Dim QPLine As Line = New Line(pPntLeft, pPntRight)
                    With QPLine
                        .LayerId = getLayer_QPLineOnAlignment(TrAct, DestBlTabRec.Database)
                    End With
                    ' The line's ObjectId is kept in pQPLineObjID, so this section keeps a
                    ' reference to the line it drew on the axis.
                    pQPLineObjID = DestBlTabRec.AppendEntity(QPLine)
                    TrAct.AddNewlyCreatedDBObject(QPLine, True)
                    '-----------------------------------------------------------
                    Dim txtNr As DBText = New DBText()
                    ' The number sits bottom-left at the left end and the station bottom-right at
                    ' the right end, so both labels stay within the line's extent.
                    txtNr.HorizontalMode = TextHorizontalMode.TextLeft
                    txtNr.VerticalMode = TextVerticalMode.TextBottom
                    TORTERIOAcTools.setPositionPoint(txtNr, pPntLeft)
                    txtNr.Height = TextSizeQPLine
                    ' Both labels get the same rotation, which is the station direction's angle in
                    ' pPlaneXY minus pPI2, so the two texts stay parallel to each other.
                    txtNr.Rotation = pStaDirection.AngleOnPlane(pPlaneXY) - pPI2
                    txtNr.TextString = getQpIdString()
                    DestBlTabRec.AppendEntity(txtNr)
                    TrAct.AddNewlyCreatedDBObject(txtNr, True)
                    Dim txtSta As DBText = New DBText()
                    txtSta.HorizontalMode = TextHorizontalMode.TextRight
                    txtSta.VerticalMode = TextVerticalMode.TextBottom
                    TORTERIOAcTools.setPositionPoint(txtSta, pPntRight)
                    ' The station label uses TextSizeTitle, while the number label uses
                    ' TextSizeQPLine, so the two texts can differ in height.
                    txtSta.Height = TextSizeTitle
                    txtSta.Rotation = pStaDirection.AngleOnPlane(pPlaneXY) - pPI2
                    ' This gives at most two decimals with a comma separator: 123.456 becomes
                    ' "123,46" and 120 becomes "120".
                    txtSta.TextString = Format(pSta, "#0.##").Replace(".", ",")
                    DestBlTabRec.AppendEntity(txtSta)
                    TrAct.AddNewlyCreatedDBObject(txtSta, True)
                    '-----------------------------------------------------------
                    Dim mat As Matrix3d = Matrix3d.Displacement(New Vector3d(-DestBlInsPnt.X, -DestBlInsPnt.Y, -DestBlInsPnt.Z))
                    ' The entities are built at world points and shifted only after they are
                    ' appended. With insertion point (1000,500,0) and pPntLeft (1010,520,0), the
                    ' line's start ends up at (10,20,0) inside the block.
                    QPLine.TransformBy(mat)
                    txtNr.TransformBy(mat)
                    txtSta.TransformBy(mat)
                    ret = True
                Catch ex As System.Exception
                    Call TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung Querprofillinie senkrecht zu Achse", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                    ret = False
                End Try
                Return ret
            End Function

            ''' <summary>
            ''' Samples each terrain model in pDgmIDs along the section line and keeps the non-empty
            ''' results, keyed by handle. It then finds one height range shared by all models,
            ''' builds the diagram's local extents, and draws one profile line per model followed by
            ''' the axis and the title. It returns False when no model yields any points, or when an
            ''' exception occurs.
            ''' </summary>
            Public Function createDiagrams(ByRef TrAct As Transaction, ByRef DestBlTabRec As BlockTableRecord) As Boolean
                Dim ret As Boolean = False
                Try
                    ' This line is never appended to the database; it serves only as the sampling
                    ' curve.
                    Dim QPLine As Curve = New Line(pPntLeft, pPntRight)
                    ' Keys are model handles, so a repeated ID in pDgmIDs makes Add throw and the
                    ' method return False.
                    Dim diagrams As SortedList(Of String, SortedList(Of Double, Double)) = New SortedList(Of String, SortedList(Of Double, Double))
                    For Each DgmID As ObjectId In pDgmIDs
                        ' getQpData can give Nothing or an empty list for a model. Both cases are
                        ' skipped, so that model gets no profile line.
                        Dim qp As SortedList(Of Double, Double) = getQpData(TrAct, QPLine, DgmID)
                        If Not qp Is Nothing Then
                            If qp.Count > 0 Then
                                Dim dgmHandle = DgmID.Handle.ToString
                                diagrams.Add(dgmHandle, qp)
                            End If
                        End If
                    Next
                    ' The sampling line is disposed here because it was never added to the
                    ' transaction, and nothing else owns it.
                    QPLine.Dispose()

                    ' The list is always created above, so in practice only the count decides this
                    ' branch.
                    If Not diagrams Is Nothing AndAlso diagrams.Count > 0 Then
                        ' Diagrams are placed side by side along X, one slot per pID. With 30
                        ' left, 30 right, spacing 20 and pID 2, the base is x=160.
                        Dim diaramBase As Point3d = New Point3d((pDistLeft + pDistRight + cDistBetweenProfileViews) * pID, 0.0, 0.0)
                        pDiagramBasePnt = diaramBase
                        ' Starting from the opposite extremes means the first sampled height sets
                        ' both bounds. Heights from every model go into one range, so all profile
                        ' lines share the same vertical scale.
                        Dim yDwn As Double = Double.MaxValue
                        Dim yUp As Double = Double.MinValue
                        For Each qp As SortedList(Of Double, Double) In diagrams.Values
                            For Each Y As Double In qp.Values
                                If Y > yUp Then yUp = Y
                                If Y < yDwn Then yDwn = Y
                            Next
                        Next
                        ' The range is padded by a minor tick, then rounded outward to major
                        ' ticks. With min 101.3, max 107.8, minor 1 and major 5, the range becomes
                        ' 100 to 110.
                        yDwn = (Floor((yDwn - TicsDistYMinor) / TicsDistYMajor)) * TicsDistYMajor
                        yUp = (Ceiling((yUp + TicsDistYMinor) / TicsDistYMajor)) * TicsDistYMajor
                        ' The diagram's drawn height is deltaY times verticalExaggeration. For
                        ' example, a range from 100 to 110 with exaggeration 2 gives a diagram 20
                        ' units tall.
                        Dim deltaY As Double = yUp - yDwn
                        deltaY = yUp - yDwn
                        Dim Pnt1 = New Point3d(-pDistLeft, 0.0, 0.0)
                        ' Only height is exaggerated. X runs from -pDistLeft, so the station
                        ' offset 0 is at x=0.
                        Dim Pnt2 = New Point3d(pDistRight, deltaY * verticalExaggeration, 0.0)
                        ' exDiagram stays in local diagram coordinates, with x from -pDistLeft to
                        ' pDistRight and y from 0 up. The height yDwn maps to y=0.
                        Dim exDiagram = New Extents3d(Pnt1, Pnt2)
                        ' This matrix moves the local diagram by the same X offset stored in
                        ' pDiagramBasePnt, which places it in this section's slot.
                        Dim mat As Matrix3d = Matrix3d.Displacement(New Vector3d((pDistLeft + pDistRight + cDistBetweenProfileViews) * pID, 0.0, 0.0))
                        Dim Dgm As DBObjectCollection = New DBObjectCollection
                        For Each diagramKvP As KeyValuePair(Of String, SortedList(Of Double, Double)) In diagrams
                            ' Each model's colour is looked up by its handle. A profile line that
                            ' comes back as Nothing is left out of the collection passed to the
                            ' axis.
                            Dim diag = createDiagram_ProfileLine(TrAct, DestBlTabRec, exDiagram, yDwn, mat, diagramKvP.Value, getDgmColor(TrAct, DestBlTabRec.Database, diagramKvP.Key))
                            If Not diag Is Nothing Then
                                Dgm.Add(diag)
                            End If
                        Next
                        ' The axes are drawn after all profile lines and receive the collected
                        ' lines.
                        createDiagram_Axis(TrAct, DestBlTabRec, exDiagram, yDwn, mat, Dgm)
                        ' The title is drawn last and uses the same extents, lower height and
                        ' displacement as the profile lines and the axis.
                        createDiagram_Title(TrAct, DestBlTabRec, exDiagram, yDwn, mat)
                        ret = True
                    Else
                        Call TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine DGM für Querprofile identifizierbar.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                        ret = False
                    End If
                Catch ex As System.Exception
                    Call TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung Querprofildiagramm", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                    ret = False
                End Try
                Return ret
            End Function

        End Class

    End Class

End Class
