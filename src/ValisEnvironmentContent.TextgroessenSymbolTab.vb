' Reads tab-separated VALIS environment tables for text sizes and point symbols into keyed item
' dictionaries, and applies their entries to AutoCAD attribute references and block inserts. Each
' getContentFromFile reads the whole file, removes carriage returns and empty lines, then builds
' Items from the line array at a running index. A text size item uses one line, while a symbol
' item consumes a multi-line block and reports how many lines it read. Parsed items stay cached in
' pContentItems until a refresh is requested. Text formatting chains the outer getFONT,
' getTEXTGROESSE, getFEDER and getFARBE lookups, and two StringConverter classes fill
' property-grid dropdowns with table names.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.DwgDatabase
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools

Imports TORTERIO.HMap.HMapValis

Imports TORTERIO.TORTERIOStringLib.TORTERIOStringLibdotNet
Imports TORTERIO.TORTERIOTools


Partial Public Class ValisEnvironmentContent


    ''' <summary>
    ''' eine Klasse für die Textbeschreibungsdatei (TEXTTAB)
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class EnvSettingsFileItem_TEXTTAB
        Inherits EnvSettingFileItem

        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            ''' <summary>
            ''' Looks up the font table entry named by pFontStyleName and lets that entry create or
            ''' find the text style in AcadDocDB within TrAct. If no font entry exists, it logs a
            ''' message and returns the database's current text style, but only when
            ''' OnError_ReturnDefaultTextStyleID is True. Otherwise the result is ObjectId.Null, so
            ''' callers passing False must check for a null id before assigning it.
            ''' </summary>
            Public Function createTextStyle(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database, _
                                        ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, _
                                        OnError_ReturnDefaultTextStyleID As Boolean) As Autodesk.AutoCAD.DatabaseServices.ObjectId

                Dim resultVal As Autodesk.AutoCAD.DatabaseServices.ObjectId = ObjectId.Null

                Dim f As EnvSettingsFileItem_FONTTAB.Item = getFONT(pFontStyleName)
                If f IsNot Nothing Then
                    resultVal = f.createTextStyle(AcadDocDB, TrAct)
                Else
                    TORTERIOMessaging.MessageAdd2("Error creating textstyle, Font not found '" & pFontStyleName & "'")
                    ' Textstyle is the database's current text style id, so the fallback depends
                    ' on whichever style is current when this runs.
                    If OnError_ReturnDefaultTextStyleID = True Then resultVal = AcadDocDB.Textstyle
                End If

                Return resultVal
            End Function


            ''' <summary>
            ''' Formats one attribute reference from this text table entry. The text style comes
            ''' from the font, height and lineweight from the text size table, and colour from the
            ''' pen or colour table. Attributes with blank text, or whose text still holds an
            ''' unescaped '@', are left unchanged. DwgScale multiplies the table height, so one
            ''' entry gives different heights at different drawing scales.
            ''' </summary>
            Public Function setPropertiesToObject(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database, _
                                                     ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, _
                                                     ByRef AttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference, _
                                                     DwgScale As Double) As Boolean

                Dim resultVal As Boolean = True

                ' Blank or whitespace-only attribute text skips every lookup, so no text style is
                ' created for empty attributes.
                If String.IsNullOrWhiteSpace(AttRef.TextString) = False Then

                    ' A second pen value is only reported; the attribute is still formatted using
                    ' pFeder alone.
                    If pFeder2 <> 0 Then
                        TORTERIOMessaging.MessageAdd2("Not supported yet: 'TEXTTABELLE: Feder2 <> 0'")
                    End If

                    ' Passing True makes a missing font fall back to the current text style
                    ' instead of assigning ObjectId.Null to the attribute.
                    Dim TxtstyleID As ObjectId = createTextStyle(AcadDocDB, TrAct, True)

                    ' These defaults apply when pTextHeightStr has no text size entry: height 3.5
                    ' before scaling and lineweight ByLayer.
                    Dim pTextsize As Double = 3.5
                    Dim pTextLW As LineWeight = LineWeight.ByLayer

                    ' Tektonik Linienstärkeneigenschaft für Beschriftungstext setzten
                    Dim f As EnvSettingsFileItem_TEXTGROESSENTAB.Item = getTEXTGROESSE(pTextHeightStr)
                    If f IsNot Nothing Then
                        ' Example: an entry with TextSizeM 2.5 and DwgScale 0.5 gives an attribute
                        ' height of 1.25; without an entry the height would be 3.5 * 0.5 = 1.75.
                        pTextsize = f.TextSizeM
                        ' The table stores lineweight as a plain number such as 0.5, which
                        ' ValisLW_to_CadLW turns into an AutoCAD LineWeight value.
                        pTextLW = ValisLW_to_CadLW(f.LineWeight)
                    End If

                    ' Colour index 256 with ColorMethod.ByLayer is the ByLayer colour, kept when
                    ' neither lookup below finds pFeder.
                    Dim tmpOBcolorAttText As Autodesk.AutoCAD.Colors.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, 256)
                    ' The same pFeder key is tried first in the pen table and only then in the
                    ' colour table, so a pen entry wins when both tables contain the key.
                    Dim f2 As EnvSettingsFileItem_FEDERNTAB.Item = getFEDER(pFeder)
                    If f2 IsNot Nothing Then
                        tmpOBcolorAttText = f2.getAsCadColor
                    Else
                        Dim F3 As EnvSettingsFileItem_FARBENTAB.Item = getFARBE(pFeder)
                        If F3 IsNot Nothing Then tmpOBcolorAttText = F3.getAsCadColor
                    End If

                    Dim fTextRotate As Double = 0

                    Dim fText As String = AttRef.TextString

                    ' The escaped forms '@@', '/@' and '\@' are removed before testing, so only an
                    ' unescaped '@' blocks formatting. Example: 'A@@B' becomes 'AB' and is
                    ' formatted, while 'Nr@1' keeps its '@' and the attribute is left as is.
                    ' Because '@@' is removed first, '@@@' leaves one '@' and is skipped.
                    If fText.Replace("@@", "").Replace("/@", "").Replace("\@", "").Contains("@") = False Then
                        AttRef.Height = pTextsize * DwgScale
                        AttRef.TextStyleId = TxtstyleID
                        AttRef.Color = tmpOBcolorAttText

                        AttRef.LineWeight = pTextLW

                        Dim pPntDirect As Point3d = getTextPositionPoint2(AttRef)
                    End If

                End If
                Return resultVal
            End Function


        End Class

        ''' <summary>
        ''' Eigener ValueStringConverter für die Namen der Texttabelle
        ''' </summary>
        ''' <remarks></remarks>
        Public Class TextTabNamesListConverter
            Inherits System.ComponentModel.StringConverter

            Friend Shared pTypes As Collection = Nothing

            ''' <summary>
            ''' defines the DropDown-Editor to be used
            ''' </summary>
            ''' <param name="context"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                ' Returning True restricts the property grid to the listed names, so no free text
                ' can be entered.
                Return True
            End Function

            ''' <summary>
            ''' defines the default StandardWertCollection to be used (Obj.Name/Key)
            ''' </summary>
            ''' <param name="context"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                ' True tells the grid that a list of standard values exists, which makes it show a
                ' dropdown filled by GetStandardValues.
                Return True
            End Function

            ''' <summary>
            ''' returns the collection of standardValues to show
            ''' </summary>
            ''' <param name="context"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) _
              As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' The name list is rebuilt from getTextTabItemNames on every request, with no
                ' caching in this converter, so it reflects whatever that function returns at the
                ' moment.
                Return New StandardValuesCollection(getValueCollection())
            End Function

            ''' <summary>
            ''' returns the Collection of displayed values
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Private Function getValueCollection() As List(Of String)

                Return getTextTabItemNames()
            End Function

        End Class

    End Class

    ''' <summary>
    ''' Klasse für die Textgröße-Beschreibungsdatei (TEXTGROESSENTAB.HOH)
    ''' </summary>
    ''' <remarks></remarks>
    Public Class EnvSettingsFileItem_TEXTGROESSENTAB
        Inherits EnvSettingFileItem


        ''' <summary>
        ''' Passes the setting name and both file paths unchanged to the base class.
        ''' </summary>
        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        ''' <summary>
        ''' The file type text is returned by FileType and handed to every Item as CallingTypeStr,
        ''' where it appears in version error messages.
        ''' </summary>
        Private pFileType As String = "TEXTGROESZENTABELLE"

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property


        ''' <summary>
        ''' Parses the text size file into pContentItems on the first call or when refresh is True;
        ''' otherwise the cached dictionary is kept. An invalid setting returns False without
        ''' reading the file. The result is True only if at least one entry was stored, so a file
        ''' holding only comments gives False. File read errors occur outside the Try and reach the
        ''' caller.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            If isValid = False Then Return False
            If refresh = True OrElse pContentItems Is Nothing Then

                ' A new dictionary replaces the old one before reading, so a refresh that fails
                ' partway leaves only the entries read so far.
                pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)

                '########################## hier Inhalt einlesen...

                Dim ValisInhalt As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute)
                ' Removing CR makes CRLF and LF files split alike. RemoveEmptyEntries drops blank
                ' lines, so indices count non-empty lines only.
                ValisInhalt = ValisInhalt.Replace(vbCr, "")

                Dim InhaltLines() As String = ValisInhalt.Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                Dim isSuccess As Boolean = True

                Dim TzaehlerX As Integer = 0
                ' The text size file has no VALIS header line, so every line, including the first,
                ' is parsed as an entry. The fixed version 'VALIS.unknown' matches the Item
                ' constructor's only accepted case after upper-casing.
                pValisVersion = "VALIS.unknown"

                While TzaehlerX <= InhaltLines.GetUpperBound(0)

                    Try

                        ' Each line is a self-contained entry, so the index moves on by exactly
                        ' one whatever the item reports.
                        Dim newItem As New Item(InhaltLines, TzaehlerX, pValisVersion, pFileType)

                        If newItem IsNot Nothing AndAlso _
                      newItem.IsValid = True Then
                            ' A duplicate key makes Dictionary.Add throw. The Catch logs it, the
                            ' first entry with that key is kept, and reading continues because the
                            ' increment lies outside the Try.
                            pContentItems.Add(newItem.KeyAsStr, newItem)
                        End If

                    Catch ex As System.Exception
                        TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "'.", ex)
                    End Try


                    TzaehlerX += 1
                End While

            End If

            Return pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
        End Function

        ''' <summary>
        ''' Accepts a path only if it ends in '.HOH' in any letter case and the file exists; both
        ''' conditions are needed for True.
        ''' </summary>
        Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim resultVal As Boolean = False

            If FullFileName.ToUpper.EndsWith(".HOH") Then
                If My.Computer.FileSystem.FileExists(FullFileName) = True Then
                    resultVal = True
                End If
            End If

            Return resultVal
        End Function

        ''' <summary>
        ''' Item-Klasse für die Textgrößenbeschreibung (TEXTGROESSENTAB.HOH)
        ''' </summary>
        ''' <remarks></remarks>
        Public Class Item
            Inherits EnvSettingsFileItem_SubItem


            ''' <summary>
            ''' Parses only the line at StartIndex of the shared line array, giving key, lineweight
            ''' and text size. Lines starting with '#' and lines without exactly three tab-separated
            ''' fields are ignored without a message, because the file mixes remarks with entries.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)

                Dim testVersion As String = ValisVersion.ToUpper

                Select Case testVersion
                    Case "VALIS.UNKNOWN"
                        'hier konkreten Inhalt einlesen

                        Dim tmpString As String = TextLines(StartIndex)

                        ' Returns before any field is set, so a comment line contributes nothing.
                        If tmpString.StartsWith("#") = True Then Exit Sub

                        Dim tmpStringItems() As String = tmpString.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                        '"AK_SP-o"	0,5	4,5	
                        If tmpStringItems.GetUpperBound(0) = 2 Then
                            Key = tmpStringItems(0).Trim

                            ' Val reads only a period as the decimal separator and stops at the
                            ' first invalid character, so commas are swapped first, and text that
                            ' is not a number gives 0. Example: the fields '"AK_SP-o"', '0,5' and
                            ' '4,5' give key '"AK_SP-o"' with its quotes kept, LineWeight 0.5 and
                            ' TextSizeM 4.5.
                            pLineWeight = Val(tmpStringItems(1).Replace(",", "."))
                            pTextSizeM = Val(tmpStringItems(2).Replace(",", "."))

                            ' DataStringLines keeps the raw line the entry came from.
                            DataStringLines.Add(tmpString)

                            ' An entry counts only with a non-blank key and a positive text size;
                            ' a lineweight of 0 is accepted.
                            pIsValid = String.IsNullOrWhiteSpace(KeyAsStr) = False AndAlso pTextSizeM > 0
                        Else
                            'Bemerkung in Datei nicht als Fehler melden
                        End If

                    Case Else
                        ' Any version string other than 'VALIS.unknown' is reported and leaves the
                        ' item unparsed.
                        TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")

                End Select

            End Sub


            Private pLineWeight As Double = 0.0
            Private pTextSizeM As Double = 0.0

            'Vergleichscode
            <System.ComponentModel.Category("EnvSettingItem")> _
            Public ReadOnly Property Code As String
                Get
                    ' Code equals the dictionary key, so it is the first field of the line exactly
                    ' as written, quotes included.
                    Return KeyAsStr
                End Get
            End Property

            '0,14	'Beschriftungszeile
            <System.ComponentModel.Category("EnvSettingItem")> _
            Public ReadOnly Property LineWeight As Double
                Get
                    Return pLineWeight
                End Get
            End Property

            '2,5
            <System.ComponentModel.Category("EnvSettingItem")> _
            Public ReadOnly Property TextSizeM As Double
                Get
                    Return pTextSizeM
                End Get
            End Property

        End Class

    End Class


    ''' <summary>
    ''' Klasse für die Symboltabelle (Punktsymbol-Beschreibungsdatei) (SYMBOL.HOH)
    ''' </summary>
    ''' <remarks></remarks>
    Public Class EnvSettingsFileItem_SYMBOLTAB
        Inherits EnvSettingFileItem


        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        ''' <summary>
        ''' Returned by FileType and passed to each symbol Item for its messages.
        ''' </summary>
        Private pFileType As String = "SYMBOLTABELLE"

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property


        ''' <summary>
        ''' Parses the symbol file once, or again when refresh is True. Leading '#' lines are
        ''' skipped, and the next line must start with 'VALIS'; that line, trimmed, becomes the
        ''' version for all items. A valid item advances the index by the number of lines it
        ''' consumed, while an invalid one advances by a single line. The result is True only when
        ''' at least one symbol was stored.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            If isValid = False Then Return False
            If refresh = True OrElse pContentItems Is Nothing Then

                pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)

                '########################## hier Inhalt einlesen...

                Dim ValisInhalt As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute)
                ValisInhalt = ValisInhalt.Replace(vbCr, "")

                Dim InhaltLines() As String = ValisInhalt.Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                Dim TzaehlerX As Integer = 0
                ' The bounds check comes first, so a file holding only comments stops at the end
                ' instead of indexing past the array.
                While TzaehlerX < InhaltLines.Count AndAlso InhaltLines(TzaehlerX).StartsWith("#") = True
                    TzaehlerX += 1
                End While

                If TzaehlerX < InhaltLines.Count AndAlso InhaltLines(TzaehlerX).StartsWith("VALIS") = True Then

                    ' The header is trimmed but not upper-cased here. The Item compares it
                    ' upper-cased, so only the 'VALIS' prefix check is case-sensitive.
                    pValisVersion = InhaltLines(TzaehlerX).Trim
                    TzaehlerX += 1

                    While TzaehlerX < InhaltLines.Count
                        Try

                            Dim newItem As New Item(InhaltLines, TzaehlerX, pValisVersion, pFileType)

                            If newItem IsNot Nothing AndAlso _
                          newItem.IsValid = True Then

                                ' Keys combine the symbol code and the scale line, so one code may
                                ' appear once per scale line. A true duplicate is reported, and
                                ' the first one is kept.
                                If pContentItems.ContainsKey(newItem.KeyAsStr) = True Then
                                    TORTERIOMessaging.MessageAdd2("Doppelter Punkttyp (Punktcode) '" & newItem.KeyAsStr & "' in Datei: " & FileNameRelative)
                                Else
                                    pContentItems.Add(newItem.KeyAsStr, newItem)
                                End If

                                ' Skips the whole block the item consumed, so its continuation
                                ' lines are not parsed again as new entries.
                                TzaehlerX += newItem.pLinesRead
                            Else
                                ' An invalid item advances by one line only, so after a malformed
                                ' block each following line is tried until one parses as a new
                                ' entry.
                                TzaehlerX += 1
                            End If

                        Catch ex As System.Exception
                            TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & FileType & "', Datei: " & FileNameRelative & ControlChars.CrLf & FileNameAbsolute & ".", ex)
                            ' An exception outside the Item constructor stops reading the rest of
                            ' the file; entries already stored stay in pContentItems.
                            Exit While
                        End Try
                    End While
                Else
                    TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & FileNameRelative & ControlChars.CrLf & FileNameAbsolute)
                    ' Marking the setting invalid makes later calls return False at once, even
                    ' with refresh set.
                    isValid = False
                End If


            End If

            Return pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
        End Function

        Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim resultVal As Boolean = False

            ' Symbol files are recognised by the '.SYM' extension in any letter case, and only if
            ' the file exists.
            If FullFileName.ToUpper.EndsWith(".SYM") Then
                If My.Computer.FileSystem.FileExists(FullFileName) = True Then
                    resultVal = True
                End If
            End If

            Return resultVal
        End Function


        ''' <summary>
        ''' Item-Klasse für Punktsymbolbeschreibung Vergleichstyp (Punktart) (SYMBOLTAB.HOH) Datei
        ''' </summary>
        ''' <remarks></remarks>
        Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            ''' <summary>
            ''' pCode holds the bare symbol code, without the scale suffix that Key receives.
            ''' </summary>
            Private pCode As String = ""
            Private pSymbInfo As String = ""
            Private pParam As Integer = 0
            Private pBeschriftungAnzahl As Integer = 0
            Private pLineCount As Integer = 0

            ''' <summary>
            ''' Holds the raw scale line, including its leading tab.
            ''' </summary>
            Private pScaleCode As String = ""

            Private pTextRot As Double
            Private pTextRelX As Double
            Private pTextRelY As Double
            Private pTextCode As String = ""
            Private pTextAlignV As Integer = 0
            Private pTextAlignH As Integer = 0
            Private pTextContent As String = ""

            ''' <summary>
            ''' The ValisLine drawing elements collected here are passed to getSymbAsBlockDef to
            ''' build the block.
            ''' </summary>
            Private pLines As New List(Of ValisLine)

            ''' <summary>
            ''' Parses one symbol block from StartIndex in this order: code line, parameter line,
            ''' info line, tab-indented scale line, an optional six-field text line followed by a
            ''' text content line, then tab-indented drawing lines. Each step runs only if the
            ''' previous one succeeded, and Pzaehler counts the lines taken. Reading past the end of
            ''' the array throws, and the Catch turns that into an invalid item; for example, a code
            ''' line as the last line gives an invalid item.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, StartIndex As Integer, ValisVersion As String, CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                Dim Pzaehler As Integer = 0
                Try

                    Select Case ValisVersion.ToUpper

                        Case "VALIS4.3.1", "VALIS4.4.1"

                            ' Validity starts as True and is cleared by any failing step; the
                            ' final check also requires a key.
                            pIsValid = True

                            Dim tmpString As String

                            tmpString = TextLines(StartIndex)
                            ' A blank, comment or tab-indented line cannot start a symbol, so no
                            ' field is parsed from it.
                            If String.IsNullOrWhiteSpace(tmpString) = False AndAlso tmpString.StartsWith("#") = False AndAlso tmpString.StartsWith(ControlChars.Tab) = False Then

                                Dim pIsValidLine As Boolean = True

                                If pIsValidLine = True Then
                                    Dim tmpStringItems() As String = tmpString.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                    If tmpStringItems.GetUpperBound(0) = 0 Then
                                        ' Quotes are stripped, so '"P1"' and 'P1' give the same
                                        ' code and key.
                                        pCode = tmpStringItems(0).Replace("""", "").Trim
                                        Key = pCode

                                        DataStringLines.Add(tmpString)

                                        pIsValidLine = String.IsNullOrEmpty(KeyAsStr) = False
                                    Else
                                        pIsValidLine = False
                                        pIsValid = False
                                    End If

                                    Pzaehler += 1
                                End If


                                ' The second line must be non-indented and hold exactly three
                                ' tab-separated fields: parameter, label count and line count.
                                If pIsValidLine = True Then
                                    Dim tmpString2 As String
                                    tmpString2 = TextLines(StartIndex + Pzaehler)

                                    If String.IsNullOrWhiteSpace(tmpString2) = False AndAlso tmpString2.StartsWith("#") = False AndAlso tmpString2.StartsWith(ControlChars.Tab) = False Then

                                        Dim tmpStringItems() As String = tmpString2.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        If tmpStringItems.GetUpperBound(0) = 2 Then
                                            ' Strings assigned to Integer fields convert
                                            ' implicitly. A non-numeric field throws, and the
                                            ' Catch below makes the item invalid.
                                            pParam = tmpStringItems(0)
                                            pBeschriftungAnzahl = tmpStringItems(1)
                                            pLineCount = tmpStringItems(2)

                                            DataStringLines.Add(tmpString2)

                                        Else
                                            pIsValidLine = False
                                            pIsValid = False
                                        End If

                                    Else
                                        pIsValidLine = False
                                        pIsValid = False
                                    End If

                                    Pzaehler += 1
                                End If

                                If pIsValidLine = True Then
                                    Dim tmpString2 As String
                                    tmpString2 = TextLines(StartIndex + Pzaehler)

                                    If String.IsNullOrWhiteSpace(tmpString2) = False AndAlso tmpString2.StartsWith("#") = False AndAlso tmpString2.StartsWith(ControlChars.Tab) = False Then

                                        ' Quotes are removed before splitting, so a line holding
                                        ' only '""' has no fields and the symbol info falls back
                                        ' to the code. That line is still consumed but not added
                                        ' to DataStringLines.
                                        Dim tmpStringItems() As String = tmpString2.Replace("""", "").Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        If tmpStringItems.GetUpperBound(0) = 0 Then
                                            pSymbInfo = tmpStringItems(0).Replace("""", "")
                                            DataStringLines.Add(tmpString2)
                                        ElseIf tmpStringItems.GetUpperBound(0) = -1 Then
                                            pSymbInfo = pCode
                                        Else
                                            pIsValidLine = False
                                            pIsValid = False
                                        End If

                                    Else
                                        pIsValidLine = False
                                        pIsValid = False
                                    End If

                                    Pzaehler += 1
                                End If

                                If pIsValidLine = True Then
                                    Dim tmpString3 As String
                                    tmpString3 = TextLines(StartIndex + Pzaehler)

                                    ' The scale line must be tab-indented, unlike the three lines
                                    ' before it.
                                    If String.IsNullOrWhiteSpace(tmpString3) = False AndAlso tmpString3.StartsWith("#") = False AndAlso tmpString3.StartsWith(ControlChars.Tab) Then

                                        'hier Maßstabcode oder Maßstabbreich einlesen
                                        Dim tmpStringItems() As String = tmpString3.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        If tmpStringItems.GetUpperBound(0) >= 0 Then
                                            ' The whole raw line, leading tab included, becomes
                                            ' pScaleCode and is appended to the key. Example: code
                                            ' 'P1' with the scale line tab+'500' gives key 'P1|' +
                                            ' tab + '500', so the same code with another scale
                                            ' line is a separate entry.
                                            pScaleCode = tmpString3

                                            Key = KeyAsStr & "|" & pScaleCode

                                            DataStringLines.Add(tmpString3)
                                        Else
                                            pIsValidLine = False
                                            pIsValid = False
                                        End If

                                    Else
                                        pIsValidLine = False
                                        pIsValid = False
                                    End If

                                    Pzaehler += 1
                                End If


                                ' pLinesReadTmp records whether a text parameter line was found;
                                ' the text content line is read only in that case.
                                Dim pLinesReadTmp As Boolean = True

                                '»    	90.0				1.0	0.0		"SBeTxt"			3	2	<Text Angle>

                                If pIsValidLine = True Then
                                    Dim tmpString2 As String
                                    tmpString2 = TextLines(StartIndex + Pzaehler)

                                    ' A non-indented line here, such as the next symbol's code
                                    ' line, invalidates the item, so a symbol needs at least one
                                    ' indented line after its scale line.
                                    If String.IsNullOrWhiteSpace(tmpString2) = False AndAlso tmpString2.StartsWith("#") = False AndAlso tmpString2.StartsWith(ControlChars.Tab) = True Then

                                        'hier Text(Bezeichung)parameter einsetzen
                                        Dim tmpStringItems() As String = tmpString2.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        ' Only a line with exactly six fields is taken as text
                                        ' parameters: rotation, X and Y offset, text code,
                                        ' vertical and horizontal alignment. Any other field count
                                        ' leaves Pzaehler unchanged, so the same line is parsed as
                                        ' a drawing line further down. The alignments pass through
                                        ' Val and are converted to Integer.
                                        If tmpStringItems.GetUpperBound(0) = 5 Then
                                            pTextRot = Val(tmpStringItems(0).Replace(",", "."))
                                            pTextRelX = Val(tmpStringItems(1).Replace(",", "."))
                                            pTextRelY = Val(tmpStringItems(2).Replace(",", "."))
                                            pTextCode = tmpStringItems(3).Replace("""", "")
                                            pTextAlignV = Val(tmpStringItems(4))
                                            pTextAlignH = Val(tmpStringItems(5))

                                            DataStringLines.Add(tmpString2)

                                            pLinesReadTmp = True
                                            Pzaehler += 1

                                        Else
                                            pLinesReadTmp = False
                                        End If

                                    Else
                                        pIsValidLine = False
                                        pIsValid = False
                                    End If
                                End If


                                If pIsValidLine = True AndAlso pLinesReadTmp = True Then
                                    Dim tmpText As String
                                    tmpText = TextLines(StartIndex + Pzaehler)

                                    If String.IsNullOrWhiteSpace(tmpText) = False AndAlso tmpText.StartsWith("#") = False AndAlso tmpText.StartsWith(ControlChars.Tab) = True Then

                                        'hier Text(Beschriftungstext)parameter einsetzen
                                        Dim tmpStringItems() As String = tmpText.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                                        ' The text content line must hold exactly one field;
                                        ' otherwise the whole item is invalid.
                                        If tmpStringItems.GetUpperBound(0) = 0 Then
                                            pTextContent = tmpStringItems(0).Replace("""", "")

                                            DataStringLines.Add(tmpText)

                                        Else
                                            pIsValidLine = False
                                            pIsValid = False

                                        End If

                                    Else
                                        pIsValidLine = False
                                        pIsValid = False
                                    End If

                                    Pzaehler += 1
                                End If


                                If pIsValidLine = True Then
                                    'Linienparameter einlesen
                                    While TextLines.GetUpperBound(0) > StartIndex + Pzaehler

                                        Dim linesTmp As String = TextLines(StartIndex + Pzaehler)

                                        If String.IsNullOrWhiteSpace(linesTmp) = False AndAlso _
                                           linesTmp.StartsWith("#") = False AndAlso _
                                           linesTmp.StartsWith(ControlChars.Tab) = True Then

                                            'ende der Einleseschleife; wenn mit '\t0' eine nächste Linien-Subgruppe beginnt 
                                            If linesTmp <> ControlChars.Tab & "0" Then

                                                ' Each ValisLine parses from the current index and
                                                ' reports how many lines it used. Invalid ones are
                                                ' dropped, but their lines are still skipped.
                                                Dim Line1 As New ValisLine(TextLines, (StartIndex + Pzaehler), ValisVersion)
                                                If Line1 IsNot Nothing Then

                                                    If Line1.pIsValid = True Then

                                                        pLines.Add(Line1)
                                                    End If

                                                    Pzaehler += Line1.pLinesRead
                                                Else
                                                    Exit While
                                                End If

                                            Else
                                                Exit While
                                            End If

                                        Else
                                            Exit While
                                        End If

                                    End While

                                End If

                            End If


                            pIsValid = pIsValid AndAlso (String.IsNullOrWhiteSpace(KeyAsStr) = False)

                        Case Else
                            TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")

                    End Select


                Catch ex As System.Exception
                    ' Any exception during parsing, including reading past the end of the array,
                    ' marks the item invalid. StartIndex is logged, and it counts non-empty lines,
                    ' so it can differ from the line number in the file.
                    pIsValid = False
                    TORTERIOMessaging.MessageAdd2("Error importing  " & _
                        MyBase.pParentTypeStr & " Line " & StartIndex.ToString, ex)
                End Try

                ' Set even when parsing fails; the file reader uses it only for valid items.
                pLinesRead = Pzaehler

            End Sub


            ''' <summary>
            '''punktcode
            ''' </summary>
            ''' <remarks></remarks>
            <System.ComponentModel.Category("EnvSettingItem")> _
            Public ReadOnly Property Code As String
                Get
                    ' Code is the bare symbol code, while KeyAsStr carries the '|' + scale line
                    ' suffix.
                    Return pCode
                End Get
            End Property

            ''' <summary>
            ''' Maßstabscode
            ''' </summary>
            ''' <remarks></remarks>
            <System.ComponentModel.Category("EnvSettingItem")> _
            Public ReadOnly Property ScaleCode As String
                Get
                    Return pScaleCode
                End Get
            End Property


            ''' <summary>
            ''' beschreibender text
            ''' </summary>
            ''' <remarks></remarks>
            <System.ComponentModel.Category("EnvSettingItem")> _
            Public ReadOnly Property SymbInfo As String
                Get
                    Return pSymbInfo
                End Get
            End Property

            ''' <summary>
            ''' HOH-Dateiparameter
            ''' </summary>
            ''' <remarks></remarks>
            <System.ComponentModel.Category("EnvSettingItem")> _
            Public ReadOnly Property Param As Integer
                Get
                    Return pParam
                End Get
            End Property

            ''' <summary>
            ''' HOH-Dateiparameter2
            ''' </summary>
            ''' <remarks></remarks>
            <System.ComponentModel.Category("EnvSettingItem")> _
            Public ReadOnly Property BeschriftungsAnzahl As Integer
                Get
                    Return pBeschriftungAnzahl
                End Get
            End Property

            ''' <summary>
            ''' Zeichenparameter (Mögliche Zahlen sind 0...11)
            ''' </summary>
            ''' <remarks></remarks>
            <System.ComponentModel.Category("EnvSettingItem")> _
            Public ReadOnly Property LinienAnzahl As Integer
                Get
                    Return pLineCount
                End Get
            End Property

            ''' <summary>
            ''' Inserts this symbol as a block reference at the position of the existing block
            ''' reference GisEntID. The block definition is fetched or built first. Scale is the
            ''' scale code's Scale3d times DBGeomItem.Faktor, rotation is DBGeomItem.MarkerRotRad,
            ''' and the layer is LayID, or the current layer when LayID is invalid. Returns the new
            ''' id in a collection, or Nothing when nothing was inserted.
            ''' </summary>
            Public Function createCadEnt(GisEntID As Autodesk.AutoCAD.DatabaseServices.ObjectId, _
                                         ByRef DestSpace As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord, _
                                         ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, _
                                         ByRef DBGeomItem As VDbGisDataRowWrapper.VDbDataSYMBOL, _
                                         ScaleCodeStr As String, _
                                         LayID As Autodesk.AutoCAD.DatabaseServices.ObjectId, _
                                         DispScale As Double) As ObjectIdCollection

                Dim resultVal As New ObjectIdCollection
                Dim destDB As Database = DestSpace.Database

                Dim blkdefID As Autodesk.AutoCAD.DatabaseServices.ObjectId = getSymbAsBlockDef(destDB, TrAct)

                ' Nothing is inserted when the block definition id is invalid or erased; the
                ' message names the key.
                If blkdefID.IsValid = True AndAlso blkdefID.IsErased = False Then


                    Dim BlockName As String = getBlockName(KeyAsStr)
                    ' Multiplying a Scale3d by a number scales each axis, so a scale code giving
                    ' (1,1,1) with Faktor 2 yields (2,2,2).
                    Dim entScale As Scale3d = getScaleFromScaleCodeStr(ScaleCodeStr) * DBGeomItem.Faktor
                    Dim layerID As ObjectId = LayID
                    ' Falls back to the database's current layer.
                    If layerID.IsValid = False Then layerID = destDB.Clayer

                    Dim PosPoint As VGeom.VGeomPoint = Nothing
                    Dim PosRotationUnit As Double = DBGeomItem.MarkerRotRad

                    If GisEntID.IsValid AndAlso GisEntID.IsErased = False Then
                        ' GisEntID must refer to a block reference; any other entity type fails
                        ' this cast with an exception that is not caught here.
                        Dim baseEnt As BlockReference = TrAct.GetObject(GisEntID, OpenMode.ForRead)

                        PosPoint = New VGeom.VGeomPoint(baseEnt.Position)

                        Dim tmpCadID As ObjectId

                        tmpCadID = BlockRefInsert(TrAct, DestSpace, BlockName, PosPoint.Pnt3D, layerID, entScale, PosRotationUnit, True, TORTERIOMessaging.MsgTypes.Exception)

                        If tmpCadID.IsValid = True AndAlso tmpCadID.IsErased = False Then
                            resultVal.Add(tmpCadID)
                        Else
                            TORTERIOMessaging.MessageAdd2("Error inserting block '" & BlockName & "' for Symbol Code '" & pCode & "'.")
                        End If

                    Else
                        TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung SYMBOL, GIS-BaseEnt ist ungültig.")
                    End If


                Else
                    TORTERIOMessaging.MessageAdd2("Error: Blockdefinition could not be created for Key '" & KeyAsStr & "'")
                End If

                ' An empty collection is disposed and replaced by Nothing, so callers must test
                ' for Nothing rather than for Count = 0.
                If resultVal IsNot Nothing AndAlso resultVal.Count = 0 Then
                    resultVal.Dispose()
                    resultVal = Nothing
                End If

                Return resultVal
            End Function

            Friend Function getSymbAsBlockDef(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database, _
                                         ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction) As Autodesk.AutoCAD.DatabaseServices.ObjectId

                ' Delegates to the outer shared getSymbAsBlockDef with the bare code, the scale
                ' line, the full key and the parsed drawing lines. Block creation therefore uses
                ' the same key that separates scale variants.
                Return ValisEnvironmentContent.getSymbAsBlockDef(AcadDocDB, TrAct, Code, ScaleCode, KeyAsStr, pLines)
            End Function


        End Class

        ''' <summary>
        ''' Maps symbol names shown in a property grid to stored values and back, using the
        ''' SortedList from getSymbolNames. Its keys are the display texts and its values the stored
        ''' values. Both arrays are taken in the list's sorted order, so the same index pairs a
        ''' display text with its value.
        ''' </summary>
        Public Class SymbolStrListConverter
            Inherits System.ComponentModel.StringConverter

            Private pValues As SortedList(Of String, String)
            Private pValuesToUse() As String
            Private pValuesToShow() As String
            ''' <summary>
            ''' These flags mark the cached arrays as filled and are never reset, so one converter
            ''' instance keeps the first list it built.
            ''' </summary>
            Private pValuesToUseValid As Boolean = False
            Private pValuesToShowValid As Boolean = False


            Public Overrides Function GetStandardValuesSupported( _
                    ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValuesExclusive( _
                    ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True ' der ComboBox mit Plus Button wandelt der hier in eine reine ComboBox
            End Function

            Public Overrides Function GetStandardValues( _
                    ByVal context As System.ComponentModel.ITypeDescriptorContext) _
                    As System.ComponentModel.TypeConverter.StandardValuesCollection

                ' The dropdown offers the stored values, and ConvertTo shows each one as its
                ' display text.
                Return New StandardValuesCollection(getValuesToUse())

            End Function

            'WICHTIG: die zeichenfolgen, die im grid angezeigt werden, dürfen nicht gleich sein denen, die im sortierten array enthalten sind

            Public Overrides Function ConvertFrom(context As ComponentModel.ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object) As Object
                ' Finds the display text equal to value (case-sensitive) and returns the stored
                ' value at the same index. Example: with sorted keys 'Alpha' and 'Beta' and values
                ' 'a1' and 'b2', input 'Beta' matches index 1 and returns 'b2'. Input that matches
                ' nothing returns an empty string instead of throwing.
                Dim retval As String = ""
                Dim switch As Boolean = False


                Dim listtoshow() As String = getValuesToShow()

                ' The bounds come from the stored values while the display array is indexed; both
                ' have the same length because they come from one SortedList.
                For cindex As Integer = getValuesToUse.GetLowerBound(0) To getValuesToUse.GetUpperBound(0)
                    If listtoshow(cindex) = CStr(value) Then
                        retval = getValuesToUse()(cindex)
                        switch = True
                        Exit For
                    End If
                Next

                Return retval
            End Function

            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
                     ByVal culture As System.Globalization.CultureInfo, _
                     ByVal value As Object, ByVal destinationType As System.Type) As Object

                ' Reverse mapping: compares value with each stored value ignoring case and returns
                ' the display text at the same index. destinationType is ignored, and the result
                ' is always a String, empty when nothing matches. value must not be Nothing,
                ' because ToString is called on it.
                Dim retval As String = ""
                Dim switch As Boolean = False


                For cindex As Integer = getValuesToUse.GetLowerBound(0) To getValuesToUse.GetUpperBound(0)
                    If getValuesToUse()(cindex).ToUpper = value.ToString.ToUpper Then
                        retval = getValuesToShow()(cindex)
                        switch = True
                        Exit For
                    End If
                Next

                Return retval
            End Function


            ''' <summary>
            ''' enthält die Zeichenfolgen, die im grid angezeigt werden
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Private Function getValues() As SortedList(Of String, String)
                ' The symbol names are fetched once per converter instance, so later changes to
                ' the symbol table do not show up here.
                If pValues Is Nothing Then
                    pValues = getSymbolNames()
                End If
                Return pValues
            End Function


            Private Function getValuesToUse() As String()
                If pValuesToUseValid = False Then
                    ' The Values and Keys of a SortedList follow the same key order, which keeps
                    ' pValuesToUse and pValuesToShow index-aligned.
                    pValuesToUse = getValues.Values.ToArray
                    pValuesToUseValid = True
                End If
                Return pValuesToUse
            End Function

            Private Function getValuesToShow() As String()
                If pValuesToShowValid = False Then
                    pValuesToShow = getValues.Keys.ToArray
                    pValuesToShowValid = True
                End If
                Return pValuesToShow
            End Function
        End Class

    End Class


    ''' <summary>
    ''' Klasse für die Liniensymboltabellen (Liniensymbol-Beschreibungsdatei) (SYMBOL.HOH)
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class EnvSettingsFileItem_LINIENSYMBOLTAB
        Inherits EnvSettingFileItem


        ''' <summary>
        ''' Passes the setting name and both file paths unchanged to the base class.
        ''' </summary>
        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)
        End Sub

        ''' <summary>
        ''' Returned by FileType to identify line symbol tables.
        ''' </summary>
        Private pFileType As String = "LINIENSYMBOLTABELLE"

        Public Overrides ReadOnly Property FileType As String
            Get
                Return pFileType
            End Get
        End Property

    End Class
End Class
