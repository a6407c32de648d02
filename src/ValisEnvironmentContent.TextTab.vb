' Reads a tab-indented text-definition file into a dictionary of Item entries and turns those
' entries into AutoCAD text and frame geometry. getContentFromFile skips the leading '#' lines and
' requires a version header line. It then builds an Item at the current line index. Each Item
' parses a version-dependent block of lines and reports how many it consumed, so the reader can
' step to the next block. Valid items are keyed by code plus scale code, and the first block with
' a given key is kept. The Item drawing helpers build DBText entities with the parsed prefix and
' suffix, and the two frame helpers read back text already added in the same transaction to draw
' an outline or a circle around it.
Imports System.ComponentModel
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.HMap.HMapValis

Partial Public Class ValisEnvironmentContent

    Partial Public Class EnvSettingsFileItem_TEXTTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Parses the file only when refresh is requested or nothing is cached; otherwise it only
        ''' reports on the cached dictionary. The result is True exactly when isValid holds and the
        ''' dictionary has at least one item. A file whose header is accepted but whose blocks all
        ''' fail therefore still returns False.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            '/ Returns: True if the content was successfully retrieved, False otherwise.

            Dim RC As Boolean = False

            If isValid Then
                ' A new dictionary replaces the old one before reading, so a refresh never merges
                ' with earlier content.
                If refresh OrElse pContentItems Is Nothing Then
                    'Liste neu anlegen
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)

                    'Datei data/em/va_text/NAS_Texte.txt

                    Dim StringArray() As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                    ' Carriage returns are stripped and the text is split on line feeds with empty
                    ' entries removed. Blank lines therefore vanish and every index below refers
                    ' to a non-empty line. Whitespace-only lines remain and are rejected later by
                    ' the Item parser.
                    Dim LineIdx As Integer = 0

                    'Alle Zeilen, die mit # beginnen auslassen
                    While LineIdx < StringArray.Count AndAlso StringArray(LineIdx).StartsWith("#")
                        ' Only the leading run of '#' lines is skipped here; '#' lines further
                        ' down are rejected one at a time by the Item parser.
                        LineIdx += 1
                    End While
                    ''versionsdatum 07.05.98
                    ''; Textdefinitionen fuer VALIS (lh.09.2000, VaJe 06.03.2012)

                    If LineIdx < StringArray.Count AndAlso StringArray(LineIdx).StartsWith("VALIS") Then
                        ' The trimmed header is the version string handed to every Item, which
                        ' parses only a few exact values. The StartsWith test here is
                        ' case-sensitive, while Item compares the upper-cased text.
                        pValisVersion = StringArray(LineIdx).Trim

                        ' Block parsing starts on the line right after the header.
                        LineIdx += 1

                        '#######################
                        'Alle Linien der Reihe nach.
                        'Es werden immer mehrere Zeilen verarbeitet, die ein Item ergeben, sie sind durch Tabs eingerückt:
                        'Zeey01
                        '       *
                        '                6010    0.50    0 0.0000        0.30
                        '                0.0000  3.0000  "  "   "  "
                        '                0       0.0000  "/"     0.0000  1.50    PLAN_TITEL
                        '                0.50

                        While LineIdx < StringArray.Count
                            Try
                                ' The constructor catches its own parse errors, including reading
                                ' past the last line of a truncated block, so a bad block normally
                                ' comes back as an item rather than throwing into the Catch below.
                                Dim NewSubItem As New EnvSettingsFileItem_TEXTTAB.Item(StringArray, LineIdx, pValisVersion, pFileType)
                                ' An invalid block advances the index by only one line, so the
                                ' scan resynchronises on the next line. Continuation lines of a
                                ' broken block start with a tab and are each rejected as a code
                                ' line.
                                If NewSubItem IsNot Nothing AndAlso NewSubItem.IsValid Then
                                    'string = KeyAsStr, Item
                                    If pContentItems.ContainsKey(NewSubItem.KeyAsStr) Then
                                        ' Duplicate keys keep the first entry; the later block is
                                        ' reported, but its lines are still skipped below.
                                        MessageAdd2("Doppelter Code '" & NewSubItem.KeyAsStr & "' in Typ: '" & FileType & "' in Datei:  " & FileNameRelative)
                                    Else
                                        pContentItems.Add(NewSubItem.KeyAsStr, NewSubItem)
                                    End If
                                    ' A valid block has consumed at least its code line and its
                                    ' scale line, so the index always moves forward and the loop
                                    ' ends.
                                    LineIdx += NewSubItem.pLinesRead
                                Else
                                    LineIdx += 1
                                End If
                            Catch ex As Exception
                                ' An exception reaching this point stops reading the rest of the
                                ' file, but the items already added stay in the dictionary.
                                MessageAdd2("Fehler beim Einlesen der '" & FileType & "', Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute & ".", ex)
                                Exit While
                            End Try

                        End While

                    Else
                        MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & vbCrLf & FileNameAbsolute)
                        ' Clearing isValid makes later calls skip parsing and return False, even
                        ' with refresh set, unless it is reset elsewhere. The empty dictionary
                        ' created above stays in place.
                        isValid = False
                    End If
                End If

                RC = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If
            Return RC
        End Function

        ''' <summary>
        ''' Accepts a path that ends in .txt in any case, contains a va_text folder segment once
        ''' forward slashes become backslashes, and names an existing file. For example
        ''' 'data/em/va_text/a.TXT' becomes 'DATA\EM\VA_TEXT\A.TXT' and passes both text tests.
        ''' 'va_textx/a.txt' fails because the segment must be followed by a separator.
        ''' </summary>
        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim RC As Boolean = False

            If FullFileName.ToUpper.EndsWith(".TXT") AndAlso FullFileName.ToUpper.Replace("/", "\").Contains("\VA_TEXT\") Then
                ' The disk is checked last, only for names that already pass the cheaper text
                ' tests.
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    RC = True
                End If
            End If


            Return RC
        End Function

        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            ''' <summary>
            ''' Each read-only property exposes one parsed field of a block. The Category attribute
            ''' groups them under EnvSettingItem when shown in a PropertyGrid. The constructor sets
            ''' the backing fields while parsing.
            ''' </summary>
            <Category("EnvSettingItem")>
            ReadOnly Property Code As String
                Get
                    Return pCode
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property ScaleCode As String
                Get
                    Return pScaleCode
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property FontStyleName As String
                Get
                    Return pFontStyleName
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Feder As Integer
                Get
                    Return pFeder
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Feder2 As Integer
                Get
                    Return pFeder2
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property TextType As Integer
                Get
                    Return pTextType
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property FontObliqueAngle As Double
                Get
                    Return pFontObliqueAngle
                End Get
            End Property
            ''' <summary>
            ''' Kept as text: surrounding quotes are removed only when both ends are quoted, and the
            ''' value is not converted to a number.
            ''' </summary>
            <Category("EnvSettingItem")>
            ReadOnly Property TextHeightStr As String
                Get
                    Return pTextHeightStr
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property DX As Double
                Get
                    Return pDX
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property DY As Double
                Get
                    Return pDY
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Prefix As String
                Get
                    Return pPrefix
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Suffix As String
                Get
                    Return pSuffix
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property DrehungVorschrift As String
                Get
                    Return pDrehungVorschrift
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Drehung As Double
                Get
                    Return pDrehung
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property SperrungVorschrift As String
                Get
                    Return pSperrungVorschrift
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Sperrung As Double
                Get
                    Return pSperrung
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property ZeilenabstandVorschrift As String
                Get
                    Return pZeilenabstandVorschrift
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Zeilenabstand As Double
                Get
                    Return pZeilenabstand
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Trennzeichen As String
                Get
                    Return pTrennzeichen
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property Zeichenzahl As Integer
                Get
                    Return pZeichenzahl
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property DFaktor As Double
                Get
                    Return pDFaktor
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property DMin As Double
                Get
                    Return pDMin
                End Get
            End Property
            <Category("EnvSettingItem")>
            ReadOnly Property DMax As Double
                Get
                    Return pDMax
                End Get
            End Property

            ''' <summary>
            ''' All fields start empty or zero. Fields from lines that a version does not read keep
            ''' these defaults, such as DX and DY for 4.1.1 or the last three lines for any version
            ''' before 5.1.1.
            ''' </summary>
            Private pCode As String = ""
            Private pScaleCode As String = ""
            Private pFontStyleName As String = ""
            Private pFeder As Integer = 0
            ''' <summary>
            ''' Stays zero unless the font line came from version 5.1.1, the only case with the
            ''' extra integer column.
            ''' </summary>
            Private pFeder2 As Integer = 0
            Private pTextType As Integer = 0
            Private pFontObliqueAngle As Double = 0
            Private pTextHeightStr As String = ""
            Private pDX As Double = 0
            Private pDY As Double = 0
            Private pPrefix As String = ""
            Private pSuffix As String = ""
            Private pDrehungVorschrift As String = ""
            Private pDrehung As Double = 0
            Private pSperrungVorschrift As String = ""
            Private pSperrung As Double = 0
            Private pZeilenabstandVorschrift As String = ""
            Private pZeilenabstand As Double = 0
            Private pTrennzeichen As String = ""
            Private pZeichenzahl As Integer = 0
            Private pDFaktor As Double = 0
            Private pDMin As Double = 0
            Private pDMax As Double = 0


            ' ''INHALT DER textv.pk
            ''ZEYS01
            ''		*
            ''		6010    0.50    0       0.0000          0.30    LIEGENDE SCHRIFT (ROMAN SIMPLEX), N

            ' ''INHALT DER textv5.pk
            ''Zeys01
            ''	*
            ''        "ROMANS"        1       999     0       0.0000  0.3000
            ''        0.0000  0.0000  "  "   "  "
            ''        0       0.0000  "*"     0.6000  1.0000
            ''        0.5000  0.5000  1.0000
            ''        1.5000  1000.0000


            Friend Sub New(ByRef TextLines() As String, StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                ' Parses one block starting at StartIndex. It reads a code line without a leading
                ' tab, then a tab-indented scale line, then a font line, then further tab-indented
                ' lines depending on the version. Each step runs only if the previous one
                ' succeeded. LinesRead counts every line inspected, including the one that failed.
                ' When all steps succeed, version 4.1.1 reads three lines, 4.3.1 four and 5.1.1
                ' seven.
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim LinesRead = 0

                ' Any exception is reported with the start index and marks the item invalid. A
                ' typical cause is an index past the end of TextLines when a block is cut short.
                Try
                    'Das nächste Element ist immer Pkt-Symbol (ignor die anderen)
                    Select Case ValisVersion.ToUpper
                        ' Only these three upper-cased version strings are parsed; any other
                        ' version gets a message and LinesRead stays zero.
                        Case "VALIS4.1.1", "VALIS4.3.1", "VALIS5.1.1"
                            '############################################
                            '# Beispieldaten Valis testsystem
                            '############################################
                            'ZEYS01
                            '		*
                            '		6010    0.50    0       0.0000          0.30    LIEGENDE SCHRIFT (ROMAN SIMPLEX), NORMAL    	8192    0       16      10      17
                            '		0.0000  0.2700  "  "   "  "    0.0000000000
                            '		0       0.0000  "&"     0.0000  0.0000
                            '		0.2727  0.1364  0.1818

                            'Cases:
                            '
                            'Valis Version 5.1.1
                            'Keine Ahnung wie das umgesetzt wird
                            ''Zeys01
                            ''	*
                            ''        "ROMANS"        1       999     0       0.0000  0.3000
                            ''        0.0000  0.0000  "  "   "  "
                            ''        0       0.0000  "@"     0.0000  2.0000
                            ''        1.0000  2.0000  1.0000
                            ''DIN German Standard
                            ''        0.0000  28.0000

                            '############################################
                            'Feldbeschreibung
                            '############################################

                            pIsValid = True

                            '''########################################
                            Dim CursorLine As String = TextLines(StartIndex)
                            ' A code line must be non-blank, not a comment, and must not start
                            ' with a tab. Otherwise no step runs and LinesRead stays zero.
                            If Not String.IsNullOrWhiteSpace(CursorLine) AndAlso Not CursorLine.StartsWith("#") AndAlso Not CursorLine.StartsWith(vbTab) Then
                                'ZEYS01
                                'Das erste Element ist Code (ignor die anderen)
                                Dim OK = True
                                ' OK is True here, so the first step always runs. Each later step
                                ' checks OK, so the first failure ends the block.
                                If OK Then
                                    'VARIANTE 1
                                    'ZEYS01
                                    'Das erste Element ist Code
                                    Dim ItemStr = CursorLine
                                    Dim ItemParts = ItemStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                    ' The code line must hold exactly one tab-separated field, so
                                    ' 'ZEYS01' passes and a line with further tab-separated text
                                    ' is rejected. Double quotes are stripped from the code.
                                    If ItemParts.GetUpperBound(0) = 0 Then
                                        pCode = ItemParts(0).Trim.Replace("""", "")
                                        ' Key starts as the plain code and is extended with the
                                        ' scale code in the next step.
                                        Key = pCode
                                        DataStringLines.Add(ItemStr)
                                    Else
                                        OK = False
                                        pIsValid = False
                                    End If
                                    LinesRead += 1
                                End If

                                If OK Then
                                    'VARIANTE 2
                                    'Das anschliessende (zweite) ist skalierung
                                    Dim ItemStr = TextLines(StartIndex + LinesRead)
                                    ' The scale line must start with a tab. Its tabs become
                                    ' spaces, quotes are removed and the result is trimmed, so a
                                    ' line holding a tab and '*' gives the scale code '*'.
                                    If Not String.IsNullOrWhiteSpace(ItemStr) AndAlso Not ItemStr.StartsWith("#") AndAlso ItemStr.StartsWith(vbTab) Then
                                        pScaleCode = ItemStr.Replace(vbTab, " ").Replace("""", "").Trim 'im py auch nur strip(cl)
                                        ' The key becomes the current KeyAsStr text, a '|' and the
                                        ' upper-cased scale code, e.g. 'ZEYS01|*'.
                                        ' getContentFromFile uses this key to detect duplicates.
                                        Key = KeyAsStr & "|" & pScaleCode.ToUpper
                                        DataStringLines.Add(ItemStr)
                                        ' A scale code that is empty after stripping ends the
                                        ' block at this step.
                                        OK = Not String.IsNullOrWhiteSpace(pScaleCode)
                                    Else
                                        OK = False
                                        pIsValid = False
                                    End If
                                    ' The counter advances even when the step fails, so the failed
                                    ' line is included in LinesRead.
                                    LinesRead += 1
                                End If

                                If OK Then
                                    Dim ItemStr = TextLines(StartIndex + LinesRead)
                                    If Not String.IsNullOrWhiteSpace(ItemStr) AndAlso Not ItemStr.StartsWith("#") AndAlso ItemStr.StartsWith(vbTab) Then ' UMBRUCH
                                        'In der Fassung 5.1.1 kommt eine unklare Source TYPE INT weniger vor:
                                        'Zeys01
                                        '	*
                                        '        "ROMANS"        1       999     0       0.0000  0.3000
                                        Dim ItemParts = ItemStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        ' siadd shifts every later column by one for 5.1.1, which
                                        ' has an extra integer after the pen value. Other versions
                                        ' need exactly five fields and 5.1.1 exactly six. The test
                                        ' uses the exact text VALIS5.1.1, without upper-casing.
                                        Dim siadd As Integer = 0
                                        If ValisVersion = "VALIS5.1.1" Then
                                            siadd = 1
                                        End If
                                        ' For the 5.1.1 line '"ROMANS" 1 999 0 0.0000 0.3000' this
                                        ' yields FontStyleName ROMANS, Feder 1, Feder2 999,
                                        ' TextType 0, FontObliqueAngle 0 and TextHeightStr 0.3000.
                                        If ItemParts.GetUpperBound(0) = 4 + siadd Then
                                            pFontStyleName = ItemParts(0).Replace("""", "")
                                            ' Val reads the leading number and ignores trailing
                                            ' text, and CInt rounds the result. So '1' gives 1,
                                            ' and a non-numeric field gives 0 instead of raising
                                            ' an error.
                                            pFeder = CInt(Val(ItemParts(1)))
                                            If ValisVersion = "VALIS5.1.1" Then
                                                pFeder2 = CInt(Val(ItemParts(2)))
                                            End If
                                            pTextType = CInt(Val(ItemParts(2 + siadd)))
                                            ' Commas become points first because Val only accepts
                                            ' a point as the decimal separator. '0,50' would stop
                                            ' at the comma and give 0; after the replacement it
                                            ' gives 0.5.
                                            pFontObliqueAngle = Val(ItemParts(3 + siadd).Replace(",", "."))
                                            pTextHeightStr = ItemParts(4 + siadd)
                                            If pTextHeightStr.StartsWith("""") AndAlso pTextHeightStr.EndsWith("""") Then
                                                pTextHeightStr = pTextHeightStr.Replace("""", "")
                                            End If
                                            DataStringLines.Add(ItemStr)
                                        Else
                                            OK = False
                                            pIsValid = False
                                        End If

                                    Else
                                        OK = False
                                        pIsValid = False
                                    End If
                                    LinesRead += 1
                                End If

                                ' The gate is a string comparison, not a numeric one. 'VALIS5.1.1'
                                ' and 'VALIS4.3.1' pass, but 'VALIS4.1.1' does not, because '1'
                                ' sorts before '3' at the first differing character.
                                If OK AndAlso ValisVersion.ToUpper >= "VALIS4.3.1" Then ' NEUAUFLAGE
                                    Dim ItemStr = TextLines(StartIndex + LinesRead)
                                    If Not String.IsNullOrWhiteSpace(ItemStr) AndAlso Not ItemStr.StartsWith("#") AndAlso ItemStr.StartsWith(vbTab) Then ' NEUAUFLAGE
                                        'Zeys01
                                        '	*
                                        '        "ROMANS"        1       999     0       0.0000  0.3000
                                        '        0.0000  0.0000  "  "   "  "
                                        Dim ItemParts = ItemStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        ' Needs exactly four fields: two offsets, then the quoted
                                        ' prefix and suffix. Quotes are removed but inner spaces
                                        ' are kept, so '"  "' gives a two-space prefix that
                                        ' createTextObj places before the text.
                                        If ItemParts.GetUpperBound(0) = 3 Then
                                            pDX = Val(ItemParts(0).Replace(",", "."))
                                            pDY = Val(ItemParts(1).Replace(",", "."))
                                            pPrefix = ItemParts(2).Replace("""", "")
                                            pSuffix = ItemParts(3).Replace("""", "")
                                            DataStringLines.Add(ItemStr)
                                        Else
                                            OK = False
                                            pIsValid = False
                                        End If
                                    Else
                                        OK = False
                                        pIsValid = False
                                    End If
                                    LinesRead += 1
                                End If

                                ' Among the accepted versions, only 5.1.1 passes this gate and the
                                ' next two.
                                If OK AndAlso ValisVersion.ToUpper >= "VALIS5.1.1" Then ' NEUAUFLAGE
                                    Dim ItemStr = TextLines(StartIndex + LinesRead)
                                    If Not String.IsNullOrWhiteSpace(ItemStr) AndAlso Not ItemStr.StartsWith("#") AndAlso ItemStr.StartsWith(vbTab) Then ' NEUAUFLAGE
                                        'Zeys01
                                        '	*
                                        '        "ROMANS"        1       999     0       0.0000  0.3000
                                        '        0.0000  0.0000  "  "   "  "
                                        '        0       0.0000  "*"     0.0000  1.5000
                                        'Variante 5.1.1 mit FALL bei TRDRVORS='T')
                                        'Zeys01
                                        '	*
                                        '        "ROMANS"        1       999     0       0.0000  0.3000
                                        '        0.0000  0.0000  "  "   "  "
                                        '        1       10.0000 "@"     0.0000  0.0000
                                        '        1.5000  4.0000  1.0000
                                        'DIN German Standard
                                        '        0.0000  28.0000
                                        Dim ItemParts = ItemStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        ' Needs exactly six tab-separated fields, read as three
                                        ' pairs of a trimmed text field and a number: Drehung,
                                        ' Sperrung and Zeilenabstand.
                                        If ItemParts.GetUpperBound(0) = 5 Then
                                            pDrehungVorschrift = ItemParts(0).Trim
                                            pDrehung = Val(ItemParts(1).Replace(",", "."))
                                            pSperrungVorschrift = ItemParts(2).Trim
                                            pSperrung = Val(ItemParts(3).Replace(",", "."))
                                            pZeilenabstandVorschrift = ItemParts(4).Trim
                                            pZeilenabstand = Val(ItemParts(5).Replace(",", "."))
                                            DataStringLines.Add(ItemStr)
                                        Else
                                            OK = False
                                            pIsValid = False
                                        End If
                                    Else
                                        OK = False
                                        pIsValid = False
                                    End If
                                    LinesRead += 1
                                End If

                                If OK AndAlso ValisVersion.ToUpper >= "VALIS5.1.1" Then ' NEUAUFLAGE
                                    Dim ItemStr = TextLines(StartIndex + LinesRead)
                                    If Not String.IsNullOrWhiteSpace(ItemStr) AndAlso Not ItemStr.StartsWith("#") AndAlso ItemStr.StartsWith(vbTab) Then ' NEUAUFLAGE
                                        Dim ItemParts = ItemStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        ' Needs exactly two fields: the Trennzeichen text, and
                                        ' Zeichenzahl converted with Val and CInt.
                                        If ItemParts.GetUpperBound(0) = 1 Then
                                            pTrennzeichen = ItemParts(0).Trim
                                            pZeichenzahl = CInt(Val(ItemParts(1)))
                                            DataStringLines.Add(ItemStr)
                                        Else
                                            OK = False
                                            pIsValid = False
                                        End If

                                    Else
                                        OK = False
                                        pIsValid = False
                                    End If
                                    LinesRead += 1
                                End If

                                If OK AndAlso ValisVersion.ToUpper >= "VALIS5.1.1" Then ' NEUAUFLAGE
                                    Dim ItemStr = TextLines(StartIndex + LinesRead)
                                    If Not String.IsNullOrWhiteSpace(ItemStr) AndAlso Not ItemStr.StartsWith("#") AndAlso ItemStr.StartsWith(vbTab) Then ' NEUAUFLAGE
                                        '        0.0000  28.0000
                                        Dim ItemParts = ItemStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        ' Needs exactly three numeric fields for DFaktor, DMin and
                                        ' DMax. For example '0.5000 0.5000 1.0000' gives 0.5, 0.5
                                        ' and 1.
                                        If ItemParts.GetUpperBound(0) = 2 Then
                                            pDFaktor = Val(ItemParts(0).Replace(",", "."))
                                            pDMin = Val(ItemParts(1).Replace(",", "."))
                                            pDMax = Val(ItemParts(2).Replace(",", "."))
                                            DataStringLines.Add(ItemStr)
                                        Else
                                            OK = False
                                            pIsValid = False
                                        End If
                                    Else
                                        OK = False
                                        pIsValid = False
                                    End If
                                    ' This is the last line of a 5.1.1 block, seven lines in all
                                    ' when every step succeeds.
                                    LinesRead += 1
                                End If

                            End If
                            '########################
                            pIsValid = pIsValid AndAlso Not String.IsNullOrWhiteSpace(KeyAsStr)
                        ' An unsupported version is reported once for each Item constructed with
                        ' it.
                        Case Else
                            MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")
                    End Select

                Catch ex As Exception
                    MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString, ex)
                    ' LinesRead still holds the lines counted before the failure.
                    pIsValid = False
                End Try

                ' Stored for invalid items too; getContentFromFile advances by it only when the
                ' item is valid.
                pLinesRead = LinesRead

            End Sub


            ''' <summary>
            ''' Builds one DBText at Pnt, with the item's prefix and suffix around the converted
            ''' value. It maps the numeric horizontal and vertical codes to AutoCAD alignment modes
            ''' and appends the text to Space within TrAct. It returns the text, or Nothing if the
            ''' text got no valid ObjectId. The caller's transaction must be committed for the
            ''' entity to persist.
            ''' </summary>
            Private Function createTextObj(ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByRef Pnt As VGeom.VGeomPoint, TextValue As String, TextSize As Double, Rotation As Double, HAdjust As Integer, VAdjust As Integer, TextStyleID As ObjectId, TextWidthFactor As Double, Color As Color, LineWeight As LineWeight) As DBText
                Dim RC As DBText = Nothing
                Dim TxtObj As New DBText()
                'Positon Cursor
                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setPositionPoint(TxtObj, Pnt.Pnt3D)

                TxtObj.Height = TextSize
                TxtObj.TextStyleId = TextStyleID
                ' The width factor is scaled to three quarters of the given value, e.g. 1.0
                ' becomes 0.75.
                TxtObj.WidthFactor = TextWidthFactor * 0.75
                TxtObj.LineWeight = LineWeight
                TxtObj.Color = Color
                TxtObj.Rotation = Rotation
                TxtObj.TextString = pPrefix & HMapValis.AppConstants.convertOracleStr(TextValue) & pSuffix

                ' Left alignment is preset, so any code other than 1, 2 and 6 ends up
                ' left-aligned. Codes 5 and 6 fall back to left and right and report that they are
                ' not handled.
                TxtObj.HorizontalMode = TextHorizontalMode.TextLeft 'HJUST
                Select Case HAdjust
                    Case 0 '"L"
                        TxtObj.HorizontalMode = TextHorizontalMode.TextLeft

                    Case 1 '"J"
                        TxtObj.HorizontalMode = TextHorizontalMode.TextCenter

                    Case 2 '"Z"
                        TxtObj.HorizontalMode = TextHorizontalMode.TextRight

                    Case 5 '"L/Z"
                        TxtObj.HorizontalMode = TextHorizontalMode.TextLeft
                        MessageAdd2("Not supported yet: 'BESCHRIFTUNG: HJUST = 5' (used 0 instead) ")

                    Case 6 '"R/Z"
                        TxtObj.HorizontalMode = TextHorizontalMode.TextRight
                        MessageAdd2("Not supported yet: 'BESCHRIFTUNG: HJUST = 6' (used 2 instead) ")

                End Select
                ' Base alignment is preset, so codes outside 0 to 4 keep it. Codes 0 and 1 both
                ' use top alignment, but code 0 also shifts the insertion point.
                TxtObj.VerticalMode = TextVerticalMode.TextBase 'VJUST
                Dim InsertPoint = Pnt.Pnt3D
                Select Case VAdjust
                    Case 0 '"B" 'textscript 'G' (Baseline) ('Grundlinie' meine Meinung nach deckungsgleich zu 'B') 
                        'Entspricht textscript G:
                        TxtObj.VerticalMode = TextVerticalMode.TextTop
                        ' getPolarPoint gets half the text height and the angle Rotation − π/2.
                        ' With height 0.3 at rotation 0 that is a distance of 0.15 at angle −π/2.
                        InsertPoint = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(InsertPoint, TxtObj.Height / 2, TxtObj.Rotation - (Math.PI / 2))

                    Case 1 '"M"
                        TxtObj.VerticalMode = TextVerticalMode.TextTop

                    Case 2 '"H"
                        TxtObj.VerticalMode = TextVerticalMode.TextVerticalMid

                    Case 3 '"I"
                        TxtObj.VerticalMode = TextVerticalMode.TextBase

                    Case 4 '"U"
                        TxtObj.VerticalMode = TextVerticalMode.TextBottom

                End Select

                ' The position is applied again after the modes are chosen, so the final alignment
                ' modes are in effect. Code 0 uses the shifted point and all other codes use the
                ' original point.
                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setPositionPoint(TxtObj, InsertPoint)

                ' The entity is appended to the block, then registered with the transaction so the
                ' transaction manages the new object.
                Space.AppendEntity(TxtObj)
                TrAct.AddNewlyCreatedDBObject(TxtObj, True)
                If TxtObj.ObjectId.IsValid Then
                    RC = TxtObj
                End If

                Return RC
            End Function


            ''' <summary>
            ''' Draws a closed polyline around the combined extents of the given texts, with
            ''' straight top and bottom edges and semicircular ends. It also draws a straight line
            ''' through its middle, and rotates both by Rotation about the extents' centre. It
            ''' returns the ids of the two new entities. It returns an empty collection when
            ''' OverallHeight is not positive or no ids are given.
            ''' </summary>
            Private Function createTextObj_TYPE6(ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByRef SourceTextObjIDs As ObjectIdCollection, Rotation As Double, OverallHeight As Double, Color As Color, LineWeight As LineWeight) As ObjectIdCollection

                Dim coll As New ObjectIdCollection()

                'Create One Circle for Each TextObj (keep Aspect Ratio of TextObj
                '                                   (Find Mid Point of Bounding Box for all Text lines and place central circle in the middle))
                '--> Too Complicated. So just put a constant width Rectangle around all Text Lines

                'Textumrahmung für Grundstück: Rechteck zeichnen

                'Only if OverallHeight (Höhe diese Textes) > 0 (für Grundstücke immer der Fall)


                If OverallHeight > 0 AndAlso SourceTextObjIDs IsNot Nothing AndAlso SourceTextObjIDs.Count > 0 Then
                    ' A default Extents3d has both corners at the origin. Seeding with the first
                    ' text's extents keeps the origin out of the union.
                    Dim AllTextExtends As New Extents3d
                    Dim extentsSet As Boolean = False
                    ' Each id must refer to a DBText; DirectCast throws for any other entity type.
                    For Each ID As ObjectId In SourceTextObjIDs
                        Dim textObj As Object = TrAct.GetObject(ID, OpenMode.ForRead)
                        Dim txt As DBText = DirectCast(textObj, DBText)
                        ' AdjustAlignment recomputes the aligned position of the text before its
                        ' extents are read. Texts with non-left or non-base alignment then report
                        ' their actual bounding box.
                        txt.AdjustAlignment(Space.Database)
                        Dim ExtendsOfAll = txt.GeometricExtents
                        If Not extentsSet Then
                            AllTextExtends = ExtendsOfAll
                            extentsSet = True
                        Else
                            AllTextExtends.AddExtents(ExtendsOfAll)
                        End If
                    Next

                    ' Centre of the axis-aligned bounding box, with Z forced to 0.
                    Dim PMid = New Point3d((AllTextExtends.MaxPoint.X + AllTextExtends.MinPoint.X) / 2, (AllTextExtends.MaxPoint.Y + AllTextExtends.MinPoint.Y) / 2, 0)
                    ' d1 is half the box diagonal and l the full diagonal; h is 1.5 times
                    ' OverallHeight. For extents (0,0)–(8,6) and OverallHeight 2 this gives PMid
                    ' (4,3), d1 5, l 10 and h 3.
                    Dim d1 = PMid.DistanceTo(AllTextExtends.MinPoint) 'Länger Halbmesser z.B. für Kreis
                    Dim l = d1 * 2
                    Dim h = OverallHeight * 1.5 'Kurzer Halbmesser z.B. für Kreis


                    '#####################################################
                    'Rechteck zur Umgrenzung 
                    Dim PlineRect As Polyline = New Polyline()

                    ' The outline is built centred on the origin. With l 10 and h 3 the corners
                    ' are (−5,1.5), (5,1.5), (5,−1.5) and (−5,−1.5).
                    PlineRect.AddVertexAt(0, New Point2d(-l / 2, h / 2), 0, 0, 0)

                    ' A bulge of −1 turns the segment from this vertex into a clockwise half
                    ' circle. The right end becomes a semicircle of radius h/2 bulging outward,
                    ' reaching x = l/2 + h/2.
                    PlineRect.AddVertexAt(1, New Point2d(l / 2, h / 2), -1.0, 0, 0)
                    PlineRect.AddVertexAt(2, New Point2d(l / 2, -h / 2), 0, 0, 0)
                    ' The same applies to the left end, running from the bottom corner back up and
                    ' bulging outward to the left.
                    PlineRect.AddVertexAt(3, New Point2d(-l / 2, -h / 2), -1.0, 0, 0)
                    PlineRect.AddVertexAt(4, New Point2d(-l / 2, h / 2), -1.0, 0, 0)

                    PlineRect.Closed = True

                    ' The shape is translated first, then rotated about PMid, so it turns in
                    ' place. Rotating the origin-centred shape about PMid first would swing it
                    ' away from the text.
                    PlineRect.TransformBy(Matrix3d.Displacement(New Vector3d(PMid.X, PMid.Y, PMid.Z)))


                    PlineRect.TransformBy(Matrix3d.Rotation(Rotation, Vector3d.ZAxis, PMid))

                    PlineRect.Color = Color
                    PlineRect.LineWeight = LineWeight

                    Space.AppendEntity(PlineRect)
                    TrAct.AddNewlyCreatedDBObject(PlineRect, True)

                    coll.Add(PlineRect.ObjectId)

                    '#####################################################
                    'Line zur Erhöhung des Kontrasts 
                    Dim LineForContrast As Polyline = New Polyline()

                    ' The line runs from −(d1 + h/2) to d1 + h/2 along the local x axis, ending at
                    ' the outer tips of the two semicircles. In the example that is ±6.5, since
                    ' l/2 + h/2 = 5 + 1.5.
                    LineForContrast.AddVertexAt(0, New Point2d(-d1 - h / 2, 0), 0, 0, 0)

                    LineForContrast.AddVertexAt(1, New Point2d(d1 + h / 2, 0), 0, 0, 0)
                    LineForContrast.TransformBy(Matrix3d.Displacement(New Vector3d(PMid.X, PMid.Y, PMid.Z)))
                    LineForContrast.TransformBy(Matrix3d.Rotation(Rotation, Vector3d.ZAxis, PMid))
                    LineForContrast.Color = Color
                    LineForContrast.LineWeight = LineWeight
                    Space.AppendEntity(LineForContrast)
                    TrAct.AddNewlyCreatedDBObject(LineForContrast, True)

                    coll.Add(LineForContrast.ObjectId)


                End If

                ' Only the ids of the new frame entities are returned, not the source text ids.
                Return coll

            End Function

            ''' <summary>
            ''' Draws one circle around the combined extents of the given texts and returns its id.
            ''' It returns an empty collection under the same OverallHeight and id conditions as the
            ''' TYPE6 helper. Rotation is accepted but not used.
            ''' </summary>
            Private Function createTextObj_TYPE7(ByRef TrAct As Transaction, ByRef Space As BlockTableRecord, ByRef SourceTextObjIDs As ObjectIdCollection, Rotation As Double, OverallHeight As Double, Color As Color, LineWeight As LineWeight) As ObjectIdCollection

                Dim coll As New ObjectIdCollection()

                '(Find Mid Point of Bounding Box for all Text lines and place central circle in the middle)

                'Only if OverallHeight (Höhe diese Textes) > 0 (für Grundstücke immer der Fall)


                If OverallHeight > 0 AndAlso SourceTextObjIDs IsNot Nothing AndAlso SourceTextObjIDs.Count > 0 Then
                    ' Same extents union as the TYPE6 helper, including AdjustAlignment on each
                    ' text before its extents are read.
                    Dim AllTextExtends As New Extents3d
                    Dim extentsSet As Boolean = False
                    For Each ID As ObjectId In SourceTextObjIDs
                        Dim textObj As Object = TrAct.GetObject(ID, OpenMode.ForRead)
                        Dim txt As DBText = DirectCast(textObj, DBText)
                        txt.AdjustAlignment(Space.Database)
                        Dim ExtendsOfAll = txt.GeometricExtents
                        If Not extentsSet Then
                            AllTextExtends = ExtendsOfAll
                            extentsSet = True
                        Else
                            AllTextExtends.AddExtents(ExtendsOfAll)
                        End If
                    Next

                    Dim PMid = New Point3d((AllTextExtends.MaxPoint.X + AllTextExtends.MinPoint.X) / 2, (AllTextExtends.MaxPoint.Y + AllTextExtends.MinPoint.Y) / 2, 0)
                    ' The radius is 1.2 times half the box diagonal: extents (0,0)–(8,6) give
                    ' centre (4,3) and radius 6. OverallHeight only decides whether anything is
                    ' drawn and does not affect the size.
                    Dim d1 = PMid.DistanceTo(AllTextExtends.MinPoint) * 1.2 'Halbmesser z.B. für Kreis

                    'Kreis porzedieren
                    Dim acCirc As Autodesk.AutoCAD.DatabaseServices.Circle = New Autodesk.AutoCAD.DatabaseServices.Circle(PMid, Vector3d.ZAxis, d1)

                    acCirc.Color = Color
                    acCirc.LineWeight = LineWeight

                    ' As with the text, the circle is appended to the block and registered with
                    ' the caller's transaction.
                    Space.AppendEntity(acCirc)
                    TrAct.AddNewlyCreatedDBObject(acCirc, True)

                    coll.Add(acCirc.ObjectId)


                End If

                Return coll

            End Function


        End Class
    End Class
End Class
