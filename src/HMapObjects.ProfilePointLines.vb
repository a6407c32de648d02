' Builds and places the geometry that HMap profiles and cross-sections draw, and converts points
' between drawing coordinates and station/elevation coordinates. In the cross-section item,
' getQpData samples a terrain model along the section line into a distance-to-elevation list, and
' createDiagram_ProfileLine turns that list into a scaled diagram polyline on a lazily created
' layer. In the profile classes, HMapProfilePoint.getCADCoord and getProfCoord are inverse
' mappings between station/elevation and drawing coordinates. projectedGeomPoints turns picked
' entities into a station-sorted list of projectedGeomPoint values using the previous profile
' placement. Those values can then be redrawn at the current placement, and createPntLines adds
' the helper lines that run from each point to the profile axes.
Option Strict Off
Option Explicit On

#If BRICSCAD Then
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.BoundaryRepresentation
Imports Teigha.Colors
Imports Bricscad.ApplicationServices
#Else
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices
#End If

Partial Public Class HMapObjects

#If BRICSCAD Then
  Partial Public Class HMapCrossSections
    Inherits HMapObjectBase

    Partial Public Class QPCrossSectionItem

      ''' <summary>
      ''' Each key/value pair becomes one vertex: X is the diagram's minimum X plus the distance,
      ''' and Y is the minimum Y plus (elevation - ElevMin) times verticalExaggeration. For example,
      ''' with minimum point (100,50), ElevMin 400, exaggeration 10 and pair (12.5, 405), the vertex
      ''' is (112.5, 100). The polyline is built in diagram coordinates and only then moved by
      ''' MoveMat.
      ''' </summary>
      Private Function createDiagram_ProfileLine(ByRef TrAct As Transaction, ByRef DestBlTabRec As BlockTableRecord, ByRef DiagExtents As Extents3d,
                                       ElevMin As Double, ByRef MoveMat As Matrix3d, ByRef QPValue As SortedList(Of Double, Double),
                                       ProfileColor As Color) As Polyline


        Dim retPolyLine = New Polyline
        With retPolyLine
          .LayerId = getLayer_QPDiagramQPLine(TrAct, DestBlTabRec.Database)
          Dim cnt As Integer = 0
          ' SortedList enumerates in ascending key order, so the vertices run by increasing
          ' distance and the running index cnt keeps them appended in that order.
          For Each Pair As system.Collections.Generic.keyvaluepair(Of Double, double) In QPValue
            Dim pnt = New Point2d(DiagExtents.MinPoint.X + Pair.Key, DiagExtents.MinPoint.Y + (Pair.Value - ElevMin) * verticalExaggeration)
            retPolyLine.AddVertexAt(cnt, pnt, 0, 0, 0)
            cnt += 1
          Next
          .Color = ProfileColor
          .TransformBy(MoveMat)
          ' The entity is appended to the block table record before it is registered with the
          ' transaction, which is the order the database API expects for new objects.
          DestBlTabRec.AppendEntity(retPolyLine)
        End With
        TrAct.AddNewlyCreatedDBObject(retPolyLine, True)
        Return retPolyLine
      End Function

      ''' <summary>
      ''' Returns Nothing rather than an empty list when the terrain model yields no points along
      ''' the section line. Otherwise it returns the distance along the line mapped to the terrain
      ''' elevation.
      ''' </summary>
      Private Function getQpData(ByRef TrAct As Transaction, Alignment2D As Curve, DgmObjID As ObjectId) As SortedList(Of Double, Double)
        Dim RetSorList As SortedList(Of Double, Double) = Nothing

        ' The section line runs from pPntLeft to pPntRight, so the distances measured against it
        ' start at zero at the left point.
        Dim ACurve As Curve = New Line(pPntLeft, pPntRight)
        Dim QpDgmPnts As Point3dCollection = HMapDGM.getDGMPointsFromCurve(TrAct, DgmObjID, ACurve, cTolerance, False)
        If Not QpDgmPnts Is Nothing AndAlso QpDgmPnts.Count > 0 Then
          RetSorList = New SortedList(Of Double, Double)
          For Each QPDgmPnt As Point3d In QpDgmPnts

            ' The terrain point is flattened to Z=0 before it is snapped, so the distance is
            ' measured in plan view while the original Z is kept as the value.
            Dim DgmPnt2d As Point3d = ACurve.GetClosestPointTo(New Point3d(QPDgmPnt.X, QPDgmPnt.Y, 0), False)
            Dim Dist0 = ACurve.GetDistAtPoint(DgmPnt2d)
            ' SortedList.Add throws ArgumentException if two terrain points land at exactly the
            ' same distance.
            RetSorList.Add(Dist0, QPDgmPnt.Z)
          Next


        Else
          ' kein Pnt


        End If

        ' The temporary Line was never added to the database, so it is disposed here once the
        ' distances have been read.
        ACurve.Dispose()
        Return RetSorList

      End Function

      ''' <summary>
      ''' Each layer getter caches its ObjectId in a field and calls createLayer only while that
      ''' cached id is not valid. Later calls on the same item reuse the first result.
      ''' </summary>
      Private Function getLayer_QPLineOnAlignment(ByRef TrAct As Transaction, ByRef AcadDocDB As Database) As ObjectId
        If Not pLayerID_QPLineOnAlignment.IsValid Then
          pLayerID_QPLineOnAlignment = TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDocDB, "0", 7, -1, 0, "", True, True, 0)
        End If
        Return pLayerID_QPLineOnAlignment
      End Function
      Private Function getLayer_QPDiagramAxis(ByRef TrAct As Transaction, ByRef AcadDocDB As Database) As ObjectId
        If Not pLayerID_QPDiagramAxis.IsValid Then
          pLayerID_QPDiagramAxis = TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDocDB, "0", 7, -1, 0, "", True, True, 0)
        End If
        Return pLayerID_QPDiagramAxis
      End Function
      Private Function getLayer_QPDiagramAxisTics(ByRef TrAct As Transaction, ByRef AcadDocDB As Database) As ObjectId
        If Not pLayerID_QPDiagramAxisTics.IsValid Then
          pLayerID_QPDiagramAxisTics = TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDocDB, "0", 7, -1, 0, "", True, True, 0)
        End If
        Return pLayerID_QPDiagramAxisTics
      End Function
      Private Function getLayer_QPDiagramQPLine(ByRef TrAct As Transaction, ByRef AcadDocDB As Database) As ObjectId
        If Not pLayerID_QPDiagramQpLine.IsValid Then
          pLayerID_QPDiagramQpLine = TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDocDB, "0", 7, -1, 0, "", True, True, 0)
        End If
        Return pLayerID_QPDiagramQpLine
      End Function

      ''' <summary>
      ''' The handle arrives as a hexadecimal string, as produced by DgmHandleStr, and is parsed
      ''' through the "&amp;h" prefix. For example, "1A3" becomes 419.
      ''' </summary>
      Private Function getDgmColor(ByRef TrAct As Transaction, ByRef AcadDocDB As Database, HandleHexStr As String) As Color
        Dim RetCOl As Color
        Dim tmpDgmEnt As Entity = DirectCast(TORTERIOAcadConn.TORTERIOAcTools.getObjectByHandle(TrAct, AcadDocDB, CLng("&h" & HandleHexStr), OpenMode.ForRead), Entity)
        ' Color index 256 means ByLayer, so the effective color is taken from the entity's layer
        ' instead of the entity itself.
        If tmpDgmEnt.ColorIndex = 256 Then
          Dim tmpLayer As LayerTableRecord = DirectCast(TrAct.GetObject(tmpDgmEnt.LayerId, OpenMode.ForRead), LayerTableRecord)
          RetCOl = tmpLayer.Color
        Else
          RetCOl = tmpDgmEnt.Color
        End If
        Return RetCOl


      End Function

      Private Function getQpIdString() As String
        ' pID is zero-based, so item 0 is labelled "QP-1".
        Return "QP-" & (pID + 1).ToString
      End Function
      Private Function getQpStaString() As String
        Dim modulo As Double = 1000
        Dim staFormat As String = "000.00"

        ' Splits the station into whole kilometres and the metre remainder. For example, pSta
        ' 12345.678 gives vor 12 and nach 345.678, formatted as "12+345.68". The "000.00" format
        ' pads short remainders, so 5.2 becomes "005.20".
        Dim vor As Double = Math.Truncate(pSta / modulo)
        Dim nach As Double = pSta - (vor * modulo)
        Return Format(vor, "#0") & "+" & Format(nach, staFormat)

      End Function

      ''' <summary>
      ''' Returns the linetype name when the linetype is present or one of the loads succeeds, and
      ''' an empty string otherwise. The sources are tried in a fixed order: the linetype table, the
      ''' project .lin file, ACADISO.lin, then ISO.lin. A failed load is swallowed so that the next
      ''' source is tried, and a message is issued only when all of them fail.
      ''' </summary>
      Private Shared Function loadLineType(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, LinetypeName As String) As String
        Dim wasImported As String = ""

        Dim ImpLinetypeTable As LinetypeTable = DirectCast(TrAct.GetObject(AcadDocDB.LinetypeTableId, OpenMode.ForRead), LinetypeTable)
        If ImpLinetypeTable.Has(LinetypeName) Then
          wasImported = LinetypeName
        End If
        If String.IsNullOrWhiteSpace(wasImported) Then
          Try
            AcadDocDB.LoadLineTypeFile(LinetypeName, "TORTERIOOoC/AcadSupport/ISHOOC.lin")
            wasImported = LinetypeName
          Catch ex As Exception

          End Try
        End If
        If String.IsNullOrWhiteSpace(wasImported) Then
          Try
            AcadDocDB.LoadLineTypeFile(LinetypeName, "ACADISO.lin")
            wasImported = LinetypeName
          Catch ex As Exception

          End Try
        End If
        If String.IsNullOrWhiteSpace(wasImported) Then
          Try
            AcadDocDB.LoadLineTypeFile(LinetypeName, "ISO.lin")
            wasImported = LinetypeName
          Catch ex As Exception

          End Try
        End If
        If String.IsNullOrWhiteSpace(wasImported) Then
          TORTERIOTools.TORTERIOMessaging.MessageAdd2("Linientyp nicht geladen ('" & LinetypeName & "')", Nothing, CType(255, TORTERIOTools.TORTERIOMessaging.MsgTypes), False, Nothing)
        End If
        Return wasImported
      End Function


    End Class 'QPCrossSectionItem
  End Class


