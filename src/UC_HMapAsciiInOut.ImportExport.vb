Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

' Format file AsciiFormats.dat: one format per line (CR LF), fields separated by "|":
'   Name | PNR von|bis | X von|bis | Y von|bis | Z von|bis | POINTDESC von|bis | CODE von|bis | KGNR von|bis |
'   VHW von|bis | INDEX von|bis | LCODE von|bis | DATUM von|bis | LAYER von|bis |
'   DezTrenner X|Y|Z | Dezimalstellen Koord.|Höhe | Multiplikator X|Y|Z | entfernbare Anfangszeichen | CSV (0/1) | CSV-Trenner
' Columns are 1-based character positions (von..bis) of a fixed-width line, or with CSV the field
' number (von). 0 or empty = field not in the file. Multipliers scale the file values on import
' (file value × multiplier = drawing value) and back on export.
Partial Public Class UC_HMapAsciiInOut
    Inherits System.Windows.Forms.UserControl

    ' Text fields of a format in the order of the format line (after the name).
    Private ReadOnly Property FormatBoxes As Windows.Forms.TextBox()
        Get
            ' Order matters: boxes(2*i) and boxes(2*i+1) are the from/to columns of
            ' pColumnCodes(i) (indexes 0 to 23). Decimal separators, decimal places, multipliers
            ' and removable characters follow, 33 boxes in all. Box k is field k+1 of a format
            ' line, because field 0 is the name; the CSV flag and separator come after them as
            ' fields 34 and 35.
            Return {TXT_PNrFrom, TXT_PNrTo, TXT_XFrom, TXT_XTo, TXT_YFrom, TXT_YTo, TXT_ZFrom, TXT_ZTo,
                    TXT_DescFrom, TXT_DescTo, TXT_CodeFrom, TXT_CodeTo, TXT_KGNrFrom, TXT_KGNrTo, TXT_VHWFrom, TXT_VHWTo,
                    TXT_IndFrom, TXT_IndTo, TXT_LCodeFrom, TXT_LCodeTo, TXT_AsciiPntDatumFrom, TXT_AsciiPntDatumTo,
                    TXT_AsciiPntLayerNameFrom, TXT_AsciiPntLayerNameTo,
                    TXT_AsciiInOut_DecSepX, TXT_AsciiInOut_DecSepY, TXT_AsciiInOut_DecSepZ,
                    TXT_AsciiInOut_DecPlacesCoordiantes, TXT_AsciiInOut_DecPlacesHeight,
                    TXT_AsciiInOut_MultiplikatorX, TXT_AsciiInOut_MultiplikatorY, TXT_AsciiInOut_MultiplikatorZ,
                    TXT_AsciiInOut_RemovableLeadingChars}
        End Get
    End Property
    ' Point fields of the column pairs above (X, Y, Z are the coordinates).
    Private Shared ReadOnly pColumnCodes As String() = {"PNR", "X", "Y", "Z", "POINTDESC", "CODE", "KGNR", "VHW", "INDEX", "LCODE", "DATUM", "LAYER"}
    ''' <summary>
    ''' These are compared with the SelectedIndex of the layer source combo in AsciiFileImport; any
    ''' other index, such as 0, keeps the default layer name.
    ''' </summary>
    Private Const LayerSource_Field As Integer = 1, LayerSource_File As Integer = 2, LayerSource_CodeList As Integer = 3

