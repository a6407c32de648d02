' Builds cross-section diagrams and converts points between drawing coordinates and a profile's
' station and elevation. For a section item, getQpData samples terrain heights along the line from
' pPntLeft to pPntRight into a list sorted by distance. createDiagram_ProfileLine draws that list
' as a polyline, and createDiagram_Title labels it with the strings from getQpIdString and
' getQpStaString. The layer getters cache each layer ObjectId in a field, so the layer is created
' at most once while that ID stays valid. For profiles, projectedGeomPoints turns an entity's
' points into station/elevation pairs through getProfCoordPrev, which reads the previous placement
' fields, while getXYZ maps them back with getCADCoord, which uses the current placement.
Imports Autodesk.AutoCAD
Imports TORTERIO.HMap.HMapObjects
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.TORTERIOStringTools
Imports TORTERIO.TORTERIOTools.TORTERIONumericTools
Imports TORTERIO.HMap.HMapDatabases
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes
Imports TORTERIO.HMap.HMapValuesDBX


Partial Public Class HMapObjects
    Partial Public Class HMapCrossSections
        Inherits HMapObjectBase

        Partial Public Class QPCrossSectionItem


#Region "Draw Diagram"

            ''' <summary>
            ''' Places the title above the diagram's top edge, offset from its left edge by
            ''' pDistLeft. The gap is 0.3 of the title height, so a height of 2.5 puts the text
            ''' baseline 0.75 above MaxPoint.Y. The text is added to the block and the transaction
            ''' first, and only then moved by MoveMat. The text reads as ID and station joined by "
            ''' / ", for example "QP-1 / 0+012.50".
            ''' </summary>
            Private Sub createDiagram_Title(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef DestBlTabRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord, ByRef DiagExtents As Autodesk.AutoCAD.DatabaseServices.Extents3d, ByVal ElevMin As Double, ByRef MoveMat As Autodesk.AutoCAD.Geometry.Matrix3d)
                Dim InsPnt As New Autodesk.AutoCAD.Geometry.Point3d(DiagExtents.MinPoint.X + Me.pDistLeft, DiagExtents.MaxPoint.Y + Me.TextSizeTitle * 0.3, 0.0)
                Dim dbTxt As New Autodesk.AutoCAD.DatabaseServices.DBText
                dbTxt.HorizontalMode = Autodesk.AutoCAD.DatabaseServices.TextHorizontalMode.TextCenter
                dbTxt.VerticalMode = Autodesk.AutoCAD.DatabaseServices.TextVerticalMode.TextBase
                TORTERIOAcadConn.TORTERIOAcTools.setPositionPoint(dbTxt, InsPnt)
                dbTxt.Height = Me.TextSizeTitle
                dbTxt.TextString = getQpIdString() & " / " & getQpStaString()
                DestBlTabRec.AppendEntity(dbTxt)
                TrAct.AddNewlyCreatedDBObject(dbTxt, True)
                dbTxt.TransformBy(MoveMat)
            End Sub

            ''' <summary>
            ''' Draws one polyline vertex per entry of QPValue, taking the key as the horizontal
            ''' distance and the value as the elevation. Example: MinPoint (100, 50), key 12.5,
            ''' value 305, ElevMin 300 and verticalExaggeration 2 give the vertex (112.5, 60).
            ''' QPValue must not be Nothing, because For Each over Nothing throws, and getQpData
            ''' returns Nothing when it finds no points. An empty list still adds a polyline with no
            ''' vertices. Unlike the title, the polyline is moved by MoveMat before it is appended.
            ''' </summary>
            Private Function createDiagram_ProfileLine(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef DestBlTabRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord, ByRef DiagExtents As Autodesk.AutoCAD.DatabaseServices.Extents3d, ByVal ElevMin As Double, ByRef MoveMat As Autodesk.AutoCAD.Geometry.Matrix3d, ByRef QPValue As SortedList(Of Double, Double), ByVal ProfileColor As Autodesk.AutoCAD.Colors.Color) As Autodesk.AutoCAD.DatabaseServices.Polyline
                Dim retPline As New Autodesk.AutoCAD.DatabaseServices.Polyline
                retPline.LayerId = getLayer_QPDiagramQPLine(TrAct, DestBlTabRec.Database)
                Dim idx As Integer = 0
                ' A SortedList enumerates in ascending key order, so vertex indices follow
                ' increasing distance along the section.
                For Each kvp As KeyValuePair(Of Double, Double) In QPValue
                    Dim ptkoo As New Autodesk.AutoCAD.Geometry.Point2d(DiagExtents.MinPoint.X + kvp.Key, DiagExtents.MinPoint.Y + (kvp.Value - ElevMin) * Me.verticalExaggeration)
                    retPline.AddVertexAt(idx, ptkoo, 0.0, 0.0, 0.0)
                    idx += 1
                Next
                retPline.Color = ProfileColor
                retPline.TransformBy(MoveMat)
                DestBlTabRec.AppendEntity(retPline)
                TrAct.AddNewlyCreatedDBObject(retPline, True)

                Return retPline
            End Function

#End Region

#Region "Cross Section Datasource"

            ''' <summary>
            ''' Returns distance along the section mapped to terrain height, or Nothing when the DGM
            ''' query returns no points. The temporary Line is used both as the query path and as
            ''' the measuring axis. Each point's XY position is dropped onto the line and measured
            ''' from pPntLeft, and its Z becomes the value. If two points land at the same distance,
            ''' SortedList.Add throws ArgumentException. That exception is not caught here, so the
            ''' Dispose call is then skipped.
            ''' </summary>
            Private Function getQpData(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, Alignment2D As Autodesk.AutoCAD.DatabaseServices.Curve, DgmObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId) As SortedList(Of Double, Double)
                Dim retSortLst As SortedList(Of Double, Double) = Nothing
                Dim profileLine As Autodesk.AutoCAD.DatabaseServices.Curve = New Autodesk.AutoCAD.DatabaseServices.Line(Me.pPntLeft, Me.pPntRight)
                Dim oo As Autodesk.AutoCAD.Geometry.Point3dCollection = HMapDGM.getDGMPointsFromCurve(TrAct, TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current, DgmObjID, profileLine, Me.cTolerance)
                If Not oo Is Nothing AndAlso oo.Count > 0 Then
                    retSortLst = New SortedList(Of Double, Double)
                    For Each pnt As Autodesk.AutoCAD.Geometry.Point3d In oo
                        ' Z is set to 0 before projecting, so only the plan position decides the
                        ' distance. False means the closest point is clamped to the segment and
                        ' never lies on its extension.
                        Dim closestPnt As Autodesk.AutoCAD.Geometry.Point3d = profileLine.GetClosestPointTo(New Autodesk.AutoCAD.Geometry.Point3d(pnt.X, pnt.Y, 0.0), False)
                        Dim dist As Double = profileLine.GetDistAtPoint(closestPnt)
                        retSortLst.Add(dist, pnt.Z)
                    Next
                End If
                ' The line is never added to the database, so it is disposed here rather than by
                ' the transaction.
                profileLine.Dispose()

                Return retSortLst
            End Function

#End Region

#Region ""
            ''' <summary>
            ''' This getter and the three below share one pattern. The layer is created only while
            ''' the cached field holds an invalid ID, and every later call returns the cached ID.
            ''' All four pass identical arguments to createLayer.
            ''' </summary>
            Private Function getLayer_QPLineOnAlignment(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database) As Autodesk.AutoCAD.DatabaseServices.ObjectId

                If pLayerID_QPLineOnAlignment.IsValid = False Then
                    pLayerID_QPLineOnAlignment = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDocDB, "0", 7, -1, 0.0, "", True, True, 0)
                End If
                Return pLayerID_QPLineOnAlignment

            End Function

            Private Function getLayer_QPDiagramAxis(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database) As Autodesk.AutoCAD.DatabaseServices.ObjectId

                If pLayerID_QPDiagramAxis.IsValid = False Then
                    pLayerID_QPDiagramAxis = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDocDB, "0", 7, -1, 0.0, "", True, True, 0)
                End If
                Return pLayerID_QPDiagramAxis

            End Function

            Private Function getLayer_QPDiagramAxisTics(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database) As Autodesk.AutoCAD.DatabaseServices.ObjectId

                If pLayerID_QPDiagramAxisTics.IsValid = False Then
                    pLayerID_QPDiagramAxisTics = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDocDB, "0", 7, -1, 0.0, "", True, True, 0)
                End If
                Return pLayerID_QPDiagramAxisTics

            End Function

            Private Function getLayer_QPDiagramQPLine(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database) As Autodesk.AutoCAD.DatabaseServices.ObjectId

                If pLayerID_QPDiagramQpLine.IsValid = False Then
                    pLayerID_QPDiagramQpLine = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDocDB, "0", 7, -1, 0.0, "", True, True, 0)
                End If
                Return pLayerID_QPDiagramQpLine

            End Function