#End If
  Partial Public Class HMapProfile
    Inherits HMapObjectBase

#If BRICSCAD Then
    ''' <summary>
    ''' Collects the points of one drawing entity as profile station/elevation pairs, keyed and
    ''' sorted by station.
    ''' </summary>
    Friend Class projectedGeomPoints
      Friend Sub New(ByRef TrAct As Transaction, ByRef ObjID As ObjectId, ByRef profile As HMapProfile)
        pGeomBaseObjID = ObjID
        Dim DxfEnt As Entity = TrAct.GetObject(ObjID, OpenMode.ForRead)
        pLayerName = DxfEnt.Layer
        ' The type is matched on its class name, so only these exact entity classes are handled
        ' and every other class falls to the final message branch.
        Dim DxfEntTypeStr = DxfEnt.GetType.Name
        If DxfEntTypeStr = GetType(DBPoint).Name Then
          Dim DBPnt As DBPoint = DxfEnt
          Dim pnt As Point3d = DBPnt.Position
          ' Single-point entities add to a freshly created, empty list, so they need no duplicate
          ' check.
          Dim staElev As projectedGeomPoint = projectedGeomPoint.getStaElev(pnt, profile)
          pGeomPoints.Add(staElev.Sta, staElev)

        ElseIf DxfEntTypeStr = GetType(BlockReference).Name Then
          Dim BlRef As BlockReference = DxfEnt
          Dim staElev As projectedGeomPoint = projectedGeomPoint.getStaElev(BlRef.Position, profile)
          pGeomPoints.Add(staElev.Sta, staElev)

        ElseIf DxfEntTypeStr = GetType(Polyline2d).Name Then
          Dim plFliess As Polyline2d = DxfEnt
          ' A heavy 2D polyline stores its vertices as separate objects, so each vertex is opened
          ' by its ObjectId. When two vertices project to the same station, only the first one is
          ' kept.
          For Each objId_Vertex2d As ObjectId In plFliess
            Dim VertexDxfEnt As Vertex2d = TrAct.GetObject(objId_Vertex2d, OpenMode.ForRead)
            Dim staElev As projectedGeomPoint = projectedGeomPoint.getStaElev(VertexDxfEnt.Position, profile)
            If Not pGeomPoints.ContainsKey(staElev.Sta) Then
              pGeomPoints.Add(staElev.Sta, staElev)
            End If
          Next

        ElseIf DxfEntTypeStr = GetType(Polyline).Name Then
          Dim plFliess As Polyline = DxfEnt
          ' A lightweight polyline exposes its vertices by index. As with Polyline2d, a repeated
          ' station keeps the first vertex.
          For intIndex As Integer = 0 To plFliess.NumberOfVertices - 1
            Dim pntVertex As Point2d = plFliess.GetPoint2dAt(intIndex)
            Dim staElev As projectedGeomPoint = projectedGeomPoint.getStaElev(pntVertex, profile)
            If Not pGeomPoints.ContainsKey(staElev.Sta) Then
              pGeomPoints.Add(staElev.Sta, staElev)
            End If
          Next

        ElseIf DxfEntTypeStr = GetType(Line).Name Then
          Dim DxfLine As Line = DxfEnt
          Dim staElev1 As projectedGeomPoint = projectedGeomPoint.getStaElev(DxfLine.StartPoint, profile)
          Dim staElev2 As projectedGeomPoint = projectedGeomPoint.getStaElev(DxfLine.EndPoint, profile)
          pGeomPoints.Add(staElev1.Sta, staElev1)
          ' A line whose two ends project to the same station keeps only its start point.
          If Not pGeomPoints.ContainsKey(staElev2.Sta) Then pGeomPoints.Add(staElev2.Sta, staElev2)

        ElseIf DxfEntTypeStr = GetType(DBText).Name Then
          Dim DxfText As DBText = DxfEnt
          Dim staElev As projectedGeomPoint = projectedGeomPoint.getStaElev(TORTERIOAcadConn.TORTERIOAcTools.getTextPositionPoint2(DxfText), profile)
          pGeomPoints.Add(staElev.Sta, staElev)

        ElseIf DxfEntTypeStr = GetType(MText).Name Then
          Dim DxfText As MText = DxfEnt
          Dim pnt As Point3d = DxfText.Location
          Dim staElev As projectedGeomPoint = projectedGeomPoint.getStaElev(pnt, profile)
          pGeomPoints.Add(staElev.Sta, staElev)

        Else
          TORTERIOTools.TORTERIOMessaging.MessageAdd2("Object inside HMap-Profile can't be evaluated, object-type not supported (" & DxfEnt.GetType.Name & ")", Nothing, CType(160, TORTERIOTools.TORTERIOMessaging.MsgTypes), False, Nothing)
        End If
      End Sub

      ''' <summary>
      ''' Holds the ObjectId of the source entity. It is set in the constructor even when the entity
      ''' type is unsupported and no points are collected.
      ''' </summary>
      Private pGeomBaseObjID As ObjectId = ObjectId.Null
      Private pGeomPoints As New SortedList(Of Double, projectedGeomPoint)
      Private pLayerName As String = ""

      Friend ReadOnly Property GeomObjID As ObjectId
        Get
          Return pGeomBaseObjID
        End Get
      End Property
      Friend ReadOnly Property GeomPoints As SortedList(Of Double, projectedGeomPoint)
        Get
          Return pGeomPoints
        End Get
      End Property
      Friend ReadOnly Property LayerName As String
        Get
          Return pLayerName
        End Get
      End Property


    End Class

    ''' <summary>
    ''' A station/elevation pair that can be mapped back to drawing coordinates through the profile.
    ''' </summary>
    Friend Class projectedGeomPoint
      Friend Sub New(Sta As Double, Elev As Double)
        pSta = Sta
        pElev = Elev
      End Sub
      Friend Sub New(Sta As Double, Elev As Double, ByRef ObjID As ObjectId)
        pGeomBaseObjID = ObjID
        pSta = Sta
        pElev = Elev
      End Sub


      Private pGeomBaseObjID As ObjectId = ObjectId.Null
      Private pSta As Double
      Private pElev As Double

      Friend ReadOnly Property Sta As Double
        Get
          Return pSta
        End Get
      End Property
      Friend ReadOnly Property Elev As Double
        Get
          Return pElev
        End Get
      End Property

      ''' <summary>
      ''' Converts with the profile's previous placement fields (pInsPntPrev and the Prev scales and
      ''' base height). The Boolean result of the conversion is not used, so if it fails the
      ''' returned point has station 0 and elevation 0.
      ''' </summary>
      Friend Shared Function getStaElev(Pnt As Point3d, profile As HMapProfile) As projectedGeomPoint
        Dim tmpSta As Double
        Dim tmpElev As Double
        HMapProfilePoint.getProfCoordPrev(profile, Pnt, tmpSta, tmpElev)
        Return New projectedGeomPoint(tmpSta, tmpElev)
      End Function
      Friend Shared Function getStaElev(Pnt As Point2d, profile As HMapProfile) As projectedGeomPoint
        Return getStaElev(New Point3d(Pnt.X, Pnt.Y, 0), profile)
      End Function

      Friend Shared Function getXY(Pnt As projectedGeomPoint, profile As HMapProfile) As Point2d
        Dim tmpPnt = getXYZ(Pnt, profile)
        Return New Point2d(tmpPnt.X, tmpPnt.Y)
      End Function
      ''' <summary>
      ''' Converts with the profile's current placement, so getStaElev followed by getXYZ maps a
      ''' point from the previous placement to the current one. The band offset is fixed at 0.
      ''' </summary>
      Friend Shared Function getXYZ(Pnt As projectedGeomPoint, profile As HMapProfile) As Point3d
        Dim tmpPntCad As Point3d
        Call HMapProfile.HMapProfilePoint.getCADCoord(profile, Pnt.Sta, Pnt.Elev, tmpPntCad, 0.0)
        Return tmpPntCad
      End Function


    End Class