#Region "Handlers"
    Private Sub CMD_AsciiFile_Select_Click(sender As Object, e As EventArgs) Handles CMD_AsciiFile_Select.Click
        ' The dialog opens on the name already typed, so it starts in that file's folder.
        If TXT_AsciiFile_Name.Text.Trim <> "" Then FDLG_AsciiFile_Select.FileName = TXT_AsciiFile_Name.Text.Trim
        If FDLG_AsciiFile_Select.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then TXT_AsciiFile_Name.Text = FDLG_AsciiFile_Select.FileName
    End Sub

    Private Sub COMB_AsciiInOut_FileFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_AsciiInOut_FileFormat.SelectedIndexChanged
        ' The format named in the combo is looked up in the format file; an unknown name leaves
        ' the boxes as they are.
        Dim fields As String() = getFormatLine(COMB_AsciiInOut_FileFormat.Text)
        If fields Is Nothing Then Exit Sub
        Dim boxes As Windows.Forms.TextBox() = FormatBoxes
        For i As Integer = 0 To boxes.Length - 1
            ' A line with fewer fields blanks the remaining boxes. For example, a line of 25
            ' fields fills boxes 0 to 23 and clears the decimal, multiplier and leading-character
            ' boxes.
            boxes(i).Text = If(i + 1 < fields.Length, fields(i + 1), "")
        Next
        ' Index 34 is the CSV flag, after the name and the 33 box fields; only "1" turns CSV on,
        ' and a missing field turns it off.
        CHK_AsciiPntImport_IsCSV.Checked = fields.Length > 34 AndAlso fields(34).Trim = "1"
        TXT_AsciiPntImport_CsvSeparator.Text = If(fields.Length > 35, fields(35), ";")
        TXT_AsciiInOut_FormatName.Text = fields(0)
        ' The setting keeps the chosen format name, so the same format can be selected again
        ' later.
        My.Settings.AppForm_AsciiFormatName = fields(0)
    End Sub

    Private Sub CMD_AsciiInOut_FormatSave_Click(sender As Object, e As EventArgs) Handles CMD_AsciiInOut_FormatSave.Click
        ' "|" is removed because it separates the fields of a format line; a pipe left in a value
        ' would shift every later field.
        Dim name As String = TXT_AsciiInOut_FormatName.Text.Trim.Replace("|", "")
        If name = "" OrElse pFormatConfFile = "" Then
            MsgBox("Formatname angeben (Konfigurationsdatei muss vorhanden sein)", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' The fields are written in the same order that
        ' COMB_AsciiInOut_FileFormat_SelectedIndexChanged reads them back: name, the 33 boxes, the
        ' CSV flag, then the separator.
        Dim newLine As String = name & "|" & String.Join("|", FormatBoxes.Select(Function(t) t.Text.Trim.Replace("|", ""))) & "|" &
                                If(CHK_AsciiPntImport_IsCSV.Checked, "1", "0") & "|" & TXT_AsciiPntImport_CsvSeparator.Text.Replace("|", "")
        ' The file is read whole and split on CR LF, so the replaced line keeps its place and
        ' comment lines are kept.
        Dim lines As New List(Of String)(Split(My.Computer.FileSystem.ReadAllText(pFormatConfFile), vbCrLf))
        ' Names match without regard to case, and lines starting with # or ' are skipped, as in
        ' getFormatLine. An existing format of the same name is therefore overwritten, not
        ' duplicated.
        Dim idx As Integer = lines.FindIndex(Function(l) Not l.StartsWith("#") AndAlso Not l.StartsWith("'") AndAlso l.Split("|"c)(0).ToUpper = name.ToUpper)
        If idx >= 0 Then
            lines(idx) = newLine
        Else
            ' Trailing empty lines are dropped before appending, so the new format is not placed
            ' after blank lines. The write below adds exactly one final CR LF.
            While lines.Count > 0 AndAlso lines(lines.Count - 1) = "" : lines.RemoveAt(lines.Count - 1) : End While
            lines.Add(newLine)
        End If
        ' False means overwrite: the whole file is rewritten from the edited line list.
        My.Computer.FileSystem.WriteAllText(pFormatConfFile, String.Join(vbCrLf, lines) & vbCrLf, False)
        My.Settings.AppForm_AsciiFormatName = name
        InitializeFormatCombo()
    End Sub

    Private Sub CMD_AsciiFile_Import_Click(sender As Object, e As EventArgs) Handles CMD_AsciiFile_Import.Click
        ' The flag is cleared so the import reads the file and not content left over from an
        ' earlier filter run.
        pFilteredImport = False
        AppGlobal.HMapCommandStartFromInternal("AsciiFileImport")
    End Sub

    Private Sub CMD_AsciiFile_Export_Click(sender As Object, e As EventArgs) Handles CMD_AsciiFile_Export.Click
        AppGlobal.HMapCommandStartFromInternal("AsciiFileExport")
    End Sub

    Private Sub CMD_AcadPnts_to_HMapSymb_Click(sender As Object, e As EventArgs) Handles CMD_AcadPnts_to_HMapSymb.Click
        AppGlobal.HMapCommandStartFromInternal("AcadPointToHMapSymbol")
    End Sub

    ''' <summary>Import of the points whose code matches a filter (wildcards * ?) only.</summary>
    Private Sub CMD_Filter_Click(sender As Object, e As EventArgs) Handles CMD_Filter.Click
        ' The file is checked here because the filter reads it directly, before the import command
        ' starts.
        If Not My.Computer.FileSystem.FileExists(TXT_AsciiFile_Name.Text.Trim) Then
            MsgBox("ASCII-Datei nicht vorhanden", MsgBoxStyle.Exclamation) : Exit Sub
        End If
        ' The filter is asked on the command line; an empty answer takes every code.
        TORTERIOAcConn.AcSetFocus()
        ' Any status other than OK, such as Esc, cancels the filtered import without changing
        ' anything.
        Dim res As PromptResult = AcadDocHandler.AcadDocED.GetString("Code-Filter (Platzhalter * und ?) <*>: ")
        If res.Status <> PromptStatus.OK Then Exit Sub
        ' Both the pattern and the code are upper-cased, so matching ignores case; for example,
        ' "b*" keeps codes "BAUM" and "busch".
        Dim filter As String = If(res.StringResult.Trim = "", "*", res.StringResult.Trim.ToUpper)
        Dim kept As New List(Of String)
        ' Each line is parsed with the current format settings, so the format must be chosen
        ' before filtering. Header and comment lines give Nothing and are dropped.
        For Each ln As String In Split(IO.File.ReadAllText(TXT_AsciiFile_Name.Text.Trim, System.Text.Encoding.Default), vbCrLf)
            Dim p As AsciiPnt = parseLine(ln)
            If p IsNot Nothing AndAlso p("CODE").ToUpper Like filter Then kept.Add(ln)
        Next
        ' Only the kept raw lines are stored. AsciiFileImport reads them instead of the file while
        ' pFilteredImport is set, and then clears both.
        pFilteredFileContent = String.Join(vbCrLf, kept)
        pFilteredImport = True
        AppGlobal.HMapCommandStartFromInternal("AsciiFileImport")
    End Sub
#End Region

#Region "Format"
    ''' <summary>The fields of the named format line of the format file; Nothing when not found.</summary>
    Private Function getFormatLine(ByVal FormatName As String) As String()
        ' The file is read again on each call, so edits to it take effect at once. The returned
        ' array includes the name at index 0.
        If pFormatConfFile = "" OrElse Not My.Computer.FileSystem.FileExists(pFormatConfFile) Then Return Nothing
        For Each l As String In Split(My.Computer.FileSystem.ReadAllText(pFormatConfFile), vbCrLf)
            If l.Length = 0 OrElse l.StartsWith("#") OrElse l.StartsWith("'") Then Continue For
            Dim f As String() = l.Split("|"c)
            ' The first non-comment line whose name matches without regard to case wins.
            If f(0).ToUpper = FormatName.ToUpper Then Return f
        Next
        Return Nothing
    End Function

    Private Function intOf(ByVal t As Windows.Forms.TextBox) As Integer
        ' Val reads only the leading number, so "12abc" gives 12, and an empty or non-numeric box
        ' gives 0. Callers treat 0 as "field not in the file".
        Return CInt(Val(t.Text.Trim))
    End Function
    Private Function multOf(ByVal t As Windows.Forms.TextBox) As Double
        ' A decimal comma is accepted, so "0,001" gives 0.001.
        Dim m As Double = Val(t.Text.Trim.Replace(",", "."))
        ' An empty or zero multiplier means 1, which also keeps the division in numberText from
        ' dividing by zero.
        Return If(m = 0, 1, m)
    End Function
    Private Function csvSep() As String
        Dim s As String = TXT_AsciiPntImport_CsvSeparator.Text
        ' An empty box means ";", "TAB" in any case means a tab character, and any other text is
        ' used as typed, even if it has several characters.
        If s.ToUpper = "TAB" OrElse s = "" Then Return If(s = "", ";", vbTab)
        Return s
    End Function
    Private Function decSep(ByVal t As Windows.Forms.TextBox) As String
        ' Only the first character counts; an empty box means ".".
        Return If(t.Text = "", ".", t.Text.Substring(0, 1))
    End Function

    ''' <summary>Value of column pair i (0 = PNR … 11 = LAYER) of the line; "" when the field is not in the format or line.</summary>
    Private Function columnValue(ByVal ln As String, ByVal csvFields As String(), ByVal i As Integer) As String
        Dim boxes As Windows.Forms.TextBox() = FormatBoxes
        Dim fromCol As Integer = intOf(boxes(2 * i)), toCol As Integer = intOf(boxes(2 * i + 1))
        If fromCol <= 0 Then Return ""
        ' With CSV, fromCol is the 1-based field number and toCol is ignored. Surrounding blanks
        ' and double quotes are removed, and a field number past the end of the line gives "".
        If csvFields IsNot Nothing Then Return If(fromCol <= csvFields.Length, csvFields(fromCol - 1).Trim.Trim(""""c), "")
        If fromCol > ln.Length Then Return ""
        ' A to-column that is empty, 0 or before the from-column means "up to the end of the
        ' line".
        If toCol < fromCol Then toCol = ln.Length
        ' The end is clipped to the line length. For example, from 5 to 14 on a 10-character line
        ' gives Substring(4, 6), which is characters 5 to 10.
        Return ln.Substring(fromCol - 1, Math.Min(toCol, ln.Length) - fromCol + 1).Trim
    End Function

    ''' <summary>A point from a line of the file in the chosen format; Nothing for empty, comment or coordinate-less lines and for lines whose X or Y is no number (a header).</summary>
    Private Function parseLine(ByVal ln As String) As AsciiPnt
        If ln Is Nothing Then Return Nothing
        ' Stray CR or LF characters left at the end of a line are removed before the column
        ' positions are applied.
        ln = ln.TrimEnd(vbCr(0), vbLf(0))
        ' TrimStart treats the box text as a set of characters and removes any mix of them
        ' repeatedly, not the text as one prefix; "*-" strips "-*-" as well.
        If TXT_AsciiInOut_RemovableLeadingChars.Text <> "" Then ln = ln.TrimStart(TXT_AsciiInOut_RemovableLeadingChars.Text.ToCharArray)
        If ln.Trim = "" OrElse ln.StartsWith("#") Then Return Nothing
        Dim csvFields As String() = If(CHK_AsciiPntImport_IsCSV.Checked, Split(ln, csvSep()), Nothing)
        Dim p As New AsciiPnt
        ' Column pairs 1, 2 and 3 are X, Y and Z.
        Dim sx As String = columnValue(ln, csvFields, 1), sy As String = columnValue(ln, csvFields, 2), sz As String = columnValue(ln, csvFields, 3)
        ' X and Y must both parse as invariant numbers after the decimal separator is replaced by
        ' ".". A header such as "X;Y" or a missing X column fails here and the line is skipped; Z
        ' is not checked.
        If Not {sx.Replace(decSep(TXT_AsciiInOut_DecSepX), "."), sy.Replace(decSep(TXT_AsciiInOut_DecSepY), ".")}.All(Function(v) Double.TryParse(v, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Nothing)) Then Return Nothing
        ' The file value is multiplied; for example, "1234,56" with separator "," and multiplier
        ' 0.001 gives 1.23456.
        p.X = Val(sx.Replace(decSep(TXT_AsciiInOut_DecSepX), ".")) * multOf(TXT_AsciiInOut_MultiplikatorX)
        p.Y = Val(sy.Replace(decSep(TXT_AsciiInOut_DecSepY), ".")) * multOf(TXT_AsciiInOut_MultiplikatorY)
        ' An empty Z field means the point has no height, which insertSymbol uses to decide
        ' whether to set HOEHE.
        p.HasZ = sz <> ""
        If p.HasZ Then p.Z = Val(sz.Replace(decSep(TXT_AsciiInOut_DecSepZ), ".")) * multOf(TXT_AsciiInOut_MultiplikatorZ)
        For i As Integer = 0 To pColumnCodes.Length - 1
            ' Every column except X, Y and Z is stored as text under its code, including PNR and
            ' LAYER; columns not in the format give "".
            If i < 1 OrElse i > 3 Then p(pColumnCodes(i)) = columnValue(ln, csvFields, i)
        Next
        Return p
    End Function

    Private Function numberText(ByVal v As Double, ByVal mult As Windows.Forms.TextBox, ByVal decPlaces As Windows.Forms.TextBox, ByVal sep As Windows.Forms.TextBox) As String
        ' A negative or non-numeric number of decimal places counts as 0.
        Dim n As Integer = Math.Max(0, intOf(decPlaces))
        ' The export undoes the import multiplier. For example, 1.23456 with multiplier 0.001 and
        ' 2 places gives "1234.56"; with separator "," it gives "1234,56". The "F" format under
        ' the invariant culture has no group separators, so only the decimal point is replaced.
        Return (v / multOf(mult)).ToString("F" & n.ToString, Globalization.CultureInfo.InvariantCulture).Replace(".", decSep(sep))
    End Function

    ''' <summary>A line of the file in the chosen format for the point.</summary>
    Private Function formatLine(ByVal p As AsciiPnt) As String
        Dim boxes As Windows.Forms.TextBox() = FormatBoxes
        Dim values As New List(Of KeyValuePair(Of Integer, String))
        For i As Integer = 0 To pColumnCodes.Length - 1
            ' Only the fields present in the format, those with a from-column above 0, are
            ' written.
            Dim fromCol As Integer = intOf(boxes(2 * i))
            If fromCol <= 0 Then Continue For
            Dim v As String
            Select Case i
                Case 1 : v = numberText(p.X, TXT_AsciiInOut_MultiplikatorX, TXT_AsciiInOut_DecPlacesCoordiantes, TXT_AsciiInOut_DecSepX)
                Case 2 : v = numberText(p.Y, TXT_AsciiInOut_MultiplikatorY, TXT_AsciiInOut_DecPlacesCoordiantes, TXT_AsciiInOut_DecSepY)
                ' A point without height writes an empty Z field rather than 0.
                Case 3 : v = If(p.HasZ, numberText(p.Z, TXT_AsciiInOut_MultiplikatorZ, TXT_AsciiInOut_DecPlacesHeight, TXT_AsciiInOut_DecSepZ), "")
                Case Else : v = p(pColumnCodes(i))
            End Select
            values.Add(New KeyValuePair(Of Integer, String)(i, v))
        Next
        If CHK_AsciiPntImport_IsCSV.Checked Then
            ' The CSV field count is the highest field number used, and unused field numbers stay
            ' empty. For example, PNR at 1 and Z at 4 give "pnr;;;z". If two fields share a
            ' number, the later code in pColumnCodes wins.
            Dim cnt As Integer = values.Max(Function(kv) intOf(boxes(2 * kv.Key)))
            Dim f(cnt - 1) As String
            For Each kv As KeyValuePair(Of Integer, String) In values
                f(intOf(boxes(2 * kv.Key)) - 1) = kv.Value
            Next
            Return String.Join(csvSep(), f.Select(Function(s) If(s, "")))
        End If
        Dim sb As New System.Text.StringBuilder
        ' Fixed-width fields are placed in the order of their start columns, whatever their order
        ' in pColumnCodes.
        For Each kv As KeyValuePair(Of Integer, String) In values.OrderBy(Function(x) intOf(boxes(2 * x.Key)))
            Dim fromCol As Integer = intOf(boxes(2 * kv.Key)), toCol As Integer = intOf(boxes(2 * kv.Key + 1))
            ' Without a valid to-column the field is as wide as its value.
            Dim w As Integer = If(toCol >= fromCol, toCol - fromCol + 1, kv.Value.Length)
            ' Numbers are right-aligned in their columns, texts left-aligned.
            Dim v As String = If(kv.Key >= 1 AndAlso kv.Key <= 3, kv.Value.PadLeft(w), kv.Value.PadRight(w))
            ' Values longer than their column are cut to the column width.
            If v.Length > w Then v = v.Substring(0, w)
            ' Spaces fill the gap up to the start column. For example, PNR in 1 to 8 followed by X
            ' from 10 adds one space after the 8 characters.
            If sb.Length < fromCol - 1 Then sb.Append(" "c, fromCol - 1 - sb.Length)
            ' If an earlier field ran past this start column, it is cut back so this field starts
            ' exactly where the format says.
            If sb.Length > fromCol - 1 Then sb.Length = fromCol - 1
            sb.Append(v)
        Next
        ' Trailing padding, for example from a left-aligned last text field, is removed.
        Return sb.ToString.TrimEnd
    End Function
#End Region

#Region "Import / Export"
    ''' <summary>Symbol name and layer per code from the chosen code list (survey-coding CSV: field 1 code, 5 symbol, then the layer).</summary>
    Private Function readCodeList() As Dictionary(Of String, String())
        ' Codes are keyed without regard to case, so file code "baum" finds list code "BAUM".
        Dim ret As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
        Dim fileName As String = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.CombinePath(My.Settings.TORTERIOAcadAppsPath, CodeListSubDir), COMB_AsciiImport_UseBlockNameFromList.Text)
        ' A missing list gives an empty dictionary, so every point falls back to the default
        ' symbol and layer.
        If Not My.Computer.FileSystem.FileExists(fileName) Then Return ret
        Dim all As String = IO.File.ReadAllText(fileName, System.Text.Encoding.Default)
        ' Lists with a SYMBHOLDORIG column have the layer one field later: 0-based index 7 instead
        ' of 6.
        Dim layerPos As Integer = If(all.ToUpper.Contains(";SYMBHOLDORIG;"), 7, 6)
        ' CR LF, LF-only and CR-only line ends are all accepted; the empty pieces this leaves are
        ' skipped below.
        For Each ln As String In all.Replace(vbLf, vbCr).Split(vbCr(0))
            If ln.Trim = "" OrElse ln.StartsWith("#") Then Continue For
            Dim f As String() = ln.Split(";"c)
            ' The code is field 1 and the symbol field 5, both 0-based. Lines too short to reach
            ' the layer field are ignored, and the first entry for a code wins over later
            ' duplicates.
            If f.Length > layerPos AndAlso f(1).Trim <> "" AndAlso Not ret.ContainsKey(f(1).Trim) Then ret.Add(f(1).Trim, {f(5).Trim, f(layerPos).Trim})
        Next
        Return ret
    End Function

    ''' <summary>Inserts an HMap symbol at Pos on the layer, with point number and height; the new block or Nothing.</summary>
    Private Shared Function insertSymbol(ByVal TrAct As Transaction, ByVal Db As Database, ByVal Ms As BlockTableRecord, ByVal SymbName As String,
                                         ByVal Pos As Point3d, ByVal LayerName As String, ByVal Pnt As AsciiPnt) As HMapObjects.HMapBlock
        ' Symbols are looked up under an upper-cased key, so symbol names ignore case.
        Dim key As String = "TORTERIOKey_" & SymbName.ToUpper
        If HMapSymbols.HMapBlockInfos Is Nothing OrElse Not HMapSymbols.HMapBlockInfos.Contains(key) Then
            ' An unknown symbol is only reported; callers count the point as skipped.
            MessageAdd2("Symbol '" & SymbName & "' nicht in der Symbolbibliothek (Punkt " & Pnt.PNr & ")")
            Return Nothing
        End If
        Dim t2b As Type2Block = CType(HMapSymbols.HMapBlockInfos(key), Type2Block)
        Dim scale As Double = 1
        ' Symbols marked for the plan scale are scaled by the drawing scale divided by 1000 (for
        ' example 500 gives 0.5), unless annotative scaling is active.
        If t2b.ScaleToPlanscale > 0 AndAlso Not F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then scale = AppGlobal.HMapDWGMassstab / 1000
        Dim layerId As ObjectId = ObjectId.Null
        ' With an empty name, ObjectId.Null is passed for the layer.
        If LayerName <> "" Then layerId = TORTERIOAcTools.createLayer(TrAct, Db, LayerName)
        Dim id As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, Ms, t2b.BlockFullName, Pos, layerId, scale, 0, True)
        If id.IsNull Then Return Nothing
        Dim blk As New HMapObjects.HMapBlock(id)
        ' Attributes are written only when the block's data loads; the block is returned either
        ' way.
        If blk.getCacheData(TrAct) Then
            For Each code As String In {"PNR", "CODE", "LCODE", "POINTDESC", "KGNR", "DATUM"}
                ' Empty point values do not overwrite the symbol's own attribute values.
                If Pnt(code) <> "" Then blk(code) = Pnt(code)
            Next
            ' HOEHE comes from the file height, so it is kept even when the insertion point's Z is
            ' set to 0.
            If Pnt.HasZ AndAlso blk.includes_HOEHE Then blk("HOEHE") = Pnt.Z
            blk.saveCacheData(TrAct)
        End If
        Return blk
    End Function

    ''' <summary>Imports the points of the ASCII file (or of the filtered content) as HMap symbols.</summary>
    Public Sub AsciiFileImport()
        Dim fileName As String = TXT_AsciiFile_Name.Text.Trim
        Dim content As String
        ' Filtered content takes precedence over the file name, even if the name was changed after
        ' filtering.
        If pFilteredImport Then
            content = pFilteredFileContent
        ElseIf My.Computer.FileSystem.FileExists(fileName) Then
            content = IO.File.ReadAllText(fileName, System.Text.Encoding.Default)
        Else
            MessageAdd2("ASCII-Datei nicht vorhanden: " & fileName, Nothing, MsgTypes.Failure, True)
            Exit Sub
        End If
        Dim wasFiltered As Boolean = pFilteredImport
        ' The filter is cleared before any work, so the next import reads the file again even if
        ' this one fails.
        pFilteredImport = False : pFilteredFileContent = ""

        ' Without the code-list option, no lookup is done and only the default symbol and layer
        ' apply.
        Dim codeList As Dictionary(Of String, String()) = If(CHK_AsciiImport_UseBlockNameFromList.Checked, readCodeList(), Nothing)
        Dim layerSource As Integer = COMB_LayerSourceToUseForImport.SelectedIndex
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim count As Integer = 0, skipped As Integer = 0
        Using docLock As DocumentLock = doc.LockDocument()
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite)
                For Each ln As String In Split(content, vbCrLf)
                    Dim p As AsciiPnt = parseLine(ln)
                    If p Is Nothing Then Continue For
                    ' Points without a number are counted as skipped when that option is set.
                    If CHK_AsciiIn_ExcludeNoPNR.Checked AndAlso p.PNr = "" Then skipped += 1 : Continue For
                    Dim symb As String = TXT_AsciiImport_DefaultSymbolName.Text.Trim
                    Dim listLayer As String = ""
                    Dim entry As String() = Nothing
                    If codeList IsNot Nothing AndAlso codeList.TryGetValue(p("CODE"), entry) Then
                        ' A list entry with an empty symbol keeps the default symbol but still
                        ' supplies its layer.
                        If entry(0) <> "" Then symb = entry(0)
                        listLayer = entry(1)
                    End If
                    Dim layer As String = TXT_AsciiImport_DefaultLayerName.Text.Trim
                    Select Case layerSource
                        Case LayerSource_Field
                            Dim v As String = p(COMB_AsciiImport_LayerFieldName.Text)
                            ' The chosen field's value becomes the layer; with the combined option
                            ' it is appended to the default, so "VERM" and "12" give "VERM_12". An
                            ' empty value keeps the default.
                            If v <> "" Then layer = If(CHK_AsciiImport_ToCombinedLayer.Checked AndAlso layer <> "", layer & "_" & v, v)
                        Case LayerSource_File
                            If p("LAYER") <> "" Then layer = p("LAYER")
                        Case LayerSource_CodeList
                            If listLayer <> "" Then layer = listLayer
                    End Select
                    ' The setting can place every symbol at height 0, while the height attribute
                    ' still gets the file value.
                    Dim pos As New Point3d(p.X, p.Y, If(My.Settings.AppForm_Point_Zto0, 0, p.Z))
                    If insertSymbol(tr, doc.Database, ms, symb, pos, layer, p) IsNot Nothing Then count += 1 Else skipped += 1
                Next
                ' All points are committed in one transaction at the end.
                tr.Commit()
            End Using
        End Using
        TORTERIOAcConn.AcSendMessage(count.ToString & " Punkte importiert" & If(skipped > 0, ", " & skipped.ToString & " ausgelassen", "") &
                                     If(wasFiltered, " (gefiltert)", ""), True, False, True)
    End Sub

    ''' <summary>Writes the HMap points of the drawing (sorted by point number) to the ASCII file in the chosen format.</summary>
    Public Sub AsciiFileExport()
        Dim fileName As String = TXT_AsciiFile_Name.Text.Trim
        If fileName = "" Then
            MessageAdd2("Keine ASCII-Datei angegeben", Nothing, MsgTypes.Failure, True)
            Exit Sub
        End If
        ' Points come in the order of the list's string keys.
        Dim pnts As SortedList(Of String, HMapObjects.HMapBlock) = AppGlobal.getHMapPointsAsList(True)
        Dim lines As New List(Of String)
        If pnts IsNot Nothing Then
            For Each blk As HMapObjects.HMapBlock In pnts.Values
                Dim p As New AsciiPnt With {.X = blk.PntX, .Y = blk.PntY, .Z = blk.PntZ, .HasZ = True}
                For Each code As String In AsciiPnt.KnownCodes
                    Try
                        ' A code the block does not have throws; it is ignored so the other fields
                        ' are still exported.
                        p(code) = CStr(blk(code))
                    Catch ex As System.Exception
                    End Try
                Next
                ' A point without a PNR attribute value gets the block's full point number.
                If p.PNr = "" Then p("PNR") = blk.PNrFull
                p("LAYER") = blk.LayerName
                ' The HOEHE attribute, with a decimal comma accepted, replaces the geometric Z.
                If blk.includes_HOEHE Then p.Z = Val(CStr(blk("HOEHE")).Replace(",", "."))
                If CHK_AsciiOut_ExcludeNoPNR.Checked AndAlso p.PNr = "" Then Continue For
                ' A height of 0 means "no height"; it is written only when asked for.
                p.HasZ = p.Z <> 0 OrElse CHK_AsciiOut_WriteZ0as0.Checked
                lines.Add(formatLine(p))
            Next
        End If
        ' The file is overwritten in the system's default encoding. A final CR LF is added only
        ' when there are lines, so a drawing without points gives an empty file.
        IO.File.WriteAllText(fileName, String.Join(vbCrLf, lines) & If(lines.Count > 0, vbCrLf, ""), System.Text.Encoding.Default)
        TORTERIOAcConn.AcSendMessage(lines.Count.ToString & " Punkte exportiert nach " & fileName, True, False, True)
    End Sub

    ''' <summary>
    ''' Replaces the picked AutoCAD points by the default symbol (on the point's layer, height = Z,
    ''' point numbers from the point number preset).
    ''' </summary>
    Public Sub AcadPointToHMapSymbol()
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' Only POINT entities are offered for selection; a cancelled or empty selection ends here.
        Dim ss As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(doc.Editor, "POINT", "*", True, True, "AutoCAD-Punkte wählen: ")
        If ss Is Nothing OrElse ss.Count = 0 Then
            TORTERIOAcConn.AcSendMessage("Keine Punkte gewählt", True, False, True)
            Exit Sub
        End If
        Dim count As Integer = 0
        Using docLock As DocumentLock = doc.LockDocument()
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite)
                For Each id As ObjectId In ss.GetObjectIds
                    ' Objects that are not DBPoints are skipped.
                    Dim dbp As DBPoint = TryCast(tr.GetObject(id, OpenMode.ForWrite), DBPoint)
                    If dbp Is Nothing Then Continue For
                    Dim p As New AsciiPnt With {.X = dbp.Position.X, .Y = dbp.Position.Y, .Z = dbp.Position.Z, .HasZ = True}
                    ' The preset number is read on each pass because it is advanced after every
                    ' converted point, giving consecutive numbers.
                    Dim pnr As String = My.Settings.AppForm_Point_VorgabePNR
                    If pnr <> "" Then p("PNR") = pnr
                    ' The symbol takes the point's full position and its layer.
                    If insertSymbol(tr, doc.Database, ms, TXT_AsciiImport_DefaultSymbolName.Text.Trim, dbp.Position, dbp.Layer, p) IsNot Nothing Then
                        ' The AutoCAD point is erased only when its symbol was inserted, and a
                        ' failed insert uses no number.
                        dbp.Erase()
                        count += 1
                        If pnr <> "" Then My.Settings.AppForm_Point_VorgabePNR = HMapSymbols.getNextPNr(pnr)
                    End If
                Next
                tr.Commit()
            End Using
        End Using
        ' The preset box of the main palette is updated to show the next free number.
        If AppGlobal.HMapMainUI IsNot Nothing Then AppGlobal.HMapMainUI.TXT_Point_VorgabePNr.Text = My.Settings.AppForm_Point_VorgabePNR
        TORTERIOAcConn.AcSendMessage(count.ToString & " Punkte in HMap-Symbole umgewandelt", True, False, True)
    End Sub
#End Region

End Class
