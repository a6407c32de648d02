' Loads and caches administrative metadata from the database: the object types, their numbered
' fields, and the V_<id>_ tables that carry a LAYER or OBJ_TYPE column. Each getItems or getTables
' call serves a shared cache. It queries again only when the cache is empty, its key has changed
' or resetConnection is set. Fields must be available first, because each object type collects its
' fields in its constructor. Each table item then looks up its object type by the table name with
' the V_<id>_ prefix stripped. The object-type and field caches are keyed by the application's
' database ID, and the table list by the master connection's IP.
Imports TORTERIO.TORTERIOTools

Public Class HMapValis3_AdminTables

    ''' <summary>
    ''' Clears the object-type and field caches so the next getItems calls query again; the
    ''' table-name cache is left alone and reloads only when the master connection's IP differs.
    ''' </summary>
    Public Shared Sub resetValisAdminALL()
        HMapValis3_AdminTables.ValisAdmin_ObjektTypItem.reset()
        HMapValis3_AdminTables.ValisAdmin_ObjektTypFeldItem.reset()
        'weitere hinzufügen

    End Sub


    ''' <summary>
    ''' Entspricht einem Datensatz in der Tabelle ALL_TAB_COLUMNS - Spalte TABLE_NAME
    ''' </summary>
    Public Class ValisAdmin_TableNameItem
        ''' <summary>
        ''' Each item is built from one all_tab_columns row, and that row names a single column.
        ''' getTables merges the flags when a table has rows for both columns.
        ''' </summary>
        Private pTableName As String
        ''' <summary>
        ''' Second underscore-separated segment of the table name, e.g. "12" for V_12_STRASSE.
        ''' </summary>
        Private pTableID As String
        ''' <summary>
        ''' Filled lazily by getColumnNames and stays Nothing until a query returns a table.
        ''' </summary>
        Private pColumnNames As List(Of String) = Nothing
        ''' <summary>
        ''' Set from the single source row; getTables ORs in the other flag when the same table
        ''' appears again.
        ''' </summary>
        Private pHasColumnLAYER As Boolean = False
        Private pHasColumnOBJTYPE As Boolean = False

        'Ableitungen
        Private pTableNameWithoutVersion As String
        ''' <summary>
        ''' Set only when the stripped table name matches an object-type name, otherwise Nothing.
        ''' </summary>
        Private pObjektTyp As ValisAdmin_ObjektTypItem = Nothing

        Private Const pValisTableNames_SqlStr As String = "SELECT table_name,column_name from all_tab_columns WHERE ((column_name = 'LAYER') or (column_name = 'OBJ_TYPE')) and (table_name like 'V\_<ID>\_%' escape '\')"
        ''' <summary>
        ''' Returns one row per LAYER or OBJ_TYPE column of every table starting with V_, across all
        ''' IDs; the backslash escape makes the underscore literal instead of a single-character
        ''' wildcard in the LIKE.
        ''' </summary>
        Private Const pAllTableNames_SqlStr As String = "SELECT table_name,column_name from all_tab_columns WHERE ((column_name = 'LAYER') or (column_name = 'OBJ_TYPE')) and (table_name like 'V\_%' escape '\')"
        ''' <summary>
        ''' Shared result of the all-IDs query, reused for any VID while pAllTables_CachedIP equals
        ''' the master connection's IP.
        ''' </summary>
        Private Shared pAllTables_Chached As DataTable = Nothing
        Private Shared pAllTables_CachedIP As String = ""

        ''' <summary>
        ''' Expects TABLE_NAME and COLUMN_NAME as returned by the all_tab_columns queries; a name
        ''' without an underscore makes Split(...)(1) throw.
        ''' </summary>
        Public Sub New(ByRef Row As DataRow)
            pTableName = Row.Item("TABLE_NAME").ToString
            pHasColumnLAYER = Row.Item("COLUMN_NAME").ToString.ToUpper = "LAYER"
            pHasColumnOBJTYPE = Row.Item("COLUMN_NAME").ToString.ToUpper = "OBJ_TYPE"
            pTableID = Me.TableName.Split("_"c)(1)
            ' Mid is 1-based: for V_12_STRASSE the ID is "12", so it starts at 2+4=6 and yields
            ' STRASSE, the key used for the object-type lookup.
            pTableNameWithoutVersion = Mid(pTableName, pTableID.Length + 4)

            ' Loads the object types, and through them their fields, or reuses their caches.
            If ValisAdmin_ObjektTypItem.getItems.ContainsKey(pTableNameWithoutVersion) Then
                pObjektTyp = ValisAdmin_ObjektTypItem.getItems()(pTableNameWithoutVersion)
            End If

        End Sub


        Public ReadOnly Property TableName As String
            Get
                Return Me.pTableName
            End Get
        End Property

        Public ReadOnly Property TableID As String
            Get
                Return pTableID
            End Get
        End Property

        Public ReadOnly Property ObjektTyp As ValisAdmin_ObjektTypItem
            Get
                Return Me.pObjektTyp
            End Get
        End Property

        ''' <summary>
        ''' Queries USER_TAB_COLUMNS once per item and keeps the names; quotes are doubled so the
        ''' name fits in the SQL literal. If the query returns Nothing, the result is Nothing and
        ''' the next call tries again.
        ''' </summary>
        Public Function getColumnNames() As List(Of String)

            If Me.pColumnNames Is Nothing Then
                Dim sql As String = "SELECT column_name FROM USER_TAB_COLUMNS WHERE table_name = '" & Me.pTableName.Replace("'", "''") & "'"
                Dim tb As DataTable = ValisDbConnect.getData(sql, , , "COLUMNS", False)
                If tb IsNot Nothing Then
                    Me.pColumnNames = New List(Of String)
                    For Each row As DataRow In tb.Rows
                        pColumnNames.Add(row.Item("column_name").ToString)
                    Next
                End If
            End If
            Return Me.pColumnNames
        End Function

        ''' <summary>
        ''' True only when a LAYER row was seen for this table. A table listed only by its OBJ_TYPE
        ''' row gives False.
        ''' </summary>
        Public Function isGeomDisplayTable() As Boolean
            Return pHasColumnLAYER
        End Function

        ''' <summary>
        ''' Returns the tables of one ID keyed by table name, read from the shared all-IDs cache.
        ''' The cache is refreshed when nothing is cached or the master connection's IP differs from
        ''' the cached one. Failures are reported through TORTERIOMessaging and give an empty
        ''' dictionary. outputErrMsg chooses between the MessageAdd2 call without a type and the one
        ''' with the Errors type.
        ''' </summary>
        Public Shared Function getTables(ByVal VID As Integer, Optional ByVal resetConnection As Boolean = False, Optional ByVal outputMsgBox As Boolean = False, Optional ByVal outputErrMsg As Boolean = False) As Dictionary(Of String, ValisAdmin_TableNameItem)
            Dim res As New Dictionary(Of String, ValisAdmin_TableNameItem)
            Dim conn As ValisDbConnect = ValisDbConnect.getDbConnMaster(resetConnection, outputMsgBox, outputErrMsg)
            If pAllTables_Chached IsNot Nothing AndAlso conn IsNot Nothing AndAlso pAllTables_CachedIP = conn.DBConnIP Then
                'tables already cached
            Else
                ' Drops the previous cache; the Finally clears both fields even if Clear or
                ' Dispose throws.
                Try 'Reset DataTable
                    Try 'Reset DataTable
                        If pAllTables_Chached IsNot Nothing Then
                            pAllTables_Chached.Clear()
                            pAllTables_Chached.Dispose()
                            pAllTables_Chached = Nothing
                            pAllTables_CachedIP = ""
                        End If
                    Catch ex As Exception

                    End Try

                Finally
                    pAllTables_Chached = Nothing
                    pAllTables_CachedIP = ""
                End Try
                Try
                    Dim tb As DataTable = ValisDbConnect.getData(pAllTableNames_SqlStr, , , "V_xx_TABLENAMES_TEMP", resetConnection, outputMsgBox, outputErrMsg)
                    ' An empty result is not cached, so the next call queries again.
                    If tb IsNot Nothing AndAlso tb.Rows.Count > 0 Then
                        pAllTables_Chached = tb
                        pAllTables_CachedIP = conn.DBConnIP
                    Else
                        If outputErrMsg Then
                            TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen")
                        Else
                            TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen", , TORTERIOMessaging.MsgTypes.Errors)
                        End If
                    End If
                Catch ex As Exception
                    If outputErrMsg Then
                        TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen (2)", ex)
                    Else
                        TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen (2)", ex, TORTERIOMessaging.MsgTypes.Errors)
                    End If
                End Try

            End If
            ' Re-checks the cache condition so that a failed load ends in the (3) message instead
            ' of filtering.
            If pAllTables_Chached IsNot Nothing AndAlso conn IsNot Nothing AndAlso pAllTables_CachedIP = conn.DBConnIP Then
                ' DataTable.Select LIKE treats only % and * as wildcards, so the underscores are
                ' literal: VID 1 gives V_1_% and does not pick up V_12_ tables.
                Dim filter As String = "TABLE_NAME like 'V_" & VID & "_%'"
                Dim rows() As DataRow = pAllTables_Chached.Select(filter)
                If rows IsNot Nothing AndAlso rows.Length > 0 Then
                    For Each row As DataRow In rows
                        Dim neueTabelle As New ValisAdmin_TableNameItem(row)
                        ' A table with both LAYER and OBJ_TYPE appears in two rows; the second
                        ' row's flag is merged into the item already present.
                        If res.ContainsKey(neueTabelle.pTableName) Then
                            Dim vorhanden As ValisAdmin_TableNameItem = res(neueTabelle.pTableName)
                            vorhanden.pHasColumnLAYER = vorhanden.pHasColumnLAYER Or neueTabelle.pHasColumnLAYER
                            vorhanden.pHasColumnOBJTYPE = vorhanden.pHasColumnOBJTYPE Or neueTabelle.pHasColumnOBJTYPE
                        Else
                            res.Add(neueTabelle.pTableName, neueTabelle)
                        End If
                    Next
                Else
                    If outputErrMsg Then
                        TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen (4) für ID: " & VID)
                    Else
                        TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen (4) für ID: " & VID, , TORTERIOMessaging.MsgTypes.Errors)
                    End If
                End If
            Else
                If outputErrMsg Then
                    TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen (3)")
                Else
                    TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabellen (3)", , TORTERIOMessaging.MsgTypes.Errors)
                End If
            End If
            Return res
        End Function

        ''' <summary>
        ''' Decides from a loaded table's columns. LAYER wins when both columns exist, and a table
        ''' with neither adds a message and returns False.
        ''' </summary>
        Public Shared Function isGeomDisplayTable(ByRef Tb As DataTable) As Boolean
            Dim geomDarstellungstabelle As Boolean = False
            If Tb.Columns.Contains("LAYER") Then
                'enthält Spalte LAYER -> ist Darstellungstabelle
                geomDarstellungstabelle = True
            ElseIf Tb.Columns.Contains("OBJ_TYPE") Then
                'enthält Spalte OBJ_TYPE -> ist Datentabelle
                geomDarstellungstabelle = False
            Else
                TORTERIOMessaging.MessageAdd2("Fehler bei Auswertung des Tabellentyps (GIS oder Objektdaten)")
            End If
            Return geomDarstellungstabelle
        End Function

    End Class

    ''' <summary>
    ''' One row of V_&lt;ID&gt;_OBJEKTTYP, together with the field items whose OBJTYP_ID equals its
    ''' ID.
    ''' </summary>
    Public Class ValisAdmin_ObjektTypItem
        Private pID As Integer
        Private pName As String
        Private pLage As Integer
        Private pVersion As Integer
        Private pUserErstellt As Integer
        Private pDatumErstellt As Date
        Private pUserGeaendert As Integer
        Private pDatumGeaendert As Date
        Private pLaenge As Integer
        Private pFeldAnzahl As Integer
        Private pIndexAnzahl As Integer

        'Ableitungen
        Private pObjektTypFelder As New SortedList(Of Integer, ValisAdmin_ObjektTypFeldItem)

        Private Const pValisObjektTyp_SqlStr As String = "SELECT * FROM V_<ID>_OBJEKTTYP ORDER BY ID"
        Private Shared pValisObjektTyp_CachedVID As String = ""
        ''' <summary>
        ''' Keyed by NAME, which table-name items match after stripping the V_&lt;ID&gt;_ prefix.
        ''' </summary>
        Private Shared pValisObjektTyp_Cached As Dictionary(Of String, ValisAdmin_ObjektTypItem) = Nothing

        ''' <summary>
        ''' A DBNull or non-numeric value in any converted column throws; getItems catches this and
        ''' skips that row.
        ''' </summary>
        Public Sub New(ByRef Row As DataRow)

            pID = CInt(Row.Item("ID"))
            pName = Row.Item("NAME").ToString
            pLage = CInt(Row.Item("LAGE"))
            pVersion = CInt(Row.Item("VERSION"))
            pUserErstellt = CInt(Row.Item("USER_ERSTELLT"))
            pDatumErstellt = CDate(Row.Item("DATUM_ERSTELLT"))
            pUserGeaendert = CInt(Row.Item("USER_GEAENDERT"))
            pDatumGeaendert = CDate(Row.Item("DATUM_GEAENDERT"))
            pLaenge = CInt(Row.Item("LAENGE"))
            pFeldAnzahl = CInt(Row.Item("FELD_ANZ"))
            pIndexAnzahl = CInt(Row.Item("INDEX_ANZ"))


            ' Loads the fields first or reuses their cache; a Nothing list leaves this type with
            ' no fields.
            Dim ObjektFelder As List(Of ValisAdmin_ObjektTypFeldItem) = ValisAdmin_ObjektTypFeldItem.getItems

            If ObjektFelder IsNot Nothing Then
                For Each of1 As ValisAdmin_ObjektTypFeldItem In ObjektFelder
                    If of1.OBJTYP_ID = Me.pID Then
                        ' Keyed by NUMMER so the fields iterate in number order. Two fields of
                        ' this type with the same NUMMER throw here, and getItems then skips the
                        ' whole type.
                        Me.pObjektTypFelder.Add(of1.NUMMER, of1)
                    End If
                Next
            End If


        End Sub

        Public ReadOnly Property ObjektTypFelder As SortedList(Of Integer, ValisAdmin_ObjektTypFeldItem)
            Get
                Return pObjektTypFelder
            End Get
        End Property

        ''' <summary>
        ''' Serves the cache while the application's DB ID is unchanged and resetConnection is
        ''' False, otherwise rebuilds it from V_&lt;ID&gt;_OBJEKTTYP. An empty table gives an empty
        ''' dictionary. If the query returns Nothing, the cache keeps its previous contents, which
        ''' may be Nothing.
        ''' </summary>
        Public Shared Function getItems(Optional ByVal resetConnection As Boolean = False, Optional ByVal outputMsgBox As Boolean = False, Optional ByVal outputErrMsg As Boolean = False) As Dictionary(Of String, ValisAdmin_ObjektTypItem)
            Dim Res As Dictionary(Of String, ValisAdmin_ObjektTypItem) = pValisObjektTyp_Cached
            If pValisObjektTyp_Cached IsNot Nothing AndAlso pValisObjektTyp_CachedVID = HMapValis.VApplication.getDbID.ToString AndAlso resetConnection = False Then
            Else
                Try
                    Dim sql As String = pValisObjektTyp_SqlStr.Replace("<ID>", HMapValis.VApplication.getDbID.ToString)
                    Dim Tb As DataTable = ValisDbConnect.getData(sql, , , "V_xx_OBJEKTTYP_TEMP", resetConnection, outputMsgBox, outputErrMsg)
                    If Tb IsNot Nothing Then
                        pValisObjektTyp_Cached = New Dictionary(Of String, ValisAdmin_ObjektTypItem)
                        For Each Row As DataRow In Tb.Rows
                            Try
                                Dim NeuObj As New ValisAdmin_ObjektTypItem(Row)
                                ' A duplicate NAME throws in Add and is reported like a bad row,
                                ' so the first type with that name is kept.
                                pValisObjektTyp_Cached.Add(NeuObj.pName, NeuObj)
                            Catch ex As Exception
                                If outputErrMsg Then
                                    TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYP'".Replace("<ID>", HMapValis.VApplication.getDbID.ToString), ex)
                                Else
                                    TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYP'".Replace("<ID>", HMapValis.VApplication.getDbID.ToString), ex, TORTERIOMessaging.MsgTypes.Errors)
                                End If
                            End Try
                        Next
                        ' The ID is recorded after the loop, so rows that failed do not cause a
                        ' reload on the next call.
                        pValisObjektTyp_CachedVID = HMapValis.VApplication.getDbID.ToString
                        Tb.Dispose()
                        Tb = Nothing
                    End If
                Catch ex As Exception
                    If outputErrMsg Then
                        TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYP'".Replace("<ID>", HMapValis.VApplication.getDbID.ToString), ex)
                    Else
                        TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYP'".Replace("<ID>", HMapValis.VApplication.getDbID.ToString), ex, TORTERIOMessaging.MsgTypes.Errors)
                    End If
                End Try
            End If
            Return pValisObjektTyp_Cached
        End Function


        ''' <summary>
        ''' Forces the next getItems to query again; table items built earlier keep the objects they
        ''' already reference.
        ''' </summary>
        Public Shared Sub reset()
            If pValisObjektTyp_Cached IsNot Nothing Then pValisObjektTyp_Cached = Nothing
            pValisObjektTyp_CachedVID = ""
        End Sub
    End Class


    ''' <summary>
    ''' One row of V_&lt;ID&gt;_OBJEKTTYPFELD; object types pick out their fields from the shared
    ''' list by OBJTYP_ID.
    ''' </summary>
    Public Class ValisAdmin_ObjektTypFeldItem
        Private pNummer As Integer
        Private pObjTyp_ID As Integer
        Private pName As String
        Private pMsk As String
        Private pTyp As Integer
        Private pWert As String
        Private pCol As Integer
        Private pRow As Integer

        Private Const pValisObjektTypFeld_SqlStr As String = "SELECT * FROM V_<ID>_OBJEKTTYPFELD ORDER BY NUMMER"
        Private Shared pValisObjektTypFeld_CachedVID As String = ""
        ''' <summary>
        ''' Flat list over all object types, in NUMMER order as queried.
        ''' </summary>
        Private Shared pValisObjektTypFeld_Cached As List(Of ValisAdmin_ObjektTypFeldItem) = Nothing

        ''' <summary>
        ''' Conversions throw on DBNull or non-numeric values; getItems reports the row and skips
        ''' it.
        ''' </summary>
        Public Sub New(ByRef Row As DataRow)
            pNummer = CInt(Row.Item("NUMMER"))
            pObjTyp_ID = CInt(Row.Item("OBJTYP_ID"))
            pName = Row.Item("NAME").ToString
            pMsk = Row.Item("MSK").ToString
            pTyp = CInt(Row.Item("TYP"))
            pWert = Row.Item("WERT").ToString
            pCol = CInt(Row.Item("COL"))
            pRow = CInt(Row.Item("ROW"))

        End Sub

        Public ReadOnly Property NUMMER As Integer
            Get
                Return Me.pNummer
            End Get
        End Property
        Public ReadOnly Property OBJTYP_ID As Integer
            Get
                Return Me.pObjTyp_ID
            End Get
        End Property
        Public ReadOnly Property NAME As String
            Get
                Return Me.pName
            End Get
        End Property
        Public ReadOnly Property MSK As String
            Get
                Return Me.pMsk
            End Get
        End Property
        Public ReadOnly Property TYP As Integer
            Get
                Return Me.pTyp
            End Get
        End Property
        Public ReadOnly Property WERT As String
            Get
                Return Me.pWert
            End Get
        End Property


        ''' <summary>
        ''' Same caching rule as the object-type getItems, except that an empty result is not
        ''' cached. With no field rows, every call queries again and returns the previous cache,
        ''' which is Nothing at first.
        ''' </summary>
        Public Shared Function getItems(Optional ByVal resetConnection As Boolean = False, Optional ByVal outputMsgBox As Boolean = False, Optional ByVal outputErrMsg As Boolean = False) As List(Of ValisAdmin_ObjektTypFeldItem)
            Dim Res As List(Of ValisAdmin_ObjektTypFeldItem) = pValisObjektTypFeld_Cached
            If pValisObjektTypFeld_Cached IsNot Nothing AndAlso pValisObjektTypFeld_CachedVID = HMapValis.VApplication.getDbID.ToString AndAlso resetConnection = False Then
            Else
                Try
                    Dim sql As String = pValisObjektTypFeld_SqlStr.Replace("<ID>", HMapValis.VApplication.getDbID.ToString)
                    Dim Tb As DataTable = ValisDbConnect.getData(sql, , , "V_xx_OBJEKTTYP_TEMP", resetConnection, outputMsgBox, outputErrMsg)
                    If Tb IsNot Nothing AndAlso Tb.Rows.Count > 0 Then
                        pValisObjektTypFeld_Cached = New List(Of ValisAdmin_ObjektTypFeldItem)
                        For Each Row As DataRow In Tb.Rows
                            Try
                                Dim NeuObj As New ValisAdmin_ObjektTypFeldItem(Row)
                                pValisObjektTypFeld_Cached.Add(NeuObj)
                            Catch ex As Exception
                                If outputErrMsg Then
                                    TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYPFELD'".Replace("<ID>", HMapValis.VApplication.getDbID.ToString), ex)
                                Else
                                    TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYPFELD'".Replace("<ID>", HMapValis.VApplication.getDbID.ToString), ex, TORTERIOMessaging.MsgTypes.Errors)
                                End If
                            End Try
                        Next
                        pValisObjektTypFeld_CachedVID = HMapValis.VApplication.getDbID.ToString
                        Tb.Dispose()
                        Tb = Nothing
                    End If
                Catch ex As Exception
                    If outputErrMsg Then
                        TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYP'".Replace("<ID>", HMapValis.VApplication.getDbID.ToString), ex)
                    Else
                        TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Tabelle 'V_<ID>_OBJEKTTYP'".Replace("<ID>", HMapValis.VApplication.getDbID.ToString), ex, TORTERIOMessaging.MsgTypes.Errors)
                    End If
                End Try
            End If
            Return pValisObjektTypFeld_Cached
        End Function


        ''' <summary>
        ''' Call this together with the object-type reset, because object types copy their fields
        ''' when they are constructed.
        ''' </summary>
        Public Shared Sub reset()
            If pValisObjektTypFeld_Cached IsNot Nothing Then pValisObjektTypFeld_Cached = Nothing
            pValisObjektTypFeld_CachedVID = ""
        End Sub
    End Class


End Class