#End If
    Partial Friend Class HMapProfilePoint
#If BRICSCAD Then
      ''' <summary>
      ''' The station is the distance along the alignment, projected to plan, at the point closest
      ''' to Pnt. The height is taken directly from Pnt.Z. Linking DgmObjID makes PntType report
      ''' Dgm.
      ''' </summary>
      Friend Sub New(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef Pnt As Point3d, ByRef DgmObjID As ObjectId, ByRef Achse As Curve)
        pIsValid = False
        pCadCoordOK = False
        pHeight = Pnt.Z
        Dim Alignment2D As Curve = TORTERIOAcadConn.TORTERIOAcTools.CurveProject(CType(Achse, Entity))
        pDist0 = Alignment2D.GetDistAtPoint(Alignment2D.GetClosestPointTo(New Point3d(Pnt.X, Pnt.Y, 0), False))
        ' CurveProject may return a new curve that is not in the database, whose ObjectId is not
        ' valid. Only such a temporary curve is disposed, so a database-resident curve stays open
        ' in the transaction.
        If Not (Alignment2D.ObjectId.IsValid) Then Alignment2D.Dispose()
        pDgmObjID = DgmObjID
        pCadCoordOK = False
        pIsValid = True

      End Sub
      ''' <summary>
      ''' Builds a point from a position in the profile drawing. pDist0 is stored relative to
      ''' StationBaseOffset, which getVertexCoord adds back. If getProfCoord fails, the point stays
      ''' invalid.
      ''' </summary>
      Friend Sub New(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef PntCAD As Point3d, ByRef ObjID As ObjectId, ByRef ProfObj As HMapProfile)
        pIsValid = False
        pCadCoordOK = False
        Dim tmpZ As Double = 0
        Dim tmpX As Double = 0
        pManPnt = ObjID
        If getProfCoord(ProfObj, PntCAD, tmpX, tmpZ) Then
          pDist0 = tmpX - ProfObj.StationBaseOffset
          pHeight = tmpZ
          pCadCoordOK = False
          pIsValid = True
        End If

      End Sub
      ''' <summary>
      ''' The point counts as valid only when the block's cached data can be read. Its plan position
      ''' is projected onto the alignment, and its height comes from the block's Z value.
      ''' </summary>
      Friend Sub New(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ObjID As ObjectId, ByRef Achse As Curve)
        pIsValid = False
        pCadCoordOK = False
        Dim tmpHMapBl = New HMapBlock(ObjID)
        pCadCoordOK = False
        If tmpHMapBl.getCacheData(TrAct) Then
          pHMapBlock = tmpHMapBl
          Dim Pnt = New Point3d(tmpHMapBl.PntX, tmpHMapBl.PntY, 0)
          Dim Alignment2D As Curve = TORTERIOAcadConn.TORTERIOAcTools.CurveProject(CType(Achse, Entity))
          pDist0 = Alignment2D.GetDistAtPoint(Alignment2D.GetClosestPointTo(Pnt, False))
          If Not (Alignment2D.ObjectId.IsValid) Then Alignment2D.Dispose()
          pHeight = tmpHMapBl.PntZ
          pIsValid = True
        End If
      End Sub
      ''' <summary>
      ''' Takes the station and height as given, and records the curve id that makes PntType report
      ''' CuttingCurve.
      ''' </summary>
      Friend Sub New(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ObjID As ObjectId, Sta As Double, Z As Double)
        pIsValid = False
        pCadCoordOK = False
        pDist0 = Sta
        pHeight = Z
        pCurveID = ObjID
        pIsValid = True
        pCadCoordOK = False
      End Sub

      Friend Sub myFinalize()
        pHMapBlock.myFinalize()
      End Sub

      ''' <summary>
      ''' The first successful conversion is cached in pCadCoord. Later calls return that cached
      ''' point without recomputing it, even if ProfObj or its placement has changed since.
      ''' </summary>
      Friend Function getVertexCoord(ByRef ProfObj As HMapProfile, ByRef RetPnt As Point3d) As Boolean
        Dim retVal As Boolean = False
        Dim vCadCoord As Point3d
        If pCadCoordOK Then
          RetPnt = pCadCoord
          retVal = True
        Else

          Try
            If getCADCoord(ProfObj, pDist0 + ProfObj.StationBaseOffset, pHeight, vCadCoord) Then
              RetPnt = vCadCoord
              pCadCoord = vCadCoord
              pCadCoordOK = True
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
      ''' Subtracts the offsets, applies the axis and overall scales, adds BandOffsetY to Y, then
      ''' shifts by InsPnt. For example, with offset 1000, base height 400, ScaleX 1, ScaleY 10,
      ''' ScaleAll 0.5 and InsPnt (200,300), station 1050 and height 405 give (225, 325).
      ''' </summary>
      Friend Shared Function getCADCoord(ByRef ProfObj As HMapProfile, Station As Double, Hoehe As Double, ByRef RetPnt As Point3d, Optional BandOffsetY As Double = 0.0) As Boolean
        Dim retVal As Boolean = False
        Try
          Dim vCadCoord As Point3d
          vCadCoord = New Point3d(Station - ProfObj.StationBaseOffset, Hoehe - ProfObj.BaseHeight, 0)
          vCadCoord = New Point3d(vCadCoord.X * ProfObj.ScaleX * ProfObj.ScaleAll, vCadCoord.Y * ProfObj.ScaleY * ProfObj.ScaleAll + BandOffsetY, 0)
          vCadCoord = vCadCoord.TransformBy(Matrix3d.Displacement(ProfObj.InsPnt.GetAsVector()))
          RetPnt = vCadCoord
          retVal = True
        Catch ex As Exception
          retVal = False
        End Try
        Return retVal
      End Function
      ''' <summary>
      ''' Inverse of getCADCoord with zero band offset. Using the same example, (225, 325) gives
      ''' back station (25/1)/0.5+1000 = 1050 and height (25/10)/0.5+400 = 405.
      ''' </summary>
      Friend Shared Function getProfCoord(ByRef ProfObj As HMapProfile, ByRef PntCAD As Point3d, ByRef Station As Double, ByRef Height As Double) As Boolean
        Dim retVal As Boolean = False
        Try
          Dim dX As Double = PntCAD.X - ProfObj.InsPnt.X
          Dim dY As Double = PntCAD.Y - ProfObj.InsPnt.Y
          Station = (dX / ProfObj.ScaleX) / ProfObj.ScaleAll + ProfObj.StationBaseOffset
          Height = (dY / ProfObj.ScaleY) / ProfObj.ScaleAll + ProfObj.BaseHeight
          retVal = True
        Catch ex As Exception

        End Try
        Return retVal
      End Function
      ''' <summary>
      ''' Same formula as getProfCoord, but it uses the previous insertion point, scales and base
      ''' height together with the current StationBaseOffset.
      ''' </summary>
      Friend Shared Function getProfCoordPrev(ByRef ProfObj As HMapProfile, ByRef PntCAD As Point3d, ByRef Station As Double, ByRef Height As Double) As Boolean
        Dim retVal As Boolean = False
        Try
          Dim dX As Double = PntCAD.X - ProfObj.pInsPntPrev.X
          Dim dY As Double = PntCAD.Y - ProfObj.pInsPntPrev.Y
          Station = (dX / ProfObj.pScaleXPrev) / ProfObj.pScaleAllPrev + ProfObj.StationBaseOffset
          Height = (dY / ProfObj.pScaleYPrev) / ProfObj.pScaleAllPrev + ProfObj.pBaseHeightPrev
          retVal = True

        Catch ex As Exception

        End Try
        Return retVal
      End Function

