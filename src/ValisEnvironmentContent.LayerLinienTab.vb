' Reads Valis environment files of two kinds, layer tables (.LAY) and line tables (.LIN), and
' turns line-table entries into AutoCAD entities. EnvSettingsFileItem_LINIENTAB.getContentFromFile
' checks that the first line names a VALIS version. It then walks the remaining lines and builds
' one Item per record. Each Item takes a header line, a tab-indented scale line and the
' tab-indented sub-line and symbol lines after them, and reports through pLinesRead how many lines
' it used, so the loop can skip past them. Item.createCadEnt gets a helper layer from
' EnvSettingsFileItem_LAYERTAB.createDispRepLayer, which falls back to the current layer, and lets
' each sub-item add entities next to the source curve. LayerTabListConverter gives a property grid
' a fixed pick list that maps layer names to layer numbers and back.
Imports System.ComponentModel
Imports System.Diagnostics.Eventing
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Runtime
Imports TORTERIO.HMap.HMapValis
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn

Partial Public Class ValisEnvironmentContent

    ''' <summary>
    ''' Klasse für den Valis-Key-Tabellen-Einstellungen
    ''' die in einer eigenständigen Datei vorliegen
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class EnvSettingsFileItem_LAYERTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Überprüft, ob eine Valis-Env.Datei existiert und diese der Definitionsdatei entspricht
        ''' </summary>
        ''' <param name="FullFileName">Absoluter Pfad+Dateiname des Environment. files</param>
        ''' <returns>True/False</returns>
        ''' <remarks></remarks>
        Public Shared Function matchesFiletype(ByVal FullFileName As String) As Boolean

            ' Starts as False and becomes True only when both the extension check and the
            ' existence check pass.
            Dim Gefunden As Boolean = False

            ' The extension test ignores case through ToUpper, so "plan.lay" matches and
            ' "plan.layx" does not; the disk is checked only after the extension matches.
            If FullFileName.ToUpper.EndsWith(".LAY") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    Gefunden = True
                End If
            End If

            ' The result is returned by assigning to the function name.
            matchesFiletype = Gefunden

        End Function


        ''' <summary>
        ''' Ermittelt aus DB den DispRep-Layernamen aus einer Zeile der Hauptdatenbanktabelle 
        ''' und legt ggfs einen neuen Hilfslayer an.
        ''' </summary>
        ''' <param name="AcadDocDB"></param>
        ''' <param name="TrAct"></param>
        ''' <param name="Row"></param>
        ''' <returns></returns>
        ''' <remarks>LayerId oder der aktuelle Layer, wenn der Layer nicht angelegt werden konnte.</remarks>
        Friend Shared Function createDispRepLayer(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database,
                                                           ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                                           ByRef Row As DataRow) As Autodesk.AutoCAD.DatabaseServices.ObjectId

            ' Starts as Null, so a row without a LAYER column falls through to the fallback check
            ' below.
            Dim tmpLayID As Autodesk.AutoCAD.DatabaseServices.ObjectId = Autodesk.AutoCAD.DatabaseServices.ObjectId.Null
            '--------------------------
            '--- Spezialfall Punkte ---
            '--------------------------
            If Row.Table.Columns.Contains("LAYER") Then
                ' Convert.ToInt32 throws on DBNull or on text that is not numeric, and nothing
                ' here catches that exception.
                Dim tmpLayNum As Integer = Convert.ToInt32(Row("LAYER"))
                ' Passes sendErrMsg = False so that only the more specific message below, with
                ' table name and row ID, is reported, not a second one from the number overload.
                tmpLayID = createDispRepLayer(AcadDocDB, TrAct, tmpLayNum, False)
            End If

            ' Covers both cases: no LAYER column, and a layer the number overload could not
            ' create.
            If Not tmpLayID.IsValid OrElse tmpLayID.IsErased Then
                TORTERIOMessaging.MessageAdd2("Error creating layer " &
                                         "(table: '" & Row.Table.TableName & " / ID=" & Row("ID").ToString & ") ... using current layer instead")
                ' The database's current layer is returned, so the caller always gets a layer it
                ' can assign.
                Return AcadDocDB.Clayer
            End If

            Return tmpLayID

        End Function ' createDispRepLayer

        ''' <summary>
        ''' Gibt einen Valis-Layer zurück.
        ''' </summary>
        ''' <param name="AcadDocDB"></param>
        ''' <param name="TrAct"></param>
        ''' <param name="LayNum"></param>
        ''' <returns>ObjektId oder der aktuelle Layer, wenn der Layer nicht angelegt werden konnte.</returns>
        ''' <remarks></remarks>
        Friend Shared Function createDispRepLayer(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database,
                                                           ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                                           ByVal LayNum As Integer,
                                                           Optional ByVal sendErrMsg As Boolean = True) As Autodesk.AutoCAD.DatabaseServices.ObjectId

            ' Stays Null whenever a step fails, and the check at the end of the method turns that
            ' into the current layer.
            Dim tmpLayID As Autodesk.AutoCAD.DatabaseServices.ObjectId = Autodesk.AutoCAD.DatabaseServices.ObjectId.Null

            ' Any non-zero number, negative ones included, goes through the Valis name lookup;
            ' only zero takes the branch for layer "0".
            If LayNum <> 0 Then
                ' Versuchen den Valis-Schlüsselnamen zu ermitteln ...
                Dim tmpLayNam As String = ValisEnvironmentContent.getLayerName(LayNum)

                'Wenn tmpLayName = "" dann sollte auch tmpLayID ungültig sein,
                'um anzuzeigen, dass etwas nicht in Ordnung ist.
                If Not String.IsNullOrEmpty(tmpLayNam) Then

                    '.. und damit den Namen zu erzeugen
                    Dim tmpLayerNewName As String = "ValisDispRep_" & tmpLayNam & "_"
                    ' Dann den Layer mit Hilfe des Tools anlegen (oder zurückbekommen)...
                    Dim tmpNewLayID As Autodesk.AutoCAD.DatabaseServices.ObjectId = ValisEnvironmentContent.createLayer(AcadDocDB, TrAct,
                                                                                                                         tmpLayerNewName, 30, True, LayNum, False)
                    ' Erst jetzt die ID übernehmen
                    If tmpNewLayID.IsValid AndAlso Not tmpNewLayID.IsErased Then
                        ' The new ID is taken only if it is live. Example: if getLayerName(5)
                        ' returned "Gebaeude", the layer looked for or created would be
                        ' "ValisDispRep_Gebaeude_".
                        tmpLayID = tmpNewLayID
                    End If
                End If

            ElseIf LayNum = 0 Then
                ' Layer 0 is fetched or created through TORTERIOAcTools.createLayer, which takes
                ' the transaction before the database, the reverse of
                ' ValisEnvironmentContent.createLayer above.
                tmpLayID = TORTERIOAcTools.createLayer(TrAct, AcadDocDB, "0", 7, -1, 0.0, "", True, True, 0)

            End If

            ' wurde ein Layer angelegt - oder nicht?
            If Not tmpLayID.IsValid OrElse tmpLayID.IsErased Then
                ' The row overload turns this off so its own message, which has more detail,
                ' stands alone.
                If sendErrMsg Then
                    TORTERIOMessaging.MessageAdd2("Error creating layer " &
                                         "(LayNum: '" & LayNum & ") ... using current layer instead")
                End If
                ' Falling back to the current layer means a missing Valis layer name or a failed
                ' creation never stops the caller from placing entities.
                Return AcadDocDB.Clayer
            End If

            ' Valid result: either the existing or new ValisDispRep_ layer, or layer "0".
            Return tmpLayID

        End Function ' createDispRepLayer

        ''' <summary>
        ''' One entry of a layer table: a positive layer number as key and a layer name, both taken
        ''' from a single tab-separated line.
        ''' </summary>
        Friend Class Item
            Inherits EnvSettingsFileItem_SubItem
            ''' <summary>
            ''' Stays empty unless a line parses; the item counts as valid only if this ends up
            ''' non-blank.
            ''' </summary>
            Private pLayerName As String = ""

            ''' <summary>
            ''' Only TextLines(StartIndex) is read, so every entry of a layer table takes exactly
            ''' one line.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)

                ' Only VALIS4.4.1 is accepted; the comparison is upper-case, so "Valis4.4.1"
                ' matches too.
                Select Case ValisVersion.ToUpper

                        'Version 4.4.1

                    Case "VALIS4.4.1" ' From Valis4R4

                        'Namen kompl. einlesen
                        '"2"     "   S.02 - 03 - 36 BW-Hochspannung (380kV 220kV)    "

                        Dim tmpStr As String = TextLines(StartIndex)
                        ' Comment lines that start with "#" leave the item invalid, so the caller
                        ' skips them.
                        If Not tmpStr.StartsWith("#") Then
                            ' Splits on tabs and drops empty entries, so several tabs in a row
                            ' count as one separator.
                            Dim tmpCols() As String = tmpStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                            ' Requires exactly two columns, number and name; a line with a third
                            ' column is rejected.
                            If tmpCols.GetUpperBound(0) = 1 Then
                                ' Val reads the leading number only, so "abc" gives 0; zero and
                                ' negative numbers are rejected.
                                If Val(tmpCols(0)) > 0 Then
                                    ' CInt rounds the Val result, so "2.6" would become key 3.
                                    Key = CInt(Val(tmpCols(0)))
                                    ' Trims first and removes quotes afterwards, so blanks inside
                                    ' the quotes stay in the name: "\"  S.02  \"" becomes "  S.02
                                    ' ".
                                    pLayerName = tmpCols(1).Trim.Replace("""", "")
                                    ' The raw source line is kept unchanged along with the parsed
                                    ' values.
                                    DataStringLines.Add(tmpStr)
                                    ' A name that is only blanks between quotes leaves the item
                                    ' invalid.
                                    pIsValid = Not String.IsNullOrWhiteSpace(pLayerName)
                                End If


                            End If
                        End If

                    Case Else
                        ' An unsupported version is reported and the item stays invalid, with no
                        ' key or name set.
                        TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")
                        Exit Sub

                End Select ' Version ' 4.4.1
            End Sub ' New Item


            ''' <summary>
            ''' Gives back the numeric key set by the constructor.
            ''' </summary>
            <CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property LayerID() As Integer
                Get
                    Return KeyAsInt
                End Get
            End Property

            ''' <summary>
            ''' The name as read from the file, without quotes but with any blanks that stood inside
            ''' them.
            ''' </summary>
            <CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property Layername() As String
                Get
                    Return pLayerName
                End Get
            End Property


        End Class ' Item

        ''' <summary>
        ''' Lets a property grid show an integer layer number as its Valis layer name, picked from a
        ''' fixed list.
        ''' </summary>
        Public Class LayerTabListConverter
            Inherits System.ComponentModel.StringConverter

            ''' <summary>
            ''' Name-to-number list, loaded on first use and then kept for the life of this
            ''' converter.
            ''' </summary>
            Private pValues As SortedList(Of String, Integer)
            ''' <summary>
            ''' Parallel to pValuesToShow: a SortedList returns Keys and Values in the same key
            ''' order, so index i in both arrays belongs to one entry.
            ''' </summary>
            Private pValuesToUse() As Integer
            ''' <summary>
            ''' Layer names in sorted order, matching pValuesToUse index by index.
            ''' </summary>
            Private pValuesToShow() As String
            ''' <summary>
            ''' Set once pValuesToUse has been filled from the list, so later calls reuse the array.
            ''' </summary>
            Private pValuesToUseValid As Boolean = False
            ''' <summary>
            ''' Same role as pValuesToUseValid, for the name array.
            ''' </summary>
            Private pValuesToShowValid As Boolean = False

            ''' <summary>
            ''' Does no work; the list is loaded on the first call that needs it.
            ''' </summary>
            Sub New()
            End Sub

            ''' <summary>
            ''' Tells the grid to offer a drop-down of standard values.
            ''' </summary>
            Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            ''' <summary>
            ''' Exclusive means the user can only choose from the list, not type free text.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            ''' <summary>
            ''' The standard values are the layer numbers; the grid shows each one through ConvertTo
            ''' as its name.
            ''' </summary>
            Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
                Return New StandardValuesCollection(getValuesToUse)
            End Function

            ''' <summary>
            ''' Turns a name chosen in the grid back into its layer number by searching the name
            ''' array in order.
            ''' </summary>
            Public Overloads Overrides Function ConvertFrom(
                            ByVal context As ITypeDescriptorContext,
                            ByVal culture As System.Globalization.CultureInfo,
                            ByVal value As Object) As Object
                ' Default when no name matches, so unknown text turns into layer number 1.
                Dim tmpResult As Integer = 1
                Dim i As Integer
                Dim pFound As Boolean = False
                Dim tmpValuesToShow() As String = getValuesToShow()
                ' Loops over the bounds of the number array but indexes the name array too,
                ' relying on both having the same length.
                For i = getValuesToUse.GetLowerBound(0) To getValuesToUse.GetUpperBound(0) Step 1
                    ' Exact, case-sensitive comparison against the stored names.
                    If tmpValuesToShow(i) = CStr(value) Then
                        tmpResult = getValuesToUse(i)
                        pFound = True
                        Exit For
                    End If
                Next
                Return tmpResult
            End Function

            ''' <summary>
            ''' Turns a stored layer number into its name for display.
            ''' </summary>
            Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                Dim tmpResult As String = ""
                Dim i As Integer
                Dim pFound As Boolean = False
                Dim tmpValueAsInt As Integer
                For i = getValuesToUse.GetLowerBound(0) To getValuesToUse.GetUpperBound(0) Step 1
                    ' The value is parsed again on every pass; a value that is not an integer is
                    ' instead compared with the marker string below.
                    If Integer.TryParse(value.ToString, tmpValueAsInt) Then
                        If getValuesToUse(i) = tmpValueAsInt Then
                            tmpResult = getValuesToShow(i)
                            pFound = True
                            Exit For
                        End If
                    ElseIf value.ToString = TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDescArray.VariiesString Then
                        tmpResult = TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDescArray.VariiesString
                    End If
                Next
                ' An empty string is returned for a number not in the list or for other text that
                ' is not numeric.
                Return tmpResult
            End Function

            ''' <summary>
            ''' Loads the list from ValisEnvironmentContent.getLayerNameAsArray the first time; if
            ''' that returns Nothing, the load is tried again on the next call.
            ''' </summary>
            Private Function getValues() As SortedList(Of String, Integer)
                If pValues Is Nothing Then
                    pValues = ValisEnvironmentContent.getLayerNameAsArray
                End If
                Return pValues
            End Function

            Private Function getValuesToUse() As Integer()
                If Not pValuesToUseValid Then
                    ' Values.ToArray keeps the sorted-key order, which keeps it in step with
                    ' getValuesToShow.
                    pValuesToUse = getValues.Values.ToArray
                    pValuesToUseValid = True
                End If
                Return pValuesToUse
            End Function

            Private Function getValuesToShow() As String()
                If Not pValuesToShowValid Then
                    pValuesToShow = getValues.Keys.ToArray
                    pValuesToShowValid = True
                End If
                Return pValuesToShow
            End Function
        End Class ' LayerTabListConverter

    End Class ' EnvSettingsFileItem_LAYERTAB

    Partial Public Class EnvSettingsFileItem_LINIENTAB
        Inherits EnvSettingFileItem

        ''' <summary>
        ''' Passed to every Item as its calling type and used in the messages.
        ''' </summary>
        Private pFileType As String = "LINIENTABELLE"
        Public Overrides ReadOnly Property FileType() As String
            Get
                Return pFileType
            End Get
        End Property

        ''' <summary>
        ''' Only stores the setting name and paths in the base; nothing is read until
        ''' getContentFromFile.
        ''' </summary>
        Public Sub New(ByVal EnvSettingName As String, ByVal EnvFileNameRelative As String, ByVal EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)

        End Sub

        ''' <summary>
        ''' Liest die Linientabelle aus der Datei ein.
        ''' </summary>
        ''' <param name="refresh"></param>
        ''' <returns></returns>
        ''' <remarks>Falls alles passt kommt True zurück.
        ''' </remarks>
        Public Overrides Function getContentFromFile(ByVal refresh As Boolean) As Boolean

            ' If the item is already invalid nothing is read and the function returns the Boolean
            ' default, False.
            If Me.isValid Then

                ' Content is cached; it is read again only on refresh or on the first call. The
                ' old dictionary is replaced before reading, so a failed read leaves only what was
                ' parsed this time.
                If refresh OrElse pContentItems Is Nothing Then
                    pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)

                    ' Reads the whole file at once; errors from this read are not caught here.
                    Dim tmpContent As String = My.Computer.FileSystem.ReadAllText(FileNameAbsolute)

                    ' Turns CRLF into LF and drops empty lines, so the line indexes the items work
                    ' with count only non-empty lines.
                    Dim tmpContentLines() As String = tmpContent.Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    ' The first non-empty line must start with "VALIS" (case-sensitive); otherwise
                    ' nothing is parsed.
                    If tmpContentLines.Length > 0 AndAlso tmpContentLines(0).StartsWith("VALIS") Then
                        ' The trimmed first line, such as "VALIS4.2.1", is the version string
                        ' every Item checks.
                        pValisVersion = tmpContentLines(0).Trim
                        Dim i As Integer = 1 ' .. da Nummer der Version noch darüber steht
                        ' Each pass tries to build one Item at index i.
                        While i <= tmpContentLines.GetUpperBound(0)
                            Try
                                ' The Item reads as many lines from i as its record needs and
                                ' records the count in pLinesRead.
                                Dim tmpItem As New EnvSettingsFileItem_LINIENTAB.Item(tmpContentLines, i, pValisVersion, pFileType)
                                If Not tmpItem Is Nothing Then
                                    If tmpItem.IsValid Then
                                        ' Keys have the form code|SCALECODE; when a key repeats,
                                        ' the first entry is kept and the repeat is only reported.
                                        If pContentItems.ContainsKey(tmpItem.KeyAsStr) Then
                                            TORTERIOMessaging.MessageAdd2("Doppelter Linientyp '" & tmpItem.KeyAsStr & "' in Datei: " & Me.FileNameRelative)
                                        Else
                                            ' Only valid items with a new key are stored.
                                            pContentItems.Add(tmpItem.KeyAsStr, tmpItem)
                                        End If

                                        ' Verweise auf Dateien etc. werden eingelesen ...
                                        i += tmpItem.pLinesRead - 1
                                    End If
                                End If
                            Catch ex As Exception
                                ' Any exception stops parsing the rest of the file, but the items
                                ' already added stay.
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "', Datei: " & Me.FileNameRelative & vbCrLf & Me.FileNameAbsolute & ".", ex)
                                Exit While
                            End Try

                            ' Together with the skip above, this moves past the whole record.
                            ' Example: a record at i=1 with header, scale line, two sub-lines and
                            ' one symbol line uses 5 lines, so i goes to 1+4+1 = 6. An invalid
                            ' item moves on by one line only.
                            i += 1
                        End While
                    Else
                        ' A file without the VALIS header is reported and the whole setting is
                        ' marked invalid.
                        TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & Me.FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & Me.FileNameRelative & vbCrLf & Me.FileNameAbsolute)
                        isValid = False


                    End If
                End If
                ' True only if at least one item is stored, which also holds for cached content
                ' when refresh is False.
                getContentFromFile = pContentItems IsNot Nothing AndAlso pContentItems.Count > 0
            End If
        End Function


        ''' <summary>
        ''' Überprüft, ob eine Valis-Env.Datei existiert und diese der Definitionsdatei entspricht
        ''' </summary>
        ''' <param name="FullFileName">Absoluter Pfad+Dateiname des Environment. files</param>
        ''' <returns>True/False</returns>
        ''' <remarks></remarks>
        Public Shared Function matchesFiletype(ByVal FullFileName As String) As Boolean

            ' Same check as the layer-table version, for the .LIN extension.
            Dim Gefunden As Boolean = False

            ' Extension compared without regard to case; the file system is checked only
            ' afterwards.
            If FullFileName.ToUpper.EndsWith(".LIN") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    Gefunden = True
                End If
            End If

            ' Returns the result by assigning to the function name.
            matchesFiletype = Gefunden

        End Function


        ''' <summary>
        ''' KlasseItem
        ''' </summary>
        ''' <remarks></remarks>
        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem

            ''' <summary>
            ''' The line code from the fourth header column, without the scale part.
            ''' </summary>
            Private pCode As String = ""
            ''' <summary>
            ''' These three counts come from the header; -1 means no header has been parsed.
            ''' </summary>
            Private pLineCount As Integer = -1
            Private pSymbLineCount As Integer = -1 'Symbole <-> Spezialgeometrien
            Private pHatchLineCount As Integer = -1
            ''' <summary>
            ''' Text of the tab-indented line after the header; it is part of the key.
            ''' </summary>
            Private pScaleCode As String = ""
            ''' <summary>
            ''' Sub-lines parsed in file order; their number must equal pLineCount for the item to
            ''' be valid.
            ''' </summary>
            Private pLineTypeSubItems As New List(Of EnvSettingsFileItem_LINIENTAB.Item.subItemLine)
            ''' <summary>
            ''' Symbol lines parsed in file order; their number must equal pSymbLineCount.
            ''' </summary>
            Private pLineSymbSubItems As New List(Of EnvSettingsFileItem_LINIENTAB.Item.subItemSymb) 'Symbole <-> Spezialgeometrien. ACHTUNG: auch bei der Auswertung der Gesamtzahl und der Cadztenerzuegunglinien berücksichtigen!

            ''' <summary>
            ''' Builds an internal item with "HMapIntern" as version and type; it is marked special,
            ''' so createCadEnt copies the source curve instead of using sub-items.
            ''' </summary>
            Friend Sub New(ByVal isSpecial As Boolean)
                MyBase.New("HMapIntern", "HMapIntern")
                pIsSpecial = True
            End Sub

            ''' <summary>
            ''' Items read from a file keep the default False.
            ''' </summary>
            Private pIsSpecial As Boolean = False

            ''' <summary>
            ''' Parses one record starting at StartIndex and sets pLinesRead to the number of lines
            ''' it used.
            ''' </summary>
            Friend Sub New(ByRef TextLines() As String, ByVal StartIndex As Integer, ByVal ValisVersion As String, ByVal CallingTypeStr As String)
                MyBase.New(ValisVersion, CallingTypeStr)
                ' Counts lines used; it is copied to pLinesRead even after an exception, which the
                ' catch below reports.
                Dim LinesRead As Integer = 0

                Try
                    ' The two versions differ only in how sub-lines read their mode column.
                    Select Case ValisVersion.ToUpper

                        'Version 4.1.1
                        Case "VALIS4.1.1", "VALIS4.2.1"
                            'Unterschied 4.1.1 <-> 4.2.1: Bei 4.1.1 ist der Modus der Sub-Linien immer 'CONT', d.h. Linien werden immer durchgezogen erzeugt

                            'Namen komplett einlesen:
                            '8 5 0 "abc"   'Dann bleiben die Trennzeichen innerhalb des Namens erhalten!

                            Dim tmpStr As String = TextLines(StartIndex)
                            ' A header must be non-blank, not a comment, not tab-indented, and
                            ' have a leading Val number above zero; tab-indented lines belong to
                            ' the record above.
                            If Not String.IsNullOrWhiteSpace(tmpStr) AndAlso Not tmpStr.StartsWith("#") AndAlso Not tmpStr.StartsWith(vbTab) AndAlso Val(tmpStr) > 0 Then


                                ' Once this becomes False, every later stage is skipped and the
                                ' item stays invalid.
                                Dim tmpIstValid As Boolean = True

                                If tmpIstValid Then
                                    ' Splits the header on tabs and drops empty columns.
                                    Dim tmpValues() As String = tmpStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                                    ' Needs at least four columns: line count, symbol count, hatch
                                    ' count and code.
                                    If tmpValues.GetUpperBound(0) >= 3 Then

                                        ' Val gives a Double, which is rounded on assignment to
                                        ' the Integer field.
                                        pLineCount = Val(tmpValues(0))
                                        pSymbLineCount = Val(tmpValues(1))
                                        pHatchLineCount = Val(tmpValues(2))
                                        pCode = tmpValues(3).Trim
                                        ' The key starts as the bare code and gets the scale code
                                        ' added below.
                                        Key = tmpValues(3).Trim

                                        ' The raw header is kept and counts as the first line
                                        ' used.
                                        DataStringLines.Add(tmpStr)
                                        LinesRead += 1
                                    Else
                                        tmpIstValid = False
                                    End If
                                End If


                                If tmpIstValid Then
                                    ' The scale line must directly follow the header; if the
                                    ' header is the last line, this read throws and the catch
                                    ' below reports it.
                                    tmpStr = TextLines(StartIndex + LinesRead)
                                    If Not String.IsNullOrWhiteSpace(tmpStr) AndAlso Not tmpStr.StartsWith("#") AndAlso tmpStr.StartsWith(vbTab) Then
                                        pScaleCode = tmpStr.Trim
                                        ' Example: code "abc" with scale line "m500" gives the key
                                        ' "abc|M500".
                                        Key = KeyAsStr & "|" & pScaleCode.ToUpper
                                        DataStringLines.Add(tmpStr)
                                        LinesRead += 1
                                    Else
                                        tmpIstValid = False
                                    End If
                                End If

                                If tmpIstValid Then
                                    ' Sub-lines are read only when the header announces at least
                                    ' one.
                                    If pLineCount > 0 Then

                                        ' Reads consecutive lines until one fails to parse or the
                                        ' file ends; it does not stop at pLineCount, so too many
                                        ' or too few lines are caught by the validity check.
                                        While True

                                            ' Stops at the end of the array rather than reading
                                            ' past it.
                                            If TextLines.GetUpperBound(0) < StartIndex + LinesRead Then
                                                Exit While
                                            End If

                                            Dim tmpLineStr As String = TextLines(StartIndex + LinesRead)
                                            ' A line that fails here ends the loop and is tried
                                            ' next as a symbol line.
                                            Dim tmpSubItem As New EnvSettingsFileItem_LINIENTAB.Item.subItemLine(tmpLineStr, ValisVersion)
                                            If Not tmpSubItem Is Nothing AndAlso tmpSubItem.pIsValid Then

                                                pLineTypeSubItems.Add(tmpSubItem)
                                                DataStringLines.Add(tmpLineStr)
                                                LinesRead += 1 ' Eine pro Sub-Eintrag
                                            Else
                                                Exit While
                                            End If
                                        End While

                                    End If
                                End If

                                If tmpIstValid Then
                                    ' Symbol lines are read right after the last sub-line and only
                                    ' when the header announces some.
                                    If pSymbLineCount > 0 Then
                                        While True
                                            If TextLines.GetUpperBound(0) < StartIndex + LinesRead Then
                                                Exit While
                                            End If

                                            Dim tmpLineStr As String = TextLines(StartIndex + LinesRead)
                                            Dim tmpSubItemSymb As New EnvSettingsFileItem_LINIENTAB.Item.subItemSymb(tmpLineStr, ValisVersion, CallingTypeStr)
                                            ' The first line that is not a valid symbol line ends
                                            ' the record.
                                            If Not tmpSubItemSymb Is Nothing AndAlso tmpSubItemSymb.pIsValid Then

                                                pLineSymbSubItems.Add(tmpSubItemSymb)
                                                DataStringLines.Add(tmpLineStr)
                                                LinesRead += 1 ' Eine pro Sub-Eintrag
                                            Else
                                                Exit While
                                            End If
                                        End While
                                    End If
                                End If

                                If tmpIstValid Then
                                    ' The counts must match exactly: a header of 2 lines and 1
                                    ' symbol needs exactly 2 sub-lines and 1 symbol line. The
                                    ' hatch count is not checked, and code and scale code must be
                                    ' non-blank.
                                    pIsValid = pLineCount > 0 AndAlso pLineTypeSubItems.Count = pLineCount AndAlso pLineSymbSubItems.Count = pSymbLineCount AndAlso Not String.IsNullOrWhiteSpace(KeyAsStr) AndAlso Not String.IsNullOrWhiteSpace(pScaleCode)
                                Else
                                    ' Debug.Print writes only in debug builds; in release the
                                    ' failure is silent and the item stays invalid.
                                    Debug.Print("Fehler bei Auswertung Linientabelle")
                                End If

                            End If
                        Case Else
                            ' An unsupported version is reported; LinesRead stays 0 and the item
                            ' is invalid.
                            TORTERIOMessaging.MessageAdd2("Valis-Version not supported: '" & ValisVersion & "' / Filetype: '" & CallingTypeStr & "'")
                            Exit Select

                    End Select
                Catch ex As Exception
                    ' StartIndex counts non-empty lines after empty ones were removed, so it can
                    ' differ from the line number in the file.
                    TORTERIOMessaging.MessageAdd2("Error importing  " & pParentTypeStr & " Line " & StartIndex.ToString)
                End Try
                ' The caller moves forward by this count only for valid items.
                pLinesRead = LinesRead
            End Sub

            <CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property Code() As String
                Get
                    Return pCode
                End Get
            End Property

            <CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property ScaleCode() As String
                Get
                    Return pScaleCode
                End Get
            End Property

            <CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property LinienAnzahl() As Integer
                Get
                    Return pLineCount
                End Get
            End Property

            <CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property SymbolLinienAnzahl() As Integer
                Get
                    Return pSymbLineCount
                End Get
            End Property


            <CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property SchraffurLinienAnzahl() As Integer
                Get
                    Return pHatchLineCount
                End Get
            End Property


            ''' <summary>
            ''' Returns the live list, so callers that change it change this item.
            ''' </summary>
            <CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property LinetypeSubItems() As List(Of EnvSettingsFileItem_LINIENTAB.Item.subItemLine)
                Get
                    Return pLineTypeSubItems
                End Get
            End Property

            <CategoryAttribute("EnvSettingItem")>
            Public ReadOnly Property LineSymbSubItems() As List(Of EnvSettingsFileItem_LINIENTAB.Item.subItemSymb)
                Get
                    Return pLineSymbSubItems
                End Get
            End Property


            ''' <summary>
            ''' Starts from a GIS geometry row: the width comes from BREITE and the layer from the
            ''' row's LAYER column through createDispRepLayer.
            ''' </summary>
            Public Function createCadEnt(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database,
                                                   ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                                   ByVal GisEntID As Autodesk.AutoCAD.DatabaseServices.ObjectId,
                                                   ByRef GisGeomItem As VDbGisDataRowWrapper.VDbDataGRAFIK,
                                                   ByVal DispScale As Double) As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection

                ' Opens the source entity for write and converts it to Curve; an ID of an object
                ' that is not a curve makes this conversion fail.
                Dim PolyLine As Autodesk.AutoCAD.DatabaseServices.Curve = TrAct.GetObject(GisEntID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)

                Dim tmpDBBreite As Double = GisGeomItem.BREITE

                Dim tmpDispRepLayerID As Autodesk.AutoCAD.DatabaseServices.ObjectId = EnvSettingsFileItem_LAYERTAB.createDispRepLayer(AcadDocDB, TrAct, GisGeomItem.DbRow)

                ' All entity creation is left to the curve-based overload.
                createCadEnt = createCadEnt(AcadDocDB, TrAct, PolyLine, tmpDBBreite, tmpDispRepLayerID, DispScale)

                ' An empty result is disposed and returned as Nothing, so callers must check for
                ' Nothing rather than for an empty collection.
                If createCadEnt IsNot Nothing AndAlso createCadEnt.Count = 0 Then createCadEnt.Dispose() : createCadEnt = Nothing

            End Function

            ''' <summary>
            ''' Builds the display entities for one curve and returns their IDs, or Nothing if none
            ''' were made.
            ''' </summary>
            Public Function createCadEnt(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database,
                                                   ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                                   ByRef PLine As Autodesk.AutoCAD.DatabaseServices.Curve,
                                                   ByVal DBBreite As Double,
                                                   ByRef LayID As Autodesk.AutoCAD.DatabaseServices.ObjectId,
                                                   ByVal DispScale As Double) As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection

                createCadEnt = New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection

                Dim btr As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
                ' New entities go into the same block table record that owns the source curve,
                ' opened for write.
                btr = TrAct.GetObject(PLine.BlockId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)


                ' Items from the file build sub-line and symbol entities; the special item only
                ' copies the curve.
                If Not Me.pIsSpecial Then

                    If pLineTypeSubItems IsNot Nothing AndAlso pLineTypeSubItems.Count > 0 Then

                        For AnzLinie1 As Integer = 0 To pLineTypeSubItems.Count - 1

                            'Für jede einzelne Sub-Linie
                            Dim tmpLineItem1 As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
                            ' Each sub-line builds its entities from the curve using the database
                            ' width and the layer.
                            tmpLineItem1 = pLineTypeSubItems.Item(AnzLinie1).createCadEnt(AcadDocDB, TrAct, btr, PLine, DBBreite, LayID)

                            ' addToColl merges the sub-line's IDs into the result.
                            addToColl(createCadEnt, tmpLineItem1)

                        Next ' Linien-Sub: AnzLinie1

                    End If
                    If pLineSymbSubItems IsNot Nothing AndAlso pLineSymbSubItems.Count > 0 Then

                        For AnzSymb As Integer = 0 To pLineSymbSubItems.Count - 1

                            'Für jede einzelne Sub-Linie
                            Dim tmpLineItemSymb As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
                            ' Symbol entities use the display scale rather than the database
                            ' width.
                            tmpLineItemSymb = pLineSymbSubItems.Item(AnzSymb).createCadEnt(AcadDocDB, TrAct, btr, PLine, LayID, DispScale)

                            addToColl(createCadEnt, tmpLineItemSymb)

                        Next ' Linien-Sonderformen-Sub: AnzSymb

                    End If

                Else
                    ' Neu. Lieber als nur Umrandung

                    'Als Alternative zu den Rund.Reg.Polygonen.
                    'Neu: Wenn keine Koordinaten stimmen (auch keine Symbole etc)
                    'Als Ersatz einfach die unveränderte ursprüngliche Geometrie nehmen.
                    Dim tmpPline As Autodesk.AutoCAD.DatabaseServices.Curve = PLine.Clone
                    ' The copy gets a continuous linetype regardless of the original's linetype.
                    tmpPline.Linetype = "Continuous"

                    ' An invalid layer ID falls back to layer "0" by name.
                    If LayID.IsValid Then
                        tmpPline.LayerId = LayID
                    Else
                        tmpPline.Layer = "0"
                    End If

                    Dim tmpObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId
                    ' The clone must be appended to the block table record and then registered
                    ' with the transaction, or it is not committed with the transaction.
                    tmpObjID = btr.AppendEntity(tmpPline)
                    TrAct.AddNewlyCreatedDBObject(tmpPline, True)
                    ' The ID added here is the same one AppendEntity returned.
                    createCadEnt.Add(tmpPline.ObjectId)

                End If

                ' An empty collection is disposed and Nothing is returned instead.
                If createCadEnt IsNot Nothing AndAlso createCadEnt.Count = 0 Then createCadEnt.Dispose() : createCadEnt = Nothing

            End Function ' createCadEnt


            ''' <summary>
            ''' Helfer-Klasse für Linien-Sub-Items in Linie-Untern-Items in Autoform-Items
            ''' </summary>
            ''' <remarks></remarks>
            Partial Public Class subItemLine
                ' "1	“Zählmessung Hausan”	"  2.3	30	 0.25	0.2	 0.1	“S-GEB-Hauszählermess”			

                Private pColorIndex As Integer = -1 'pinsel.colorindex
                ''' <summary>
                ''' Relative width, read from the second column.
                ''' </summary>
                Private pWidthRel As Double = 0D 'pinsel.RelativeBreite
                ''' <summary>
                ''' First minimum width, from the third column.
                ''' </summary>
                Private pWidthMin1 As Double = 0D '.. minimal in "vordefinierten maßstäben"
                ''' <summary>
                ''' Second minimum width, from the fourth column.
                ''' </summary>
                Private pWidthMin2 As Double = 0D '.. minimal
                ''' <summary>
                ''' Replacement width, from the fifth column.
                ''' </summary>
                Private pWidthRepl As Double = 0D '.. ersatzbreite
                ''' <summary>
                ''' The line code from the sixth column, trimmed.
                ''' </summary>
                Private pGLCode As String = ""
                ''' <summary>
                ''' For VALIS4.2.1 the seventh column; for every other version the fixed value
                ''' "CONT".
                ''' </summary>
                Private pMode As String = ""


                ''' <summary>
                ''' Read by Item's constructor to decide whether this line belongs to the record.
                ''' </summary>
                Friend pIsValid As Boolean = False

                ''' <summary>
                ''' A sub-line must start with a tab and must not be blank or a comment.
                ''' </summary>
                Public Sub New(ByVal LineStr As String, ByVal ValisVersion As String)
                    '1	“Zählmessung Hausan”	"  2.3	30	 0.25	0.2	 0.1	“S-GEB-Hauszählermess”	CONT		

                    If Not String.IsNullOrWhiteSpace(LineStr) AndAlso Not LineStr.StartsWith("#") AndAlso LineStr.StartsWith(vbTab) Then

                        Dim tmpValid As Boolean = True

                        ' Needs at least six tab columns: color, relative width, the two minimum
                        ' widths, replacement width and code.
                        Dim tmpValues() As String = LineStr.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

                        If tmpValues.GetUpperBound(0) >= 5 Then

                            ' Val reads a leading number and gives 0 for text, which makes the
                            ' line invalid through the color check below.
                            pColorIndex = Val(tmpValues(0))
                            pWidthRel = Val(tmpValues(1))
                            pWidthMin1 = Val(tmpValues(2))
                            pWidthMin2 = Val(tmpValues(3))
                            pWidthRepl = Val(tmpValues(4))
                            pGLCode = tmpValues(5).Trim


                            ' Only VALIS4.2.1 reads a seventh column for the mode.
                            If ValisVersion.ToUpper = "VALIS4.2.1" Then
                                If tmpValues.GetUpperBound(0) >= 6 Then
                                    pMode = tmpValues(6).Trim
                                Else
                                    ' A 4.2.1 line without a mode column is invalid and ends the
                                    ' sub-line loop.
                                    tmpValid = False
                                End If
                            Else
                                ' Every other version draws all sub-lines continuous.
                                pMode = "CONT"
                            End If

                            ' The color index must be positive: a line starting with "\t0\t" is
                            ' invalid.
                            pIsValid = tmpValid AndAlso pColorIndex > 0

                        End If


                    End If
                End Sub

                ''' <summary>
                ''' Its category text differs from the other sub-line properties, so a property grid
                ''' puts it in its own group.
                ''' </summary>
                <CategoryAttribute("ThenEnvSettingItemSub")>
                Public ReadOnly Property ColorIndex() As Integer
                    Get
                        Return pColorIndex
                    End Get
                End Property

                <CategoryAttribute("EnvSettingItemSub")>
                <DisplayName("Relativbreite")>
                Public ReadOnly Property WidthRel() As Double
                    Get
                        Return pWidthRel
                    End Get
                End Property

                <CategoryAttribute("EnvSettingItemSub")>
                <DisplayName("Mindestbreite")>
                Public ReadOnly Property WidthMin1() As Double
                    Get
                        Return pWidthMin1
                    End Get
                End Property


                <CategoryAttribute("EnvSettingItemSub")>
                <DisplayName("Minimalbreite")>
                Public ReadOnly Property WidthMin2() As Double
                    Get
                        Return pWidthMin2
                    End Get
                End Property

                <CategoryAttribute("EnvSettingItemSub")>
                <DisplayName("Ersatzbreite")>
                Public ReadOnly Property WidthRepl() As Double
                    Get
                        Return pWidthRepl
                    End Get
                End Property


                <CategoryAttribute("EnvSettingItemSub")>
                Public ReadOnly Property LineCode() As String
                    Get
                        Return pGLCode
                    End Get
                End Property

                <CategoryAttribute("EnvSettingItemSub")>
                Public ReadOnly Property LineMode() As String
                    Get
                        Return pMode
                    End Get
                End Property

            End Class ' subItemLine

        End Class ' Item

    End Class

End Class
