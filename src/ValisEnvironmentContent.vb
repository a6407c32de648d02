' Holds the environment settings as one shared instance and turns them into cached lookup lists
' for layers, point types, point symbols, symbols, line types, attribute labels and text items.
' initEnvironment loads the content from the configured environment file and keeps one shared
' settings form. Each list getter and value property calls it whenever its cache must be rebuilt,
' then scans the content's items. A list is rebuilt when it is missing, flagged invalid or was
' built from a different file. After repeated empty results a getter stops retrying and only adds
' a message.
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Collections.Generic
Imports TORTERIO.HMap.HMapValis
Imports TORTERIO.TORTERIOData.F_DKMSearch
Imports TORTERIO.HMap.HMapDGM

Partial Public Class ValisEnvironmentContent

    ''' <summary>
    ''' Setting items of this instance, looked up by string key.
    ''' </summary>
    Private pContent As SortedList(Of String, EnvSettingItem)
    ''' <summary>
    ''' Separator character. The value lookups below match keys that end with three of them after
    ''' the setting name.
    ''' </summary>
    Const KeySep As String = "|"
    Const getFilesTopLevelOnly As Boolean = True


#Region "Singletons for Environment-Form and Content"
    ''' <summary>
    ''' Shared settings form, reused until it is disposed, when initEnvironment creates a new one.
    ''' </summary>
    Friend Shared pValisEnvForm As F_ValisEnvironment = Nothing
    ''' <summary>
    ''' Shared settings content that all static getters read. It stays Nothing until an environment
    ''' file is found.
    ''' </summary>
    Friend Shared pValisEnvContent As ValisEnvironmentContent = Nothing

    ''' <summary>
    ''' Loads or reloads the shared content, makes sure a form exists, optionally reports errors,
    ''' and optionally shows the form. Returns True only when content exists and reports itself
    ''' valid. The list getters call it with all three flags False, so they load silently and keep
    ''' any existing content.
    ''' </summary>
    Friend Shared Function initEnvironment(ByVal reInit As Boolean, ByVal showForm As Boolean, ByVal ShowErr As Boolean) As Boolean
        ' Remembers the newest message ID so that only messages added during this call are checked
        ' and shown below.
        Dim maxMsgID_AtStart As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID()

        Dim fileExists As Boolean = My.Computer.FileSystem.FileExists(My.Settings.VALIS_EnvironmentFile)
        ' Without reInit, existing content is kept even if the file has since changed. If the file
        ' is missing, the old content is not cleared, so a reload request returns the previous
        ' content's validity.
        If pValisEnvContent Is Nothing OrElse reInit Then
            If fileExists Then
                pValisEnvContent = New ValisEnvironmentContent(My.Settings.VALIS_EnvironmentFile)
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("ENVIRONMENT-Datei existiert nicht oder nicht angegeben, bitte neu einstellen ('" & My.Settings.VALIS_EnvironmentFile & "')")

            End If

        End If
        ' The form is recreated only when absent or disposed. It is bound to the content only if
        ' the file exists, so a form created while the file is missing stays unbound until it is
        ' disposed and recreated.
        If pValisEnvForm Is Nothing OrElse pValisEnvForm.IsDisposed Then
            pValisEnvForm = New F_ValisEnvironment()
            If fileExists Then
                pValisEnvForm.init(pValisEnvContent)
            End If
        End If
        ' Messages since the start ID are shown only when one of them is an error. Warnings alone,
        ' such as the missing-file message, may not open the message display.
        If ShowErr Then 'einfach alle zeigen
            If TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(maxMsgID_AtStart) Then
                TORTERIOTools.TORTERIOMessaging.MessagesShow(maxMsgID_AtStart)
            End If
        End If


        ' Show is followed by BringToFront so that an already open but hidden-behind form comes to
        ' the top.
        If Not pValisEnvForm Is Nothing AndAlso showForm Then
            pValisEnvForm.Show()
            pValisEnvForm.BringToFront()
        End If

        Return (Not pValisEnvContent Is Nothing AndAlso pValisEnvContent.isValid)


    End Function

