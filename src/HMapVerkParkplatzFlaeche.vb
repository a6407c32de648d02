Imports System.ComponentModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects

    ''' <summary>
    ''' Parkplatzfläche zwischen Gehsteigkante (pLineObjID), Fahrbahnrand (pCurveID2) und zwei Richtungslinien (pCurveID3/4):
    ''' Stellplatzlinien parallel zur ersten Richtungslinie im Abstand pTypeGeomDist1 (gleichmäßig verteilt), je Platz das
    ''' Fahrzeugsymbol pTypeGeomSymbol (wenn vorhanden) und der Anzahlblock pTypeGeomSymbol2 mit der Zahl der Plätze.
    ''' </summary>
    Partial Public Class HMapVerkParkplatzFlaeche

        ''' <summary>Lage des Anzahlblocks vor dem Neuzeichnen (bleibt beim Neuzeichnen erhalten)</summary>
        Friend pPreviousPos_FzgAnzahl As Point3d
        ''' <summary>
        ''' When True, createDispElements places the count block at pPreviousPos_FzgAnzahl instead
        ''' of at the computed centre. A new object starts with False.
        ''' </summary>
        Friend pPreviousPos_FzgAnzahl_IsCached As Boolean = False

        ''' <summary>
        ''' Passes the concrete type HMapVerkParkplatzFlaeche to the base constructor.
        ''' </summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            MyBase.New(GetType(HMapVerkParkplatzFlaeche), ObjID, Key)
        End Sub

        ''' <summary>Namen der Parkplatztypen (Auswahlliste der Eigenschaft Parkplatztyp)</summary>
        Private Class CalcTypeConverter_TYPs
            Inherits List(Of String)
            ''' <summary>
            ''' The list is rebuilt each time the converter is created and holds the names of all
            ''' type definitions of kind "P", in collection order.
            ''' </summary>
            Public Sub New(ByVal Context As ITypeDescriptorContext)
                For Each d As HMapVerkTypeDef In HMapVerkTypes.HMapVerkTypeDefs
                    If d.Kind = "P" Then Add(d.Name)
                Next
            End Sub
        End Class

        <Browsable(True), DisplayName("Parkplatztyp"), Description("Typ der Parkplatzmarkierung"), Category("HMapSig-Verkehr"), TypeConverter(GetType(CalcTypeConverter_TYP))>
        Public Property ParkTyp As String
            Get
                ' The getter returns Name. The setter accepts only names of kind "P", and an
                ' unknown name leaves the type unchanged.
                Return Name
            End Get
            Set(value As String)
                Dim d As HMapVerkTypeDef = HMapVerkTypes.getTypeDefByName("P", value)
                If d IsNot Nothing Then
                    pVerkTypeDef = d
                    pVerkTypeID = CShort(d.ID)
                End If
            End Set
        End Property
        <Browsable(True), DisplayName("Platzbreite"), Description("Abstand der Stellplatzlinien entlang der Gehsteigkante"), Category("HMapSig-Verkehr")>
        Public Property PlatzBreite As Double
            Get
                Return pTypeGeomDist1
            End Get
            Set(value As Double)
                ' Zero or negative widths are ignored, so the previous width is kept.
                If value > 0 Then pTypeGeomDist1 = value
            End Set
        End Property
        <Browsable(True), DisplayName("Fahrzeug"), Description("Blockname des Fahrzeugsymbols je Platz"), Category("HMapSig-Verkehr")>
        Public Property FzgName As String
            Get
                Return pTypeGeomSymbol
            End Get
            Set(value As String)
                ' No check is made here. An empty value, or Nothing, which VB compares equal to
                ' "", means no vehicle symbol is drawn.
                pTypeGeomSymbol = value
            End Set
        End Property
        <Browsable(True), DisplayName("Anzahl"), Description("Anzahl der Stellplätze"), Category("HMapSig-Verkehr")>
        Public ReadOnly Property Anzahl As Integer
            Get
                ' pTypeGeomCount is computed by createDispElements, so this value reflects the
                ' last redraw.
                Return pTypeGeomCount
            End Get
        End Property

        ''' <summary>Typ aus der Auswahlliste der Parkplatztypen; Platzbreite = erster Versatz der Typdefinition</summary>
        Public Overrides Function getDefaults() As Boolean
            Dim d As HMapVerkTypeDef = Nothing
            ' Lookup order: the name in the parking-type combo box, then the first type of kind
            ' "P" in the collection, and otherwise False.
            If AppGlobal.HMapMainUI IsNot Nothing Then d = HMapVerkTypes.getTypeDefByName("P", AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.Text)
            If d Is Nothing Then d = HMapVerkTypes.HMapVerkTypeDefs.Cast(Of HMapVerkTypeDef).FirstOrDefault(Function(x) x.Kind = "P")
            If d Is Nothing Then Return False
            pVerkTypeDef = d
            pVerkTypeID = CShort(d.ID)
            ' Only a positive first offset replaces the space width; otherwise the current width
            ' stays.
            If d.Offsets.Length > 0 AndAlso d.Offsets(0) > 0 Then pTypeGeomDist1 = d.Offsets(0)
            Return True
        End Function

        ''' <summary>Parkplatzfläche aus vier gewählten Kurven (Gehsteigkante, Fahrbahnrand, zwei Richtungslinien).</summary>
        Public Overloads Shared Function createObj(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As HMapVerkParkplatzFlaeche
            ' The four curves are picked in order, and cancelling any pick returns Nothing. The
            ' new area gets no vehicle symbol, and the count block "FzgAnzahl".
            Dim kerb As Curve = selectSingleCurve(TrAct, AcadDoc, vbCr & "Gehsteigkante wählen: ")
            If kerb Is Nothing Then Return Nothing
            Dim road As Curve = selectSingleCurve(TrAct, AcadDoc, vbCr & "Fahrbahnrand wählen: ")
            If road Is Nothing Then Return Nothing
            Dim dir1 As Curve = selectSingleCurve(TrAct, AcadDoc, vbCr & "Erste Richtungslinie wählen: ")
            If dir1 Is Nothing Then Return Nothing
            Dim dir2 As Curve = selectSingleCurve(TrAct, AcadDoc, vbCr & "Zweite Richtungslinie wählen: ")
            If dir2 Is Nothing Then Return Nothing
            Return createObj(TrAct, AcadDoc, kerb, road, dir1, dir2, "", "FzgAnzahl")
        End Function

        ''' <summary>Parkplatzfläche aus den Kurven; FzgName = Fahrzeugsymbol, BlockName_ANZAHL = Block der Platzanzahl.</summary>
        Public Overloads Shared Function createObj(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal Kerb As Curve, ByVal Road As Curve, ByVal Dir1 As Curve, ByVal Dir2 As Curve,
                                                   ByVal FzgName As String, ByVal BlockName_ANZAHL As String) As HMapVerkParkplatzFlaeche
            Try
                ' The key is derived from the handle of the kerb curve. The kerb is also the main
                ' line of the object.
                Dim obj As New HMapVerkParkplatzFlaeche(Kerb.ObjectId, HMapSigBase.CreateSigKey("HMapParkplatzFlaeche", Hex(Kerb.Handle.Value)))
                If Not obj.getDefaults Then
                    TORTERIOMessaging.MessageAdd("Kein Parkplatztyp definiert", "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.createObj", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                    Return Nothing
                End If
                obj.pLineObjID = Kerb.ObjectId
                obj.pCurveID2 = Road.ObjectId
                obj.pCurveID3 = Dir1.ObjectId
                obj.pCurveID4 = Dir2.ObjectId
                ' If(x, "") turns Nothing into an empty name, which createDispElements treats as
                ' no block.
                obj.pTypeGeomSymbol = If(FzgName, "")
                obj.pTypeGeomSymbol2 = If(BlockName_ANZAHL, "")
                If obj.saveCacheData(TrAct, AcadDoc) Then Return obj
            Catch ex As System.Exception
                TORTERIOMessaging.MessageAdd("Parkplatzfläche konnte nicht erzeugt werden", "TORTERIO.HMap.HMapObjects.HMapVerkParkplatzFlaeche.createObj", ex, TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
            End Try
            Return Nothing
        End Function

        Public Overrides Function createDispElements(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            ' Drawing needs only the kerb and the first direction line.
            If Not (pLineObjID.IsValid AndAlso pCurveID3.IsValid) Then Return False
            Dim TypDef As HMapVerkTypeDef = getTypeDef(-1)
            If TypDef Is Nothing Then Return False
            pDispLines = New ObjectIdCollection
            Dim layerID As ObjectId = getDispLayer(TrAct, AcadDoc, TypDef)
            Dim kerb As Curve = TrAct.GetObject(pLineObjID, OpenMode.ForRead)
            Dim dir1 As Curve = TrAct.GetObject(pCurveID3, OpenMode.ForRead)
            Dim kerbLen As Double = kerb.GetDistanceAtParameter(kerb.EndParam)
            ' Richtung der Stellplatzlinien: erste Richtungslinie, vom Ende an der Gehsteigkante weg
            Dim dirStart As Point3d = If(dir1.StartPoint.DistanceTo(kerb.GetClosestPointTo(dir1.StartPoint, False)) <= dir1.EndPoint.DistanceTo(kerb.GetClosestPointTo(dir1.EndPoint, False)), dir1.StartPoint, dir1.EndPoint)
            Dim dirEnd As Point3d = If(dirStart = dir1.StartPoint, dir1.EndPoint, dir1.StartPoint)
            Dim dirVec As Vector3d = dirEnd - dirStart
            ' The angle between the direction line and the kerb tangent is kept for every stall
            ' line, so stalls follow a curved kerb. Example: a kerb along +X with a direction line
            ' toward +Y gives π/2.
            Dim relAngle As Double = angleOf(dirVec) - angleOf(kerb.GetFirstDerivative(kerb.GetClosestPointTo(dirStart, False)))
            ' Space width falls back to 2.5 when none is set.
            Dim w As Double = If(pTypeGeomDist1 > 0, pTypeGeomDist1, 2.5)
            ' The epsilon keeps exact multiples from losing a space: 12.5/2.5 gives 5, and
            ' 12.4/2.5 gives 4. CShort overflows above 32767 spaces.
            pTypeGeomCount = CShort(Math.Max(0, Math.Floor(kerbLen / w + 0.000001)))
            If pTypeGeomCount = 0 Then Return False
            ' Spaces are widened to fill the kerb evenly. For example, 12.4 split over 4 spaces
            ' gives a step of 3.1.
            Dim step1 As Double = kerbLen / pTypeGeomCount
            ' Only the inner dividers are drawn, at i·step1. With 4 spaces that is 3 lines at 3.1,
            ' 6.2 and 9.3.
            For i As Integer = 1 To pTypeGeomCount - 1
                Dim p As Point3d = kerb.GetPointAtDist(i * step1)
                ' Each stall line is as long as the first direction line.
                Dim v As Vector3d = stallDir(kerb, p, relAngle) * dirVec.Length
                addDispEnt(TrAct, AcadDoc, New Line(p, p + v), layerID)
            Next
            Dim ms As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
            Dim paths As String() = HMapVerkDB.HMapVerkDBMain.getHMapVerkehrSymbPaths
            ' Fahrzeugsymbol je Platz (Mitte des Platzes, in Richtung der Stellplatzlinie)
            Dim fzgFile As String = If(pTypeGeomSymbol <> "", BlockNameToFullName(TrAct, AcadDoc, pTypeGeomSymbol, paths, True), "")
            If Not String.IsNullOrEmpty(fzgFile) Then
                For i As Integer = 0 To pTypeGeomCount - 1
                    ' Each vehicle sits at the middle of its space along the kerb, half a stall
                    ' length out from it. It is rotated to the stall direction at scale 1.
                    Dim p As Point3d = kerb.GetPointAtDist((i + 0.5) * step1)
                    Dim v As Vector3d = stallDir(kerb, p, relAngle)
                    Dim id As ObjectId = BlockRefInsert(TrAct, AcadDoc, ms, fzgFile, p + v * dirVec.Length / 2, layerID, New Scale3d(1), angleOf(v), True)
                    If id.IsValid Then pDispLines.Add(id)
                Next
            End If
            ' Anzahlblock: frühere Lage oder Mitte der Fläche
            Dim anzFile As String = If(pTypeGeomSymbol2 <> "", BlockNameToFullName(TrAct, AcadDoc, pTypeGeomSymbol2.Replace(".DWG", "").Replace(".dwg", ""), paths, True), "")
            If Not String.IsNullOrEmpty(anzFile) Then
                Dim pm As Point3d = kerb.GetPointAtDist(kerbLen / 2)
                ' The default position is half a stall length out from the kerb midpoint.
                Dim pos As Point3d = If(pPreviousPos_FzgAnzahl_IsCached, pPreviousPos_FzgAnzahl, pm + stallDir(kerb, pm, relAngle) * dirVec.Length / 2)
                ' The count block is placed unrotated, at scale pTypePlatzAnzahlBlockScale.
                Dim id As ObjectId = BlockRefInsert(TrAct, AcadDoc, ms, anzFile, pos, layerID, New Scale3d(pTypePlatzAnzahlBlockScale), 0.0, True)
                If id.IsValid Then
                    Dim br As BlockReference = TrAct.GetObject(id, OpenMode.ForWrite)
                    ' The ANZAHL attribute receives the number of spaces just computed.
                    BlockRefSetAttValue(TrAct, br.AttributeCollection, "ANZAHL", pTypeGeomCount.ToString, False, False)
                    pDispLines.Add(id)
                End If
            End If
            Return pDispLines.Count > 0
        End Function

        ''' <summary>
        ''' Returns the direction in the XY plane in the range -π..π, ignoring Z.
        ''' </summary>
        Private Shared Function angleOf(ByVal v As Vector3d) As Double
            Return Math.Atan2(v.Y, v.X)
        End Function
        ''' <summary>Einheitsvektor der Stellplatzlinie am Punkt P der Gehsteigkante (Tangente um RelAngle gedreht)</summary>
        Private Shared Function stallDir(ByVal Kerb As Curve, ByVal P As Point3d, ByVal RelAngle As Double) As Vector3d
            ' The kerb tangent at P, rotated by RelAngle, is returned as a unit vector with Z = 0.
            Dim a As Double = angleOf(Kerb.GetFirstDerivative(P)) + RelAngle
            Return New Vector3d(Math.Cos(a), Math.Sin(a), 0)
        End Function

    End Class
End Class