#End If
      ''' <summary>
      ''' Draws up to two helper lines for this point: a vertical one from the profile base line
      ''' (InsPnt.Y) up to the point, and a horizontal one from the profile axis (InsPnt.X) across
      ''' to the point. Each is added only if its flag is set, and every new id goes into ObjIDs.
      ''' The method returns False when the point has no drawing coordinate or when drawing fails.
      ''' </summary>
      Friend Function createPntLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ProfObj As HMapProfile, ByRef LayID As ObjectId, ByRef ObjIDs As ObjectIdCollection) As Boolean
        Dim retval As Boolean = False
        Dim vertexPoint As Point3d
        If getVertexCoord(ProfObj, vertexPoint) Then
          Try
            If ProfObj.pPntLineXShow Then
              Dim Line1 As New Line(New Point3d(vertexPoint.X, ProfObj.InsPnt.Y, 0), New Point3d(vertexPoint.X, vertexPoint.Y, 0))
              ' When LayID is not valid, the line keeps the layer a new Line gets by default.
              If LayID.IsValid Then Line1.LayerId = LayID
              ObjIDs.Add(ModSp.AppendEntity(Line1))
              TrAct.AddNewlyCreatedDBObject(Line1, True)
            End If
            If ProfObj.pPntLineYShow Then
              Dim Line2 As New Line(New Point3d(ProfObj.InsPnt.X, vertexPoint.Y, 0), New Point3d(vertexPoint.X, vertexPoint.Y, 0))
              If LayID.IsValid Then Line2.LayerId = LayID
              ObjIDs.Add(ModSp.AppendEntity(Line2))
              TrAct.AddNewlyCreatedDBObject(Line2, True)
            End If
            retval = True
          Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Erstellung von Punkt-Hilfslinien", "TORTERIO.HMap.HMapObjects.HMapProfile.HMapProfilePoint.createPntLines", ex, CType(255, TORTERIOTools.TORTERIOMessaging.MsgTypes), False, Nothing)
          End Try
        End If
        Return retval
      End Function
      ''' <summary>
      ''' Same helper lines as the instance overload, but the position comes from a
      ''' projectedGeomPoint mapped through the profile's current placement.
      ''' </summary>
      Friend Shared Function createPntLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ProfObj As HMapProfile, ByRef LayID As ObjectId, ByRef ObjIDs As ObjectIdCollection, GeomPnt As projectedGeomPoint) As Boolean
        Dim retval As Boolean = False
        Try
          Dim vertexPoint As Point3d = projectedGeomPoint.getXYZ(GeomPnt, ProfObj)
          If ProfObj.pPntLineXShow Then
            Dim Line1 As New Line(New Point3d(vertexPoint.X, ProfObj.InsPnt.Y, 0), New Point3d(vertexPoint.X, vertexPoint.Y, 0))
            If LayID.IsValid Then Line1.LayerId = LayID
            ObjIDs.Add(ModSp.AppendEntity(Line1))
            TrAct.AddNewlyCreatedDBObject(Line1, True)
          End If
          If ProfObj.pPntLineYShow Then
            Dim Line2 As New Line(New Point3d(ProfObj.InsPnt.X, vertexPoint.Y, 0), New Point3d(vertexPoint.X, vertexPoint.Y, 0))
            If LayID.IsValid Then Line2.LayerId = LayID
            ObjIDs.Add(ModSp.AppendEntity(Line2))
            TrAct.AddNewlyCreatedDBObject(Line2, True)
          End If
          retval = True
        Catch ex As Exception
          TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Erstellung von Punkt-Hilfslinien", "TORTERIO.HMap.HMapObjects.HMapProfile.HMapProfilePoint.createPntLines", ex, CType(255, TORTERIOTools.TORTERIOMessaging.MsgTypes), False, Nothing)
        End Try
        Return retval
      End Function

      Friend ReadOnly Property Dist0 As Double
        Get
          Return pDist0
        End Get
      End Property
      Friend ReadOnly Property Height As Double
        Get
          Return pHeight
        End Get
      End Property
      Friend ReadOnly Property ShowInDiag As Boolean
        Get
          ' A height of exactly 0.0 is treated as having no height and is hidden unless the
          ' HMapPro_ShowHeightZero setting is on. Or evaluates both operands.
          Return pHeight <> 0.0 Or My.Settings.HMapPro_ShowHeightZero
        End Get
      End Property


      Friend ReadOnly Property isValid As Boolean
        Get
          Return pIsValid
        End Get
      End Property
      ''' <summary>
      ''' The checks run in a fixed order: a DGM link takes precedence over a block, and a block
      ''' over a cutting curve.
      ''' </summary>
      Friend ReadOnly Property PntType As ProfEntityType
        Get
          If pDgmObjID.IsValid Then
            Return ProfEntityType.Dgm
          ElseIf Not pHMapBlock Is Nothing AndAlso pHMapBlock.ObjID.IsValid Then
            Return ProfEntityType.Punkt
          ElseIf pCurveID.IsValid Then
            Return ProfEntityType.CuttingCurve
          Else
            Return ProfEntityType.unknown
          End If
        End Get
      End Property
      Friend ReadOnly Property BlockObjID As ObjectId
        Get
          If Not pHMapBlock Is Nothing Then
            Return pHMapBlock.ObjID
          End If
        End Get
      End Property
      Friend ReadOnly Property DgmObjID As ObjectId
        Get
          Return pDgmObjID
        End Get
      End Property
      Friend ReadOnly Property DgmHandleStr As String
        Get
          If pDgmObjID.IsValid Then
            ' Produces the hexadecimal handle text that getDgmColor parses back with the "&h"
            ' prefix.
            Return Hex(pDgmObjID.Handle.Value)
          Else
            Return ""
          End If
        End Get
      End Property
      Friend ReadOnly Property CurveID As ObjectId
        Get
          Return pCurveID
        End Get
      End Property
      ''' <summary>
      ''' Reads the "PNR" value through the block's default indexer. A missing block or any
      ''' exception yields an empty string.
      ''' </summary>
      Friend ReadOnly Property PNr As String
        Get
          Dim PNumber As String = ""
          Try
            If Not pHMapBlock Is Nothing Then
              PNumber = pHMapBlock("PNR")
            End If
          Catch ex As Exception
            PNumber = ""
          End Try
          Return PNumber
        End Get
      End Property

    End Class

  End Class

End Class
