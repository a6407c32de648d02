Imports System.ComponentModel
Imports System.Globalization
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry


Partial Public Class HMapObjects
    ''' <summary>
    ''' HMap-Punkt: Blockreferenz eines Symbols der Bibliothek (Type2Block). Die Eigenschaften (PNR, HOEHE, KGNR, LCODE,
    ''' DATUM, ... und HOEHE_Visible, PNR_Visible, HOEHE_DecPlaces) stehen in den XDaten "HMapPoint$Handle" (Key) der Blockreferenz
    ''' (Aufbau siehe ISHXData: feste Positionen 0-14, ab 15 "Name:Wert") und werden über die Attributvorlagen des
    ''' Symbols in die Attribute geschrieben. Ohne XDaten werden sie aus den Attributtexten gelesen.
    ''' </summary>
    Partial Public Class HMapBlock

        ''' <summary>Symboldefinition aus der Bibliothek (Nothing für einen Block, der nicht in der Bibliothek ist).</summary>
        Friend pBlock As Type2Block
        ''' <summary>
        ''' Block name as read from the reference, or as set by replaceBlock. saveCacheData compares
        ''' pName against it, ignoring case, and swaps the symbol when they differ.
        ''' </summary>
        Private pBlockName As String = ""
        Private pPosition As Point3d = Point3d.Origin
        ''' <summary>
        ''' Symbol scale without the plan-scale factor. The block reference itself carries this
        ''' value times planScaleFactor, e.g. 1.0 here with a plan scale of 500 gives a reference
        ''' scale of 0.5.
        ''' </summary>
        Private pPntSymbScale As Double = 1
        ''' <summary>
        ''' Scale as last read or saved. saveCacheData rescales the reference only when
        ''' pPntSymbScale differs from it by more than 1e-9, so an untouched scale never rewrites
        ''' the block's scale factors.
        ''' </summary>
        Private pPntSymbScaleRead As Double = 1
        ''' <summary>Eigenschaften des Punktes (Name ohne Beachtung der Groß/Kleinschreibung).</summary>
        Private ReadOnly pValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Holds only the attributes that got a template in readAttRefs. Attributes without one are
        ''' never tracked and never written back by saveCacheData.
        ''' </summary>
        Private ReadOnly pAttRefs As New List(Of TORTERIOAttRef)

        ' Eigenschaften auf den festen XDaten-Positionen 1-14 (Reihenfolge wie ISHXData); "" = Position ohne Eigenschaft
        Private Shared ReadOnly pXDSlotProps() As String = {"", "PNR", "", "", "HOEHE", "POINTDESC", "CODE", "DBID", "",
                                                           "HOEHE_Visible", "HOEHE_DecPlaces", "PNR_Visible", "KGNR", "DKMTAGSTRING", "LCODE"}

        Public Sub New(ByVal ObjID As ObjectId)
            ' The third argument joins the XData application name, the separator and the handle of
            ' the reference. Each block reference therefore carries its XData under its own name,
            ' which readXData and writeXData use as Key.
            MyBase.New(GetType(HMapBlock), ObjID, HMapPoint_XDataAppName & HMapSig_Sep & ObjID.Handle.ToString)
        End Sub

        ''' <summary>Für abgeleitete Klassen ohne eigene Blockreferenz.</summary>
        Protected Sub New()
            MyBase.New(GetType(HMapBlock))
        End Sub

#Region "Properties"
        ''' <summary>Eigenschaft des Punktes; das Lesen einer für das Symbol nicht definierten Eigenschaft löst eine Ausnahme aus.</summary>
        Default Public Property Item(ByVal PropName As String) As Object
            Get
                ' The name is trimmed, and pValues ignores case, so " pnr" finds "PNR". A Nothing
                ' name or a property the symbol lacks falls through to the exception.
                If PropName IsNot Nothing AndAlso pValues.ContainsKey(PropName.Trim) Then Return pValues(PropName.Trim)
                Throw New ArgumentException("Eigenschaft '" & PropName & "' ist für Symbol '" & pBlockName & "' nicht definiert")
            End Get
            Set(value As Object)
                ' Unlike the getter, the setter accepts any name, so a property not defined by the
                ' symbol is added rather than rejected.
                Dim sName As String = PropName.Trim
                ' Flags are coerced to their stored types: names ending in _VISIBLE become Boolean
                ' and names ending in _DECPLACES become Integer. Any other Nothing becomes "".
                ' writeXData and readAttValues rely on these types.
                If sName.ToUpper.EndsWith("_VISIBLE") Then
                    value = CBool(value)
                ElseIf sName.ToUpper.EndsWith("_DECPLACES") Then
                    value = CInt(value)
                ElseIf value Is Nothing Then
                    value = ""
                End If
                ' An existing key keeps its original spelling because the dictionary ignores case.
                ' A new name is stored upper-case, e.g. "lcode2" becomes "LCODE2", matching how
                ' readXData stores unknown names.
                If Not pValues.ContainsKey(sName) Then sName = sName.ToUpper
                pValues(sName) = value
                isChanged = True
            End Set
        End Property

        <Category("Punkt")>
        <DisplayName("X")>
        Public ReadOnly Property PntX As Double
            Get
                Return pPosition.X
            End Get
        End Property

        <Category("Punkt")>
        <DisplayName("Y")>
        Public ReadOnly Property PntY As Double
            Get
                Return pPosition.Y
            End Get
        End Property

        ''' <summary>Höhe des Punktes: die Eigenschaft HOEHE (wenn das Symbol eine Zahl als Höhe hat), sonst Z des Einfügepunktes.</summary>
        <Category("Punkt")>
        <DisplayName("Z")>
        Public ReadOnly Property PntZ As Double
            Get
                Dim h As Double
                If pValues.ContainsKey("HOEHE") AndAlso toDouble(pValues("HOEHE"), h) Then Return h
                Return pPosition.Z
            End Get
        End Property

        ''' <summary>Punktnummer mit Katastralgemeinde: "PNR@KGNR" (ohne KGNR nur PNR).</summary>
        <Category("Punkt")>
        <DisplayName("Punktnummer")>
        Public ReadOnly Property PNrFull As String
            Get
                Dim sKg As String = getValueStr("KGNR")
                ' The "@" suffix is added only when both parts are present, e.g. PNR "12" and KGNR
                ' "5" give "12@5". A KGNR without a PNR yields "".
                Return PNrSingle & If(sKg.Length > 0 AndAlso PNrSingle.Length > 0, "@" & sKg, "")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property PNrSingle As String
            Get
                Return getValueStr("PNR")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property PNrSortStr As String
            Get
                ' The sort key is built from the full number, so the KG suffix takes part in the
                ' ordering.
                Return PnrToSortStr(PNrFull)
            End Get
        End Property

        <Category("Punkt")>
        <DisplayName("Symbol")>
        Public ReadOnly Property BlockName As String
            Get
                Return pBlockName
            End Get
        End Property

        ''' <summary>Code (Linien-/Punktcode der Vermessung), Eigenschaft LCODE.</summary>
        <Browsable(False)>
        Public ReadOnly Property LCodeInternal As String
            Get
                Return getValueStr("LCODE")
            End Get
        End Property

        ''' <summary>Punktcode, Eigenschaft CODE.</summary>
        <Browsable(False)>
        Public ReadOnly Property CodeInternal As String
            Get
                Return getValueStr("CODE")
            End Get
        End Property

        ''' <summary>
        ''' The includes_ properties test key presence only. A key exists when the symbol defines
        ''' the property (initValues), or when XData or readAttValues added it. The value itself may
        ''' still be "".
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property includes_PNR As Boolean
            Get
                Return pValues.ContainsKey("PNR")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property includes_HOEHE As Boolean
            Get
                Return pValues.ContainsKey("HOEHE")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property includes_GNR As Boolean
            Get
                Return pValues.ContainsKey("GNR")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property includes_GNRUNR As Boolean
            Get
                Return pValues.ContainsKey("GNRUNR")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property includes_HoeheMin As Boolean
            Get
                Return pValues.ContainsKey("HOEHE_MIN")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property includes_HoeheMax As Boolean
            Get
                Return pValues.ContainsKey("HOEHE_MAX")
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property isDkmNutzung As Boolean
            Get
                ' A block outside the library (pBlock is Nothing) is never treated as a DKM use.
                Return pBlock IsNot Nothing AndAlso pBlock.IsDkmNutzung
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property SymbScaleToPlanscale As Boolean
            Get
                ' This flag decides whether planScaleFactor applies the plan scale at all.
                Return pBlock IsNot Nothing AndAlso pBlock.ScaleToPlanscale > 0
            End Get
        End Property

        ''' <summary>
        ''' Symbolmaßstab. Die Blockreferenz hat den Maßstab PntSymbScale, bei Symbolen mit Planmaßstab PntSymbScale * Planmaßstab/1000.
        ''' </summary>
        <Category("Punkt")>
        <DisplayName("Symbolmaßstab")>
        Public Property PntSymbScale As Double
            Get
                Return pPntSymbScale
            End Get
            Set(value As Double)
                ' Zero or negative values are ignored silently, so the scale and isChanged stay as
                ' they were.
                If value > 0 Then
                    pPntSymbScale = value
                    isChanged = True
                End If
            End Set
        End Property
#End Region

#Region "Shared"
        ''' <summary>
        ''' Sortierbare Form einer Punktnummer: Großbuchstaben, jede Ziffernfolge auf 12 Stellen mit Nullen aufgefüllt
        ''' (z.B. "p9" = "P000000000009", damit "P9" vor "P10" steht).
        ''' </summary>
        Public Shared Function PnrToSortStr(ByVal Pnr As String) As String
            ' Nothing yields "", which sorts before any number.
            If Pnr Is Nothing Then Return ""
            Dim s As String = Pnr.Trim.ToUpper
            Dim sb As New Text.StringBuilder
            Dim i As Integer = 0
            While i < s.Length
                ' Only ASCII digits start a numeric run. Every other character, including
                ' separators, is copied upper-cased in place.
                If s(i) >= "0"c AndAlso s(i) <= "9"c Then
                    Dim j As Integer = i
                    While j < s.Length AndAlso s(j) >= "0"c AndAlso s(j) <= "9"c
                        j += 1
                    End While
                    ' Leading zeros are removed before padding, so "007" and "7" give the same
                    ' key. PadLeft never shortens, so a run longer than 12 digits keeps its full
                    ' length and can sort out of order against shorter runs.
                    Dim sDigits As String = s.Substring(i, j - i).TrimStart("0"c)
                    sb.Append(sDigits.PadLeft(12, "0"c))
                    i = j
                Else
                    sb.Append(s(i))
                    i += 1
                End If
            End While
            Return sb.ToString
        End Function

        ''' <summary>Koordinaten eines HMap-Punktes mit seiner Höhe (PntZ); für andere Blöcke der Einfügepunkt.</summary>
        Public Shared Function getHMapBlockCoords(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal ObjID As ObjectId) As Point3d
            Dim bl As New HMapBlock(ObjID)
            ' A successful cache read gives X and Y of the insertion point with PntZ, so a numeric
            ' HOEHE replaces the drawing Z.
            If bl.getCacheData(TrAct) Then Return New Point3d(bl.PntX, bl.PntY, bl.PntZ)
            ' When the cache read fails, a plain block reference still returns its insertion
            ' point. Any other object yields the origin.
            Dim ent As BlockReference = TryCast(TrAct.GetObject(ObjID, OpenMode.ForRead), BlockReference)
            If ent IsNot Nothing Then Return ent.Position
            Return Point3d.Origin
        End Function
#End Region

#Region "Cache"
        ''' <summary>Liest Symbol, Lage, Maßstab, Eigenschaften und Attribute der Blockreferenz.</summary>
        Public Overloads Function getCacheData(ByRef TrAct As Transaction) As Boolean
            ' The cache is marked invalid first, so any early return leaves CacheValuesOK False,
            ' and saveCacheData then refuses to write.
            CacheValuesOK = False
            pValues.Clear()
            pAttRefs.Clear()
            If Not MyBase.getCacheData(TrAct) Then Return False
            Dim br As BlockReference = TryCast(TrAct.GetObject(pObjID, OpenMode.ForRead), BlockReference)
            If br Is Nothing Then Return False

            pBlockName = TORTERIOAcadConn.TORTERIOAcTools.getBlockName(TrAct, br, True)
            pName = pBlockName
            ' The lookup yields Nothing for a block that is not in the library. Later steps then
            ' find no properties or templates.
            pBlock = HMapSymbols.getPointDef(pBlockName)
            pPosition = br.Position
            ' Order matters here. initValues must fill pValues before readAttRefs, which builds
            ' fallback templates only for tags that are existing keys. It must also come before
            ' readXData, which sets _Visible and _DecPlaces only on existing keys.
            initValues()
            readAttRefs(TrAct, br)

            Dim XDScale As Double = 0
            ' XData takes precedence. Attribute texts are read only for references without XData
            ' under Key, e.g. freshly inserted symbols.
            If Not readXData(br, XDScale) Then readAttValues()
            ' A stored XData scale wins. Otherwise the X scale of the reference is divided by the
            ' plan factor, e.g. 0.5 at plan scale 500 gives 1.0. If neither is positive, the
            ' previous pPntSymbScale stays.
            If XDScale > 0 Then
                pPntSymbScale = XDScale
            ElseIf br.ScaleFactors.X > 0 Then
                pPntSymbScale = br.ScaleFactors.X / planScaleFactor()
            End If
            ' This sets the baseline for the change test in saveCacheData.
            pPntSymbScaleRead = pPntSymbScale

            isChanged = False
            CacheValuesOK = True
            Return True
        End Function

        Public Overloads Overrides Function getCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            ' The document argument is not used; reading needs only the transaction.
            Return getCacheData(TrAct)
        End Function

        Public Overloads Function saveCacheData(ByRef TrAct As Transaction) As Boolean
            ' Both short overloads save with BlRefScaleIsDefinitive False, so a changed
            ' PntSymbScale is pushed onto the reference.
            Return saveCacheData(TrAct, False)
        End Function

        Public Overloads Overrides Function saveCacheData(ByRef TrAct As Transaction, ByRef AcadDoc As Document) As Boolean
            Return saveCacheData(TrAct, False)
        End Function

        ''' <summary>
        ''' Schreibt den Punkt in die Zeichnung: Symbol (Name), Maßstab, Layer, XDaten und Attribute.
        ''' BlRefScaleIsDefinitive: der Maßstab der Blockreferenz wurde schon gesetzt und gilt; PntSymbScale wird daraus bestimmt.
        ''' </summary>
        Public Overloads Function saveCacheData(ByRef TrAct As Transaction, ByVal BlRefScaleIsDefinitive As Boolean) As Boolean
            ' Saving requires a prior successful getCacheData and a live, non-erased object id.
            If Not CacheValuesOK OrElse TrAct Is Nothing OrElse Not pObjID.IsValid OrElse pObjID.IsErased Then Return False
            Try
                Dim br As BlockReference = TryCast(TrAct.GetObject(pObjID, OpenMode.ForWrite), BlockReference)
                If br Is Nothing Then Return False

                ' Symbol tauschen
                If pName IsNot Nothing AndAlso pName.Trim.Length > 0 AndAlso String.Compare(pName.Trim, pBlockName, True) <> 0 Then
                    ' A failed swap returns before any scale, XData or attribute is written.
                    If Not replaceBlock(TrAct, br, pName.Trim) Then Return False
                End If

                ' Maßstab
                If BlRefScaleIsDefinitive Then
                    ' The reference scale was set elsewhere, so PntSymbScale is derived from it
                    ' instead, e.g. X scale 0.5 at plan scale 500 gives 1.0.
                    If br.ScaleFactors.X > 0 Then pPntSymbScale = br.ScaleFactors.X / planScaleFactor()
                ElseIf Math.Abs(pPntSymbScale - pPntSymbScaleRead) > 0.000000001 Then
                    ' The reference is rescaled only when the symbol scale changed, e.g. 2.0 at
                    ' plan scale 500 becomes a reference scale of 1.0.
                    TORTERIOAcadConn.TORTERIOAcTools.BlockRefScale(TrAct, br, pPntSymbScale * planScaleFactor())
                End If
                pPntSymbScaleRead = pPntSymbScale

                MyBase.saveCacheData(TrAct)
                ' XData is written before the attributes, and both read the same pValues.
                writeXData(TrAct, br)
                For Each att As TORTERIOAttRef In pAttRefs
                    att.setAttValues(TrAct, Me)
                Next
                ' Position is re-read from the reference after the swap and rescale.
                pPosition = br.Position
                isChanged = False
                Return True
            Catch ex As Exception
                ' The error is reported with the hex handle and False is returned. The caller's
                ' transaction is not aborted here.
                MessageAdd("Punkt (Handle: &h" & pObjID.Handle.ToString & ") konnte nicht gespeichert werden",
                           "TORTERIO.HMap.HMapObjects.HMapBlock.saveCacheData", ex, MsgTypes.Err, False, Nothing)
                Return False
            End Try
        End Function
#End Region

#Region "private Functions"
        Private Function getValueStr(ByVal PropName As String) As String
            ' A missing key or a Nothing value gives "". Other values pass through valueToString
            ' and are trimmed.
            If Not pValues.ContainsKey(PropName) OrElse pValues(PropName) Is Nothing Then Return ""
            Return valueToString(pValues(PropName)).Trim
        End Function

        ''' <summary>Text eines Wertes für XDaten: Datum als yyyy-MM-dd, Zahlen mit Punkt.</summary>
        Private Shared Function valueToString(ByVal value As Object) As String
            If value Is Nothing Then Return ""
            ' Dates and floating-point numbers use the invariant culture, so 412.5 is written as
            ' "412.5" whatever the locale. Integers and Booleans use their default ToString.
            If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            If TypeOf value Is Double OrElse TypeOf value Is Single OrElse TypeOf value Is Decimal Then Return Convert.ToString(value, CultureInfo.InvariantCulture)
            Return value.ToString
        End Function

        ''' <summary>Zahl aus einem Wert (Zahl oder Text mit Punkt oder Komma); False für Leeres und Text.</summary>
        Private Shared Function toDouble(ByVal value As Object, ByRef Result As Double) As Boolean
            If value Is Nothing Then Return False
            ' Numeric boxed types convert directly. Anything else is parsed as text.
            If TypeOf value Is Double OrElse TypeOf value Is Single OrElse TypeOf value Is Integer OrElse TypeOf value Is Decimal OrElse
               TypeOf value Is Short OrElse TypeOf value Is Long Then
                Result = CDbl(value)
                Return True
            End If
            ' Commas are turned into points before the invariant parse, so "412,5" parses.
            ' "1.234,5" becomes "1.234.5" and fails, as do empty text and Nothing.
            Return Double.TryParse(value.ToString.Trim.Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, Result)
        End Function

        ''' <summary>Faktor des Planmaßstabs (Planmaßstab/1000) für Symbole mit ScaleToPlanscale, sonst (und bei Beschriftungsmaßstäben) 1.</summary>
        Private Function planScaleFactor() As Double
            ' Annotative scaling, a missing plan scale or a symbol without ScaleToPlanscale all
            ' give 1. Otherwise plan scale 500 gives 0.5.
            If SymbScaleToPlanscale AndAlso AppGlobal.HMapDWGMassstab > 0 AndAlso Not F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                Return AppGlobal.HMapDWGMassstab / 1000
            End If
            Return 1
        End Function

        ''' <summary>Eigenschaften des Symbols mit ihren Vorgaben (Text leer, sichtbar, Nachkommastellen der Höhe aus ihrem Format).</summary>
        Private Sub initValues()
            ' A block outside the library gets no predefined properties. Only XData or matching
            ' attributes can fill pValues.
            If pBlock Is Nothing Then Return
            For Each prp As Type2BlockProperties In pBlock.Properties
                ' Every property of the symbol starts as "". Existing keys are left alone, so
                ' replaceBlock keeps earlier values.
                If Not pValues.ContainsKey(prp.PropName) Then pValues.Add(prp.PropName, "")
            Next
            ' Visibility flags default to shown, and only for properties the symbol has.
            If pValues.ContainsKey("PNR") AndAlso Not pValues.ContainsKey("PNR_Visible") Then pValues.Add("PNR_Visible", True)
            If pValues.ContainsKey("HOEHE") Then
                If Not pValues.ContainsKey("HOEHE_Visible") Then pValues.Add("HOEHE_Visible", True)
                If Not pValues.ContainsKey("HOEHE_DecPlaces") Then
                    Dim decPl As Integer = -1
                    ' Decimal places come from the symbol's own HOEHE property definition, or -1
                    ' when the symbol has none.
                    If pBlock.Properties.Contains("TORTERIOKey_HOEHE") Then decPl = CType(pBlock.Properties("TORTERIOKey_HOEHE"), Type2BlockProperties).PropDecPlaces
                    pValues.Add("HOEHE_DecPlaces", decPl)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Attribute der Blockreferenz mit ihrer Vorlage. Die Vorlage gehört zum Tag der Attributdefinition (das Tag der
        ''' Referenz kann selbst aus einer Vorlage stammen): zuerst nach dem Tag der Referenz, dann nach der Position.
        ''' Ein Attribut ohne Vorlage, dessen Tag eine Eigenschaft des Symbols ist, zeigt diese Eigenschaft.
        ''' </summary>
        Private Sub readAttRefs(ByRef TrAct As Transaction, ByVal br As BlockReference)
            pAttRefs.Clear()
            If br.AttributeCollection Is Nothing OrElse br.AttributeCollection.Count = 0 Then Return
            ' Constant definitions have no attribute reference, so leaving them out lets index i
            ' match a definition to the reference at the same position.
            Dim defTags As New List(Of String)
            Dim btr As BlockTableRecord = TryCast(TrAct.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            If btr IsNot Nothing AndAlso btr.HasAttributeDefinitions Then
                For Each entId As ObjectId In btr
                    Dim ad As AttributeDefinition = TryCast(TrAct.GetObject(entId, OpenMode.ForRead), AttributeDefinition)
                    If ad IsNot Nothing AndAlso Not ad.Constant Then defTags.Add(ad.Tag)
                Next
            End If
            ' i counts every entry of the attribute collection, including erased or unreadable
            ' ones, so positions stay aligned with defTags.
            Dim i As Integer = 0
            For Each attId As ObjectId In br.AttributeCollection
                If attId.IsValid AndAlso Not attId.IsErased Then
                    Dim ar As AttributeReference = TryCast(TrAct.GetObject(attId, OpenMode.ForRead), AttributeReference)
                    If ar IsNot Nothing Then
                        Dim tmpl As Type2BlockAttributes = Nothing
                        If pBlock IsNot Nothing Then
                            tmpl = pBlock.getAttribute(ar.Tag)
                            ' When the reference tag is unknown, the tag of the definition at the
                            ' same position is tried, e.g. when the drawn tag was itself produced
                            ' from a template.
                            If tmpl Is Nothing AndAlso i < defTags.Count Then tmpl = pBlock.getAttribute(defTags(i))
                        End If
                        ' This builds a plain template for a tag that names a property, e.g. tag
                        ' "LCODE" gives "LCODE;LCODE;<LCODE>;0" so the attribute shows that
                        ' property. Flag tags are excluded.
                        If tmpl Is Nothing AndAlso pValues.ContainsKey(ar.Tag) AndAlso Not ar.Tag.ToUpper.EndsWith("_VISIBLE") AndAlso Not ar.Tag.ToUpper.EndsWith("_DECPLACES") Then
                            tmpl = New Type2BlockAttributes(ar.Tag & ";" & ar.Tag & ";<" & ar.Tag.ToUpper & ">;0")
                        End If
                        If tmpl IsNot Nothing Then pAttRefs.Add(New TORTERIOAttRef(ar, tmpl))
                    End If
                End If
                i += 1
            Next
        End Sub

        ''' <summary>Eigenschaften aus den Attributtexten (für Punkte ohne XDaten, z.B. neu eingefügte Symbole).</summary>
        Private Sub readAttValues()
            ' The loop works on a snapshot of the keys because it assigns into pValues while
            ' iterating.
            For Each sName As String In pValues.Keys.ToList
                If sName.ToUpper.EndsWith("_VISIBLE") OrElse sName.ToUpper.EndsWith("_DECPLACES") Then Continue For
                For Each att As TORTERIOAttRef In pAttRefs
                    ' Every attribute whose template uses the property is read. If several do, the
                    ' last non-empty text wins.
                    If att.usesProp(sName) Then
                        Dim sVal As String = att.getPropValue(sName).Trim
                        ' die Vorgabetexte der Symbolzeichnung ("PNUM", "KGNR") gelten als leer
                        If sVal.Length > 0 AndAlso sVal <> "PNUM" AndAlso sVal <> "KGNR" Then pValues(sName) = sVal
                        ' The flag takes the attribute's shown state, which requires Visible and
                        ' not Invisible.
                        If pValues.ContainsKey(sName & "_Visible") Then pValues(sName & "_Visible") = att.AttVisible
                    End If
                Next
            Next
        End Sub

        ''' <summary>Eigenschaften aus den XDaten unter dem Key; False, wenn der Block keine hat. XDScale: gespeicherter Symbolmaßstab.</summary>
        Private Function readXData(ByVal br As BlockReference, ByRef XDScale As Double) As Boolean
            ' Without XData under Key, False sends getCacheData to readAttValues instead.
            Dim rb As ResultBuffer = br.GetXDataForApplication(Key)
            If rb Is Nothing Then Return False
            Dim tvs() As TypedValue = rb.AsArray
            ' Entry 0 holds the application name and is skipped.
            For i As Integer = 1 To tvs.GetUpperBound(0)
                Dim xd As New ISHXData(br, i, tvs(i))
                ' Positions up to 14 map to fixed names. Later entries supply their own name from
                ' "Name:Wert".
                Dim sName As String = If(i < pXDSlotProps.Length, pXDSlotProps(i), xd.Key)
                Dim sVal As String = xd.ValueStr
                ' Position 8 holds the symbol scale, parsed in the current culture. Non-positive
                ' values leave XDScale at 0.
                If i = 8 Then
                    Dim sc As Double
                    If Double.TryParse(sVal, NumberStyles.Float, CultureInfo.CurrentCulture, sc) AndAlso sc > 0 Then XDScale = sc
                ElseIf sName.Length = 0 Then
                    Continue For
                ElseIf sName.ToUpper.EndsWith("_VISIBLE") Then
                    ' Flags are set only for keys initValues created. Any non-zero number counts
                    ' as True.
                    If pValues.ContainsKey(sName) Then pValues(sName) = (Val(sVal) <> 0)
                ElseIf sName.ToUpper.EndsWith("_DECPLACES") Then
                    If pValues.ContainsKey(sName) Then pValues(sName) = CInt(Val(sVal))
                ElseIf sName = "HOEHE" Then
                    Dim h As Double
                    ' A real entry becomes a Double. Text is kept unless it is empty while the key
                    ' already exists.
                    If tvs(i).TypeCode = DxfCode.ExtendedDataReal AndAlso Double.TryParse(sVal, NumberStyles.Float, CultureInfo.CurrentCulture, h) Then
                        pValues(sName) = h
                    ElseIf sVal.Trim.Length > 0 OrElse Not pValues.ContainsKey(sName) Then
                        pValues(sName) = sVal
                    End If
                ElseIf sVal.Length > 0 OrElse pValues.ContainsKey(sName) Then
                    pValues(If(pValues.ContainsKey(sName), sName, sName.ToUpper)) = sVal
                End If
            Next
            Return True
        End Function

        ''' <summary>Schreibt die Eigenschaften als XDaten unter dem Key (Aufbau wie ISHXData).</summary>
        Private Sub writeXData(ByRef TrAct As Transaction, ByVal br As BlockReference)
            ' The application name is registered before it is used as the XData name.
            HMapValis.VDocument.registerEEDAppNames_ValisDataIndividuell(br.Database, TrAct, Key)

            Dim tvs As New List(Of TypedValue) From {New TypedValue(DxfCode.ExtendedDataRegAppName, Key)}
            ' Slots 1 to 14 are written in the same order readXData expects them.
            For i As Integer = 1 To pXDSlotProps.GetUpperBound(0)
                Dim sName As String = pXDSlotProps(i)
                Select Case i
                    ' X, Y and the symbol scale are always written as reals from the cached
                    ' fields, not from pValues.
                    Case 2 : tvs.Add(New TypedValue(DxfCode.ExtendedDataReal, pPosition.X))
                    Case 3 : tvs.Add(New TypedValue(DxfCode.ExtendedDataReal, pPosition.Y))
                    Case 8 : tvs.Add(New TypedValue(DxfCode.ExtendedDataReal, pPntSymbScale))
                    Case 4
                        Dim h As Double
                        ' A numeric HOEHE is written as a real, e.g. "412,5" gives 412.5. Other
                        ' text is kept as a string.
                        If pValues.ContainsKey(sName) AndAlso toDouble(pValues(sName), h) Then
                            tvs.Add(New TypedValue(DxfCode.ExtendedDataReal, h))
                        Else
                            tvs.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, getValueStr(sName)))
                        End If
                    Case 9, 11
                        ' A missing flag counts as visible and is written as 1.
                        Dim vis As Boolean = Not pValues.ContainsKey(sName) OrElse CBool(pValues(sName))
                        tvs.Add(New TypedValue(DxfCode.ExtendedDataInteger16, CShort(If(vis, 1, 0))))
                    Case 10
                        ' Missing decimal places are written as -1, the same default initValues
                        ' uses.
                        tvs.Add(New TypedValue(DxfCode.ExtendedDataInteger16, CShort(If(pValues.ContainsKey(sName), pValues(sName), -1))))
                    Case Else
                        tvs.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, getValueStr(sName)))
                End Select
            Next
            ' weitere Eigenschaften ab Position 15 als "Name:Wert"
            For Each kvp As KeyValuePair(Of String, Object) In pValues
                ' Every key not in the slot table is appended as "Name:Wert". The case-insensitive
                ' match keeps slot properties from being written twice.
                If Array.FindIndex(pXDSlotProps, Function(s) String.Compare(s, kvp.Key, True) = 0) < 0 Then
                    tvs.Add(New TypedValue(DxfCode.ExtendedDataAsciiString, kvp.Key & ":" & valueToString(kvp.Value)))
                End If
            Next
            ' This replaces the XData under Key with the rebuilt buffer.
            br.XData = New ResultBuffer(tvs.ToArray)
        End Sub

        ''' <summary>
        ''' Tauscht das Symbol der Blockreferenz gegen den Block BlName (aus der Bibliothek geladen, wenn die Zeichnung ihn
        ''' nicht hat); die Attribute kommen aus der neuen Definition, die Eigenschaften bleiben.
        ''' </summary>
        Private Function replaceBlock(ByRef TrAct As Transaction, ByVal br As BlockReference, ByVal BlName As String) As Boolean
            Dim db As Database = br.Database
            Dim bt As BlockTable = CType(TrAct.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim newDef As Type2Block = HMapSymbols.getPointDef(BlName)
            ' The library drawing is loaded only when the drawing lacks the block.
            If Not bt.Has(BlName) Then
                ' With no library entry or no file, an error is reported and the reference stays
                ' unchanged.
                If newDef Is Nothing OrElse Not IO.File.Exists(newDef.BlockFullName) Then
                    MessageAdd("Symbol '" & BlName & "' ist weder in der Zeichnung noch in der Symbolbibliothek",
                               "TORTERIO.HMap.HMapObjects.HMapBlock.replaceBlock", Nothing, MsgTypes.Err, False, Nothing)
                    Return False
                End If
                Using srcDb As New Database(False, True)
                    ' The library drawing is read into a side database without a document, then
                    ' inserted as a block definition named BlName.
                    srcDb.ReadDwgFile(newDef.BlockFullName, IO.FileShare.Read, True, "")
                    db.Insert(BlName, srcDb, True)
                End Using
            End If
            Dim btrId As ObjectId = bt(BlName)

            ' The old attributes belong to the old definition and are erased before the swap.
            For Each attId As ObjectId In br.AttributeCollection
                If attId.IsValid AndAlso Not attId.IsErased Then TrAct.GetObject(attId, OpenMode.ForWrite).Erase()
            Next
            br.BlockTableRecord = btrId
            Dim btr As BlockTableRecord = CType(TrAct.GetObject(btrId, OpenMode.ForRead), BlockTableRecord)
            If btr.HasAttributeDefinitions Then
                For Each entId As ObjectId In btr
                    Dim ad As AttributeDefinition = TryCast(TrAct.GetObject(entId, OpenMode.ForRead), AttributeDefinition)
                    If ad Is Nothing OrElse ad.Constant Then Continue For
                    Dim ar As New AttributeReference()
                    ' Each non-constant definition gets a new reference, placed through the block
                    ' transform and starting with the definition's default text.
                    ar.SetAttributeFromBlock(ad, br.BlockTransform)
                    ar.TextString = ad.TextString
                    ' The attribute must be appended to the reference before it is added to the
                    ' transaction.
                    br.AttributeCollection.AppendAttribute(ar)
                    TrAct.AddNewlyCreatedDBObject(ar, True)
                Next
            End If

            ' The name is taken from the record so it has the drawing's spelling, which avoids a
            ' repeat swap on the next save.
            pBlockName = btr.Name
            pName = pBlockName
            ' pBlock may become Nothing when the block exists only in the drawing.
            pBlock = newDef
            ' Properties of the new symbol are added as empty, and earlier values and keys remain.
            initValues()
            ' Templates are rebuilt so saveCacheData writes into the new attributes.
            readAttRefs(TrAct, br)
            Return True
        End Function
#End Region

        Partial Public Class TORTERIOAttRef

            ''' <summary>Vorlage des Attributs (aus der Symboldefinition).</summary>
            Private pHMapAtt As Type2BlockAttributes
            ''' <summary>
            ''' The id and texts below are a snapshot taken at construction.
            ''' </summary>
            Private pAttObjID As ObjectId = ObjectId.Null
            Private pAttTag As String = ""
            Private pAttValue As String = ""
            Private pAttVisible As Boolean = True

            Public Sub New(ByVal AttRef As AttributeReference, ByVal HMapAtt As Type2BlockAttributes)
                pHMapAtt = HMapAtt
                pAttObjID = AttRef.ObjectId
                pAttTag = If(AttRef.Tag, "")
                pAttValue = If(AttRef.TextString, "")
                ' Invisible is the attribute's own mode (from its definition); Visible is switched by HMap (e.g. HOEHE_Visible).
                pAttVisible = Not AttRef.Invisible
                ' Shown requires both Visible and not Invisible. AttVisible returns this value.
                pAttShown = AttRef.Visible AndAlso Not AttRef.Invisible
            End Sub
            ''' <summary>
            ''' The initializer runs before the constructor body even though it is declared here, so
            ''' the constructor's value is the one kept.
            ''' </summary>
            Private pAttShown As Boolean = True

            ''' <summary>Tag des Attributs in der Zeichnung.</summary>
            Public ReadOnly Property AcadTagString As String
                Get
                    Return pAttTag
                End Get
            End Property

            ''' <summary>Text des Attributs in der Zeichnung.</summary>
            Public ReadOnly Property AcadTextString As String
                Get
                    Return pAttValue
                End Get
            End Property

            Friend ReadOnly Property AttVisible As Boolean
                Get
                    Return pAttShown
                End Get
            End Property

            ''' <summary>True, wenn die Vorlage (Tag oder Text) den Platzhalter der Eigenschaft enthält.</summary>
            Friend Function usesProp(ByVal PropName As String) As Boolean
                ' A property counts as used when its placeholder opens as "<NAME>" or "<NAME|",
                ' compared upper-case. For example, "<HOEHE|...>" uses HOEHE, but "<PNR_Visible>"
                ' does not count for PNR.
                Dim s As String = (pHMapAtt.TagString & " " & pHMapAtt.TextString).ToUpper
                Return s.Contains("<" & PropName.ToUpper & ">") OrElse s.Contains("<" & PropName.ToUpper & "|")
            End Function

        End Class

    End Class
End Class
