Imports System.ComponentModel
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools

Namespace HMapValis

''' <summary>
''' Datensatz einer GIS-Tabelle (V_&lt;ID&gt;_PUNKT, _GRAFIK, _SYMBOL, _BESCH, _HEKTAR, _FLAECHE).
''' Die bearbeitbaren Spalten sind Properties der Klassen, die übrigen Spalten werden schreibgeschützt
''' angezeigt. Geänderte Werte gelangen mit updateDbRowFromProperties in die DataRow (nicht in die DB),
''' drawDispRepObj zeichnet die Darstellung (DispRep) nach den Tabellen des ENVIRONMENT auf den
''' Layer "ValisDispRep_&lt;Layername&gt;_".
''' </summary>
Public Class VDbGisDataRowWrapper : Inherits VDbDataRowWrapper

    ''' <summary>Werte der Properties (Spaltenname -> Wert), aus der Zeile gelesen.</summary>
    Private pValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Copies each column value into pValues. A column with no matching public property (name
    ''' matched case-insensitively), other than "SDO", is also shown as a read-only grid entry.
    ''' </summary>
    Public Sub New(row As System.Data.DataRow, ByRef ObjID As ObjectId, ByRef ParentClassType As Type)
        MyBase.New(row, ObjID, ParentClassType)
        If row IsNot Nothing Then
            ' pID is set only when an ID column exists and holds a value; otherwise it keeps
            ' whatever the base constructor set.
            If row.Table.Columns.Contains("ID") AndAlso Not IsDBNull(row("ID")) Then pID = Convert.ToInt32(row("ID"))
            For Each col As System.Data.DataColumn In row.Table.Columns
                Dim v As Object = row(col)
                ' DBNull becomes Nothing, so the getters fall back to their default values for
                ' empty columns.
                If IsDBNull(v) Then v = Nothing
                pValues(col.ColumnName) = v
                ' Spalten ohne eigene Property (und ohne Geometrie) nur zur Ansicht
                If col.ColumnName.ToUpper <> "SDO" AndAlso Me.GetType.GetProperty(col.ColumnName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase) Is Nothing Then
                    Dim shown As Object = v
                    ' Array values are shown joined with ";", so {1, 2, 3} appears as "1;2;3". The
                    ' value stored in pValues stays the array.
                    If TypeOf v Is Array Then shown = String.Join(";", CType(v, Array).Cast(Of Object))
                    ' The property type is String for text or empty values, and otherwise the
                    ' value's runtime type.
                    AddProperty(col.ColumnName, col.ColumnName, If(TypeOf shown Is String OrElse shown Is Nothing, GetType(String), shown.GetType), "Spalte " & col.ColumnName & " (nur lesen)",
                                shown, "Db-Daten " & TableName, Nothing, Nothing, True)
                End If
            Next
        End If
    End Sub

#Region "Werte"

    ''' <summary>
    ''' Lookup is case-insensitive through the dictionary's comparer. A column missing from the row
    ''' returns Nothing, just like a null column.
    ''' </summary>
    Protected Function getVal(ByVal ColName As String) As Object
        Dim v As Object = Nothing
        pValues.TryGetValue(ColName, v)
        Return v
    End Function

    ''' <summary>
    ''' Nothing gives DefaultVal. Other values are converted with the invariant culture, so the
    ''' string "1.5" becomes 1.5 on any system locale, while a non-numeric string throws.
    ''' </summary>
    Protected Function getDbl(ByVal ColName As String, Optional ByVal DefaultVal As Double = 0) As Double
        Dim v As Object = getVal(ColName)
        If v Is Nothing Then Return DefaultVal
        Return Convert.ToDouble(v, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Same rule as getDbl. A fractional value is rounded by Convert.ToInt32, for example 2.6
    ''' becomes 3.
    ''' </summary>
    Protected Function getInt(ByVal ColName As String, Optional ByVal DefaultVal As Integer = 0) As Integer
        Dim v As Object = getVal(ColName)
        If v Is Nothing Then Return DefaultVal
        Return Convert.ToInt32(v, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' An empty or missing column reads as "", never Nothing.
    ''' </summary>
    Protected Function getStr(ByVal ColName As String) As String
        Dim v As Object = getVal(ColName)
        Return If(v Is Nothing, "", v.ToString)
    End Function

    ''' <summary>
    ''' Only the dictionary changes, and a key may be added that is not a column. The DataRow is
    ''' written only by updateDbRowFromProperties.
    ''' </summary>
    Protected Sub setVal(ByVal ColName As String, ByVal Value As Object)
        pValues(ColName) = Value
    End Sub

#End Region

#Region "Properties"

    <Category("Db-Daten allgemein"), DisplayName("Layer"), Description("Valis-Layer (LAYERTABELLE)"),
        TypeConverter(GetType(ValisEnvironmentContent.EnvSettingsFileItem_LAYERTAB.LayerTabListConverter))>
    Public Property LAYER As Integer
        Get
            ' A missing or null LAYER reads as 0.
            Return getInt("LAYER")
        End Get
        Set(value As Integer)
            setVal("LAYER", value)
        End Set
    End Property

    <Category("Db-Daten allgemein"), DisplayName("Plan"), Description("0/3 Modellbereich, 2 Layout"), [ReadOnly](True)>
    Public ReadOnly Property PLAN As Integer
        Get
            ' Read-only, so its value is never changed through the grid. updateDbRowFromProperties
            ' writes back only what pValues holds.
            Return getInt("PLAN")
        End Get
    End Property

#End Region

#Region "Zurückschreiben / Geometrie"

    ''' <summary>
    ''' Schreibt die Property-Werte in die DataRow zurück (Spalten gleichen Namens).
    ''' </summary>
    Public Overrides Sub updateDbRowFromProperties()
        ' Nothing happens without a row.
        If pRow Is Nothing Then Return
        For Each kvp As KeyValuePair(Of String, Object) In pValues
            ' Keys that setVal added but that are not columns of the table are skipped.
            If Not pRow.Table.Columns.Contains(kvp.Key) Then Continue For
            Dim col As System.Data.DataColumn = pRow.Table.Columns(kvp.Key)
            ' Read-only columns, array columns and the ID column are never written back.
            If col.ReadOnly OrElse col.DataType.IsArray OrElse kvp.Key.ToUpper = "ID" Then Continue For
            ' Nothing becomes DBNull. Other values are converted to the column type with the
            ' invariant culture, so a Double 12.5 goes into a Decimal column as 12.5D.
            Dim newVal As Object = If(kvp.Value Is Nothing, CObj(DBNull.Value), Convert.ChangeType(kvp.Value, col.DataType, Globalization.CultureInfo.InvariantCulture))
            ' A cell is assigned only when its value differs, so unchanged columns are not
            ' touched.
            If Not Object.Equals(pRow(col), newVal) Then pRow(col) = newVal
        Next
    End Sub

    ''' <summary>
    ''' Punktartige Objekte (Block mit X/Y) werden an die neue Lage verschoben, dann wird die Darstellung neu gezeichnet.
    ''' Das GIS-Objekt wird als geändert gekennzeichnet (XData ValisGisBaseChangedFlag, "Geänderte Objekte wählen").
    ''' </summary>
    Public Overrides Sub updateGeomFromProperties(ByRef VDoc As VDocument, ByVal GisEntID As ObjectId, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal DwgScale As Double)
        ' Invalid or erased GIS entities are left alone, and nothing is redrawn.
        If Not GisEntID.IsValid OrElse GisEntID.IsErased Then Return
        Dim gisEnt As Entity = CType(TrAct.GetObject(GisEntID, OpenMode.ForWrite), Entity)
        ' The application name is registered before it is used, because AutoCAD refuses XData
        ' whose application name is not in the RegApp table.
        VDocument.registerEEDAppNames_ValisDataIndividuell(gisEnt.Database, TrAct, ValisEEDAppName_GisBaseDataChangedFlag)
        ' The flag record holds "<TableName>:ID:<ID>", for example "T:ID:42" for table T and ID
        ' 42. Assigning it replaces an earlier record of the same application.
        gisEnt.XData = New ResultBuffer(New TypedValue(1001, ValisEEDAppName_GisBaseDataChangedFlag), New TypedValue(1000, TableName & ":ID:" & ID.ToString))
        ' Only rows with X and Y columns, whose GIS entity is a block reference, are moved. A
        ' missing or null Z gives 0.
        If pRow IsNot Nothing AndAlso pRow.Table.Columns.Contains("X") AndAlso pRow.Table.Columns.Contains("Y") Then
            Dim br As BlockReference = TryCast(TrAct.GetObject(GisEntID, OpenMode.ForWrite), BlockReference)
            If br IsNot Nothing Then
                Dim newPos As New Point3d(getDbl("X"), getDbl("Y"), getDbl("Z"))
                ' Moves the block by the vector from its current to its new position, and only
                ' when the two differ.
                If Not br.Position.IsEqualTo(newPos) Then br.TransformBy(Matrix3d.Displacement(br.Position.GetVectorTo(newPos)))
            End If
        End If
        ' Virtual call, so the subclass for the table type draws the display objects at the
        ' possibly moved block.
        drawDispRepObj(VDoc, GisEntID, TrAct, ModSp, DwgScale)
    End Sub

    ''' <summary>
    ''' Zeichnet die Darstellungselemente zum GIS-Objekt GisEntID; Rückgabe: die neuen Objekte (oder Nothing).
    ''' Die allgemeine GIS-Tabelle hat keine Darstellung.
    ''' </summary>
    Public Overridable Function drawDispRepObj(ByRef VDoc As VDocument, ByVal GisEntID As ObjectId, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal DwgScale As Double) As ObjectIdCollection
        ' The general table only reports that it has no display and returns Nothing. Subclasses
        ' override this.
        TORTERIOMessaging.MessageAdd2("Keine Darstellung für Tabelle '" & TableName & "' (ID " & ID.ToString & ")", Nothing, TORTERIOMessaging.MsgTypes.Valis, False, Nothing)
        Return Nothing
    End Function

#End Region

#Region "Hilfen für die Darstellung"

    ''' <summary>Gültige Maßstabszahl: ohne Angabe (0) der Maßstab der Zeichnung, sonst 1000.</summary>
    Protected Shared Function validScale(ByVal DwgScale As Double) As Double
        ' 0 or less means "use the drawing's scale". If that is not positive either, 1000 is used.
        ' For example, DwgScale 0 with a drawing scale of 500 gives 500.
        If DwgScale <= 0 Then DwgScale = TORTERIO.HMap.AppGlobal.getDwgScale()
        Return If(DwgScale > 0, DwgScale, 1000.0)
    End Function

    ''' <summary>Maßstabszahl (aus validScale) als Text (Maßstabscode der Tabellen), z.B. "500".</summary>
    Protected Shared Function scaleCodeStr(ByVal DwgScale As Double) As String
        ' CInt rounds, so 499.6 becomes "500". The string is the scale key for the ENVIRONMENT
        ' table lookups.
        Return CInt(DwgScale).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Bereich (Modell- oder Papierbereich), in dem das GIS-Objekt liegt.</summary>
    Protected Shared Function getOwnerSpace(ByRef TrAct As Transaction, ByVal GisEntID As ObjectId, ByRef ModSp As BlockTableRecord) As BlockTableRecord
        Dim ent As Entity = CType(TrAct.GetObject(GisEntID, OpenMode.ForRead), Entity)
        ' Reuses the already open ModSp when the entity lives there. Otherwise its owner, for
        ' example a layout, is opened for write so new objects land in the same space.
        If ModSp IsNot Nothing AndAlso ent.BlockId = ModSp.ObjectId Then Return ModSp
        Return CType(TrAct.GetObject(ent.BlockId, OpenMode.ForWrite), BlockTableRecord)
    End Function

    ''' <summary>Kennzeichnet neue Objekte als DispRep des GIS-Objekts (XData "ValisDispRep").</summary>
    Protected Sub markDispRep(ByRef VDoc As VDocument, ByRef TrAct As Transaction, ByVal GisEntID As ObjectId, ByVal Ids As ObjectIdCollection)
        ' A Nothing collection is accepted, since several drawDispRepObj paths may produce none.
        If Ids Is Nothing Then Return
        For Each id As ObjectId In Ids
            ' Invalid or erased ids are skipped. Each remaining object is tagged with the GIS
            ' entity's handle and the row values.
            If id.IsValid AndAlso Not id.IsErased Then
                Dim ent As Entity = CType(TrAct.GetObject(id, OpenMode.ForWrite), Entity)
                VDoc.saveDispRepValuesToEntity(TrAct, ent, GisEntID.Handle, pRow)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Beschriftung als Block "ValisDispRepLabel" (ein Attribut) mit Text, Formatierung nach TEXTTABELLE (TextCode).
    ''' </summary>
    Protected Function addLabel(ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByVal Text As String, ByVal Pos As Point3d, ByVal Rotation As Double,
                                ByVal TextCode As String, ByVal LayID As ObjectId, ByVal DwgScale As Double) As ObjectId
        ' Blank text, a missing block file or a failed insert each give ObjectId.Null, so callers
        ' check IsValid.
        If String.IsNullOrWhiteSpace(Text) Then Return ObjectId.Null
        Dim blockFile As String = getValisDispRepLabel_BlockNameFile()
        If String.IsNullOrWhiteSpace(blockFile) Then Return ObjectId.Null
        Dim brId As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, Space, blockFile, Pos, LayID, New Scale3d(1), Rotation, True)
        If Not brId.IsValid Then Return ObjectId.Null
        Dim br As BlockReference = CType(TrAct.GetObject(brId, OpenMode.ForWrite), BlockReference)
        Dim txtDef As ValisEnvironmentContent.EnvSettingsFileItem_TEXTTAB.Item = ValisEnvironmentContent.getTEXTDEF(TextCode, scaleCodeStr(DwgScale))
        ' An empty TextCode is used on purpose (see HEKTAR) and gives only the default height,
        ' without a warning.
        If txtDef Is Nothing AndAlso Not String.IsNullOrWhiteSpace(TextCode) Then
            TORTERIOMessaging.MessageAdd2("Textdefinition nicht gefunden: '" & TextCode & "' (" & TableName & " ID " & ID.ToString & ")", Nothing, TORTERIOMessaging.MsgTypes.Valis, False, Nothing)
        End If
        For Each attId As ObjectId In br.AttributeCollection
            Dim att As AttributeReference = CType(TrAct.GetObject(attId, OpenMode.ForWrite), AttributeReference)
            att.TextString = Text
            ' Default height scaled to the drawing: 2.5 × 500 / 1000 = 1.25 at scale 500. The text
            ' definition may then overwrite it.
            att.Height = 2.5 * DwgScale / 1000.0
            If txtDef IsNot Nothing Then txtDef.setPropertiesToObject(br.Database, TrAct, att, DwgScale / 1000.0)
            ' Only the first attribute of the label block is filled.
            Exit For
        Next
        Return brId
    End Function

#End Region

#Region "PUNKT"

    ''' <summary>
    ''' Punkt: Punkttyp = MODE (PUNKTTYPENTABELLE); Punktsymbol = Modus des Punkttyps (PUNKTSYMBOLTABELLE),
    ''' Beschriftung Punktnummer (ID) und Höhe (Z) nach den Angaben des Punkttyps.
    ''' </summary>
    Public Class VDbDataPUNKT : Inherits VDbGisDataRowWrapper
        Public Sub New(row As System.Data.DataRow, ByRef ObjID As ObjectId)
            MyBase.New(row, ObjID, GetType(VDbDataPUNKT))
        End Sub

        <Category("Punkt"), DisplayName("X")>
        Public Property X As Double
            Get
                Return getDbl("X")
            End Get
            Set(value As Double)
                setVal("X", value)
            End Set
        End Property

        <Category("Punkt"), DisplayName("Y")>
        Public Property Y As Double
            Get
                Return getDbl("Y")
            End Get
            Set(value As Double)
                setVal("Y", value)
            End Set
        End Property

        <Category("Punkt"), DisplayName("Höhe (Z)")>
        Public Property Z As Double
            Get
                Return getDbl("Z")
            End Get
            Set(value As Double)
                setVal("Z", value)
            End Set
        End Property

        <Category("Punkt"), DisplayName("Punkttyp (MODE)")>
        Public Property MODE As Integer
            Get
                Return getInt("MODE")
            End Get
            Set(value As Integer)
                setVal("MODE", value)
            End Set
        End Property

        Public Overrides Function drawDispRepObj(ByRef VDoc As VDocument, ByVal GisEntID As ObjectId, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal DwgScale As Double) As ObjectIdCollection
            DwgScale = validScale(DwgScale)
            Dim res As New ObjectIdCollection
            Dim pt As ValisEnvironmentContent.EnvSettingsFileItem_PUNKTTYPENTAB.Item = ValisEnvironmentContent.getPUNKTTYP(MODE.ToString, scaleCodeStr(DwgScale))
            ' No point type for MODE at this scale means no display and no message.
            If pt Is Nothing Then Return Nothing ' Punkt ohne Punkttyp: keine Darstellung
            Dim space As BlockTableRecord = getOwnerSpace(TrAct, GisEntID, ModSp)
            Dim db As Database = space.Database
            Dim layID As ObjectId = ValisEnvironmentContent.EnvSettingsFileItem_LAYERTAB.createDispRepLayer(db, TrAct, pRow)
            ' The GIS entity must be a block reference, because its position is the anchor for the
            ' symbol and labels.
            Dim base As Point3d = CType(TrAct.GetObject(GisEntID, OpenMode.ForRead), BlockReference).Position
            ' Scale factor for the table offsets, in drawing units per table unit. At scale 500 it
            ' is 0.5, so a Pnr_dX of 2 becomes 1.
            Dim f As Double = DwgScale / 1000.0

            Dim sym As ValisEnvironmentContent.EnvSettingsFileItem_PUNKTSYMBOLTAB.Item = Nothing
            ' Searches all symbol names for the one whose value equals the point type's Modus. If
            ' several match, the last one wins; a Nothing name list is treated as empty.
            For Each kvp As KeyValuePair(Of String, Integer) In If(ValisEnvironmentContent.getPunktSymbolNames, New SortedList(Of String, Integer))
                If kvp.Value = pt.Modus Then sym = ValisEnvironmentContent.getPUNKTSYMBOL(kvp.Key, scaleCodeStr(DwgScale))
            Next
            If sym IsNot Nothing Then
                ' The block definition must exist (or be created) before the reference can be
                ' inserted by its name.
                Dim blkId As ObjectId = sym.getSymbAsBlockDef(db, TrAct, scaleCodeStr(DwgScale), DwgScale)
                If blkId.IsValid Then
                    Dim newId As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, space, sym.getBlockName(), base, layID, New Scale3d(f), 0.0, False)
                    If newId.IsValid Then res.Add(newId)
                End If
            End If
            ' Point number label: prefix + ID + suffix, offset by Pnr_dX/Pnr_dY scaled by f.
            If pt.PnrFlag = 1 Then
                Dim newId As ObjectId = addLabel(TrAct, space, pt.Pnr_Prefix & ID.ToString & pt.Pnr_Suffix, New Point3d(base.X + pt.Pnr_dX * f, base.Y + pt.Pnr_dY * f, base.Z),
                                              ValisEnvironmentContent.ValisRot_to_CadRotRad(pt.Pnr_Rotation), pt.Pnr_Code, layID, DwgScale)
                If newId.IsValid Then res.Add(newId)
            End If
            ' The height label needs a non-null Z column, not just a value of 0.
            If pt.HoeheFlag = 1 AndAlso getVal("Z") IsNot Nothing Then
                ' Decimal places come from Hoehe_Nachkomma, with negative counts clamped to 0. Z
                ' 123.456 with 2 places gives "123.46".
                Dim hTxt As String = Z.ToString("F" & Math.Max(0, pt.Hoehe_Nachkomma).ToString, Globalization.CultureInfo.InvariantCulture)
                Dim newId As ObjectId = addLabel(TrAct, space, pt.Hoehe_Prefix & hTxt & pt.Hoehe_Suffix, New Point3d(base.X + pt.Hoehe_dX * f, base.Y + pt.Hoehe_dY * f, base.Z),
                                              ValisEnvironmentContent.ValisRot_to_CadRotRad(pt.Hoehe_Rotation), pt.Hoehe_Code, layID, DwgScale)
                If newId.IsValid Then res.Add(newId)
            End If
            markDispRep(VDoc, TrAct, GisEntID, res)
            ' Nothing instead of an empty collection when no object was created.
            Return If(res.Count > 0, res, Nothing)
        End Function
    End Class

#End Region

#Region "GRAFIK"

    ''' <summary>
    ''' Verbindung (Linie): Linienart = STIL (LINIENTABELLE), Breite = BREITE (mm).
    ''' </summary>
    Public Class VDbDataGRAFIK : Inherits VDbGisDataRowWrapper
        Public Sub New(row As System.Data.DataRow, ByRef ObjID As ObjectId)
            MyBase.New(row, ObjID, GetType(VDbDataGRAFIK))
        End Sub

        <Category("Verbindung"), DisplayName("Linienart (STIL)")>
        Public Property STIL As Integer
            Get
                Return getInt("STIL")
            End Get
            Set(value As Integer)
                setVal("STIL", value)
            End Set
        End Property

        <Category("Verbindung"), DisplayName("Breite (mm)")>
        Public Property BREITE As Double
            Get
                Return getDbl("BREITE")
            End Get
            Set(value As Double)
                setVal("BREITE", value)
            End Set
        End Property

        Public Overrides Function drawDispRepObj(ByRef VDoc As VDocument, ByVal GisEntID As ObjectId, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal DwgScale As Double) As ObjectIdCollection
            DwgScale = validScale(DwgScale)
            Dim db As Database = getOwnerSpace(TrAct, GisEntID, ModSp).Database
            ' The line definition is looked up by STIL as text and by the scale code.
            Dim lin As ValisEnvironmentContent.EnvSettingsFileItem_LINIENTAB.Item = ValisEnvironmentContent.getLINIENDEF(STIL.ToString, scaleCodeStr(DwgScale))
            If lin Is Nothing Then
                TORTERIOMessaging.MessageAdd2("Linienart '" & STIL.ToString & "' nicht in LINIENTABELLE, durchgezogen dargestellt (" & TableName & " ID " & ID.ToString & ")", Nothing, TORTERIOMessaging.MsgTypes.Valis, False, Nothing)
                ' An unknown line style falls back to a default item (built with True) that is
                ' drawn solid, and a message records the fallback.
                lin = New ValisEnvironmentContent.EnvSettingsFileItem_LINIENTAB.Item(True)
            End If
            ' Me is passed so the line definition can read this row's values while it builds the
            ' entities.
            Dim res As ObjectIdCollection = lin.createCadEnt(db, TrAct, GisEntID, Me, DwgScale)
            markDispRep(VDoc, TrAct, GisEntID, res)
            Return res
        End Function
    End Class

#End Region

#Region "SYMBOL"

    ''' <summary>
    ''' Symbol am Punkt HOOK_ID: Code = CODE (SYMBOLTABELLE), Faktor = FAKTOR, Drehung = WINKEL (rad).
    ''' GisEntID ist der Block des Trägerpunkts.
    ''' </summary>
    Public Class VDbDataSYMBOL : Inherits VDbGisDataRowWrapper
        Public Sub New(row As System.Data.DataRow, ByRef ObjID As ObjectId)
            MyBase.New(row, ObjID, GetType(VDbDataSYMBOL))
        End Sub

        <Category("Symbol"), DisplayName("Symbolcode"),
            TypeConverter(GetType(ValisEnvironmentContent.EnvSettingsFileItem_SYMBOLTAB.SymbolStrListConverter))>
        Public Property CODE As String
            Get
                Return getStr("CODE")
            End Get
            Set(value As String)
                setVal("CODE", value)
            End Set
        End Property

        <Category("Symbol"), DisplayName("Faktor")>
        Public Property Faktor As Double
            Get
                ' A missing or null FAKTOR reads as 1.0, not 0.
                Return getDbl("FAKTOR", 1.0)
            End Get
            Set(value As Double)
                setVal("FAKTOR", value)
            End Set
        End Property

        <Category("Symbol"), DisplayName("Drehung (rad)")>
        Public Property MarkerRotRad As Double
            Get
                Return getDbl("WINKEL")
            End Get
            Set(value As Double)
                setVal("WINKEL", value)
            End Set
        End Property

        Public Overrides Function drawDispRepObj(ByRef VDoc As VDocument, ByVal GisEntID As ObjectId, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal DwgScale As Double) As ObjectIdCollection
            DwgScale = validScale(DwgScale)
            ' The symbol is looked up by CODE and scale code. An unknown code gives a message and
            ' Nothing.
            Dim sym As ValisEnvironmentContent.EnvSettingsFileItem_SYMBOLTAB.Item = ValisEnvironmentContent.getSYMBOL(CODE, scaleCodeStr(DwgScale))
            If sym Is Nothing Then
                TORTERIOMessaging.MessageAdd2("Symbol '" & CODE & "' nicht in SYMBOLTABELLE (" & TableName & " ID " & ID.ToString & ")", Nothing, TORTERIOMessaging.MsgTypes.Valis, False, Nothing)
                Return Nothing
            End If
            Dim space As BlockTableRecord = getOwnerSpace(TrAct, GisEntID, ModSp)
            Dim layID As ObjectId = ValisEnvironmentContent.EnvSettingsFileItem_LAYERTAB.createDispRepLayer(space.Database, TrAct, pRow)
            ' Creates the symbol at the carrier point's block GisEntID, with this row, the scale
            ' code and the display layer.
            Dim res As ObjectIdCollection = sym.createCadEnt(GisEntID, space, TrAct, Me, scaleCodeStr(DwgScale), layID, DwgScale)
            markDispRep(VDoc, TrAct, GisEntID, res)
            Return res
        End Function
    End Class

#End Region

#Region "BESCH"

    ''' <summary>
    ''' Beschriftung: Text = TEXT an X/Y, Drehung WINKEL (rad), Format = TEXTCODE (TEXTTABELLE).
    ''' </summary>
    Public Class VDbDataBESCH : Inherits VDbGisDataRowWrapper
        Public Sub New(row As System.Data.DataRow, ByRef ObjID As ObjectId)
            MyBase.New(row, ObjID, GetType(VDbDataBESCH))
        End Sub

        <Category("Beschriftung"), DisplayName("X")>
        Public Property X As Double
            Get
                Return getDbl("X")
            End Get
            Set(value As Double)
                setVal("X", value)
            End Set
        End Property

        <Category("Beschriftung"), DisplayName("Y")>
        Public Property Y As Double
            Get
                Return getDbl("Y")
            End Get
            Set(value As Double)
                setVal("Y", value)
            End Set
        End Property

        <Category("Beschriftung"), DisplayName("Text")>
        Public Property TEXT As String
            Get
                Return getStr("TEXT")
            End Get
            Set(value As String)
                setVal("TEXT", value)
            End Set
        End Property

        <Category("Beschriftung"), DisplayName("Textcode"),
            TypeConverter(GetType(ValisEnvironmentContent.EnvSettingsFileItem_TEXTTAB.TextTabNamesListConverter))>
        Public Property TEXTCODE As String
            Get
                Return getStr("TEXTCODE")
            End Get
            Set(value As String)
                setVal("TEXTCODE", value)
            End Set
        End Property

        <Category("Beschriftung"), DisplayName("Drehung (rad)")>
        Public Property WINKEL As Double
            Get
                Return getDbl("WINKEL")
            End Get
            Set(value As Double)
                setVal("WINKEL", value)
            End Set
        End Property

        Public Overrides Function drawDispRepObj(ByRef VDoc As VDocument, ByVal GisEntID As ObjectId, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal DwgScale As Double) As ObjectIdCollection
            DwgScale = validScale(DwgScale)
            Dim space As BlockTableRecord = getOwnerSpace(TrAct, GisEntID, ModSp)
            Dim layID As ObjectId = ValisEnvironmentContent.EnvSettingsFileItem_LAYERTAB.createDispRepLayer(space.Database, TrAct, pRow)
            ' The label is placed at the GIS block's position, not at the X/Y values. Because
            ' updateGeomFromProperties moves the block first, edited X/Y still reach the label.
            Dim pos As Point3d = CType(TrAct.GetObject(GisEntID, OpenMode.ForRead), BlockReference).Position
            ' WINKEL is converted with ValisRot_to_CadRotRad. An empty TEXT makes addLabel return
            ' Null, and then no display is drawn.
            Dim newId As ObjectId = addLabel(TrAct, space, TEXT, pos, ValisEnvironmentContent.ValisRot_to_CadRotRad(WINKEL), TEXTCODE, layID, DwgScale)
            If Not newId.IsValid Then Return Nothing
            Dim res As New ObjectIdCollection({newId})
            markDispRep(VDoc, TrAct, GisEntID, res)
            Return res
        End Function
    End Class

#End Region

#Region "HEKTAR"

    ''' <summary>
    ''' Hektarmarke: Block "ValisHektarMarke" an X/Y, Drehung WINKEL (rad), Größe HEKTARMARKEN_GROESZE,
    ''' Beschriftung WERT im Abstand HEKTARMARKEN_ABSTAND (beides Papiermaß in m).
    ''' </summary>
    Public Class VDbDataHEKTAR : Inherits VDbGisDataRowWrapper
        Public Sub New(row As System.Data.DataRow, ByRef ObjID As ObjectId)
            MyBase.New(row, ObjID, GetType(VDbDataHEKTAR))
        End Sub

        <Category("Hektarmarke"), DisplayName("X")>
        Public Property X As Double
            Get
                Return getDbl("X")
            End Get
            Set(value As Double)
                setVal("X", value)
            End Set
        End Property

        <Category("Hektarmarke"), DisplayName("Y")>
        Public Property Y As Double
            Get
                Return getDbl("Y")
            End Get
            Set(value As Double)
                setVal("Y", value)
            End Set
        End Property

        <Category("Hektarmarke"), DisplayName("Wert")>
        Public Property WERT As String
            Get
                Return getStr("WERT")
            End Get
            Set(value As String)
                setVal("WERT", value)
            End Set
        End Property

        <Category("Hektarmarke"), DisplayName("Drehung (rad)")>
        Public Property WINKEL As Double
            Get
                Return getDbl("WINKEL")
            End Get
            Set(value As Double)
                setVal("WINKEL", value)
            End Set
        End Property

        Public Overrides Function drawDispRepObj(ByRef VDoc As VDocument, ByVal GisEntID As ObjectId, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal DwgScale As Double) As ObjectIdCollection
            DwgScale = validScale(DwgScale)
            Dim res As New ObjectIdCollection
            Dim space As BlockTableRecord = getOwnerSpace(TrAct, GisEntID, ModSp)
            Dim layID As ObjectId = ValisEnvironmentContent.EnvSettingsFileItem_LAYERTAB.createDispRepLayer(space.Database, TrAct, pRow)
            Dim pos As Point3d = CType(TrAct.GetObject(GisEntID, OpenMode.ForRead), BlockReference).Position
            Dim rot As Double = ValisEnvironmentContent.ValisRot_to_CadRotRad(WINKEL)
            Dim blockFile As String = getValisDispRepHektarMarker_BlockNameFile()
            If Not String.IsNullOrWhiteSpace(blockFile) Then
                ' Marker scale is paper size times scale, for example 0.005 × 1000 = 5 drawing
                ' units. The marker is drawn only if the block file is configured.
                Dim newId As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, space, blockFile, pos, layID, New Scale3d(ValisEnvironmentContent.HektarMarkenGroesse * DwgScale), rot, False)
                If newId.IsValid Then res.Add(newId)
            End If
            ' Label distance from the marker is (size + spacing) × scale, for example (0.005 +
            ' 0.002) × 1000 = 7.
            Dim dist As Double = (ValisEnvironmentContent.HektarMarkenGroesse + ValisEnvironmentContent.HektarMarkenAbstand) * DwgScale
            ' The label sits at an angle of rot + π/2 from the marker position. Its empty TextCode
            ' leaves only the default height from addLabel.
            Dim lblId As ObjectId = addLabel(TrAct, space, WERT, TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(pos, dist, rot + Math.PI / 2), rot, "", layID, DwgScale)
            If lblId.IsValid Then res.Add(lblId)
            markDispRep(VDoc, TrAct, GisEntID, res)
            ' Nothing when neither the marker nor the label was created.
            Return If(res.Count > 0, res, Nothing)
        End Function
    End Class

