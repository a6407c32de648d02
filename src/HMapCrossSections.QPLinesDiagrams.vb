' Builds the drawing pieces for one cross-section item. Read-only properties scale tick, text and
' band-title sizes by QPDiagramPlotScale and return fixed colors and flags. getDirection finds the
' alignment tangent at the station point. createQPLinesOnAlignment draws the section line across
' the alignment with two labels. createDiagrams samples each model in pDgmIDs along that line,
' finds a shared rounded height range, and draws one profile polyline per model plus an axis and a
' title, placed side by side according to pID. setDgmIDs has to be called before createDiagrams,
' because createDiagrams loops over pDgmIDs.
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects
    Partial Public Class HMapCrossSections
        Inherits HMapObjects.HMapObjectBase

        Partial Public Class QPCrossSectionItem

            ''' <summary>
            ''' Minor, major and major-text sizes grow linearly with QPDiagramPlotScale: at scale 2
            ''' they come out as 1, 2 and 3.
            ''' </summary>
            Public ReadOnly Property TicsSizeMinor() As Double
                Get
                    Return 0.5 * QPDiagramPlotScale
                End Get
            End Property

            Public ReadOnly Property TicsSizeMajor() As Double
                Get
                    '2*TextSize bei TextSizeProfile = 1m
                    Return 1D * QPDiagramPlotScale
                End Get
            End Property

            Public ReadOnly Property TicsTextSizeMajor() As Double
                Get
                    '3*TextSize bei TextSizeProfile = 0,5m
                    Return 1.5 * QPDiagramPlotScale
                End Get
            End Property

            ''' <summary>
            ''' Fixed color indices that do not depend on the plot scale; the minor ticks get a
            ''' different index from the major ticks.
            ''' </summary>
            Public ReadOnly Property TicsColorMajor() As Short
                Get
                    Return 251
                End Get
            End Property

            Public ReadOnly Property TicsColorMinor() As Short
                Get
                    Return 253
                End Get
            End Property

            ''' <summary>
            ''' Constant switches, so callers always get False for major-only raster lines and True
            ''' for raster lines down to the profile.
            ''' </summary>
            Public ReadOnly Property RasterLinesMajorOnly() As Boolean
                Get
                    Return False
                End Get
            End Property

            Public ReadOnly Property RasterLinesToProfile() As Boolean
                Get
                    Return True
                End Get
            End Property

            ''' <summary>
            ''' Band title width and text size come from class constants multiplied by the plot
            ''' scale; the height uses a literal factor of 5.
            ''' </summary>
            Public ReadOnly Property BandTitleWidth() As Double
                Get
                    Return cBandTitleWidth * QPDiagramPlotScale
                End Get
            End Property

            Public ReadOnly Property BandTitleHeight() As Double
                Get
                    Return 5 * QPDiagramPlotScale
                End Get
            End Property

            Public ReadOnly Property BandTextSize() As Double
                Get
                    Return cBandTextSize * QPDiagramPlotScale
                End Get
            End Property

            'Basisinfos bereitstellen
            Private Function getDirection(ByRef Alignment As Autodesk.AutoCAD.DatabaseServices.Curve) As Autodesk.AutoCAD.Geometry.Vector3d
                ' GetFirstDerivative at pStaPnt can throw at the very start or end of the curve,
                ' so the Catch retries slightly inside the curve.
                Try
                    'Ableitung am Station-Offset-Punkt (Nicht die Angabe aus dem QP-Info-Item nehmen, da diese oft "gedreht" sein wird (wegen wechselnder Geometrie der Schnitte
                    Dim vecStaDirection As Autodesk.AutoCAD.Geometry.Vector3d = Alignment.GetFirstDerivative(pStaPnt)
                    getDirection = vecStaDirection
                Catch ex As Exception
                    'Bei Fehler (Anfangs- oder Endpunkt der Achse) Richtung ein "Stückchen" reinholen
                    Dim dblSta As Double = pSta
                    ' The station is moved 0.01 inward at either end; on a curve 250 long, pSta
                    ' 250 becomes 249.99. Errors raised inside this Catch are not caught here and
                    ' reach the caller.
                    If dblSta <= 0 Then
                        dblSta += 0.01
                    ElseIf dblSta >= Alignment.GetDistanceAtParameter(Alignment.EndParam) Then
                        dblSta -= 0.01
                    End If
                    Dim ptStaOffStaPnt As Autodesk.AutoCAD.Geometry.Point3d = Alignment.GetPointAtDist(dblSta)
                    Dim vecStaDirection As Autodesk.AutoCAD.Geometry.Vector3d = Alignment.GetFirstDerivative(ptStaOffStaPnt)

                    getDirection = vecStaDirection
                End Try
            End Function

            ''' <summary>
            ''' createDiagrams later iterates this collection, so this call has to come first.
            ''' </summary>
            Public Sub setDgmIDs(ByRef DgmIDs As ObjectIdCollection)
                pDgmIDs = DgmIDs
            End Sub

            ''' <summary>
            ''' Returns False after logging on any failure; entities appended before the failure
            ''' stay in the transaction. On success pQPLineObjID holds the new line's ID.
            ''' </summary>
            Public Function createQPLinesOnAlignment(ByRef TrAct As Transaction, _
                                                ByRef DestBlTabRec As BlockTableRecord, _
                                                    DestBlInsPnt As Point3d) As Boolean
                'Erzeugt für die entsprechende Station des Achsschnitts eine Linie zur Kennzeichnung des Achsschnittes an dieser Position, 
                'sowie einen seitl. Text mit der Achsbezeichnung
                Dim bolRet As Boolean = False
                Try
                    'QueprofillinieSenkrechtZuAchse
                    Dim QPLineOnAlignment As New Autodesk.AutoCAD.DatabaseServices.Line(pPntLeft, pPntRight)
                    With QPLineOnAlignment
                        .LayerId = getLayer_QPLineOnAlignment(TrAct, DestBlTabRec.Database)
                    End With
                    ' The line's ObjectId is kept in pQPLineObjID so later code can find this
                    ' section line.
                    pQPLineObjID = DestBlTabRec.AppendEntity(QPLineOnAlignment)
                    TrAct.AddNewlyCreatedDBObject(QPLineOnAlignment, True)

                    'TEXTE
                    Dim LeftQPText As New Autodesk.AutoCAD.DatabaseServices.DBText
                    With LeftQPText
                        .HorizontalMode = Autodesk.AutoCAD.DatabaseServices.TextHorizontalMode.TextLeft
                        .VerticalMode = Autodesk.AutoCAD.DatabaseServices.TextVerticalMode.TextBottom
                        ' The left label is anchored bottom-left at the left end and uses
                        ' TextSizeQPLine; the right label is anchored bottom-right at the right
                        ' end and uses TextSizeTitle.
                        TORTERIOAcTools.setPositionPoint(LeftQPText, pPntLeft)
                        .Height = TextSizeQPLine
                        ' Both labels share one rotation taken from the station direction angle in
                        ' the XY plane minus pPI2, so they read along the section line.
                        .Rotation = pStaDirection.AngleOnPlane(pPlaneXY) - pPI2
                        .TextString = getQpIdString()

                    End With
                    DestBlTabRec.AppendEntity(LeftQPText)
                    TrAct.AddNewlyCreatedDBObject(LeftQPText, True)

                    Dim rightQPText As New Autodesk.AutoCAD.DatabaseServices.DBText
                    With rightQPText
                        .HorizontalMode = Autodesk.AutoCAD.DatabaseServices.TextHorizontalMode.TextRight
                        .VerticalMode = Autodesk.AutoCAD.DatabaseServices.TextVerticalMode.TextBottom
                        TORTERIOAcTools.setPositionPoint(rightQPText, pPntRight)
                        .Height = TextSizeTitle
                        .Rotation = pStaDirection.AngleOnPlane(pPlaneXY) - pPI2
                        ' The station is printed with at most two decimals, and any point becomes
                        ' a comma: 1234.5 gives "1234,5" and 12.256 gives "12,26".
                        .TextString = Format(pSta, "#0.##").Replace(".", ",")
                    End With
                    DestBlTabRec.AppendEntity(rightQPText)
                    TrAct.AddNewlyCreatedDBObject(rightQPText, True)

                    '-- Jetzt noch alles um die entspr. Distance verschieben, damit InsPnt (0,0,0) entspricht --
                    Dim matTrans As Matrix3d = Matrix3d.Displacement(New Vector3d(-DestBlInsPnt.X, -DestBlInsPnt.Y, -DestBlInsPnt.Z))
                    QPLineOnAlignment.TransformBy(matTrans)
                    LeftQPText.TransformBy(matTrans)
                    rightQPText.TransformBy(matTrans)

                    bolRet = True
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung Querprofillinie senkrecht zu Achse", ex)
                    bolRet = False
                End Try
                Return bolRet

            End Function

            Public Function createDiagrams(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, _
                        ByRef DestBlTabRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord) As Boolean
                'Erzeugt die Shapes im Querprofil (für sngStaNew) als separate Polylines 
                'Wobei diese aber über die Höhenbänder 0 gerechnet werden (ohne senkr. Abstand)
                Dim bolRet As Boolean = False

                ' Any exception is logged and ends with False. Entities already appended stay in
                ' the transaction.
                Try
                    ' A temporary line that is never added to the database; it only serves as the
                    ' sampling path for getQpData and is disposed after the loop.
                    Dim LineOnPlaneOnAlignment As Autodesk.AutoCAD.DatabaseServices.Curve = New Autodesk.AutoCAD.DatabaseServices.Line(pPntLeft, pPntRight)
                    Dim BaseID As Autodesk.AutoCAD.DatabaseServices.ObjectId

                    ' Outer key is each model's handle string; each inner sorted list holds that
                    ' model's sampled Double pairs, and its values are treated as heights below.
                    Dim sortDgmData As New Generic.SortedList(Of String, Generic.SortedList(Of Double, Double))     'Key:Pkt-HandleString
                    'Schritt 1: Daten besorgen
                    For Each BaseID In pDgmIDs
                        Dim sortProfData As Generic.SortedList(Of Double, Double) = getQpData(TrAct, LineOnPlaneOnAlignment, BaseID)
                        ' Models that return Nothing or no samples are skipped and produce no
                        ' polyline.
                        If Not sortProfData Is Nothing AndAlso sortProfData.Count > 0 Then
                            Dim PntHandle As String = BaseID.Handle.ToString
                            ' Handles are the keys, so a duplicate ID in pDgmIDs makes Add throw.
                            ' The Catch then logs that and returns False.
                            sortDgmData.Add(PntHandle, sortProfData)
                        End If

                    Next ' BaseID In pDgmIDs
                    LineOnPlaneOnAlignment.Dispose()

                    ' Only Count can fail here; when no model returned data, nothing is drawn and
                    ' the result is False.
                    If Not sortDgmData Is Nothing AndAlso sortDgmData.Count > 0 Then
                        'Die Variable nach rechts aufteilen...
                        pDiagramBasePnt = New Point3d((pDistLeft + pDistRight + cDistBetweenProfileViews) * pID, 0, 0)

                        'max/min-Werte finden
                        Dim dblMin As Double = Double.MaxValue
                        Dim dblMax As Double = Double.MinValue
                        ' Min and max are taken over all models together, so every profile in this
                        ' section shares one vertical scale.
                        For Each QPData In sortDgmData.Values
                            For Each dblHoehe As Double In QPData.Values
                                If dblHoehe > dblMax Then
                                    dblMax = dblHoehe
                                End If
                                If dblHoehe < dblMin Then
                                    dblMin = dblHoehe
                                End If
                            Next
                        Next

                        'Etwas an den Rändern runden und abstandshalten (evtl. halbe z-Richtung als Tolerance für die Tics...)
                        dblMin = (Math.Floor((dblMin - TicsDistYMinor) / TicsDistYMajor)) * TicsDistYMajor
                        dblMax = (Math.Ceiling((dblMax + TicsDistYMinor) / TicsDistYMajor)) * TicsDistYMajor
                        Dim dblZRange = dblMax - dblMin
                        Dim pAchsPnt1 As New Point3d(-pDistLeft, 0, 0)
                        Dim dblZRangeUpdt = dblMax - dblMin
                        ' The frame runs from the left edge at height 0 to the right edge at the
                        ' exaggerated range; a range of 6 with an exaggeration of 2 gives a top at
                        ' y = 12.
                        Dim pAchsPnt2 As New Point3d(pDistRight, dblZRangeUpdt * verticalExaggeration, 0)
                        Dim extentFacets As New Extents3d(pAchsPnt1, pAchsPnt2)

                        Dim matBaseBlock As Matrix3d = Matrix3d.Displacement(New Vector3d((pDistLeft + pDistRight + cDistBetweenProfileViews) * pID, 0, 0))
                        Dim colDgmPlCollection As DBObjectCollection = New DBObjectCollection()

                        ' The sorted list is iterated in handle-string order, and each model gets
                        ' the color getDgmColor returns for its handle.
                        For Each QPData In sortDgmData

                            Dim DgmPL As Autodesk.AutoCAD.DatabaseServices.Polyline = Me.createDiagram_ProfileLine(TrAct, _
                                                                                    DestBlTabRec, _
                                                                                    extentFacets, _
                                                                                    dblMin, _
                                                                                    matBaseBlock, _
                                                                                    QPData.Value, _
                                                                                    getDgmColor(TrAct, DestBlTabRec.Database, QPData.Key))

                            ' Only polylines that were actually created are collected; the axis
                            ' step receives this collection along with the shared extents and
                            ' minimum.
                            If Not DgmPL Is Nothing Then
                                colDgmPlCollection.Add(DgmPL)
                            End If
                        Next


                        'Höhen-Achse erzeugen, hier keine Präsentationsanpassung!
                        Me.createDiagram_Axis(TrAct, DestBlTabRec, extentFacets, dblMin, matBaseBlock, colDgmPlCollection)

                        'Gesamt-Bandtitel erzeugen, hier keine Präsentationsanpassung!
                        Me.createDiagram_Title(TrAct, DestBlTabRec, extentFacets, dblMin, matBaseBlock)
                        ' True is set only after the axis and title have been drawn without an
                        ' exception.
                        bolRet = True
                    Else
                        TORTERIOMessaging.MessageAdd2("Keine DGM für Querprofile identifizierbar.")
                        bolRet = False
                    End If


                Catch ex As Exception
                    ' Any exception ends with False, but polylines already appended stay in the
                    ' transaction, and the temporary sampling line is not disposed if the failure
                    ' happened inside the data loop.
                    TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung der Querprofil-Diagramme", ex)
                    bolRet = False
                End Try

                Return bolRet
            End Function

        End Class

    End Class
End Class