#End Region


#Region ""

            ''' <summary>
            ''' Returns the colour actually shown for the entity whose handle is given as a hex
            ''' string. For example, "1A3" is parsed as &amp;h1A3 = 419. A string that is not valid
            ''' hex makes CLng throw.
            ''' </summary>
            Private Function getDgmColor(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database, ByVal HandleHexStr As String) As Autodesk.AutoCAD.Colors.Color
                Dim obj As Autodesk.AutoCAD.DatabaseServices.Entity = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByHandle(TrAct, AcadDocDB, CLng("&h" & HandleHexStr), Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                ' ColorIndex 256 is AutoCAD's ByLayer, so the colour is read from the entity's
                ' layer record instead.
                If obj.ColorIndex = 256 Then
                    Dim ltyRec As Autodesk.AutoCAD.DatabaseServices.LayerTableRecord = TrAct.GetObject(obj.LayerId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    Return ltyRec.Color
                Else
                    Return obj.Color
                End If
            End Function

            ''' <summary>
            ''' pID is zero-based in this label, so pID 0 yields "QP-1".
            ''' </summary>
            Private Function getQpIdString() As String
                Return "QP-" & (Me.pID + 1).ToString
            End Function

            ''' <summary>
            ''' Splits the station into thousands and remainder in "km+m" form. Example: pSta
            ''' 12345.678 gives km 12 and m 345.678, which yields "12+345.68". A station below 1000
            ''' gets km 0 and a three-digit padded remainder, so 12.5 yields "0+012.50".
            ''' </summary>
            Private Function getQpStaString() As String
                Dim unit As Double = 1000.0
                Dim unitFormat As String = "000.00"
                Dim km As Double = Math.Truncate(Me.pSta / unit)
                Dim m As Double = Me.pSta - (km * unit)

                Return Strings.Format(km, "#0") & "+" & Strings.Format(m, unitFormat)
            End Function

            ''' <summary>
            ''' Returns LinetypeName if it is already in the drawing or can be loaded from one of
            ''' three .lin files tried in order. It returns an empty string otherwise, after posting
            ''' an error message. Each later file is tried only while retBName is still empty. A
            ''' failed load is swallowed, so the next file is tried.
            ''' </summary>
            Private Shared Function loadLineType(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database, ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal LinetypeName As String) As String

                Dim retBName As String = ""  'empty => no Linetype-name

                Dim lineTypeTab As Autodesk.AutoCAD.DatabaseServices.LinetypeTable = TrAct.GetObject(AcadDocDB.LinetypeTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                If lineTypeTab.Has(LinetypeName) = True Then retBName = LinetypeName
                If String.IsNullOrWhiteSpace(retBName) = True Then
                    Try
                        AcadDocDB.LoadLineTypeFile(LinetypeName, "TORTERIOOoC/AcadSupport/ISHOOC.lin")
                        retBName = LinetypeName
                    Catch ex As Exception
                    End Try
                End If
                If String.IsNullOrWhiteSpace(retBName) = True Then
                    Try
                        AcadDocDB.LoadLineTypeFile(LinetypeName, "ACADISO.lin")
                        retBName = LinetypeName
                    Catch ex As Exception
                    End Try
                End If
                If String.IsNullOrWhiteSpace(retBName) = True Then
                    Try
                        AcadDocDB.LoadLineTypeFile(LinetypeName, "ISO.lin")
                        retBName = LinetypeName
                    Catch ex As Exception
                    End Try
                End If
                If String.IsNullOrWhiteSpace(retBName) = True Then
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Linientyp nicht geladen ('" & LinetypeName & "')", Nothing, Error_GuiDimension, False, Nothing)
                End If

                Return retBName
            End Function


#End Region

        End Class

    End Class
    Partial Public Class HMapProfile
        Inherits HMapObjectBase


        ''' <summary>
        ''' Collects the station/elevation points of one drawing entity, keyed by station, together
        ''' with the entity's ID and layer name.
        ''' </summary>
        Friend Class projectedGeomPoints

            ''' <summary>
            ''' The entity type is chosen by comparing the runtime type name for equality, so a type
            ''' is matched only by its exact class name. Single-point types add straight into the
            ''' empty list. Multi-vertex types skip any vertex whose station is already present, so
            ''' the first vertex at a station wins. An unsupported type only posts a message and
            ''' leaves GeomPoints empty.
            ''' </summary>
            Friend Sub New(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef ObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByRef profile As HMapProfile)
                Me.pGeomBaseObjID = ObjID
                Dim geomEnt As Autodesk.AutoCAD.DatabaseServices.Entity = TrAct.GetObject(ObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                Me.pLayerName = geomEnt.Layer
                Dim geomTyp As String = geomEnt.GetType.Name
                If geomTyp = GetType(Autodesk.AutoCAD.DatabaseServices.DBPoint).Name Then
                    Dim pnt As Autodesk.AutoCAD.DatabaseServices.DBPoint = geomEnt
                    Dim p3 As Autodesk.AutoCAD.Geometry.Point3d = pnt.Position
                    Dim pp As projectedGeomPoint = projectedGeomPoint.getStaElev(p3, profile)
                    Me.pGeomPoints.Add(pp.Sta, pp)
                ElseIf geomTyp = GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference).Name Then
                    Dim pnt As Autodesk.AutoCAD.DatabaseServices.BlockReference = geomEnt
                    Dim pp As projectedGeomPoint = projectedGeomPoint.getStaElev(pnt.Position, profile)
                    Me.pGeomPoints.Add(pp.Sta, pp)
                ElseIf geomTyp = GetType(Autodesk.AutoCAD.DatabaseServices.Polyline2d).Name Then
                    Dim pl As Autodesk.AutoCAD.DatabaseServices.Polyline2d = geomEnt
                    For Each vID As Autodesk.AutoCAD.DatabaseServices.ObjectId In pl
                        Dim v2d As Autodesk.AutoCAD.DatabaseServices.Vertex2d = TrAct.GetObject(vID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                        Dim pp As projectedGeomPoint = projectedGeomPoint.getStaElev(v2d.Position, profile)
                        If Me.pGeomPoints.ContainsKey(pp.Sta) = False Then Me.pGeomPoints.Add(pp.Sta, pp)
                    Next
                ElseIf geomTyp = GetType(Autodesk.AutoCAD.DatabaseServices.Polyline).Name Then
                    Dim pl As Autodesk.AutoCAD.DatabaseServices.Polyline = geomEnt
                    For idx As Integer = 0 To pl.NumberOfVertices - 1
                        ' GetPoint2dAt gives only X and Y. That is enough, because the station and
                        ' elevation are derived from X and Y alone.
                        Dim p3 As Autodesk.AutoCAD.Geometry.Point2d = pl.GetPoint2dAt(idx)
                        Dim pp As projectedGeomPoint = projectedGeomPoint.getStaElev(p3, profile)
                        If Me.pGeomPoints.ContainsKey(pp.Sta) = False Then Me.pGeomPoints.Add(pp.Sta, pp)
                    Next
                ElseIf geomTyp = GetType(Autodesk.AutoCAD.DatabaseServices.Line).Name Then
                    Dim ln As Autodesk.AutoCAD.DatabaseServices.Line = geomEnt
                    Dim pp1 As projectedGeomPoint = projectedGeomPoint.getStaElev(ln.StartPoint, profile)
                    Dim pp2 As projectedGeomPoint = projectedGeomPoint.getStaElev(ln.EndPoint, profile)

                    ' The start point is added unconditionally because the list is still empty.
                    ' The end point is added only when its station differs, so a line that is
                    ' vertical in plan keeps just its start.
                    Me.pGeomPoints.Add(pp1.Sta, pp1)
                    If Me.pGeomPoints.ContainsKey(pp2.Sta) = False Then Me.pGeomPoints.Add(pp2.Sta, pp2)

                ElseIf geomTyp = GetType(Autodesk.AutoCAD.DatabaseServices.DBText).Name Then
                    Dim txt As Autodesk.AutoCAD.DatabaseServices.DBText = geomEnt
                    Dim pp As projectedGeomPoint = projectedGeomPoint.getStaElev(TORTERIOAcadConn.TORTERIOAcTools.getTextPositionPoint2(txt), profile)
                    Me.pGeomPoints.Add(pp.Sta, pp)
                ElseIf geomTyp = GetType(Autodesk.AutoCAD.DatabaseServices.MText).Name Then
                    Dim txt As Autodesk.AutoCAD.DatabaseServices.MText = geomEnt
                    Dim p3 As Autodesk.AutoCAD.Geometry.Point3d = txt.Location
                    Dim pp As projectedGeomPoint = projectedGeomPoint.getStaElev(p3, profile)
                    Me.pGeomPoints.Add(pp.Sta, pp)
                Else
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Object inside HMap-Profile can't be evaluated, object-type not supported (" & geomEnt.GetType.Name & ")", Nothing, Error_DbConnectionManagement, False, Nothing)
                End If

            End Sub


#Region "Properties, private Storage"

            Friend ReadOnly Property GeomObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId
                Get
                    Return Me.pGeomBaseObjID
                End Get
            End Property

            ''' <summary>
            ''' Returns the internal list itself, so callers that change it change this object's
            ''' points.
            ''' </summary>
            Friend ReadOnly Property GeomPoints As SortedList(Of Double, projectedGeomPoint)
                Get
                    Return Me.pGeomPoints
                End Get
            End Property

            Friend ReadOnly Property LayerName As String
                Get
                    Return Me.pLayerName
                End Get
            End Property

            Private pGeomBaseObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId = Autodesk.AutoCAD.DatabaseServices.ObjectId.Null
            Private pGeomPoints As New SortedList(Of Double, projectedGeomPoint)
            Private pLayerName As String = ""

#End Region

        End Class

        Friend Class projectedGeomPoint

            Friend Sub New(ByVal Sta As Double, ByVal Elev As Double)
                Me.pSta = Sta
                Me.pElev = Elev
            End Sub

            Friend Sub New(ByVal Sta As Double, ByVal Elev As Double, ByRef ObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId)
                Me.pGeomBaseObjID = ObjID
                Me.pSta = Sta
                Me.pElev = Elev
            End Sub

#Region "Properties, private Storage"

            Friend ReadOnly Property Sta As Double
                Get
                    Return Me.pSta
                End Get
            End Property
            Friend ReadOnly Property Elev As Double
                Get
                    Return Me.pElev
                End Get
            End Property

            Private pGeomBaseObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId = Autodesk.AutoCAD.DatabaseServices.ObjectId.Null
            Private pSta As Double
            Private pElev As Double

#End Region

            ''' <summary>
            ''' Converts a drawing point with the previous insertion point and scales (see
            ''' getProfCoordPrev). Its Boolean result is ignored, so on failure sta and elev stay 0.
            ''' </summary>
            Friend Shared Function getStaElev(ByVal Pnt As Autodesk.AutoCAD.Geometry.Point3d, ByVal profile As HMapProfile) As projectedGeomPoint
                Dim sta, elev As Double
                HMapProfilePoint.getProfCoordPrev(profile, Pnt, sta, elev)
                Return New projectedGeomPoint(sta, elev)
            End Function
            Friend Shared Function getStaElev(ByVal Pnt As Autodesk.AutoCAD.Geometry.Point2d, ByVal profile As HMapProfile) As projectedGeomPoint
                Return projectedGeomPoint.getStaElev(New Autodesk.AutoCAD.Geometry.Point3d(Pnt.X, Pnt.Y, 0.0), profile)
            End Function

            Friend Shared Function getXY(ByVal Pnt As projectedGeomPoint, ByVal profile As HMapProfile) As Autodesk.AutoCAD.Geometry.Point2d
                Dim p3 As Autodesk.AutoCAD.Geometry.Point3d = projectedGeomPoint.getXYZ(Pnt, profile)
                Return New Autodesk.AutoCAD.Geometry.Point2d(p3.X, p3.Y)
            End Function

            ''' <summary>
            ''' Maps a station/elevation back to drawing coordinates with the current placement and
            ''' no band offset. The success flag is ignored, so on failure the default Point3d (the
            ''' origin) is returned.
            ''' </summary>
            Friend Shared Function getXYZ(ByVal Pnt As projectedGeomPoint, ByVal profile As HMapProfile) As Autodesk.AutoCAD.Geometry.Point3d
                Dim ret3d As Autodesk.AutoCAD.Geometry.Point3d
                HMapProfilePoint.getCADCoord(profile, Pnt.Sta, Pnt.Elev, ret3d, 0.0)
                Return ret3d
            End Function

        End Class

        Partial Friend Class HMapProfilePoint

            ''' <summary>
            ''' Stores the height from Pnt.Z and the distance along the plan-projected axis to the
            ''' closest point to Pnt's XY position. This distance is stored without subtracting
            ''' StationBaseOffset, unlike the manual-point constructor.
            ''' </summary>
            Friend Sub New(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef Pnt As Autodesk.AutoCAD.Geometry.Point3d, ByRef DgmObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByRef Achse As Autodesk.AutoCAD.DatabaseServices.Curve)
                'Note: this Constructor is used for PntVert or PntTVert-Block-references
                Me.pHeight = Pnt.Z
                Dim Achse2 As Autodesk.AutoCAD.DatabaseServices.Curve = TORTERIOAcadConn.TORTERIOAcTools.CurveProject(CType(Achse, Autodesk.AutoCAD.DatabaseServices.Entity))
                Me.pDist0 = Achse2.GetDistAtPoint(Achse2.GetClosestPointTo(New Autodesk.AutoCAD.Geometry.Point3d(Pnt.X, Pnt.Y, 0.0), False))
                ' A projected curve with an invalid ObjectId is not in the database, so this
                ' object must dispose it. A database-resident curve is left to the transaction.
                If Achse2.ObjectId.IsValid = False Then Achse2.Dispose()
                Me.pDgmObjID = DgmObjID
                Me.pCadCoordOK = False
                Me.pIsValid = True
            End Sub

            ''' <summary>
            ''' getProfCoord returns a station that includes StationBaseOffset, and it is removed
            ''' here because pDist0 is kept relative to that offset. getVertexCoord adds the offset
            ''' back. pManPnt is set even when the conversion fails, in which case the other fields
            ''' are not assigned here.
            ''' </summary>
            Friend Sub New(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef PntCAD As Autodesk.AutoCAD.Geometry.Point3d, ByRef ObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByRef ProfObj As HMapProfile)
                'Note: this Constructor is used for manual given Point in Autocad-Coordinates
                Dim Pz, Pdist0 As Double
                Pz = 0.0
                Pdist0 = 0.0
                Me.pManPnt = ObjID  'set ManPnt-Property
                If getProfCoord(ProfObj, PntCAD, Pdist0, Pz) Then
                    'OK, Fahrbahnaxsenwert wurde ermittelt
                    Me.pDist0 = Pdist0 - ProfObj.StationBaseOffset
                    Me.pHeight = Pz
                    Me.pCadCoordOK = False
                    Me.pIsValid = True
                End If

            End Sub

            ''' <summary>
            ''' Reads the block's cached point data and measures its plan position along the
            ''' projected axis. If the cache read fails, only pCadCoordOK is set and pIsValid is not
            ''' set here.
            ''' </summary>
            Friend Sub New(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef ObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByRef Achse As Autodesk.AutoCAD.DatabaseServices.Curve)
                'Note: this Constructor is used for ProfilPoint-Block-reference
                Dim profHB As New HMapBlock(ObjID)
                Me.pCadCoordOK = False
                If profHB.getCacheData(TrAct) = True Then
                    'OK, CacheData was successful read
                    Me.pHMapBlock = profHB
                    Dim PktStaOnCurve As New Autodesk.AutoCAD.Geometry.Point3d(profHB.PntX, profHB.PntY, 0.0)
                    Dim Achse2 As Autodesk.AutoCAD.DatabaseServices.Curve = TORTERIOAcadConn.TORTERIOAcTools.CurveProject(CType(Achse, Autodesk.AutoCAD.DatabaseServices.Entity))
                    Me.pDist0 = Achse2.GetDistAtPoint(Achse2.GetClosestPointTo(PktStaOnCurve, False))
                    If Achse2.ObjectId.IsValid = False Then Achse2.Dispose()
                    Me.pHeight = profHB.PntZ
                    Me.pIsValid = True
                End If
            End Sub

            Friend Sub New(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef ObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByVal Sta As Double, ByVal Z As Double)
                'Note: this Constructor is used for Point within a Curve, but without Block (Diagram-Points)
                Me.pDist0 = Sta
                Me.pHeight = Z
                Me.pCurveID = ObjID
                Me.pIsValid = True
                Me.pCadCoordOK = False
            End Sub

#Region "finalize()"

            ''' <summary>
            ''' Of the constructors here, only the ProfilPoint block constructor assigns pHMapBlock.
            ''' </summary>
            Friend Sub myFinalize()
                Me.pHMapBlock.myFinalize()
            End Sub

#End Region


            ''' <summary>
            ''' Returns the drawing position of this point, computing it once and then serving it
            ''' from pCadCoord. The cache is not tied to ProfObj, so a later call with a changed
            ''' profile still returns the first result. Both a false result and an exception from
            ''' getCADCoord leave the cache unset and return False.
            ''' </summary>
            Friend Function getVertexCoord(ByRef ProfObj As HMapProfile, ByRef RetPnt As Autodesk.AutoCAD.Geometry.Point3d) As Boolean
                Dim retVal As Boolean = False
                Dim VPnt As Autodesk.AutoCAD.Geometry.Point3d = Nothing
                If Me.pCadCoordOK = True Then
                    'Coords are in Cache, get them from Cache
                    RetPnt = Me.pCadCoord
                    retVal = True
                Else
                    'Coords are not in Cache => calculate
                    Try
                        ' pDist0 is stored without StationBaseOffset, so the offset is added back
                        ' before getCADCoord subtracts it again.
                        If getCADCoord(ProfObj, pDist0 + ProfObj.StationBaseOffset, Me.pHeight, VPnt, 0.0) = True Then
                            RetPnt = VPnt
                            'Set Cache
                            Me.pCadCoord = VPnt
                            Me.pCadCoordOK = True
                            retVal = True
                        Else
                            retVal = False
                        End If
                    Catch ex As Exception
                        retVal = False
                    End Try
                End If
                Return retVal
            End Function

            ''' <summary>
            ''' Computes X as (Station - StationBaseOffset) * ScaleX * ScaleAll + InsPnt.X, and Y
            ''' the same way from BaseHeight and ScaleY, plus BandOffsetY and InsPnt.Y. Z is always
            ''' 0. Example: Station 150, offset 100, ScaleX 10, ScaleAll 1 and InsPnt.X 500 give X =
            ''' 50 * 10 + 500 = 1000.
            ''' </summary>
            Friend Shared Function getCADCoord(ByRef ProfObj As HMapProfile, ByVal Station As Double, ByVal Hoehe As Double, ByRef RetPnt As Autodesk.AutoCAD.Geometry.Point3d, ByVal BandOffsetY As Double) As Boolean
                Dim retVal As Boolean = False
                Try
                    'Note: M100 - 100
                    Dim profBasePnt As New Autodesk.AutoCAD.Geometry.Point3d(Station - ProfObj.StationBaseOffset, Hoehe - ProfObj.BaseHeight, 0.0)
                    'Note: M100 - 100
                    Dim pStaHeight As Autodesk.AutoCAD.Geometry.Point3d = New Autodesk.AutoCAD.Geometry.Point3d(profBasePnt.X * ProfObj.ScaleX * ProfObj.ScaleAll, profBasePnt.Y * ProfObj.ScaleY * ProfObj.ScaleAll + BandOffsetY, 0.0)
                    'Note: Maßpunkt in Autocad-Einheiten
                    '10 - 80 - 100 + EinfügePunkt --> fertig
                    pStaHeight = pStaHeight.TransformBy(Autodesk.AutoCAD.Geometry.Matrix3d.Displacement(ProfObj.InsPnt.GetAsVector))
                    RetPnt = pStaHeight
                    retVal = True
                Catch ex As Exception
                    retVal = False
                End Try
                Return retVal
            End Function

            ''' <summary>
            ''' Inverse of getCADCoord without a band offset. With the example values there, X 1000
            ''' gives (1000 - 500) / 10 / 1 + 100 = 150. Division by a zero scale is floating-point
            ''' division and yields Infinity or NaN, not an exception, so the function still returns
            ''' True.
            ''' </summary>
            Friend Shared Function getProfCoord(ByRef ProfObj As HMapProfile, ByRef PntCAD As Autodesk.AutoCAD.Geometry.Point3d, ByRef Station As Double, ByRef Height As Double) As Boolean
                Dim retVal As Boolean = False
                Try
                    'Einfügepunkt abziehen
                    Dim NewX1 As Double = PntCAD.X - ProfObj.InsPnt.X
                    Dim NewY1 As Double = PntCAD.Y - ProfObj.InsPnt.Y
                    '50.34 / 10 / 1
                    Station = NewX1 / ProfObj.ScaleX / ProfObj.ScaleAll + ProfObj.StationBaseOffset
                    Height = NewY1 / ProfObj.ScaleY / ProfObj.ScaleAll + ProfObj.BaseHeight
                    retVal = True
                Catch ex As Exception
                End Try
                Return retVal
            End Function


            ''' <summary>
            ''' Same formula as getProfCoord, but using the pInsPntPrev and p…Prev scale fields in
            ''' place of the current ones. StationBaseOffset is still read from the current value.
            ''' Together with getXYZ, this lets points read under the old placement be redrawn under
            ''' the new one.
            ''' </summary>
            Friend Shared Function getProfCoordPrev(ByRef ProfObj As HMapProfile, ByRef PntCAD As Autodesk.AutoCAD.Geometry.Point3d, ByRef Station As Double, ByRef Height As Double) As Boolean
                Dim retVal As Boolean = False
                Try
                    'Note: calculate based on previous Coordinate (locked Profile)
                    'Einfügepunkt abziehen
                    Dim NewX1 As Double = PntCAD.X - ProfObj.pInsPntPrev.X
                    Dim NewY1 As Double = PntCAD.Y - ProfObj.pInsPntPrev.Y
                    '50.34 / 10 / 1
                    Station = NewX1 / ProfObj.pScaleXPrev / ProfObj.pScaleAllPrev + ProfObj.StationBaseOffset
                    Height = NewY1 / ProfObj.pScaleYPrev / ProfObj.pScaleAllPrev + ProfObj.pBaseHeightPrev
                    retVal = True
                Catch ex As Exception
                End Try
                Return retVal
            End Function


        End Class

    End Class

End Class