#End Region

#Region "FLAECHE"

    ''' <summary>
    ''' Fläche: Füllung nach FLAECHENTABELLE (Code = Layernummer) innerhalb der GIS-Umrandung.
    ''' </summary>
    Public Class VDbDataFLAECHE : Inherits VDbGisDataRowWrapper
        Public Sub New(row As System.Data.DataRow, ByRef ObjID As ObjectId)
            MyBase.New(row, ObjID, GetType(VDbDataFLAECHE))
        End Sub

        Public Overrides Function drawDispRepObj(ByRef VDoc As VDocument, ByVal GisEntID As ObjectId, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByVal DwgScale As Double) As ObjectIdCollection
            DwgScale = validScale(DwgScale)
            ' The fill definition is found by LAYER number as code. A missing definition gives a
            ' message and Nothing.
            Dim fl As ValisEnvironmentContent.EnvSettingsFileItem_FLAECHENTAB.Item = ValisEnvironmentContent.getFLAECHENDEF(LAYER.ToString, scaleCodeStr(DwgScale))
            If fl Is Nothing Then
                TORTERIOMessaging.MessageAdd2("Keine Flächendefinition für Layer " & LAYER.ToString & " (" & TableName & " ID " & ID.ToString & ")", Nothing, TORTERIOMessaging.MsgTypes.Valis, False, Nothing)
                Return Nothing
            End If
            Dim space As BlockTableRecord = getOwnerSpace(TrAct, GisEntID, ModSp)
            Dim layID As ObjectId = ValisEnvironmentContent.EnvSettingsFileItem_LAYERTAB.createDispRepLayer(space.Database, TrAct, pRow)
            ' The fill is built inside the boundary of the GIS entity GisEntID.
            Dim newId As ObjectId = fl.createCadEnt(TrAct, space, GisEntID, layID)
            If Not newId.IsValid Then Return Nothing
            Dim res As New ObjectIdCollection({newId})
            markDispRep(VDoc, TrAct, GisEntID, res)
            Dim dot As DrawOrderTable = CType(TrAct.GetObject(space.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
            ' The fill is moved to the bottom of its space's draw order, so it does not cover
            ' lines and labels drawn there.
            dot.MoveToBottom(res)
            Return res
        End Function
    End Class

#End Region

End Class

''' <summary>
''' Datensatz einer Objekttabelle (V_&lt;ID&gt;_&lt;Objekt&gt; mit SEGMENT_ID/SEGMENT_TYPE): alle Spalten zur Ansicht.
''' </summary>
Public Class VDbObjectDataRowWrapper : Inherits VDbDataRowWrapper

    Public Sub New(row As System.Data.DataRow, ByRef ObjID As ObjectId)
        MyBase.New(row, ObjID, GetType(VDbObjectDataRowWrapper))
        ' With no row, only the base constructor runs, and no properties are added.
        If row Is Nothing Then Return
        If row.Table.Columns.Contains("ID") AndAlso Not IsDBNull(row("ID")) Then pID = Convert.ToInt32(row("ID"))
        For Each col As System.Data.DataColumn In row.Table.Columns
            ' ID goes into pID and is not shown among the column properties.
            If col.ColumnName.ToUpper = "ID" Then Continue For
            Dim v As Object = row(col)
            If IsDBNull(v) Then v = Nothing
            ' Arrays are shown as ";"-joined text.
            If TypeOf v Is Array Then v = String.Join(";", CType(v, Array).Cast(Of Object))
            ' Each remaining column becomes a grid entry in the "Objekt <TableName>" category.
            ' Unlike the GIS wrapper, this class keeps no pValues dictionary.
            AddProperty(col.ColumnName, col.ColumnName, If(TypeOf v Is String OrElse v Is Nothing, GetType(String), v.GetType), "Spalte " & col.ColumnName,
                        v, "Objekt " & TableName, Nothing, Nothing, True)
        Next
    End Sub

End Class

End Namespace