#End Region

#Region "Working TempValules"
    ''' <summary>
    ''' Cache marker: a negative value means the size has not been read from the settings yet. The
    ''' default 0.002 is returned while no matching setting exists.
    ''' </summary>
    Private Shared pHektarMarkenGroesse_cached As Double = -1
    Private Shared pHektarMarkenGroesse As Double = 0.002
    ''' <summary>
    ''' Same negative-means-not-loaded marker for the spacing value, whose default is 0.001.
    ''' </summary>
    Private Shared pHektarMarkenAbstand_cached As Double = -1
    Private Shared pHektarMarkenAbstand As Double = 0.001

    ''' <summary>
    ''' Reads the size setting once and then serves it from the shared field. If no matching key is
    ''' found, the marker stays negative, so every later call scans the settings again and still
    ''' returns the default.
    ''' </summary>
    Friend Shared ReadOnly Property HektarMarkenGroesse() As Double
        Get
            Dim r As Double = pHektarMarkenGroesse
            If pHektarMarkenGroesse_cached < 0 Then
                If (initEnvironment(False, False, False) = True) Then
                    For Each item As EnvSettingItem In pValisEnvContent.Content.Values
                        ' TypeOf skips Nothing entries. The key must start with the setting name
                        ' followed by three separators.
                        If TypeOf item Is EnvSettingItem AndAlso item.Key.StartsWith("HEKTARMARKEN_GROESZE|||") Then
                            pHektarMarkenGroesse = Convert.ToDouble(item.Value.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                            pHektarMarkenGroesse_cached = pHektarMarkenGroesse
                            Exit For
                        End If
                    Next
                End If
            End If
            r = pHektarMarkenGroesse
            Return (r)
        End Get
    End Property
    ''' <summary>
    ''' Reads the spacing setting with the same lookup, parse and default rules as the size
    ''' property.
    ''' </summary>
    Friend Shared ReadOnly Property HektarMarkenAbstand() As Double
        Get
            Dim r As Double = pHektarMarkenAbstand
            If pHektarMarkenAbstand_cached < 0 Then

                If (initEnvironment(False, False, False) = True) Then
                    For Each item As EnvSettingItem In pValisEnvContent.Content.Values
                        ' Matches keys that start with the spacing setting name followed by three
                        ' separators.
                        If TypeOf item Is EnvSettingItem AndAlso item.Key.StartsWith("HEKTARMARKEN_ABSTAND|||") Then
                            pHektarMarkenAbstand = Convert.ToDouble(item.Value.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                            pHektarMarkenAbstand_cached = pHektarMarkenGroesse
                            Exit For
                        End If
                    Next
                End If
            End If
            r = pHektarMarkenAbstand
            Return (r)
        End Get
    End Property
#End Region

#Region "EnvSetting Content that is cached to file once read"
    Private Shared pCachedListsValidFor As String = ""

#Region "Layer"


    ''' <summary>
    ''' Layer cache as a two-column table (ID, VALUE). The next three fields mark it valid, record
    ''' the environment file it was built from, and count consecutive empty builds.
    ''' </summary>
    Private Shared pCachedLayerNames As System.Data.DataTable = Nothing
    Private Shared pCachedLayerNamesValid As Boolean = False
    Private Shared pCachedLayerNamesValidForFile As String = ""
    Private Shared pCachedLayerNamesHadErrorCounter As Integer = 0
    ''' <summary>
    ''' Builds an empty ID/VALUE table. With Reset, any existing table is disposed first so that a
    ''' rebuild never appends to stale rows.
    ''' </summary>
    Private Shared Sub createLayerNamesTable(ByVal Reset As Boolean)
        If Reset OrElse pCachedLayerNames Is Nothing Then
            If Not pCachedLayerNames Is Nothing Then
                pCachedLayerNames.Dispose()
                pCachedLayerNames = Nothing
            End If
            Dim myTable As DataTable = New DataTable("LayerNames")
            myTable.Columns.Add(New DataColumn("ID", GetType(Integer)))
            myTable.Columns.Add(New DataColumn("VALUE", GetType(String)))
            pCachedLayerNames = myTable

        End If
    End Sub
    ''' <summary>
    ''' Returns the cached layer table and rebuilds it when it is missing, invalid or built from
    ''' another file. The content's ContentFileName is read before initEnvironment runs, so the
    ''' shared content must already exist when this is called.
    ''' </summary>
    Public Shared Function getLayerNames() As System.Data.DataTable
        If (pCachedLayerNames Is Nothing OrElse pCachedLayerNamesValid = False) OrElse pCachedLayerNamesValidForFile <> pValisEnvContent.ContentFileName Then
            ' A build is attempted only while the failure counter is 0 to 3. For example, after
            ' four empty builds the counter is 4, and later calls just add the abort message.
            If pCachedLayerNamesHadErrorCounter <= 3 Then


                If (initEnvironment(False, False, False) = True) Then

                    createLayerNamesTable(True)

                    For Each lyrs As EnvSettingItem In pValisEnvContent.Content.Values
                        ' Exact type match: only items whose runtime type is the layer table type
                        ' qualify; derived types are not accepted. Invalid tables and invalid or
                        ' Nothing sub-items are skipped.
                        If lyrs.GetType.Equals(GetType(EnvSettingsFileItem_LAYERTAB)) Then
                            If (lyrs.isValid) Then
                                For Each ctItem As EnvSettingsFileItem_SubItem In DirectCast(lyrs, EnvSettingFileItem).pContentItems.Values
                                    If Not (ctItem Is Nothing) AndAlso ctItem.IsValid Then
                                        Dim lyrItem As EnvSettingsFileItem_LAYERTAB.Item = DirectCast(ctItem, EnvSettingsFileItem_LAYERTAB.Item)
                                        pCachedLayerNames.Rows.Add(New Object() {lyrItem.LayerID, lyrItem.Layername})
                                    End If
                                Next
                            End If
                        End If
                    Next

                End If

            Else
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Einlesen der Layerliste, nach max. Anzahl Versuche nun Abbruch. Bitte neu starten.")
            End If
            ' Success means at least one row was loaded. Then the file name is recorded and the
            ' counter reset. An empty table counts as a failure, is dropped, and increments the
            ' counter.
            If Not (pCachedLayerNames Is Nothing) AndAlso pCachedLayerNames.Rows.Count > 0 Then
                pCachedLayerNamesValid = True
                pCachedLayerNamesValidForFile = pValisEnvContent.ContentFileName
                pCachedLayerNamesHadErrorCounter = 0
            Else
                pCachedLayerNames = Nothing
                pCachedLayerNamesValid = False
                pCachedLayerNamesValidForFile = ""
                pCachedLayerNamesHadErrorCounter += 1
            End If
        End If
        Return pCachedLayerNames
    End Function
    ''' <summary>
    ''' Maps layer name to layer ID. SortedList.Add throws if two layers share the same name.
    ''' </summary>
    Public Shared Function getLayerNameAsArray() As SortedList(Of String, Integer)
        Dim res As New SortedList(Of String, Integer)
        Dim lyrNames As System.Data.DataTable = getLayerNames()
        If Not lyrNames Is Nothing AndAlso lyrNames.Rows.Count > 0 Then
            Dim rw As DataRow
            Dim lid As Integer
            Dim lbez As String
            For Each rw In lyrNames.Rows
                ' The ID is converted through its string form; the VALUE column holds the name.
                lid = CInt(rw.Item("ID").ToString)
                lbez = rw.Item("VALUE").ToString
                res.Add(lbez, lid)
            Next
        End If
        'leere Layer verfügbar:
        If Not res.ContainsKey("0") Then
            ' Adds layer "0" with ID 0 when the settings lack it, so the result is never empty,
            ' even when no table could be loaded.
            res.Add("0", 0)
        End If

        Return (res)
    End Function
    ''' <summary>
    ''' Resolves a layer ID to its name. Any ID that does not give exactly one row falls back to the
    ''' ID as text. For example, ID 7 with no row returns "7" silently, while duplicate rows or a
    ''' missing table also add a message.
    ''' </summary>
    Public Shared Function getLayerName(ByVal LayerNumber As Integer) As String
        Dim r As String = ""
        Dim lyrNames As System.Data.DataTable = getLayerNames()
        If Not lyrNames Is Nothing AndAlso lyrNames.Rows.Count > 0 Then
            ' Filter expression such as "ID = 7" against the integer ID column.
            Dim lyrRows() As DataRow = lyrNames.Select("ID = " & LayerNumber.ToString)
            If Not lyrRows Is Nothing Then
                Select Case lyrRows.GetLength(0)
                    Case 0
                        r = LayerNumber.ToString
                    Case 1
                        r = lyrRows(0).Item("VALUE").ToString
                    Case Is >= 2
                        r = LayerNumber.ToString
                        TORTERIOTools.TORTERIOMessaging.MessageAdd2("ID=" & LayerNumber.ToString & " mehrfach gefunden/nicht eindeutig, ID wird statt dessen verwendet.")

                End Select
            End If

        Else
            r = LayerNumber.ToString
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kein Layername für ID=" & LayerNumber.ToString & " gefunden, ID wird statt dessen verwendet.")

        End If
        Return r
    End Function
    ''' <summary>
    ''' CAD layer name: "Valis" is prefixed to the given name, and the result goes through
    ''' convertToValidName, so "Wege" is passed on as "ValisWege".
    ''' </summary>
    Public Shared Function getLayerNameCAD(ByVal LayerName As String) As String
        Return (TORTERIO.HMap.HMapValis.AppConstants.convertToValidName("Valis" & LayerName & ""))
    End Function
#End Region


#Region "Punkttypen und Symbole"
    ''' <summary>
    ''' Point type cache, name to key number, with the same valid flag, source file and failure
    ''' counter pattern as the layer cache.
    ''' </summary>
    Private Shared pCachedPunktTypTable As SortedList(Of String, Integer) = Nothing
    Private Shared pCachedPunktTypNamesValid As Boolean = False
    Private Shared pCachedPunktTypNamesValidForFile As String = ""
    Private Shared pCachedPunktTypNamesHadErrorCounter As Integer = 0
    ''' <summary>
    ''' Rebuild rules match getLayerNames. Items come from valid point type tables, keyed by their
    ''' Name.
    ''' </summary>
    Friend Shared Function getPunkttypNames() As SortedList(Of String, Integer)
        If (pCachedPunktTypTable Is Nothing OrElse pCachedPunktTypNamesValid = False) OrElse pCachedPunktTypNamesValidForFile <> pValisEnvContent.ContentFileName Then
            If pCachedPunktTypNamesHadErrorCounter <= 3 Then


                If (initEnvironment(False, False, False) = True) Then

                    pCachedPunktTypTable = New SortedList(Of String, Integer)

                    For Each ptyp As EnvSettingItem In pValisEnvContent.Content.Values
                        If ptyp.GetType.Equals(GetType(EnvSettingsFileItem_PUNKTTYPENTAB)) Then
                            If (ptyp.isValid) Then
                                For Each ctItem As EnvSettingsFileItem_SubItem In DirectCast(ptyp, EnvSettingFileItem).pContentItems.Values
                                    If Not (ctItem Is Nothing) AndAlso ctItem.IsValid Then
                                        Dim typItem As EnvSettingsFileItem_PUNKTTYPENTAB.Item = DirectCast(ctItem, EnvSettingsFileItem_PUNKTTYPENTAB.Item)
                                        ' No ContainsKey guard here: two point types with the same
                                        ' name make Add throw.
                                        pCachedPunktTypTable.Add(typItem.Name, typItem.KeyAsInt)
                                    End If
                                Next
                            End If
                        End If
                    Next

                End If

            Else
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Einlesen der Punkttypenliste, nach max. Anzahl Versuche nun Abbruch. Bitte neu starten.")
            End If
            If Not (pCachedPunktTypTable Is Nothing) AndAlso pCachedPunktTypTable.Count > 0 Then
                pCachedPunktTypNamesValid = True
                pCachedPunktTypNamesValidForFile = pValisEnvContent.ContentFileName
                pCachedPunktTypNamesHadErrorCounter = 0
            Else
                pCachedPunktTypTable = Nothing
                pCachedPunktTypNamesValid = False
                pCachedPunktTypNamesValidForFile = ""
                pCachedPunktTypNamesHadErrorCounter += 1
            End If
        End If
        Return pCachedPunktTypTable
    End Function


    ''' <summary>
    ''' Point symbol cache, symbol code to key number, with the same four-field pattern.
    ''' </summary>
    Private Shared pCachedPunktSymbolTable As SortedList(Of String, Integer) = Nothing
    Private Shared pCachedPunktSymbolNamesValid As Boolean = False
    Private Shared pCachedPunktSymbolNamesValidForFile As String = ""
    Private Shared pCachedPunktSymbolNamesHadErrorCounter As Integer = 0
    ''' <summary>
    ''' Builds the symbol map from valid point symbol tables. The retry and failure rules are the
    ''' same as the other list getters.
    ''' </summary>
    Friend Shared Function getPunktSymbolNames() As SortedList(Of String, Integer)
        If (pCachedPunktSymbolTable Is Nothing OrElse pCachedPunktSymbolNamesValid = False) OrElse pCachedPunktSymbolNamesValidForFile <> pValisEnvContent.ContentFileName Then
            If pCachedPunktSymbolNamesHadErrorCounter <= 3 Then


                If (initEnvironment(False, False, False) = True) Then

                    pCachedPunktSymbolTable = New SortedList(Of String, Integer)

                    For Each sym As EnvSettingItem In pValisEnvContent.Content.Values
                        If sym.GetType.Equals(GetType(EnvSettingsFileItem_PUNKTSYMBOLTAB)) Then
                            If (sym.isValid) Then
                                For Each ctItem As EnvSettingsFileItem_SubItem In DirectCast(sym, EnvSettingFileItem).pContentItems.Values
                                    If Not (ctItem Is Nothing) AndAlso ctItem.IsValid Then
                                        Dim symItem As EnvSettingsFileItem_PUNKTSYMBOLTAB.Item = DirectCast(ctItem, EnvSettingsFileItem_PUNKTSYMBOLTAB.Item)
                                        ' Several entries may share a code; the first one found
                                        ' keeps its key number and later ones are ignored.
                                        If Not pCachedPunktSymbolTable.ContainsKey(symItem.Code) Then 'due to Key=VAL_Symkey => Code
                                            pCachedPunktSymbolTable.Add(symItem.Code, symItem.KeyAsInt)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next

                End If

            Else
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Einlesen der Punkttypenliste, nach max. Anzahl Versuche nun Abbruch. Bitte neu starten.")
            End If
            If Not (pCachedPunktSymbolTable Is Nothing) AndAlso pCachedPunktSymbolTable.Count > 0 Then
                pCachedPunktSymbolNamesValid = True
                pCachedPunktSymbolNamesValidForFile = pValisEnvContent.ContentFileName
                pCachedPunktSymbolNamesHadErrorCounter = 0
            Else
                pCachedPunktSymbolTable = Nothing
                pCachedPunktSymbolNamesValid = False
                pCachedPunktSymbolNamesValidForFile = ""
                pCachedPunktSymbolNamesHadErrorCounter += 1
            End If
        End If
        Return pCachedPunktSymbolTable
    End Function

    ''' <summary>
    ''' Symbol cache that maps each code to itself, used as a sorted set of unique codes.
    ''' </summary>
    Private Shared pCachedSymbolTable As SortedList(Of String, String) = Nothing
    Private Shared pCachedSymbolNamesValid As Boolean = False
    Private Shared pCachedSymbolNamesValidForFile As String = ""
    Private Shared pCachedSymbolNamesHadErrorCounter As Integer = 0
    ''' <summary>
    ''' Collects the distinct codes of all valid symbol table items. The retry and file checks are
    ''' the same as the other getters.
    ''' </summary>
    Friend Shared Function getSymbolNames() As SortedList(Of String, String)
        If (pCachedSymbolTable Is Nothing OrElse pCachedSymbolNamesValid = False) OrElse pCachedSymbolNamesValidForFile <> pValisEnvContent.ContentFileName Then
            If pCachedSymbolNamesHadErrorCounter <= 3 Then


                If (initEnvironment(False, False, False) = True) Then

                    pCachedSymbolTable = New SortedList(Of String, String)

                    For Each sym As EnvSettingItem In pValisEnvContent.Content.Values
                        If sym.GetType.Equals(GetType(EnvSettingsFileItem_SYMBOLTAB)) Then
                            If (sym.isValid) Then
                                For Each ctItem As EnvSettingsFileItem_SubItem In DirectCast(sym, EnvSettingFileItem).pContentItems.Values
                                    If Not (ctItem Is Nothing) AndAlso ctItem.IsValid Then
                                        Dim symItem As EnvSettingsFileItem_SYMBOLTAB.Item = DirectCast(ctItem, EnvSettingsFileItem_SYMBOLTAB.Item)
                                        ' Duplicate codes are skipped, since the key and value are
                                        ' the same code.
                                        If Not pCachedSymbolTable.ContainsKey(symItem.Code) Then
                                            pCachedSymbolTable.Add(symItem.Code, symItem.Code)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next

                End If

            Else
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Einlesen der Symbolnamenliste, nach max. Anzahl Versuche nun Abbruch. Bitte neu starten.")
            End If
            If Not (pCachedSymbolTable Is Nothing) AndAlso pCachedSymbolTable.Count > 0 Then
                pCachedSymbolNamesValid = True
                pCachedSymbolNamesValidForFile = pValisEnvContent.ContentFileName
                pCachedSymbolNamesHadErrorCounter = 0
            Else
                pCachedSymbolTable = Nothing
                pCachedSymbolNamesValid = False
                pCachedSymbolNamesValidForFile = ""
                pCachedSymbolNamesHadErrorCounter += 1
            End If
        End If
        Return pCachedSymbolTable
    End Function

#End Region

#Region "Linientypen"


    ''' <summary>
    ''' Line type codes as a plain list. Unlike the symbol lists, duplicates are kept.
    ''' </summary>
    Private Shared pCachedLinienTypNames As List(Of String) = Nothing
    Private Shared pCachedLinienTypNamesValid As Boolean = False
    Private Shared pCachedLinienTypNamesValidForFile As String = ""
    Private Shared pCachedLinienTypNamesHadErrorCounter As Integer = 0
    ''' <summary>
    ''' Builds the line type list from valid line table items and sorts it only after a non-empty
    ''' build. The rebuild and retry rules are the same as the other getters.
    ''' </summary>
    Friend Shared Function getLinientypNames() As List(Of String)
        If (pCachedLinienTypNames Is Nothing OrElse pCachedLinienTypNamesValid = False) OrElse pCachedLinienTypNamesValidForFile <> pValisEnvContent.ContentFileName Then
            If pCachedLinienTypNamesHadErrorCounter <= 3 Then
                If (initEnvironment(False, False, False) = True) Then


                    pCachedLinienTypNames = New List(Of String)

                    For Each ltyp As EnvSettingItem In pValisEnvContent.Content.Values
                        If ltyp.GetType.Equals(GetType(EnvSettingsFileItem_LINIENTAB)) Then
                            If (ltyp.isValid) Then
                                For Each ctItem As EnvSettingsFileItem_SubItem In DirectCast(ltyp, EnvSettingFileItem).pContentItems.Values
                                    If Not (ctItem Is Nothing) AndAlso ctItem.IsValid Then
                                        Dim typItem As EnvSettingsFileItem_LINIENTAB.Item = DirectCast(ctItem, EnvSettingsFileItem_LINIENTAB.Item)
                                        pCachedLinienTypNames.Add(typItem.Code)
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            Else
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Einlesen der Linientypenliste, nach max. Anzahl Versuche nun Abbruch. Bitte neu starten.")
            End If
            If Not (pCachedLinienTypNames Is Nothing) AndAlso pCachedLinienTypNames.Count > 0 Then
                ' Sorting happens once per successful build, so callers get the codes in default
                ' string order.
                pCachedLinienTypNames.Sort()
                pCachedLinienTypNamesValid = True
                pCachedLinienTypNamesValidForFile = pValisEnvContent.ContentFileName
                pCachedLinienTypNamesHadErrorCounter = 0
            Else
                pCachedLinienTypNames = Nothing
                pCachedLinienTypNamesValid = False
                pCachedLinienTypNamesValidForFile = ""
                pCachedLinienTypNamesHadErrorCounter += 1
            End If
        End If
        Return pCachedLinienTypNames
    End Function

#End Region

#Region "AttributBeschriftung"


    ''' <summary>
    ''' Attribute label codes, kept as a list with duplicates allowed, in the same cache pattern.
    ''' </summary>
    Private Shared pCachedAttributBeschriftungNames As List(Of String) = Nothing
    Private Shared pCachedAttributBeschriftungNamesValid As Boolean = False
    Private Shared pCachedAttributBeschriftungNamesValidForFile As String = ""
    Private Shared pCachedAttributBeschriftungNamesHadErrorCounter As Integer = 0
    ''' <summary>
    ''' Collects codes from valid attribute label tables and sorts them after a non-empty build. The
    ''' rebuild and retry rules are the same as the other getters.
    ''' </summary>
    Friend Shared Function getAttributBeschriftungNames() As List(Of String)
        If (pCachedAttributBeschriftungNames Is Nothing OrElse pCachedAttributBeschriftungNamesValid = False) OrElse pCachedAttributBeschriftungNamesValidForFile <> pValisEnvContent.ContentFileName Then
            If pCachedAttributBeschriftungNamesHadErrorCounter <= 3 Then


                If (initEnvironment(False, False, False) = True) Then

                    pCachedAttributBeschriftungNames = New List(Of String)

                    For Each attr As EnvSettingItem In pValisEnvContent.Content.Values
                        If attr.GetType.Equals(GetType(EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB)) Then
                            If (attr.isValid) Then
                                For Each ctItem As EnvSettingsFileItem_SubItem In DirectCast(attr, EnvSettingFileItem).pContentItems.Values
                                    If Not (ctItem Is Nothing) AndAlso ctItem.IsValid Then
                                        Dim attrItem As EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB.Item = DirectCast(ctItem, EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB.Item)
                                        pCachedAttributBeschriftungNames.Add(attrItem.Code)
                                    End If
                                Next
                            End If
                        End If
                    Next

                End If

            Else
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Einlesen der AttributBeschriftung-Liste, nach max. Anzahl Versuche nun Abbruch. Bitte neu starten.")
            End If
            If Not (pCachedAttributBeschriftungNames Is Nothing) AndAlso pCachedAttributBeschriftungNames.Count > 0 Then
                pCachedAttributBeschriftungNames.Sort()
                pCachedAttributBeschriftungNamesValid = True
                pCachedAttributBeschriftungNamesValidForFile = pValisEnvContent.ContentFileName
                pCachedAttributBeschriftungNamesHadErrorCounter = 0
            Else
                pCachedAttributBeschriftungNames = Nothing
                pCachedAttributBeschriftungNamesValid = False
                pCachedAttributBeschriftungNamesValidForFile = ""
                pCachedAttributBeschriftungNamesHadErrorCounter += 1
            End If
        End If
        Return pCachedAttributBeschriftungNames
    End Function

#End Region

    ''' <summary>
    ''' Text table item codes, in the same list cache pattern as the attribute labels.
    ''' </summary>
    Private Shared pCachedTextTabItemNames As List(Of String) = Nothing
    Private Shared pCachedTextTabItemNamesValid As Boolean = False
    Private Shared pCachedTextTabItemNamesValidForFile As String = ""
    Private Shared pCachedTextTabItemNamesHadErrorCounter As Integer = 0
    ''' <summary>
    ''' Collects codes from valid text table items and sorts them after a non-empty build. An empty
    ''' result increments the failure counter like the other lists.
    ''' </summary>
    Friend Shared Function getTextTabItemNames() As List(Of String)
        If (pCachedTextTabItemNames Is Nothing OrElse pCachedTextTabItemNamesValid = False) OrElse pCachedTextTabItemNamesValidForFile <> pValisEnvContent.ContentFileName Then
            If pCachedTextTabItemNamesHadErrorCounter <= 3 Then


                If (initEnvironment(False, False, False) = True) Then

                    pCachedTextTabItemNames = New List(Of String)

                    For Each attr As EnvSettingItem In pValisEnvContent.Content.Values
                        If attr.GetType.Equals(GetType(EnvSettingsFileItem_TEXTTAB)) Then
                            If (attr.isValid) Then
                                For Each ctItem As EnvSettingsFileItem_SubItem In DirectCast(attr, EnvSettingFileItem).pContentItems.Values
                                    If Not (ctItem Is Nothing) AndAlso ctItem.IsValid Then
                                        Dim attrItem As EnvSettingsFileItem_TEXTTAB.Item = DirectCast(ctItem, EnvSettingsFileItem_TEXTTAB.Item)
                                        pCachedTextTabItemNames.Add(attrItem.Code)
                                    End If
                                Next
                            End If
                        End If
                    Next

                End If

            Else
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Einlesen der AttributBeschriftung-Liste, nach max. Anzahl Versuche nun Abbruch. Bitte neu starten.")
            End If
            If Not (pCachedTextTabItemNames Is Nothing) AndAlso pCachedTextTabItemNames.Count > 0 Then
                pCachedTextTabItemNames.Sort()
                pCachedTextTabItemNamesValid = True
                pCachedTextTabItemNamesValidForFile = pValisEnvContent.ContentFileName
                pCachedTextTabItemNamesHadErrorCounter = 0
            Else
                pCachedTextTabItemNames = Nothing
                pCachedTextTabItemNamesValid = False
                pCachedTextTabItemNamesValidForFile = ""
                pCachedTextTabItemNamesHadErrorCounter += 1
            End If
        End If
        Return pCachedTextTabItemNames
    End Function


#Region "Flächen"


    ''' <summary>
    ''' Area cache fields in the same four-part shape as the other lists: table, valid flag, source
    ''' file name and failure counter.
    ''' </summary>
    Private Shared pCachedFlaechenTable As SortedList(Of String, String) = Nothing
    Private Shared pCachedFlaechenNamesValid As Boolean = False
    Private Shared pCachedFlaechenNamesValidForFile As String = ""
    Private Shared pCachedFlaechenNamesHadErrorCounter As Integer = 0

#End Region


#End Region

End Class
