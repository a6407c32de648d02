Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects
    Partial Public Class HMapVerkFlaeche

        ''' <summary>
        ''' Passes the concrete type HMapVerkFlaeche to the base constructor along with the drawing
        ''' object and the key.
        ''' </summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            MyBase.New(GetType(HMapVerkFlaeche), ObjID, Key)
        End Sub

        ''' <summary>Typ aus der Auswahlliste der Flächentypen</summary>
        Public Overrides Function getDefaults() As Boolean
            ' Without the main UI there is no type selection, so the method reports False. The
            ' type is then looked up by kind "F" and by the text currently in the area-type combo
            ' box.
            If AppGlobal.HMapMainUI Is Nothing Then Return False
            Dim d As HMapVerkTypeDef = HMapVerkTypes.getTypeDefByName("F", AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.Text)
            If d Is Nothing Then Return False
            pVerkTypeDef = d
            ' CShort throws an OverflowException for IDs outside -32768..32767.
            pVerkTypeID = CShort(d.ID)
            Return True
        End Function

        ''' <summary>
        ''' Sperrfläche: Umriss (Versatz 0) und Schraffurstreifen unter 45° im Abstand des ersten Versatzes der Typdefinition,
        ''' auf die Fläche beschnitten.
        ''' </summary>
        Public Overrides Function createDispElements(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            ' The outline is the curve stored in pLineObjID. An invalid ID draws nothing and
            ' returns False.
            If Not pLineObjID.IsValid Then Return False
            Dim TypDef As HMapVerkTypeDef = getTypeDef(-1)
            If TypDef Is Nothing Then Return False
            ' The return value is judged by the count of this collection, so it starts empty on
            ' each redraw.
            pDispLines = New ObjectIdCollection
            Dim outline As Curve = TrAct.GetObject(pLineObjID, OpenMode.ForRead)
            Dim layerID As ObjectId = getDispLayer(TrAct, AcadDoc, TypDef)
            ' The outline copy is drawn as the rim at offset 0. Its XData is cleared so the
            ' display copy does not carry the source object's extended data.
            Dim copy As Curve = DirectCast(outline.Clone, Curve)
            copy.XData = Nothing
            addDispEnt(TrAct, AcadDoc, copy, layerID)
            ' Stripe spacing is the first offset of the type when that offset is positive,
            ' otherwise 1.0. For example, Offsets {0.5} gives 0.5, while an empty array or {0}
            ' gives 1.0.
            Dim dist As Double = If(TypDef.Offsets.Length > 0 AndAlso TypDef.Offsets(0) > 0, TypDef.Offsets(0), 1.0)
            Dim minP, maxP As Point3d
            getObjectExtents(outline, minP, maxP)
            Dim dirV As New Vector3d(1, 1, 0)
            ' Streifen x - y = c, c von (minX - maxY) bis (maxX - minY)
            Dim c As Double = minP.X - maxP.Y + dist / 2
            Dim ext As Double = (maxP - minP).Length
            Do While c < maxP.X - minP.Y
                ' p0 satisfies x - y = c and sits one diagonal length left of the box. A line of
                ' 4·ext along (1,1) therefore crosses the whole bounding box.
                Dim p0 As New Point3d(minP.X - ext, minP.X - ext - c, 0)
                Dim ln As New Line(p0, p0 + dirV.GetNormal * 4 * ext)
                Dim ips As Point3dCollection = getIntersectPoints(ln, outline, Intersect.OnBothOperands)
                If ips IsNot Nothing AndAlso ips.Count >= 2 Then
                    ' The intersections are sorted along the stripe and paired 0-1, 2-3 and so on,
                    ' each pair bounding one inside run. An odd last point stays unpaired. Runs of
                    ' 0.001 or less, as at a touching vertex, are skipped.
                    Dim sorted As List(Of Point3d) = ips.Cast(Of Point3d).OrderBy(Function(p) p.DistanceTo(p0)).ToList
                    For i As Integer = 0 To sorted.Count - 2 Step 2
                        If sorted(i).DistanceTo(sorted(i + 1)) > 0.001 Then addDispEnt(TrAct, AcadDoc, New Line(sorted(i), sorted(i + 1)), layerID)
                    Next
                End If
                c += dist
            Loop
            ' The result is False only when neither the rim nor any stripe ended up in pDispLines.
            Return pDispLines.Count > 0
        End Function

        ''' <summary>Macht aus einer gewählten geschlossenen Kurve eine Markierungsfläche des gewählten Typs.</summary>
        Public Overloads Shared Function createObj(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As HMapVerkFlaeche
            Dim crv As Curve = selectSingleCurve(TrAct, AcadDoc, vbCr & "Geschlossene Polylinie der Fläche wählen: ", OpenMode.ForRead, True)
            If crv Is Nothing Then Return Nothing
            ' The key combines "HMapVerkehrFlaeche" with the curve handle in hex; for example,
            ' handle 675 gives "2A3".
            Dim obj As New HMapVerkFlaeche(crv.ObjectId, HMapSigBase.CreateSigKey("HMapVerkehrFlaeche", Hex(crv.Handle.Value)))
            ' If no area type is selected, a warning is logged and no object is created.
            If Not obj.getDefaults Then
                TORTERIOMessaging.MessageAdd("Kein Flächentyp ausgewählt", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                Return Nothing
            End If
            ' createDispElements reads the outline from pLineObjID, so it is set before saving.
            obj.pLineObjID = crv.ObjectId
            ' The new object is returned only if saveCacheData succeeds.
            If obj.saveCacheData(TrAct, AcadDoc) Then Return obj
            Return Nothing
        End Function

        ''' <summary>Richtungspfeil (Markierungstyp 303, Block der Typdefinition) an gezeigtem Punkt in gezeigter Richtung.</summary>
        Public Shared Function createObj_Richtungspfeil(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            Const PfeilTypeID As Integer = 303
            ' Contains is checked first so that the indexed lookup on the next line finds the key.
            If Not HMapVerkTypes.HMapVerkTypeDefs.Contains(HMapVerkTypeDef.IDtoKey(PfeilTypeID)) Then Return False
            Dim d As HMapVerkTypeDef = HMapVerkTypes.HMapVerkTypeDefs(HMapVerkTypeDef.IDtoKey(PfeilTypeID))
            Dim pt As Point3d
            If Not getPoint(AcadDoc.Editor, vbCrLf & "Spitze des Richtungspfeils: ", pt) Then Return False
            pt = getWcsPoint(AcadDoc, pt)
            Dim rot As Double = getRotAngle(AcadDoc.Editor, vbCrLf & "Richtung: ", pt, True, -1)
            ' The block name of the type is resolved to a drawing file over the traffic symbol
            ' paths. An empty result aborts with an error message.
            Dim fullName As String = BlockNameToFullName(TrAct, AcadDoc, d.PBlockName, HMapVerkDB.HMapVerkDBMain.getHMapVerkehrSymbPaths, True)
            If String.IsNullOrEmpty(fullName) Then
                TORTERIOMessaging.MessageAdd("Block '" & d.PBlockName & "' nicht gefunden", "TORTERIO.HMap.HMapObjects.HMapVerkFlaeche.createObj_Richtungspfeil", Nothing, TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                Return False
            End If
            Dim ms As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
            Dim layerID As ObjectId = createLayer(TrAct, AcadDoc.Database, d.ALayerName0, d.AColor)
            ' The arrow lands on the layer ALayerName0 in colour AColor, scaled uniformly by
            ' PBlockScale and rotated by the chosen angle. Success means the new block reference
            ' has a valid ID.
            Return BlockRefInsert(TrAct, AcadDoc, ms, fullName, pt, layerID, New Scale3d(d.PBlockScale), rot, True).IsValid
        End Function

    End Class
End Class
