' Places line symbols as block references along an AutoCAD curve, and reads two environment table
' files, one for layer colours and one for layers. createCadEnt looks up the symbol definition by
' code and makes sure a block definition exists for it. It then picks a placement rule, first by
' the file's version string and then by mode, computes insertion points and angles on the base
' curve, and inserts the block references inside the caller's transaction. Both table readers
' follow the same pattern: read the whole file, require a first line beginning with VALIS, keep
' that line as the version, and turn the following lines into items stored in the content
' dictionary under their key string. Problems in placing or reading are posted through
' ishmessaging instead of being thrown, so callers learn of failures only from the result being
' Nothing or False.
Imports Acad = Autodesk.AutoCAD.Interop
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices
Imports AcCol = Autodesk.AutoCAD.Colors
Imports AcCmd = Autodesk.AutoCAD.Interop.Common
Imports AcDb = Autodesk.AutoCAD.DatabaseServices
Imports AcGe = Autodesk.AutoCAD.Geometry
Imports AcLm = Autodesk.AutoCAD.LayerManager
Imports AcRtm = Autodesk.AutoCAD.Runtime
Imports AcRx = Autodesk.AutoCAD.Runtime
Imports AcrxDBX = Autodesk.AutoCAD.Interop.AcrxDbxApp
Imports AcUiEx = Autodesk.AutoCAD.EditorInput
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports System.Windows.Forms
Imports System.ComponentModel

Partial Public Class ValisEnvironmentContent

