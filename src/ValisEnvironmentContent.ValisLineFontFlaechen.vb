Imports System.ComponentModel
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools

Partial Public Class ValisEnvironmentContent

#Region "ValisLine (Linienzug in Symbol-Definitionen)"

    ''' <summary>
    ''' Ein Linienzug einer Symboldefinition (SYMBOLTABELLE, PUNKTSYMBOLTABELLE, LINIENSYMBOLTABELLE).
    ''' Kopfzeile: TAB Eckenanzahl TAB Linientyp TAB Farbe [TAB W] (W = Wipeout, gefüllte Abdeckfläche),
    ''' danach je Ecke eine Zeile: TAB X TAB Y (Symboleinheiten, Ursprung = Einfügepunkt).
    ''' </summary>
    Public Class ValisLine
        ''' <summary>
        ''' Set only after the header is usable, every announced vertex was read and there are at
        ''' least two vertices; readLineSymbolItem keeps the polyline only when this is true.
        ''' </summary>
        Friend pIsValid As Boolean = False
        ''' <summary>
        ''' Counts the lines this polyline used: the header plus one per accepted vertex line.
        ''' readLineSymbolItem advances by this count, so it must not include the line that stopped
        ''' the vertex loop.
        ''' </summary>
        Friend pLinesRead As Integer = 0
        Private pLinetype As Integer = 0
        Private pColor As Integer = 0
        Private pIsWipeout As Boolean = False
        ''' <summary>
        ''' Each entry is a two-element array {X, Y} in symbol units, in file order.
        ''' </summary>
        Private pVertices As New List(Of Double())

        ''' <summary>
        ''' Parses the header at StartIndex, then reads up to the announced number of vertex lines
        ''' directly after it. It stops early at the end of the array or at a line that does not
        ''' have exactly two columns.
        ''' </summary>
        Public Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String)
            Try
                ' Splitting on tab with RemoveEmptyEntries drops the leading tab, so head(0) is
                ' the vertex count, head(1) the linetype and head(2) the colour.
                Dim head() As String = TextLines(StartIndex).Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                ' Set before any check, so a rejected header still counts as one consumed line.
                pLinesRead = 1
                ' Val reads only the leading numeric part of a field and returns 0 for text. A
                ' header with fewer than three fields or a count of 0 or less therefore leaves the
                ' line invalid.
                If head.GetUpperBound(0) >= 2 AndAlso Val(head(0)) > 0 Then
                    Dim cnt As Integer = CInt(Val(head(0)))
                    pLinetype = CInt(Val(head(1)))
                    pColor = CInt(Val(head(2)))
                    ' The optional fourth field marks a wipeout only when it is "W" in any case
                    ' after trimming; any other value is ignored.
                    pIsWipeout = head.GetUpperBound(0) >= 3 AndAlso head(3).Trim.ToUpper = "W"
                    For i As Integer = 1 To cnt
                        ' A truncated file ends the loop instead of indexing past the array; the
                        ' count check below then marks the polyline invalid.
                        If StartIndex + i > TextLines.GetUpperBound(0) Then Exit For
                        ' Commas become periods because Val only accepts the period as decimal
                        ' separator, so "1,5" is read as 1.5 and not as 1.
                        Dim xy() As String = TextLines(StartIndex + i).Replace(",", ".").Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        ' A line with one column (such as the terminator TAB 0) or three or more
                        ' (such as the next polyline header) ends the vertex list and is left for
                        ' the caller.
                        If xy.GetUpperBound(0) <> 1 Then Exit For
                        pVertices.Add(New Double() {Val(xy(0)), Val(xy(1))})
                        pLinesRead += 1
                    Next
                    ' Example: the header "TAB 3 TAB 1 TAB 5" followed by two coordinate lines and
                    ' then TAB 0 stops at TAB 0 with 2 of 3 vertices. The polyline is invalid and
                    ' pLinesRead is 3.
                    pIsValid = pVertices.Count = cnt AndAlso cnt >= 2
                End If
            Catch ex As Exception
                ' Any parsing exception is reported with the start index and file version.
                ' pLinesRead keeps the lines counted so far, so the caller still moves forward.
                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen eines Linienzugs (Zeile " & StartIndex.ToString & ", " & ValisVersion & ")", ex)
                pIsValid = False
            End Try
        End Sub

        Public ReadOnly Property VertexCount As Integer
            Get
                Return pVertices.Count
            End Get
        End Property

        Public ReadOnly Property Vertices As List(Of Double())
            Get
                ' Returns the internal list itself, not a copy, so changes by callers affect this
                ' polyline.
                Return pVertices
            End Get
        End Property

        Public ReadOnly Property isWipeout As Boolean
            Get
                Return pIsWipeout
            End Get
        End Property

        Public ReadOnly Property Linetype As Integer
            Get
                Return pLinetype
            End Get
        End Property

        Public ReadOnly Property Color As Integer
            Get
                Return pColor
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Liest eine Tabellendatei: Kopfzeile VALIS&lt;Version&gt;, dann die Einträge, die createItem ab einer Zeile
    ''' liest. Symbole aus Linienzügen (Punkt- oder Liniensymbole): Schlüssel TAB "Code" TAB Maßstabscode,
    ''' die Linienzüge (ValisLine) und als Abschluss TAB 0; Schriften und Flächen: eine Zeile je Eintrag.
    ''' Gelesen wird nur beim ersten Mal oder mit refresh; Rückgabe: ob Einträge vorhanden sind.
    ''' </summary>
    Private Shared Function readLineSymbolFile(ByRef FileItem As EnvSettingFileItem, ByVal refresh As Boolean, ByVal createItem As Func(Of String(), Integer, String, EnvSettingsFileItem_SubItem)) As Boolean
        ' Reading stops immediately for a file item that is already marked invalid, for example
        ' after an earlier header failure.
        If Not FileItem.isValid Then Return False
        ' Without refresh, a file is parsed only once; later calls answer from the cached
        ' dictionary.
        If Not refresh AndAlso FileItem.pContentItems IsNot Nothing Then Return FileItem.pContentItems.Count > 0
        ' A fresh dictionary replaces any earlier content, so a refresh never mixes old and new
        ' entries.
        FileItem.pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
        ' Normalises CRLF to LF and drops empty lines. All indices passed to createItem count only
        ' non-empty lines.
        Dim lines() As String = My.Computer.FileSystem.ReadAllText(FileItem.FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        Dim i As Integer = 0
        ' Leading comment lines starting with "#" are skipped only before the VALIS header; later
        ' "#" lines are left to createItem to reject.
        While i <= lines.GetUpperBound(0) AndAlso lines(i).StartsWith("#")
            i += 1
        End While
        ' The first non-comment line must start with "VALIS". The whole trimmed line is stored as
        ' the version and passed to every item for error messages.
        If i <= lines.GetUpperBound(0) AndAlso lines(i).StartsWith("VALIS") Then
            FileItem.pValisVersion = lines(i).Trim
            i += 1
            While i <= lines.GetUpperBound(0)
                ' createItem decides how many lines one entry spans; multi-line symbol entries
                ' report this through pLinesRead.
                Dim newItem As EnvSettingsFileItem_SubItem = createItem(lines, i, FileItem.pValisVersion)
                If newItem IsNot Nothing AndAlso newItem.IsValid Then
                    ' On duplicate keys the first entry wins and later ones are only reported.
                    ' Comparison uses KeyAsStr, so numeric and text keys are compared as strings.
                    If FileItem.pContentItems.ContainsKey(newItem.KeyAsStr) Then
                        TORTERIOMessaging.MessageAdd2("Doppelter Schlüssel '" & newItem.KeyAsStr & "' in Datei: " & FileItem.FileNameRelative)
                    Else
                        FileItem.pContentItems.Add(newItem.KeyAsStr, newItem)
                    End If
                    ' Math.Max guarantees progress of at least one line, so an item that reports
                    ' zero lines cannot cause an endless loop.
                    i += Math.Max(1, newItem.pLinesRead)
                Else
                    ' A rejected or invalid entry skips exactly one line. Following lines that
                    ' start with a tab are then offered to createItem one by one, and the symbol
                    ' readers reject them.
                    i += 1
                End If
            End While
        Else
            TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & FileItem.FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileItem.FileNameRelative)
            ' The item is marked invalid so later calls return False at once, and the empty
            ' dictionary makes this call return False as well.
            FileItem.isValid = False
        End If
        ' True only if at least one valid, non-duplicate entry was stored.
        Return FileItem.pContentItems.Count > 0
    End Function

    ''' <summary>
    ''' Gemeinsamer Teil der Punkt- und Liniensymbole: Kopfzeile (Schlüssel, Code, Maßstabscode),
    ''' Linienzüge bis zur Abschlusszeile TAB 0. Gibt die gelesenen Zeilen in LinesRead zurück.
    ''' </summary>
    Private Shared Function readLineSymbolItem(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String,
                                               ByRef Key As Integer, ByRef Code As String, ByRef ScaleCode As String,
                                               ByRef Lines As List(Of ValisLine), ByRef DataLines As List(Of String), ByRef LinesRead As Integer) As Boolean
        ' The key, code and scale code are the first three tab-separated fields; a quoted code
        ' keeps its text without the quotes.
        Dim head() As String = TextLines(StartIndex).Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
        ' Set before the checks so that a rejected line still reports one consumed line.
        LinesRead = 1
        ' Polyline lines and the terminator start with a tab and can never start an entry. Comment
        ' lines, lines with fewer than three fields and keys of 0 or less are also rejected.
        If TextLines(StartIndex).StartsWith(vbTab) OrElse TextLines(StartIndex).StartsWith("#") OrElse head.GetUpperBound(0) < 2 OrElse Val(head(0)) <= 0 Then Return False
        Key = CInt(Val(head(0)))
        ' Removes all double quotes, so "ABC" and ABC give the same code.
        Code = head(1).Trim.Replace("""", "")
        ScaleCode = head(2).Trim
        ' DataLines collects the raw text of every line this entry consumes, header first, in file
        ' order.
        DataLines.Add(TextLines(StartIndex))
        Dim idx As Integer = StartIndex + 1
        ' The entry continues only while lines start with a tab; the next non-tab line begins the
        ' following entry.
        While idx <= TextLines.GetUpperBound(0) AndAlso TextLines(idx).StartsWith(vbTab)
            ' Trim also removes tabs, so TAB 0 yields "0". A polyline header such as TAB 0 TAB 1
            ' TAB 2 trims to more than "0" and does not end the entry.
            If TextLines(idx).Trim = "0" Then
                DataLines.Add(TextLines(idx))
                idx += 1
                Exit While
            End If
            Dim oneLine As New ValisLine(TextLines, idx, ValisVersion)
            ' Invalid polylines are dropped from Lines, but their raw lines are still kept in
            ' DataLines below.
            If oneLine.pIsValid Then Lines.Add(oneLine)
            ' Copies the lines the polyline consumed, clamped to the end of the array.
            For k As Integer = idx To Math.Min(idx + oneLine.pLinesRead - 1, TextLines.GetUpperBound(0))
                DataLines.Add(TextLines(k))
            Next
            ' At least one line is skipped per polyline, so a polyline that throws before counting
            ' still lets the loop advance.
            idx += Math.Max(1, oneLine.pLinesRead)
        End While
        ' Example: a header, a polyline with 3 vertices (4 lines) and the TAB 0 terminator give
        ' LinesRead = 6. Without a terminator, the count ends at the first non-tab line.
        LinesRead = idx - StartIndex
        ' Key, Code and ScaleCode are already assigned even when this returns False; callers mark
        ' the item valid only on True.
        Return Not String.IsNullOrWhiteSpace(Code) AndAlso Not String.IsNullOrWhiteSpace(ScaleCode)
    End Function

#End Region

#Region "PUNKTSYMBOLTABELLE (.PSY)"

    Partial Public Class EnvSettingsFileItem_PUNKTSYMBOLTAB

        Private pFileType As String = "PUNKTSYMBOLTABELLE"

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            ' Each entry is built from the full line array and a start index, because point
            ' symbols span several lines.
            Return readLineSymbolFile(Me, refresh, Function(l, i, v) New Item(l, i, v, pFileType))
        End Function

        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            ' Matches the extension in any case, and only when the file exists.
            Return FullFileName.ToUpper.EndsWith(".PSY") AndAlso My.Computer.FileSystem.FileExists(FullFileName)
        End Function

        Partial Public Class Item
            Private pScaleCode As String = ""

            ''' <summary>
            ''' Schlüssel (Zahl) TAB "Code" TAB Maßstabscode, dann Linienzüge, Abschluss TAB 0.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                ' The list must exist before readLineSymbolItem appends the parsed polylines to
                ' it.
                pLines = New List(Of ValisLine)
                Dim keyVal As Integer = 0
                If readLineSymbolItem(TextLines, StartIndex, ValisVersion, keyVal, pCode, pScaleCode, pLines, DataStringLines, pLinesRead) Then
                    ' Point symbols are keyed by their numeric key, so KeyAsStr in the file reader
                    ' compares these numbers as text.
                    Key = keyVal
                    pIsValid = True
                End If
            End Sub

            <Category("EnvSettingItem")>
            Public ReadOnly Property Code As String
                Get
                    Return pCode
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property ScaleCode As String
                Get
                    Return pScaleCode
                End Get
            End Property
        End Class
    End Class

#End Region

#Region "LINIENSYMBOLTABELLE (.LSY)"

    Partial Public Class EnvSettingsFileItem_LINIENSYMBOLTAB

        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            ' Uses the same multi-line reader as point symbols; only the key differs in Item.
            Return readLineSymbolFile(Me, refresh, Function(l, i, v) New Item(l, i, v, pFileType))
        End Function

        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Return FullFileName.ToUpper.EndsWith(".LSY") AndAlso My.Computer.FileSystem.FileExists(FullFileName)
        End Function

        ''' <summary>
        ''' Liniensymbol (Symbol entlang einer Linie, siehe SYMBOLLINIENTABELLE). Format wie Punktsymbole.
        ''' </summary>
        Public Class Item
            Inherits EnvSettingsFileItem_SubItem
            Private pCode As String = ""
            Private pScaleCode As String = ""
            Friend pLines As New List(Of ValisLine)

            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim keyVal As Integer = 0
                If readLineSymbolItem(TextLines, StartIndex, ValisVersion, keyVal, pCode, pScaleCode, pLines, DataStringLines, pLinesRead) Then
                    ' Line symbols are keyed by their code string, not by the numeric key read
                    ' into keyVal, so duplicate detection works on codes.
                    Key = pCode
                    pIsValid = True
                End If
            End Sub

            <Category("EnvSettingItem")>
            Public ReadOnly Property Code As String
                Get
                    Return pCode
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property ScaleCode As String
                Get
                    Return pScaleCode
                End Get
            End Property
        End Class
    End Class

#End Region

#Region "FONTTABELLE (.FON)"

    ''' <summary>
    ''' Schrifttabelle: Kopfzeile VALIS&lt;Version&gt;, dann je Zeile "Code" TAB Schriftdatei [TAB Breitenfaktor].
    ''' </summary>
    Public Class EnvSettingsFileItem_FONTTAB
        Inherits EnvSettingFileItem

        Private pFileType As String = "FONTTABELLE"

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            ' Only the current line l(i) is passed, so each entry is one line; the reader advances
            ' by Math.Max(1, pLinesRead).
            Return readLineSymbolFile(Me, refresh, Function(l, i, v) New Item(l(i), v, pFileType))
        End Function

        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Return FullFileName.ToUpper.EndsWith(".FON") AndAlso My.Computer.FileSystem.FileExists(FullFileName)
        End Function

        Public Class Item
            Inherits EnvSettingsFileItem_SubItem
            Private pCode As String = ""
            Private pFontFile As String = ""
            Private pWidthFactor As Double = 1.0

            Friend Sub New(ByVal LineStr As String, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                ' Comment lines and lines starting with a tab are left invalid and skipped one
                ' line at a time by the file reader.
                If LineStr.StartsWith("#") OrElse LineStr.StartsWith(vbTab) Then Return
                Dim cols() As String = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                If cols.GetUpperBound(0) >= 1 Then
                    pCode = cols(0).Trim.Replace("""", "")
                    pFontFile = cols(1).Trim.Replace("""", "")
                    ' The width factor is read only when positive; a missing, zero or non-numeric
                    ' third column keeps 1.0. Example: "A TAB arial.ttf TAB 0,8" gives 0.8.
                    If cols.GetUpperBound(0) >= 2 AndAlso Val(cols(2).Replace(",", ".")) > 0 Then pWidthFactor = Val(cols(2).Replace(",", "."))
                    Key = pCode
                    ' The raw line is kept as the item's data text only when it has at least a
                    ' code and a font file.
                    DataStringLines.Add(LineStr)
                    ' Both code and font file must be non-empty after quotes are removed.
                    pIsValid = pCode <> "" AndAlso pFontFile <> ""
                End If
            End Sub

            <Category("EnvSettingItem")>
            Public ReadOnly Property Code As String
                Get
                    Return pCode
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property FontFile As String
                Get
                    Return pFontFile
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property WidthFactor As Double
                Get
                    Return pWidthFactor
                End Get
            End Property

            ''' <summary>
            ''' Legt den Textstil "Valis&lt;Code&gt;" mit der Schriftdatei an (oder gibt den vorhandenen zurück).
            ''' </summary>
            Public Function createTextStyle(ByRef AcadDocDB As Database, ByRef TrAct As Transaction) As ObjectId
                ' Style names are "Valis" plus the code, passed through convertToValidName; the
                ' same code always maps to the same style name.
                Dim styleName As String = HMapValis.AppConstants.convertToValidName("Valis" & pCode)
                Dim tst As TextStyleTable = CType(TrAct.GetObject(AcadDocDB.TextStyleTableId, OpenMode.ForRead), TextStyleTable)
                ' An existing style is returned unchanged, so a changed font file or width factor
                ' does not update a style that already exists in the drawing.
                If tst.Has(styleName) Then Return tst(styleName)
                Dim tsr As New TextStyleTableRecord
                tsr.Name = styleName
                tsr.FileName = pFontFile
                tsr.XScale = pWidthFactor
                ' The table was opened for read; it must be write-enabled before Add.
                tst.UpgradeOpen()
                Dim resId As ObjectId = tst.Add(tsr)
                ' Registers the new record with the transaction so it is committed or rolled back
                ' with it.
                TrAct.AddNewlyCreatedDBObject(tsr, True)
                Return resId
            End Function
        End Class
    End Class

#End Region

#Region "FLAECHENTABELLE (.FLA)"

    ''' <summary>
    ''' Flächentabelle: Kopfzeile VALIS&lt;Version&gt;, dann je Fläche Code TAB Farbnummer TAB Muster
    ''' (SOLID oder ein Schraffurname) TAB Maßstabscode. Der Code ist die Valis-Layernummer der Fläche.
    ''' </summary>
    Public Class EnvSettingsFileItem_FLAECHENTAB
        Inherits EnvSettingFileItem

        Private pFileType As String = "FLAECHENTABELLE"

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            ' Like fonts, area entries are one line each; only l(i) is passed to the item.
            Return readLineSymbolFile(Me, refresh, Function(l, i, v) New Item(l(i), v, pFileType))
        End Function

        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Return FullFileName.ToUpper.EndsWith(".FLA") AndAlso My.Computer.FileSystem.FileExists(FullFileName)
        End Function

        Public Class Item
            Inherits EnvSettingsFileItem_SubItem
            Private pCode As String = ""
            Private pColor As Integer = 0
            ''' <summary>
            ''' SOLID is the pattern when no valid line was parsed; a parsed line always sets its
            ''' third column.
            ''' </summary>
            Private pPattern As String = "SOLID"
            ''' <summary>
            ''' ALLE is the scale code when a line has no fourth column.
            ''' </summary>
            Private pScaleCode As String = "ALLE"

            Friend Sub New(ByVal LineStr As String, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                If LineStr.StartsWith("#") OrElse LineStr.StartsWith(vbTab) Then Return
                Dim cols() As String = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                ' Code, colour number and pattern are required; the scale code is optional.
                If cols.GetUpperBound(0) >= 2 Then
                    pCode = cols(0).Trim.Replace("""", "")
                    ' Val returns 0 for a non-numeric colour, which makes the item invalid below.
                    pColor = CInt(Val(cols(1)))
                    ' Patterns are upper-cased, so "solid" and "SOLID" are treated alike.
                    pPattern = cols(2).Trim.Replace("""", "").ToUpper
                    If cols.GetUpperBound(0) >= 3 Then pScaleCode = cols(3).Trim
                    ' The key combines code and upper-cased scale code, for example "12|ALLE". The
                    ' same code may appear once per scale code without being reported as a
                    ' duplicate.
                    Key = pCode & "|" & pScaleCode.ToUpper
                    DataStringLines.Add(LineStr)
                    ' A colour number of 0 or less makes the entry invalid.
                    pIsValid = pCode <> "" AndAlso pColor > 0 AndAlso pPattern <> ""
                End If
            End Sub

            <Category("EnvSettingItem")>
            Public ReadOnly Property Code As String
                Get
                    Return pCode
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property Farbe As Integer
                Get
                    Return pColor
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property Muster As String
                Get
                    Return pPattern
                End Get
            End Property

            <Category("EnvSettingItem")>
            Public ReadOnly Property ScaleCode As String
                Get
                    Return pScaleCode
                End Get
            End Property

            ''' <summary>
            ''' Füllt die geschlossene Umrandung (Boundary) mit einer Schraffur auf LayID in Space.
            ''' </summary>
            Public Function createCadEnt(ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByVal Boundary As ObjectId, ByVal LayID As ObjectId) As ObjectId
                ' Builds a hatch with the colour and pattern of this entry. Its single outer loop
                ' is formed from the start points of the boundary's exploded curves.
                Dim h As New Hatch
                ' Database defaults are applied first, so the layer and colour set below override
                ' them.
                h.SetDatabaseDefaults(Space.Database)
                If LayID.IsValid Then h.LayerId = LayID
                ' The colour number is looked up in the colour table; if it is not found, the
                ' hatch keeps the default colour.
                Dim col As EnvSettingsFileItem_FARBENTAB.Item = getFARBE(pColor)
                If col IsNot Nothing Then h.Color = col.getAsCadColor
                If Not Space.IsWriteEnabled Then Space.UpgradeOpen()
                ' The hatch is appended and registered with the transaction before its pattern and
                ' loop are set, so those calls act on a database-resident object.
                Dim resId As ObjectId = Space.AppendEntity(h)
                TrAct.AddNewlyCreatedDBObject(h, True)
                h.SetHatchPattern(HatchPatternType.PreDefined, If(pPattern = "", "SOLID", pPattern))
                ' Umrandung (die Region der GIS-Fläche): Eckpunkte ihrer Randkurven als Polylinien-Schleife
                Dim parts As New DBObjectCollection
                ' Explode does not change the boundary entity; the pieces are new objects that are
                ' not in the database.
                CType(TrAct.GetObject(Boundary, OpenMode.ForRead), Entity).Explode(parts)
                Dim pts As New Point2dCollection
                Dim bulges As New DoubleCollection
                For Each part As DBObject In parts
                    Dim c As Curve = TryCast(part, Curve)
                    ' Only the start point of each curve is used and every bulge is 0. Arcs become
                    ' straight segments between their start points, and non-curve pieces are
                    ' ignored.
                    If c IsNot Nothing Then pts.Add(New Point2d(c.StartPoint.X, c.StartPoint.Y)) : bulges.Add(0.0)
                    ' The exploded pieces are not in the database, so they are disposed here
                    ' instead of by the transaction.
                    part.Dispose()
                Next
                ' Fewer than three points cannot enclose an area. The hatch is already appended at
                ' this point, so keeping it depends on how the caller handles the exception and
                ' the transaction.
                If pts.Count < 3 Then Throw New ArgumentException("Flächenumrandung ohne Randkurven")
                ' One outermost polyline loop; the polyline loop closes itself from the last point
                ' back to the first.
                h.AppendLoop(HatchLoopTypes.Outermost Or HatchLoopTypes.Polyline, pts, bulges)
                ' Computes the fill geometry from the loop just added; without it the hatch has no
                ' evaluated fill.
                h.EvaluateHatch(True)
                Return resId
            End Function
        End Class
    End Class

#End Region

#Region "LINIENTABELLE: Teile der Unterzeilen"

    Partial Public Class EnvSettingsFileItem_LINIENTAB
        Partial Public Class Item

            Partial Public Class subItemLine
                ''' <summary>
                ''' Zeichnet eine Sub-Linie: Kopie von PLine mit dem Grundlinientyp (GRUNDLINIENTABELLE),
                ''' der Farbe der Feder (bzw. Farbe) und der Linienstärke Breite * Relativbreite,
                ''' mindestens Minimalbreite (mm).
                ''' </summary>
                Public Function createCadEnt(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef Space As BlockTableRecord,
                                             ByRef PLine As Curve, ByVal DBBreite As Double, ByVal LayID As ObjectId) As ObjectIdCollection
                    ' The result stays Nothing only when the base line definition returns Nothing;
                    ' the fallback always yields one entity.
                    Dim res As ObjectIdCollection = Nothing
                    ' Looks up the base line definition by this sub-line's code; when found, that
                    ' definition draws the geometry.
                    Dim gl As EnvSettingsFileItem_GRUNDLINIENTAB.Item = getGRUNDLINIENDEF(pGLCode)
                    If gl IsNot Nothing Then
                        res = gl.createCadEnt(AcadDocDB, TrAct, Space, PLine, LayID)
                    Else
                        ' Without a base line definition, a continuous copy of PLine is drawn
                        ' instead; PLine itself is not changed.
                        Dim cp As Curve = CType(PLine.Clone, Curve)
                        cp.Linetype = "Continuous"
                        If LayID.IsValid Then cp.LayerId = LayID
                        If Not Space.IsWriteEnabled Then Space.UpgradeOpen()
                        Space.AppendEntity(cp)
                        TrAct.AddNewlyCreatedDBObject(cp, True)
                        res = New ObjectIdCollection({cp.ObjectId})
                    End If
                    ' Colour and width are only applied when some entities were created.
                    If res Is Nothing Then Return Nothing

                    Dim col As Autodesk.AutoCAD.Colors.Color = Nothing
                    ' The same index is looked up first in the pen table and then in the colour
                    ' table; a pen entry takes precedence.
                    Dim fed As EnvSettingsFileItem_FEDERNTAB.Item = getFEDER(pColorIndex)
                    If fed IsNot Nothing Then
                        col = fed.getAsCadColor
                    Else
                        Dim far As EnvSettingsFileItem_FARBENTAB.Item = getFARBE(pColorIndex)
                        If far IsNot Nothing Then col = far.getAsCadColor
                    End If
                    ' Example: DBBreite 0, pWidthRepl 0.5, pWidthRel 2 and pWidthMin2 0.35 give
                    ' Max(1.0, 0.35) = 1.0 mm, so ValisLW_to_CadLW receives 0.1. A positive
                    ' DBBreite replaces pWidthRepl.
                    Dim widthMM As Double = Math.Max(If(DBBreite > 0, DBBreite, pWidthRepl) * pWidthRel, pWidthMin2)
                    For Each id As ObjectId In res
                        ' Each created entity is opened for write to set colour and lineweight,
                        ' whether the base line definition or the fallback created it.
                        Dim ent As Entity = CType(TrAct.GetObject(id, OpenMode.ForWrite), Entity)
                        If col IsNot Nothing Then ent.Color = col
                        ' A width of 0 or less leaves the entity's lineweight unchanged.
                        If widthMM > 0 Then ent.LineWeight = ValisLW_to_CadLW(widthMM / 10.0)
                    Next
                    Return res
                End Function
            End Class

            ''' <summary>
            ''' Symbol-Unterzeile einer Linie: TAB Symbollinien-Code (SYMBOLLINIENTABELLE) [TAB CONT|SEP].
            ''' </summary>
            Public Class subItemSymb
                Private pSymbLineCode As String = ""
                ''' <summary>
                ''' CONT is the mode when the line has no second column.
                ''' </summary>
                Private pGenMode As String = "CONT"
                Friend pIsValid As Boolean = False

                Public Sub New(ByVal LineStr As String, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                    ' Symbol sub-lines must start with a tab; blank lines, comments and lines
                    ' without a leading tab stay invalid.
                    If String.IsNullOrWhiteSpace(LineStr) OrElse LineStr.StartsWith("#") OrElse Not LineStr.StartsWith(vbTab) Then Return
                    Dim cols() As String = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' Only one or two columns are accepted; three or more leave the sub-line
                    ' invalid.
                    If cols.GetUpperBound(0) = 0 OrElse cols.GetUpperBound(0) = 1 Then
                        pSymbLineCode = cols(0).Trim.Replace("""", "")
                        ' The mode is upper-cased but not checked here, so any value is passed on
                        ' to the symbol line.
                        If cols.GetUpperBound(0) = 1 Then pGenMode = cols(1).Trim.ToUpper
                        pIsValid = pSymbLineCode <> ""
                    End If
                End Sub

                <CategoryAttribute("EnvSettingItemSub")>
                Public ReadOnly Property SymbolLineCode As String
                    Get
                        Return pSymbLineCode
                    End Get
                End Property

                <CategoryAttribute("EnvSettingItemSub")>
                Public ReadOnly Property GenMode As String
                    Get
                        Return pGenMode
                    End Get
                End Property

                ''' <summary>
                ''' Setzt die Symbole der Symbollinie entlang PLine; Nothing, wenn nichts entstand.
                ''' </summary>
                Public Function createCadEnt(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByRef Space As BlockTableRecord,
                                             ByRef PLine As Curve, ByVal LayID As ObjectId, ByVal DispScale As Double) As ObjectIdCollection
                    ' An unknown symbol line code is reported once per call and yields Nothing,
                    ' just like a call that draws nothing.
                    Dim sl As EnvSettingsFileItem_SYMBLINIENTAB.Item = getSYMBOLLINIEN(pSymbLineCode)
                    If sl Is Nothing Then
                        TORTERIOMessaging.MessageAdd2("Symbollinie nicht gefunden: '" & pSymbLineCode & "'")
                        Return Nothing
                    End If
                    ' Placement, mode handling and scaling are done by the symbol line entry; this
                    ' sub-line only supplies its code and mode.
                    Return sl.createCadEnt(AcadDocDB, TrAct, PLine, pGenMode, LayID, DispScale)
                End Function
            End Class
        End Class
    End Class

#End Region

#Region "PLA (Plotansichten eines Projekts)"

    ''' <summary>
    ''' Plotansichten (Layout) eines Projekts aus der Datei &lt;Projektname&gt;.PLA im Ordner der
    ''' Einstellung PLAVERZEICHNIS (relativ zum Environment-Basisordner, Vorgabe "pla").
    ''' Kopfzeile VALIS&lt;Version&gt;, dann je Ansicht: Name TAB X TAB Y TAB Breite TAB Höhe TAB Maßstabszahl
    ''' [TAB Modell-X TAB Modell-Y [TAB Layerbits ...]] (Papiermaß mm, Modell m; Modell-X/Y = Mitte des
    ''' Modellausschnitts im Ansichtsfenster). Ansicht 1 = "Kopf"
    ''' (Rahmen des Schriftfelds), Ansicht 2 = "Daten" (Ansichtsfenster).
    ''' </summary>
    Public Class EnvSettings_PLA
        ''' <summary>
        ''' Holds only the valid views, in file order; per the class summary, the first is the
        ''' title-block frame and the second the data viewport.
        ''' </summary>
        Friend pViewItems As New List(Of ViewItem)
        ''' <summary>
        ''' Stays empty when no matching file is found; callers can test this to see whether loading
        ''' got that far.
        ''' </summary>
        Friend pFileName As String = ""

        Public Sub New(ByVal ProjectName As String)
            Try
                ' Without an initialised environment, the object stays empty and no file is
                ' searched.
                If Not initEnvironment(False, False, False) Then Return
                ' The base folder is the parent of the folder that contains the environment
                ' content file.
                Dim baseDir As String = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(IO.Path.GetFullPath(pValisEnvContent.ContentFileName)), ".."))
                Dim plaDir As String = "pla"
                For Each it As EnvSettingItem In pValisEnvContent.Content.Values
                    ' If several PLAVERZEICHNIS settings exist, the last non-blank one in
                    ' dictionary order is used.
                    If it.Name.ToUpper = "PLAVERZEICHNIS" AndAlso Not String.IsNullOrWhiteSpace(it.Value) Then plaDir = it.Value.Replace("\", "/")
                Next
                ' Path.Combine returns plaDir unchanged when it is already an absolute path, so
                ' absolute settings bypass the base folder.
                plaDir = IO.Path.Combine(baseDir, plaDir)
                If IO.Directory.Exists(plaDir) Then
                    For Each f As String In IO.Directory.GetFiles(plaDir)
                        ' The file name is matched without regard to case; if several files match,
                        ' the last one returned by GetFiles wins.
                        If IO.Path.GetFileName(f).ToUpper = (ProjectName & ".PLA").ToUpper Then pFileName = f
                    Next
                End If
                If pFileName = "" Then
                    TORTERIOMessaging.MessageAdd2("PLA-Datei nicht gefunden: '" & IO.Path.Combine(plaDir, ProjectName & ".PLA") & "'")
                    Return
                End If
                ' Uses the same line splitting as the table files: CRLF becomes LF and empty lines
                ' are dropped.
                Dim lines() As String = IO.File.ReadAllText(pFileName).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                ' Unlike the table reader, no comment lines are allowed before the header; the
                ' first non-empty line must start with VALIS.
                If lines.Length = 0 OrElse Not lines(0).StartsWith("VALIS") Then
                    TORTERIOMessaging.MessageAdd2("Keine gültige PLA-Datei (beginnt nicht mit VALIS<Version>): " & pFileName)
                    Return
                End If
                For i As Integer = 1 To lines.GetUpperBound(0)
                    ' Comment lines after the header are skipped, so they do not shift the view
                    ' order.
                    If lines(i).StartsWith("#") Then Continue For
                    Dim vi As New ViewItem(lines(i))
                    ' Invalid views are dropped, so a malformed first line moves the following
                    ' views up one position.
                    If vi.pIsValid Then pViewItems.Add(vi)
                Next
            Catch ex As Exception
                ' Errors during search or parsing are reported; views read before the error stay
                ' in pViewItems.
                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der PLA-Datei für Projekt '" & ProjectName & "'", ex)
            End Try
        End Sub

        Public Class ViewItem
            Friend pIsValid As Boolean = False
            Friend pAusschnittName As String = ""
            Friend pX As Double = 0
            Friend pY As Double = 0
            Friend pBreite As Double = 0
            Friend pHoehe As Double = 0
            ''' <summary>
            ''' 1000 is used when the scale column is 0 or not numeric.
            ''' </summary>
            Friend pMaßstabsZahl As Double = 1000
            Friend pModellX As Double = 0
            Friend pModellY As Double = 0
            Friend pLayerSettings As New List(Of Long)

            Friend Sub New(ByVal LineStr As String)
                ' Commas become periods so that Val reads decimal commas; this also changes any
                ' commas in the view name.
                Dim cols() As String = LineStr.Replace(",", ".").Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                ' At least six columns (name, X, Y, width, height, scale) are required; otherwise
                ' the view stays invalid.
                If cols.GetUpperBound(0) < 5 Then Return
                pAusschnittName = cols(0).Trim.Replace("""", "")
                pX = Val(cols(1)) : pY = Val(cols(2)) : pBreite = Val(cols(3)) : pHoehe = Val(cols(4))
                If Val(cols(5)) > 0 Then pMaßstabsZahl = Val(cols(5))
                ' The model centre is read only when both columns 7 and 8 exist; with one of them
                ' it stays 0, 0.
                If cols.GetUpperBound(0) >= 7 Then pModellX = Val(cols(6)) : pModellY = Val(cols(7))
                For k As Integer = 8 To cols.GetUpperBound(0)
                    ' Each remaining column becomes one layer setting. Val truncated by CLng gives
                    ' 0 for non-numeric text, so no column is skipped.
                    pLayerSettings.Add(CLng(Val(cols(k))))
                Next
                ' A name and a positive paper width and height are required; a zero-size view is
                ' rejected.
                pIsValid = pAusschnittName <> "" AndAlso pBreite > 0 AndAlso pHoehe > 0
            End Sub

            ''' <summary>
            ''' Zeichnet die Ansicht im Layout (Space) ab RelPnt: als Ansichtsfenster (asViewport) oder als
            ''' geschlossenen Rahmen. Gibt die ID des neuen Objekts zurück.
            ''' </summary>
            Friend Function createCadEntity(ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByVal RelPnt As HMapValis.VGeom.VGeomPoint, ByVal asViewport As Boolean) As ObjectId
                ' The view position in the file is relative to RelPnt; both are in paper
                ' millimetres.
                Dim x0 As Double = RelPnt.X + pX
                Dim y0 As Double = RelPnt.Y + pY
                Dim ent As Entity
                If asViewport Then
                    Dim vp As New Viewport
                    ' A viewport is placed by its centre, so half the width and height are added
                    ' to the lower-left corner.
                    vp.CenterPoint = New Point3d(x0 + pBreite / 2, y0 + pHoehe / 2, 0)
                    vp.Width = pBreite
                    vp.Height = pHoehe
                    vp.ViewCenter = New Point2d(pModellX, pModellY)
                    ' Converts paper height in mm to model height in m. Example: 200 mm at scale
                    ' 1000 shows 200 m of the model, and 100 mm at scale 500 shows 50 m.
                    vp.ViewHeight = pHoehe * pMaßstabsZahl / 1000.0
                    ent = vp
                Else
                    ' The frame is a closed rectangle with its corners counter-clockwise from the
                    ' lower-left corner and no width or bulges.
                    Dim pl As New Polyline(4)
                    pl.AddVertexAt(0, New Point2d(x0, y0), 0, 0, 0)
                    pl.AddVertexAt(1, New Point2d(x0 + pBreite, y0), 0, 0, 0)
                    pl.AddVertexAt(2, New Point2d(x0 + pBreite, y0 + pHoehe), 0, 0, 0)
                    pl.AddVertexAt(3, New Point2d(x0, y0 + pHoehe), 0, 0, 0)
                    pl.Closed = True
                    ent = pl
                End If
                ' Database defaults are applied after the geometry is set and before appending, so
                ' the entity gets the drawing's current layer and style settings.
                ent.SetDatabaseDefaults(Space.Database)
                ' The space may be passed in opened for read; it is upgraded only when needed.
                If Not Space.IsWriteEnabled Then Space.UpgradeOpen()
                Dim resId As ObjectId = Space.AppendEntity(ent)
                ' Registering with the transaction makes the new entity part of its commit or
                ' rollback.
                TrAct.AddNewlyCreatedDBObject(ent, True)
                Return resId
            End Function
        End Class
    End Class

#End Region

End Class