#Region "Envfileinhalte"


    Partial Public Class EnvSettingsFileItem_SYMBLINIENTAB
        Inherits EnvSettingFileItem

        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            ''' <summary>
            ''' can return a collection of objectid next to the baseGeom if symbols could be created
            ''' </summary>
            Public Function createCadEnt(ByRef AcadDocDB As AcDb.Database, ByRef TrAct As AcDb.Transaction, ByRef BaseGeom As AcDb.Curve, ByVal PLineGen As String, ByVal LayID As AcDb.ObjectId, ByVal DispScale As Double) As AcDb.ObjectIdCollection
                ' Gathers the id of every block reference that was inserted successfully; at the
                ' end it is returned only when non-empty, otherwise the caller gets Nothing.
                Dim retCol As New AcDb.ObjectIdCollection
                ' Only the single-midpoint cases of mode 0 add entries here, each pairing the
                ' placement point with the curve tangent; the list lives only for this call.
                Dim myPointInfoColl As New List(Of SegPoint)
                ' The symbol is looked up by this item's pSymbCode; when none is found, no
                ' geometry is read and only a message is posted at the bottom.
                Dim pSymb As EnvSettingsFileItem_LINIENSYMBOLTAB.Item = getLINIENSYMBOL(pSymbCode)
                If pSymb IsNot Nothing Then
                    ' The block definition is built or found from the symbol's scale code, key and
                    ' lines; an invalid or erased id skips all placement and posts a message
                    ' instead.
                    Dim SymbBlkDefID As AcDb.ObjectId = getSymbAsBlockDef(AcadDocDB, TrAct, pSymbCode, pSymb.ScaleCode, pSymb.KeyAsStr, pSymb.pLines)
                    If SymbBlkDefID.IsValid AndAlso Not SymbBlkDefID.IsErased Then
                        ' A zero factor from the line table is treated as 1 so the blocks do not
                        ' come out with zero size; for example, if ScaleMS returned 2, a factor of
                        ' 0 gives uniform scale 2 and a factor of 0.5 gives 1.
                        Dim locSymbScale As Double = pSymbParam 'aus Linientab
                        If locSymbScale = 0 Then locSymbScale = 1.0
                        ' The single-value Scale3d constructor applies the same factor to X, Y and
                        ' Z.
                        Dim BlkScale As New AcGe.Scale3d(ScaleMS(1.0, DispScale) * locSymbScale)
                        Dim pBlkName As String = getBlockName(pSymb.KeyAsStr)
                        ' Blocks go on the database's current layer unless the caller passes a
                        ' valid LayID.
                        Dim insLayID As AcDb.ObjectId = AcadDocDB.Clayer
                        If LayID.IsValid Then
                            insLayID = LayID
                        End If
                        ' The record that owns the base curve is opened read-only and handed to
                        ' every BlockRefInsert call below, so all inserts of one call target that
                        ' owner.
                        Dim pBlkTabRecord As AcDb.BlockTableRecord = CType(TrAct.GetObject(BaseGeom.BlockId, AcDb.OpenMode.ForRead), AcDb.BlockTableRecord)
                        Dim locoBaseGeom As AcDb.Curve = BaseGeom
                        ' A default Plane is the XY plane through the origin; it flattens points
                        ' to 2d in SEP mode and is the reference for every AngleOnPlane rotation.
                        Dim locoPlane As New AcGe.Plane
                        ' The four distances are converted once with DispScale and compared with
                        ' lengths in drawing units: a net length under the minimum gets nothing,
                        ' under the middle value gets one centred symbol, otherwise the symbols
                        ' are spaced evenly.
                        Dim pStartDistVal As Double = DistStartMS(DispScale)
                        Dim pEndDistVal As Double = DistEndMS(DispScale)
                        Dim pMinDistVal As Double = DistMinMS(DispScale)
                        Dim pMidDistVal As Double = DistMidMS(DispScale)

                        ' The version string is compared exactly and case-sensitively; any other
                        ' version falls into the empty Case Else, so only the mode select further
                        ' down acts for it.
                        Select Case pValisVersion
                            Case "VALIS4.1.1"
                                Select Case Me.pMode
                                    Case 0 'beliebige kurve
                                        Dim myDefinitionPoints3d As New AcGe.Point3dCollection
                                        locoBaseGeom.GetStretchPoints(myDefinitionPoints3d)
                                        ' PLineGen is compared upper-cased: SEP treats each pair
                                        ' of consecutive stretch points as a straight chord, CONT
                                        ' measures along the whole curve, and any other value
                                        ' places nothing in mode 0.
                                        Select Case PLineGen.ToUpper 'LineStyle der Basislinie
                                            Case "SEP" 'alle Knotenpunkte der Polyline durchlaufen
                                                ' The upper bound Count - 2 keeps i + 1 in range; a
                                                ' curve with fewer than two stretch points runs this
                                                ' loop zero times.
                                                For i As Integer = 0 To myDefinitionPoints3d.Count - 2
                                                    Dim P1, P2 As AcGe.Point2d
                                                    Dim locDist As Double
                                                    Dim locAng As Double
                                                    ' Projecting onto the XY plane drops Z, which is why
                                                    ' every point inserted by this branch has Z = 0.
                                                    P1 = myDefinitionPoints3d.Item(i).Convert2d(locoPlane)
                                                    P2 = myDefinitionPoints3d.Item(i + 1).Convert2d(locoPlane)
                                                    ' Every symbol of this segment takes the direction
                                                    ' of the straight chord P1 to P2, even where the
                                                    ' curve bends between the two points.
                                                    locAng = P1.GetVectorTo(P2).Angle
                                                    locDist = P1.GetDistanceTo(P2)
                                                    'Abstand unter Minimum, hier nix machen
                                                    If locDist - pStartDistVal - pEndDistVal < pMinDistVal Then Continue For
                                                    'Abstand unter Mitte, ein Symbol in Segmentmitte
                                                    If locDist - pStartDistVal - pEndDistVal < pMidDistVal Then
                                                        ' This is the midpoint of the chord, which lies on
                                                        ' the curve only for straight segments; the tangent
                                                        ' is therefore taken at the closest point on the
                                                        ' curve.
                                                        Dim pPntMidAbschnitt = New AcGe.Point3d((P1.X + P2.X) / 2.0, (P1.Y + P2.Y) / 2.0, 0)
                                                        Dim locoVec As AcGe.Vector3d = locoBaseGeom.GetFirstDerivative(locoBaseGeom.GetClosestPointTo(pPntMidAbschnitt, False))
                                                        'Punkt in Liste
                                                        myPointInfoColl.Add(New SegPoint(pPntMidAbschnitt, locoVec))
                                                        ' correctAng is applied to the chord angle before
                                                        ' insertion, as in every placement of the version
                                                        ' select.
                                                        Dim locoMidObjID As AcDb.ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, pBlkTabRecord, pBlkName, pPntMidAbschnitt, insLayID, BlkScale, correctAng(locAng))
                                                        If locoMidObjID.IsValid AndAlso Not locoMidObjID.IsErased Then
                                                            retCol.Add(locoMidObjID)
                                                        Else
                                                            ' A failed insert is only reported; the loop goes on
                                                            ' and retCol keeps only the successful ids.
                                                            ishmessaging.messageadd2("Error inserting block '" & pBlkName & "' for Linesymbol Code '" & pSymbCode & "', yet.")
                                                        End If
                                                        ' Skipping to the next segment makes sure a short
                                                        ' segment gets exactly one symbol and never also the
                                                        ' evenly spaced ones.
                                                        Continue For
                                                    End If
                                                    Dim pLineP1 As AcGe.Point2d = P1
                                                    If pStartDistVal > 0 Then
                                                        ' The start is moved inward along the chord
                                                        ' direction by the start distance.
                                                        pLineP1 = TORTERIOAcTools.getPolarPoint(pLineP1, pStartDistVal, locAng)
                                                    End If
                                                    Dim pLineP2 As AcGe.Point2d = P2
                                                    If pEndDistVal > 0 Then
                                                        ' The end is measured from P1 as locDist -
                                                        ' pEndDistVal, giving the inset end. For example, a
                                                        ' chord of length 10 with an end distance of 1 ends
                                                        ' the spaced part at 9.
                                                        pLineP2 = TORTERIOAcTools.getPolarPoint(P1, locDist - pEndDistVal, locAng)
                                                    End If
                                                    Dim locDistAbschnitt As Double = pLineP1.GetDistanceTo(pLineP2)
                                                    ' Math.Round rounds halves to even by default, so
                                                    ' 2.5 becomes 2. When the count rounds to 0, the
                                                    ' Double division on the next line does not throw
                                                    ' and the loop below runs zero times, leaving the
                                                    ' segment without symbols.
                                                    Dim locIntervalAnz As Integer = CInt(Math.Round(locDistAbschnitt / DistMS(DispScale), 0))
                                                    Dim IntervallDist As Double = locDistAbschnitt / locIntervalAnz
                                                    ' Symbols sit at the start of each interval, so the
                                                    ' inset start gets one and the inset end does not.
                                                    ' For a chord of 10 with start and end distances of
                                                    ' 1 and a spacing of 2.5, the net length is 8 and
                                                    ' the count is round(3.2) = 3, so the symbols fall
                                                    ' at 1, 3.667 and 6.333.
                                                    For intervalnr As Integer = 1 To locIntervalAnz
                                                        Dim locoPnt = TORTERIOAcTools.getPolarPoint(pLineP1, IntervallDist * (intervalnr - 1), locAng)
                                                        Dim locPnt As New AcGe.Point3d(locoPnt.X, locoPnt.Y, 0)
                                                        Dim locoObjID As AcDb.ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, pBlkTabRecord, pBlkName, locPnt, insLayID, BlkScale, correctAng(locAng))
                                                        If locoObjID.IsValid AndAlso Not locoObjID.IsErased Then
                                                            retCol.Add(locoObjID)
                                                        Else
                                                            ishmessaging.messageadd2("Error inserting block '" & pBlkName & "' for Linesymbol Code '" & pSymbCode & "', yet.")
                                                        End If
                                                    Next
                                                Next
                                            Case "CONT"  'Geom only start-and endpoint

                                                Dim locPntOnCurve As AcGe.Point3d
                                                Dim locPnt As AcGe.Point3d
                                                Dim locPnt2 As AcGe.Point3d
                                                Dim locVec As AcGe.Vector3d
                                                locPnt = locoBaseGeom.StartPoint
                                                locPnt2 = locoBaseGeom.EndPoint
                                                ' The distance at EndParam is the full arc length of
                                                ' the curve, arcs included, unlike the chord lengths
                                                ' used by SEP.
                                                Dim locGeomLength As Double = locoBaseGeom.GetDistanceAtParameter(locoBaseGeom.EndParam)
                                                'Abstand kleiner als Min, nix machen
                                                If locGeomLength - pStartDistVal - pEndDistVal < pMinDistVal Then
                                                    ' Exit Select leaves only the PLineGen select;
                                                    ' control then reaches the mode select below, where
                                                    ' mode 0 exits at once.
                                                    Exit Select
                                                End If
                                                'Abstand kleiner als Mittel, eines in die Mitte
                                                If locGeomLength - pStartDistVal - pEndDistVal < pMidDistVal Then
                                                    ' The single symbol sits at half the full curve
                                                    ' length, not at the middle of the inset part, and
                                                    ' is rotated to the tangent there.
                                                    locPntOnCurve = locoBaseGeom.GetPointAtDist(locGeomLength / 2.0)
                                                    locVec = locoBaseGeom.GetFirstDerivative(locoBaseGeom.GetClosestPointTo(locPntOnCurve, False))
                                                    'Punkt in Liste
                                                    myPointInfoColl.Add(New SegPoint(locPntOnCurve, locVec))
                                                    Dim locoMidObjID As AcDb.ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, pBlkTabRecord, pBlkName, locPntOnCurve, insLayID, BlkScale, correctAng(locVec.AngleOnPlane(locoPlane)))
                                                    If locoMidObjID.IsValid AndAlso Not locoMidObjID.IsErased Then
                                                        retCol.Add(locoMidObjID)
                                                    Else
                                                        ishmessaging.messageadd2("Error inserting block '" & pBlkName & "' for Linesymbol Code '" & pSymbCode & "', yet.")
                                                    End If
                                                    Exit Select
                                                End If
                                                If pStartDistVal > 0 Then
                                                    locPnt = locoBaseGeom.GetPointAtDist(pStartDistVal)
                                                End If
                                                If pEndDistVal > 0 Then
                                                    locPnt2 = locoBaseGeom.GetPointAtDist(pEndDistVal)
                                                End If
                                                ' For a curve of length 20 with start and end
                                                ' distances of 2 and a spacing of 5: the net length
                                                ' is 16, the count is round(3.2) = 3, the interval
                                                ' is 5.333, and the symbols fall at arc distances 2,
                                                ' 7.333 and 12.667.
                                                Dim locSubGeomDist As Double = locGeomLength - pStartDistVal - pEndDistVal 'veringerte Länge
                                                Dim locSubGeomIntervalAnz As Integer = CInt(Math.Round(locSubGeomDist / DistMS(DispScale), 0))
                                                Dim locSubGeomIntervallDist As Double = locSubGeomDist / locSubGeomIntervalAnz
                                                For intervalnr As Integer = 1 To locSubGeomIntervalAnz
                                                    Dim locoPnt As AcGe.Point3d = locoBaseGeom.GetPointAtDist(pStartDistVal + locSubGeomIntervallDist * (intervalnr - 1))
                                                    ' The rotation follows the tangent at each point, so
                                                    ' the symbols turn along arcs, unlike the chord
                                                    ' angle used in SEP.
                                                    Dim locAng As Double = locoBaseGeom.GetFirstDerivative(locoPnt).AngleOnPlane(locoPlane)
                                                    Dim locoObjID As AcDb.ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, pBlkTabRecord, pBlkName, locoPnt, insLayID, BlkScale, correctAng(locAng))
                                                    If locoObjID.IsValid AndAlso Not locoObjID.IsErased Then
                                                        retCol.Add(locoObjID)
                                                    Else
                                                        ishmessaging.messageadd2("Error inserting block '" & pBlkName & "' for Linesymbol Code '" & pSymbCode & "', yet.")
                                                    End If
                                                Next
                                        End Select

                                    ' Mode 1 puts one symbol on each inner stretch point and uses
                                    ' no distance values.
                                    Case 1 'oben-unten
                                        Dim myDefinitionPoints3d As New AcGe.Point3dCollection
                                        locoBaseGeom.GetStretchPoints(myDefinitionPoints3d)
                                        'objektpunkte außer Start- und Endpunkt
                                        Dim i As Integer = 0
                                        ' i tracks the position so that the first and last stretch
                                        ' points are passed over; a curve with only two stretch
                                        ' points gets no symbols but still gets the message below.
                                        For Each locoPnt As AcGe.Point3d In myDefinitionPoints3d
                                            If i = 0 Then
                                                'startpoint --> not here
                                            ElseIf i = myDefinitionPoints3d.Count - 1 Then
                                                'endpoint --> not here
                                            Else
                                                ' The rotation is the tangent direction at the
                                                ' vertex, measured on the XY plane.
                                                Dim locAng As Double = locoBaseGeom.GetFirstDerivative(locoPnt).AngleOnPlane(locoPlane)
                                                Dim locoObjID As AcDb.ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, pBlkTabRecord, pBlkName, locoPnt, insLayID, BlkScale, correctAng(locAng))
                                                If locoObjID.IsValid AndAlso Not locoObjID.IsErased Then
                                                    retCol.Add(locoObjID)
                                                Else
                                                    ishmessaging.messageadd2("Error inserting block '" & pBlkName & "' for Linesymbol Code '" & pSymbCode & "', yet.")
                                                End If
                                            End If
                                            i += 1
                                        Next
                                        ' This warning is posted after every mode 1 run, whatever
                                        ' was inserted, because this mode never places anything at
                                        ' the start or end point.
                                        ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " verify start- and endpoint.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Alarmlevel2)
                                        Exit Select
                                    ' An unknown mode only posts a message and inserts nothing.
                                    Case Else
                                        ishmessaging.messageadd2("Linesymbolline unknown mode " & Me.pMode.ToString & ".")
                                End Select
                            Case "VALIS4.3.1"
                                ' For this version only mode 1 places symbols; every other listed
                                ' mode posts a not-supported message.
                                Select Case Me.pMode
                                    Case 0
                                        ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " not supported, yet.")
                                        Exit Select
                                    Case 1
                                        ' Mode 1 here uses the same inner-point rule as in
                                        ' VALIS4.1.1, including correctAng and the closing
                                        ' warning.
                                        Dim myDefinitionPoints3d As New AcGe.Point3dCollection
                                        locoBaseGeom.GetStretchPoints(myDefinitionPoints3d)
                                        'objektpunkte außer Start- und Endpunkt
                                        Dim i As Integer = 0
                                        For Each locoPnt As AcGe.Point3d In myDefinitionPoints3d
                                            If i = 0 Then
                                                'startpoint --> not here
                                            ElseIf i = myDefinitionPoints3d.Count - 1 Then
                                                'endpoint --> not here
                                            Else
                                                Dim locAng As Double = locoBaseGeom.GetFirstDerivative(locoPnt).AngleOnPlane(locoPlane)
                                                Dim locoObjID As AcDb.ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, pBlkTabRecord, pBlkName, locoPnt, insLayID, BlkScale, correctAng(locAng))
                                                If locoObjID.IsValid AndAlso Not locoObjID.IsErased Then
                                                    retCol.Add(locoObjID)
                                                Else
                                                    ishmessaging.messageadd2("Error inserting block '" & pBlkName & "' for Linesymbol Code '" & pSymbCode & "', yet.")
                                                End If
                                            End If
                                            i += 1
                                        Next
                                        ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " verify start- and endpoint.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Alarmlevel2)
                                        Exit Select
                                    Case 2
                                        ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " not supported, yet.")
                                        Exit Select
                                    Case 3
                                        ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " not supported, yet.")
                                        Exit Select
                                    Case 4
                                        ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " not supported, yet.")
                                        Exit Select
                                    Case 5
                                        ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " not supported, yet.")
                                        Exit Select
                                    Case 6
                                        ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " not supported, yet.")
                                        Exit Select
                                    Case 7
                                        ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " not supported, yet.")
                                        Exit Select
                                    Case Else
                                        ishmessaging.messageadd2("Linesymbolline unknown mode " & Me.pMode.ToString & ".")
                                End Select
                            Case Else

                        End Select

                        ' This select runs after the version select for every version, including
                        ' versions that matched no case there, and posts the mode messages for
                        ' modes 2 to 7 and unknown modes.
                        Select Case Me.pMode
                            Case 0
                                '--------------------
                                'Das hatten wir schon
                                '--------------------
                                Exit Select
                            Case 1 'Objektpunkte Ohne Start/Endpunkt
                                ' VALIS4.1.1 and VALIS4.3.1 were already placed in the version
                                ' select above, so they leave here before the branches below.
                                If pValisVersion = "VALIS4.1.1" OrElse pValisVersion = "VALIS4.3.1" Then Exit Select
                                If pValisVersion = "VALIS4.1.1" Then
                                    Dim myDefinitionPoints3d As New AcGe.Point3dCollection
                                    locoBaseGeom.GetStretchPoints(myDefinitionPoints3d)

                                    For Each locoPnt As AcGe.Point3d In myDefinitionPoints3d

                                        Dim locAng As Double = locoBaseGeom.GetFirstDerivative(locoPnt).AngleOnPlane(locoPlane)
                                        Dim locoObjID As AcDb.ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, pBlkTabRecord, pBlkName, locoPnt, insLayID, BlkScale, locAng)
                                        If locoObjID.IsValid AndAlso Not locoObjID.IsErased Then
                                            retCol.Add(locoObjID)
                                        Else
                                            ishmessaging.messageadd2("Error inserting block '" & pBlkName & "' for Linesymbol Code '" & pSymbCode & "', yet.")
                                        End If
                                    Next
                                    ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " verify start- and endpoint.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Alarmlevel2)
                                ElseIf pValisVersion = "VALIS4.3.1" Then
                                    Dim myDefinitionPoints3d As New AcGe.Point3dCollection
                                    locoBaseGeom.GetStretchPoints(myDefinitionPoints3d)
                                    'objektpunkte außer Start- und Endpunkt
                                    Dim i As Integer = 0
                                    For Each locoPnt As AcGe.Point3d In myDefinitionPoints3d
                                        If i = 0 Then
                                            'startpoint --> not here
                                        ElseIf i = myDefinitionPoints3d.Count - 1 Then
                                            'endpoint --> not here
                                        Else
                                            Dim locAng As Double = locoBaseGeom.GetFirstDerivative(locoPnt).AngleOnPlane(locoPlane)
                                            Dim locoObjID As AcDb.ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, pBlkTabRecord, pBlkName, locoPnt, insLayID, BlkScale, locAng)
                                            If locoObjID.IsValid AndAlso Not locoObjID.IsErased Then
                                                retCol.Add(locoObjID)
                                            Else
                                                ishmessaging.messageadd2("Error inserting block '" & pBlkName & "' for Linesymbol Code '" & pSymbCode & "', yet.")
                                            End If
                                        End If
                                    Next
                                    ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " verify start- and endpoint.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Alarmlevel2)
                                End If
                                Exit Select
                            Case 2
                                ' For a version missing from the version select, this is the only
                                ' place a mode from 2 to 7 is reported.
                                ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " not supported, yet.")
                                Exit Select
                            Case 3
                                ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " not supported, yet.")
                                Exit Select
                            Case 4
                                ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " not supported, yet.")
                                Exit Select
                            Case 5
                                ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " not supported, yet.")
                                Exit Select
                            Case 6
                                ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " not supported, yet.")
                                Exit Select
                            Case 7
                                ishmessaging.messageadd2("Linesymbolline mode " & Me.pMode.ToString & " not supported, yet.")
                                Exit Select
                            Case Else
                                ishmessaging.messageadd2("Linesymbolline unknown mode " & Me.pMode.ToString & ".")
                        End Select
                    Else
                        ishmessaging.messageadd2("BlockDef for code '" & pSymbCode & "' can't be created")
                    End If
                Else
                    ishmessaging.messageadd2("No Symbol defined/found with code '" & pSymbCode & "'.")
                End If

                'Rückgabecollection freigeben, wenn leer
                If retCol IsNot Nothing Then
                    If retCol.Count = 0 Then
                        retCol.Dispose()
                        retCol = Nothing
                    End If
                End If
                Return retCol
            End Function

            ''' <summary>
            ''' Pairs a placement point with the curve's first derivative at that point; both values
            ''' are set only by the constructor.
            ''' </summary>
            Friend Class SegPoint
                Private pPnt As AcGe.Point3d
                Private pDirVec As AcGe.Vector3d
                Friend Sub New(ByVal Pnt As AcGe.Point3d, ByVal DirVec As AcGe.Vector3d)
                    pPnt = Pnt
                    pDirVec = DirVec
                End Sub

            End Class
        End Class
    End Class

    ''' <summary>
    ''' Reads the layer colour table, whose lines are grouped under section headers, into items
    ''' keyed by layer number.
    ''' </summary>
    Public Class EnvSettingsFileItem_LAYERFARBENTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' This type string appears in every read error message and is passed to each Item as its
        ''' calling type.
        ''' </summary>
        Private pFileType As String = "LAYERFARBENTABELLE"
        Public Sub New(ByVal EnvSettingName As String, ByVal EnvFileNameRelative As String, ByVal EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType() As String
            Get
                Return pFileType
            End Get
        End Property
        ''' <summary>
        ''' The content is cached in pContentItems and read again only on refresh or on the first
        ''' call; a file with a bad header sets isValid to False, so later calls return False
        ''' without reading.
        ''' </summary>
        Public Overrides Function getContentFromFile(ByVal refresh As Boolean) As Boolean
            Dim retBool As Boolean = False
            If isValid Then
                If refresh OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    ' CR is stripped and the text is split on LF with empty entries removed,
                    ' so CRLF and LF files both load and blank lines vanish. An empty file
                    ' leaves no element 0 and is treated as not starting with VALIS.
                    Dim ContentStr() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, System.StringSplitOptions.RemoveEmptyEntries)

                    ' The VALIS test is case-sensitive; the whole trimmed first line becomes the
                    ' version that every Item receives.
                    If ContentStr.Length > 0 AndAlso ContentStr(0).StartsWith("VALIS") Then
                        pValisVersion = ContentStr(0).Trim
                        Dim count As Integer = 1
                        Dim locoCode As String = ""
                        ' Section headers are handled first, and each data line is interpreted by
                        ' the most recent header above it.
                        Do Until count > ContentStr.GetUpperBound(0)
                            Try
                                ' LAYERFARBENBEREICH has to be tested first because it also begins
                                ' with LAYERFARBEN; if the order were swapped, lines of that
                                ' section would be parsed as colour lines. Header matching ignores
                                ' case.
                                If ContentStr(count).ToUpper.StartsWith("LAYERFARBENBEREICH") Then
                                    locoCode = "LAYERFARBENBEREICH"
                                ElseIf ContentStr(count).ToUpper.StartsWith("LAYERFARBEN") Then
                                    locoCode = "LAYERFARBEN"
                                Else
                                    ' Lines before the first header and lines under
                                    ' LAYERFARBENBEREICH are ignored; only lines of the
                                    ' LAYERFARBEN section become items.
                                    Select Case locoCode
                                        Case "LAYERFARBEN"
                                            Dim locoLayerFarbenTab As New EnvSettingsFileItem_LAYERFARBENTAB.Item(ContentStr, count, pValisVersion, pFileType)
                                            If locoLayerFarbenTab IsNot Nothing AndAlso locoLayerFarbenTab.IsValid Then
                                                ' Dictionary.Add throws on a duplicate key; the
                                                ' Catch below reports it, and the first entry with
                                                ' that key is kept.
                                                pContentItems.Add(locoLayerFarbenTab.KeyAsStr, locoLayerFarbenTab)
                                            End If
                                    End Select
                                End If
                            Catch ex As Exception
                                ' A failure on one line is reported, and the loop goes on with the
                                ' next line.
                                ishmessaging.messageadd2("Fehler beim Einlesen der '" & FileType & "'.", ex)
                            End Try
                            count += 1
                        Loop
                    Else
                        ishmessaging.messageadd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute)
                        isValid = False
                    End If

                End If
                ' Returns True only when at least one valid item exists, whether it was read now
                ' or cached earlier.
                retBool = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If
            Return retBool
        End Function

        ''' <summary>
        ''' A file matches only when its name ends in .LFA, in any case, and the file exists.
        ''' </summary>
        Public Shared Function matchesFiletype(ByVal FullFileName As String) As Boolean
            Dim retBool As Boolean = False
            If FullFileName.ToUpper.EndsWith(".LFA") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    retBool = True
                End If
            End If
            Return retBool
        End Function

        'Zeile in LFT-Tabelle (Layerfarbentabelle)
        'LayerID	Farbe	Farbinfo	Bemerkung
        '1	"0,100,100,100"	"Petrolblau"	""
        '2	"10,0,0,90"	"orange"	""
        Friend Class Item
            Inherits EnvSettingsFileItem_SubItem
            ''' <summary>
            ''' -1 marks a colour that was never parsed; only a positive colour makes the item
            ''' valid.
            ''' </summary>
            Private pColor As Integer = -1   'Autocad-Farbcode

            ''' <summary>
            ''' Only the line at StartIndex is parsed; TextLines is passed whole so every caller can
            ''' use the same signature.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)

                ' The version is upper-cased before comparing, so the version text read from the
                ' file matches regardless of case.
                Select Case ValisVersion.ToUpper
                    Case "VALIS4.3.1"
                        Dim Line As String = TextLines(StartIndex)
                        ' Lines beginning with # are treated as comments and leave the item
                        ' invalid.
                        If Not Line.StartsWith("#") Then
                            Dim teile() As String = Line.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            ' A line needs exactly two non-empty tab-separated fields and a
                            ' positive leading number in the first; Val returns 0 for text that
                            ' does not start with a number, so such lines are rejected.
                            If teile.GetUpperBound(0) = 1 AndAlso Val(teile(0)) > 0 Then
                                ' CInt rounds, so a key written as 3.7 becomes 4.
                                Key = CInt(Val(teile(0)))
                                ' Quotes are removed and commas become points before Val reads the
                                ' leading number. For example, "1,5" becomes 1.5, which CInt
                                ' rounds to even, giving 2; Val stops at the first character it
                                ' cannot read.
                                pColor = CInt(Val(teile(1).Trim.Replace(Chr(34), "").Replace(",", ".")))
                                DataStringLines.Add(Line)
                                ' A colour of 0 or less leaves the item invalid, so the reader
                                ' does not add it.
                                pIsValid = pColor > 0
                            End If
                        End If
                    ' An unsupported version posts this message once for every line that is handed
                    ' to the constructor.
                    Case Else
                        'Not supported Valis-Version
                        ishmessaging.messageadd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")
                End Select
            End Sub

            ''' <summary>
            ''' CategoryAttribute groups this property under EnvSettingItem when it is shown in a
            ''' PropertyGrid.
            ''' </summary>
            <CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property LayerID() As Integer
                Get
                    ' The layer number is the item key that was parsed from the first field.
                    Return KeyAsInt
                End Get
            End Property

            <CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property FarbNummer() As Integer
                Get
                    Return pColor
                End Get
            End Property

        End Class
    End Class

    Partial Public Class EnvSettingsFileItem_LAYERTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Reads the layer table file; unlike the colour table, it has no section headers.
        ''' </summary>
        Private pFileType As String = "LAYERTABELLE"
        Public Sub New(ByVal EnvSettingName As String, ByVal EnvFileNameRelative As String, ByVal EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType() As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Uses the same caching, header check and error handling as the colour table reader, but
        ''' every line after the first is passed to the layer item.
        ''' </summary>
        Public Overrides Function getContentFromFile(ByVal refresh As Boolean) As Boolean
            Dim retBool As Boolean = False
            If isValid Then
                If refresh OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim ContentStr() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, System.StringSplitOptions.RemoveEmptyEntries)

                    If ContentStr.Length > 0 AndAlso ContentStr(0).StartsWith("VALIS") Then
                        pValisVersion = ContentStr(0).Trim
                        Dim count As Integer = 1
                        Do Until count > ContentStr.GetUpperBound(0)
                            Try
                                ' Each line is turned into a layer item independently; an
                                ' exception on one line is reported without stopping the loop.
                                Dim locoLayerTab As New EnvSettingsFileItem_LAYERTAB.Item(ContentStr, count, pValisVersion, pFileType)
                                If locoLayerTab IsNot Nothing AndAlso locoLayerTab.IsValid Then
                                    ' A duplicate key throws here and is caught below, so the
                                    ' first layer with that key is kept.
                                    pContentItems.Add(locoLayerTab.KeyAsStr, locoLayerTab)
                                End If
                            Catch ex As Exception
                                ishmessaging.messageadd2("Fehler beim Einlesen der '" & FileType & "'.", ex)
                            End Try
                            count += 1
                        Loop
                    Else
                        ishmessaging.messageadd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbNewLine & FileNameAbsolute)
                        isValid = False
                    End If

                End If
                ' True only when at least one valid layer item is held.
                retBool = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If

            Return retBool
        End Function


    End Class

#End Region

End Class
