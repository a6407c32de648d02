' Moves Oracle table rows between query results and AutoCAD entities, and keeps per-document
' caches of query results and table structures. A row is written as text into an Xrecord in an
' entity's extension dictionary, while a display-representation entity gets XData that links it to
' a row ID and to the handle of a GIS entity, which getDataFromEnt_getGisHandleFromDispRepEnt
' reads back. Table structures come from a query that returns no rows but all columns. They are
' keyed on ID and cached by suffix or full name. getDbContent caches result tables under the
' upper-cased table name, together with the window coordinates and WHERE text used, and reuses
' them while both still match. addDbContent merges rows into that same cache, and
' clearCachedTables empties all three cache dictionaries.
Imports Autocad = Autodesk.AutoCAD.ApplicationServices.Application
Imports acApp = Autodesk.AutoCAD.ApplicationServices
Imports AcDb = Autodesk.AutoCAD.DatabaseServices
Imports AcGi = Autodesk.AutoCAD.GraphicsInterface
Imports AcGe = Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Imports System
Imports System.Runtime.InteropServices

Imports TORTERIO.Oracle
Imports TORTERIO.IO

Imports TORTERIO.Logging

Imports System.Type
Imports System.Linq

Imports Oracle.DataAccess.Client
Imports Oracle.DataAccess.Types
Imports VSN.DGMlib.Dgn

Imports SYSTEMFORMS = System.Windows.Forms
Imports TORTERIO.TORTERIOStringLib

Imports TORTERIO.HMap.ValisDbConnect
Imports HMap.HMapDGM
Imports TORTERIO.TORTERIOTools

Namespace HMapValis

    Partial Public Class VDocument

        ''' <summary>
        ''' Writes each column of Row as one text value "COLUMN:::value" into a new Xrecord, in
        ''' column order, and stores it under the key "TABLE$&lt;table name&gt;$&lt;ID&gt;". For
        ''' example, a String column NAME holding "A12" becomes "NAME:::A12", and a null becomes
        ''' "NAME:::&lt;DbNull&gt;". Any exception, such as a missing ID column, is reported and
        ''' turns the result into False.
        ''' </summary>
        Private Function saveDataToEnt_DBRowContentATT(ByRef TrAct As AcDb.Transaction,
                                                       ByRef Ent As AcDb.Entity,
                                                       ByRef Row As DataRow) As Boolean

            Dim RetBoo As Boolean = True

            Try
                ' ##### ExtensionDictionary prüfen, und Erzeugen falls nötig
                If Ent.ExtensionDictionary.IsValid = False Then
                    Ent.CreateExtensionDictionary()
                End If

                ' ##### Öffnen ExtensionDictionary
                Dim ExtDic As AcDb.DBDictionary = TrAct.GetObject(Ent.ExtensionDictionary, AcDb.OpenMode.ForWrite)

                ' One Xrecord holds the whole row; its ResultBuffer gets one XTextString per
                ' column.
                Dim Xr As New AcDb.Xrecord

                Dim TVs As New AcDb.ResultBuffer

                For Each clm As DataColumn In Row.Table.Columns
                    Dim RowValue As Object = Row.Item(clm.ColumnName)
                    Dim TColTypeName As String = clm.DataType.Name
                    Dim TVal As String = ""

                    If IsDBNull(RowValue) = False Then
                        ' The branch is chosen by the .NET type name of the column, so arrays show
                        ' up as "Int32[]" and similar. Geometry columns are only marked, never
                        ' serialized.
                        Select Case TColTypeName
                            Case "SdoGeometry"
                                TVal = clm.ColumnName & ":::<notSaved>"
                            Case "DateTime"
                                TVal = clm.ColumnName & ":::" & RowValue.ToString
                            Case "Decimal", "Double"
                                TVal = clm.ColumnName & ":::" & RowValue.ToString
                            Case "Int32", "Int64", "Integer"
                                TVal = clm.ColumnName & ":::" & RowValue.ToString
                            Case "Int32[]", "Int64[]", "Integer[]"
                                ' An integer array such as {3, 7, 9} becomes "IDS:::3;7;9". The
                                ' Cast to Object lets String.Join accept any of the listed integer
                                ' array types.
                                TVal = clm.ColumnName & ":::" & String.Join(";", CType(RowValue, Array).Cast(Of Object).ToArray)
                            Case "Double[]"
                                TVal = clm.ColumnName & ":::" & String.Join(";", CType(RowValue, Double()).ToArray)
                            Case "String"
                                TVal = clm.ColumnName & ":::" & RowValue.ToString
                            ' An unknown type is only reported; TVal stays empty and is still
                            ' added below, so the buffer keeps one entry per column.
                            Case Else
                                TORTERIOMessaging.MessageAdd2("Unbekannter Datentyp '" & TColTypeName & "'")
                        End Select
                    Else
                        ' Null values are written as "<DbNull>" for every known type except
                        ' geometry, which stays "<notSaved>" whether or not it is null.
                        Select Case TColTypeName
                            Case "SdoGeometry"
                                TVal = clm.ColumnName & ":::<notSaved>"
                            Case "DateTime"
                                TVal = clm.ColumnName & ":::<DbNull>"
                            Case "Decimal", "Double"
                                TVal = clm.ColumnName & ":::<DbNull>"
                            Case "Int32", "Int64", "Integer"
                                TVal = clm.ColumnName & ":::<DbNull>"
                            Case "Int32[]", "Int64[]", "Integer[]"
                                TVal = clm.ColumnName & ":::<DbNull>"
                            Case "Double[]"
                                TVal = clm.ColumnName & ":::<DbNull>"
                            Case "String"
                                TVal = clm.ColumnName & ":::<DbNull>"
                            Case Else
                                TORTERIOMessaging.MessageAdd2("Unbekannter Datentyp '" & TColTypeName & "'")
                        End Select
                    End If

                    TVs.Add(New AcDb.TypedValue(AcDb.DxfCode.XTextString, TVal))

                Next

                Xr.Data = TVs

                ' SetAt puts the Xrecord into the extension dictionary under the row key. The key
                ' contains the table name and row ID, so rows of different tables on one entity
                ' get separate entries.
                ExtDic.SetAt("TABLE$" & Row.Table.TableName & "$" & Row("ID").ToString, Xr)
                ' Hands the new Xrecord to the transaction, so it is committed or discarded
                ' together with TrAct.
                TrAct.AddNewlyCreatedDBObject(Xr, True)


            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler beim Speichern der DB-Daten an Entity.", ex)
                RetBoo = False
            End Try


            Return RetBoo

        End Function

        Private Function getDataFromEnt_DBRowContentATT(ByRef TrAct As AcDb.Transaction,
                                            ByRef Ent As AcDb.Entity,
                                            ByRef DestTable As DataTable, ID As Integer) As DataRow

            Dim RetDaRo As DataRow = DestTable.NewRow

            Dim ExtDic As AcDb.DBDictionary = TrAct.GetObject(Ent.ExtensionDictionary, AcDb.OpenMode.ForRead)
            Dim eDict As AcDb.DbDictionaryEnumerator = ExtDic.GetEnumerator

            While eDict.MoveNext
                Debug.Print("XXXXXXXXX")
            End While

            Return RetDaRo

        End Function

        ''' <summary>
        ''' Marks Ent as a display representation: it first removes all XData whose app name starts
        ''' with "Valis", then attaches ValisDispRep XData made of the row reference and
        ''' GisEntHandle. For a row with ID 17 in table ROADS, the text is "ROADS:ID:17". Ent must
        ''' be open for write.
        ''' </summary>
        Private Function saveDataToEnt_isDispRepEnt(ByRef TrAct As AcDb.Transaction,
                                        ByRef Ent As AcDb.Entity,
                                        ByRef GisEntHandle As AcDb.Handle,
                                        ByRef Row As DataRow) As Boolean

            Dim RetBoo As Boolean = False

            clearDataFromEnt_ALL(Ent)

            Dim TAppName = "ValisDispRep"

            If String.IsNullOrWhiteSpace(TAppName) = False Then

                ' XData can only be attached under a registered application name. The dictionary
                ' lets each name be registered once per VDocument rather than on every call.
                If pEEDAppNamesRegistered.ContainsKey(TAppName) = False Then
                    Call registerEEDAppNames_ValisDataIndividuell(Ent.Database, TrAct, TAppName)
                    Call pEEDAppNamesRegistered.Add(TAppName, TAppName)
                End If

                Dim RB As New AcDb.ResultBuffer

                ' The application name must be the first value of an XData buffer; the order name,
                ' text, handle is what getDataFromEnt_getGisHandleFromDispRepEnt relies on when it
                ' reads index 2.
                RB.Add(New AcDb.TypedValue(AcDb.DxfCode.ExtendedDataRegAppName, TAppName))
                RB.Add(New AcDb.TypedValue(AcDb.DxfCode.ExtendedDataAsciiString, Row.Table.TableName & ":ID:" & Row.Item("ID").ToString))
                ' Storing the link as an XData handle keeps it as a reference to the GIS entity,
                ' not as plain text.
                RB.Add(New AcDb.TypedValue(AcDb.DxfCode.ExtendedDataHandle, GisEntHandle))
                Ent.XData = RB

                RetBoo = True

            End If

            Return RetBoo

        End Function

        ''' <summary>
        ''' Expects the layout written by saveDataToEnt_isDispRepEnt (app name, row text, handle)
        ''' and parses the third value as a hexadecimal handle. For example, "2A3F" gives handle
        ''' 10815. With Nothing or fewer than three values, the default Handle is returned.
        ''' </summary>
        Private Function getDataFromEnt_getGisHandleFromDispRepEnt(ByVal RB As AcDb.ResultBuffer) As AcDb.Handle

            Dim RetHandle As AcDb.Handle = Nothing

            If RB IsNot Nothing AndAlso RB.AsArray.GetUpperBound(0) >= 2 Then
                RetHandle = New AcDb.Handle(Convert.ToInt64(RB.AsArray(2).Value.ToString, 16)) ' XData gives the handle back as hex text
            End If

            Return RetHandle

        End Function

        ''' <summary>
        ''' Removes the XData of every application whose name starts with "Valis" and leaves the
        ''' data of other applications untouched. Setting XData to a buffer holding only an app name
        ''' clears that application's values. The result is always True.
        ''' </summary>
        Private Function clearDataFromEnt_ALL(ByRef Ent As AcDb.Entity) As Boolean

            Dim RetBoo As Boolean = True

            If Ent.XData IsNot Nothing Then
                Dim RBLA As New List(Of AcDb.TypedValue)

                ' Names are collected first and removed in a second loop, so the buffer being
                ' scanned is not the one being changed.
                For Each TVal As AcDb.TypedValue In Ent.XData.AsArray
                    If TVal.TypeCode = AcDb.DxfCode.ExtendedDataRegAppName Then
                        If TVal.Value.ToString.StartsWith("Valis") Then
                            RBLA.Add(TVal)
                        End If
                    End If
                Next

                For Each TVal As AcDb.TypedValue In RBLA
                    Dim NewRB As AcDb.ResultBuffer = New AcDb.ResultBuffer(New AcDb.TypedValue() {TVal})
                    Ent.XData = NewRB
                Next

            End If

            Return RetBoo

        End Function


        ''' <summary>
        ''' Returns the column layout of the table whose name ends with TableNameSuffix. The layout
        ''' is cached under the suffix, so the database is queried only on the first successful
        ''' call. A failed lookup returns Nothing and caches nothing, so the next call tries again.
        ''' </summary>
        Public Function getDBTableStructBySuffix(TableNameSuffix As String) As DataTable

            Dim RetDaTa As DataTable = Nothing

            If cachedTableStructList.ContainsKey(TableNameSuffix) Then
                RetDaTa = cachedTableStructList(TableNameSuffix)
            Else
                Try
                    Dim SearchTableName As String = getTableNameMatchingSuffix(TableNameSuffix)
                    ' "WHERE 1=0" returns no rows but the full column schema. For suffix ROAD
                    ' resolving to V_12_ROAD, the query is "SELECT * FROM V_12_ROAD WHERE 1=0".
                    Dim SelStr As String = "SELECT * FROM " & SearchTableName & " WHERE 1=0"
                    Dim TableStruct As DataTable = getData(SelStr, False, False, SearchTableName)

                    If TableStruct IsNot Nothing Then
                        ' The ID key allows Rows.Contains and Find on copies of this structure, as
                        ' addDbContent uses it.
                        Call setDBTablePrimaryKey(TableStruct, "ID")
                        RetDaTa = TableStruct
                        Call cachedTableStructList.Add(TableNameSuffix, TableStruct)
                    Else
                        TORTERIOMessaging.MessageAdd2("Fehler bei Ableitung Tabellenstruktur für '" & TableNameSuffix & "'/'" & SearchTableName & "'.")
                        RetDaTa = Nothing
                    End If
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd2("Fehler bei Ableitung TableStructure für '" & TableNameSuffix & "'", ex)
                    RetDaTa = Nothing
                End Try

            End If

            Return RetDaTa

        End Function

        ''' <summary>
        ''' Returns the column layout of a table. With mustExist True, TableName itself is queried
        ''' and cached under the full name. With mustExist False, the first two underscore-separated
        ''' parts are dropped and the rest is resolved by suffix, which may find a different table
        ''' with the same suffix.
        ''' </summary>
        Public Function getDBTableStructByFullName(TableName As String, mustExist As Boolean) As DataTable

            Dim RetDaTa As DataTable = Nothing

            ' Only full-name entries are found here. The mustExist False branch caches under the
            ' suffix, so it goes through getDBTableStructBySuffix each time.
            If cachedTableStructList.ContainsKey(TableName) Then
                RetDaTa = cachedTableStructList(TableName)
            Else
                If mustExist = True Then
                    Try
                        Dim SelStr As String = "SELECT * FROM " & TableName & " WHERE 1=0"
                        Dim TableStruct As DataTable = getData(SelStr, False, False, TableName)

                        If TableStruct IsNot Nothing Then
                            Call setDBTablePrimaryKey(TableStruct, "ID")
                            RetDaTa = TableStruct
                            Call cachedTableStructList.Add(TableName, TableStruct)
                        Else
                            TORTERIOMessaging.MessageAdd2("Fehler bei Ableitung Tabellenstruktur für '" & TableName & "'.")
                            RetDaTa = Nothing
                        End If
                    Catch ex As Exception
                        TORTERIOMessaging.MessageAdd2("Fehler bei Ableitung TableStructure für '" & TableName & "'", ex)
                        RetDaTa = Nothing
                    End Try

                Else
                    Try
                        ' Example: "V_12_ROAD_AXIS" splits into V, 12, ROAD and AXIS; TabSuff gets
                        ' 4-3+1 = 2 slots, filled from index 2, which gives the suffix
                        ' "ROAD_AXIS".
                        Dim TabHead() As String = TableName.Split("_")
                        Dim TabSuff(TabHead.Length - 3) As String
                        Array.Copy(TabHead, 2, TabSuff, 0, TabSuff.Length)
                        Dim TabSufStr = Join(TabSuff, "_")
                        RetDaTa = getDBTableStructBySuffix(TabSufStr)
                    Catch ex As Exception
                        TORTERIOMessaging.MessageAdd2("Fehler bei Ableitung TableStructure für '" & TableName & "'", ex)
                        RetDaTa = Nothing
                    End Try
                End If

            End If

            Return RetDaTa

        End Function

        ''' <summary>
        ''' Finds the name of the first table visible to the session that matches
        ''' "V_%_&lt;suffix&gt;". Single quotes in the suffix are doubled to keep the literal
        ''' intact. In LIKE, "_" matches any single character, so "V_%_ROAD" matches names starting
        ''' with V followed by at least two more characters and ending in ROAD. The result is an
        ''' empty string when getData returns Nothing.
        ''' </summary>
        Private Shared Function getTableNameMatchingSuffix(TableNameSuffix As String) As String

            Dim RetStr As String = ""

            Dim TABNAME As String = "V_%_" & TableNameSuffix.Replace("'", "''")
            Dim TABSQL As String = "SELECT TABLE_NAME FROM ALL_TABLES WHERE (TABLE_NAME like '" & TABNAME & "') and (ROWNUM = 1);"

            Dim DaTaTA As DataTable = getData(TABSQL, False, False, "TableNameTEMP")

            If DaTaTA IsNot Nothing Then
                RetStr = DaTaTA.Rows(0)(0).ToString
            End If


            Return RetStr

        End Function

        ''' <summary>
        ''' Sets ColName as the single-column primary key and accepts pending changes. If this
        ''' throws, a message is reported and the result is False.
        ''' </summary>
        Private Function setDBTablePrimaryKey(ByRef DBTable As DataTable, ColName As String) As Boolean

            Dim RetBoo As Boolean = True

            Try
                DBTable.PrimaryKey = {DBTable.Columns(ColName)}
                DBTable.AcceptChanges()
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler beim Anlegen eines PrimaryKeys, Table = " & DBTable.TableName & " / KeyColumn = " & ColName & ".")
                RetBoo = False
            End Try

            Return RetBoo

        End Function

        ''' <summary>
        ''' Disposes every cached result table and replaces the tables, window and WHERE
        ''' dictionaries with new empty ones, so all three are non-null afterwards. The result is
        ''' always True.
        ''' </summary>
        Private Function clearCachedTables() As Boolean

            Dim RetBoo As Boolean = True

            If pCachedTables IsNot Nothing Then
                For Each entry As DataTable In pCachedTables.Values
                    If entry IsNot Nothing Then entry.Dispose()
                Next
                pCachedTables = Nothing
            End If

            If pCachedWindowCoords IsNot Nothing Then
                pCachedWindowCoords = Nothing
            End If

            If pCachedSqlWhere IsNot Nothing Then
                pCachedSqlWhere = Nothing
            End If

            pCachedTables = New Dictionary(Of String, DataTable)
            pCachedWindowCoords = New Dictionary(Of String, List(Of VGeom.VGeomPoint))
            pCachedSqlWhere = New Dictionary(Of String, String)

            Return RetBoo

        End Function

        ''' <summary>
        ''' Returns all rows of SourceTableName inside a spatial window and/or matching SqlWhere. A
        ''' cached table is reused only when the WHERE text is unchanged and every window point
        ''' matches within 0.0001 in X and Y; resetCache forces a new query. Cache keys are
        ''' upper-cased, so "roads" and "ROADS" share one entry. The result is Nothing when the
        ''' query returns no rows, and then nothing is cached.
        ''' </summary>
        Friend Function getDbContent(WindowCoords As List(Of VGeom.VGeomPoint), SqlWhere As String, SourceTableName As String, resetCache As Boolean,
                                     ByRef DbConn As ValisDbConnect,
                                     Optional MultiTasking As Boolean = False) As DataTable


            Dim RetDaTa As DataTable = Nothing

            Dim pCachedWindowCoordsInternal As List(Of VGeom.VGeomPoint) = Nothing
            Dim pCachedSqlWhereInternal As String = ""

            Dim T1 As DateTime = Now
            Dim nuCache As Boolean = True

            ' Cache state is copied under the lock and compared outside it.
            SyncLock pCachedTablesLock
                If pCachedTables.ContainsKey(SourceTableName.ToUpper) Then
                    RetDaTa = pCachedTables(SourceTableName.ToUpper)
                    nuCache = False
                End If

                If pCachedWindowCoords.ContainsKey(SourceTableName.ToUpper) Then
                    pCachedWindowCoordsInternal = pCachedWindowCoords(SourceTableName.ToUpper)
                End If

                If pCachedSqlWhere.ContainsKey(SourceTableName.ToUpper) Then
                    pCachedSqlWhereInternal = pCachedSqlWhere(SourceTableName.ToUpper)
                End If
            End SyncLock

            ' Check where-clause
            If nuCache = False Then
                ' In Visual Basic, Nothing and "" compare equal here. A cache entry without stored
                ' WHERE text (stored only when non-blank) therefore matches a blank or Nothing
                ' SqlWhere.
                If pCachedSqlWhereInternal <> SqlWhere Then
                    pCachedSqlWhereInternal = SqlWhere
                    nuCache = True
                End If

            End If

            ' Check Windowcoords
            If nuCache = False Then

                ' A missing window on only one side, or a different point count, forces a new
                ' query. Example: cached (100.0, 200.0) against new (100.00005, 200.0) reuses the
                ' table, while (100.001, 200.0) queries again.
                If pCachedWindowCoordsInternal Is Nothing AndAlso WindowCoords Is Nothing Then
                    ' Nothing to do !
                ElseIf pCachedWindowCoordsInternal Is Nothing AndAlso WindowCoords IsNot Nothing Then
                    nuCache = True
                ElseIf pCachedWindowCoordsInternal IsNot Nothing AndAlso WindowCoords Is Nothing Then
                    nuCache = True
                ElseIf pCachedWindowCoordsInternal.Count <> WindowCoords.Count Then
                    nuCache = True
                Else
                    For i As Integer = 0 To pCachedWindowCoordsInternal.Count - 1
                        If Math.Abs(pCachedWindowCoordsInternal(i).X - WindowCoords(i).X) > 0.0001 Then
                            nuCache = True
                            Exit For
                        End If
                        If Math.Abs(pCachedWindowCoordsInternal(i).Y - WindowCoords(i).Y) > 0.0001 Then
                            nuCache = True
                            Exit For
                        End If
                    Next
                End If

                If nuCache = True Then
                    pCachedWindowCoordsInternal = WindowCoords
                End If

            End If

            ' The stale table is disposed and all three entries for this name are removed before
            ' querying, so an empty or failed query leaves no old data behind.
            If nuCache = True OrElse resetCache = True Then

                If RetDaTa IsNot Nothing Then
                    RetDaTa.Dispose()
                    RetDaTa = Nothing
                End If

                SyncLock pCachedTablesLock
                    If pCachedTables.ContainsKey(SourceTableName.ToUpper) Then
                        pCachedTables.Remove(SourceTableName.ToUpper)
                    End If
                    If pCachedWindowCoords.ContainsKey(SourceTableName.ToUpper) Then
                        pCachedWindowCoords.Remove(SourceTableName.ToUpper)
                    End If
                    If pCachedSqlWhere.ContainsKey(SourceTableName.ToUpper) Then
                        pCachedSqlWhere.Remove(SourceTableName.ToUpper)
                    End If
                End SyncLock

                pCachedSqlWhereInternal = SqlWhere

                ' With a window and WHERE "TYPE=1", the query becomes "Select * FROM T WHERE
                ' (<spatial filter> AND TYPE=1)". With neither, every row is read.
                Dim SelStr As String = "Select * FROM " & SourceTableName

                If WindowCoords IsNot Nothing AndAlso String.IsNullOrWhiteSpace(pCachedSqlWhereInternal) = False Then
                    SelStr &= " WHERE (" & getSdoFilterSql(SourceTableName, WindowCoords) & " AND " & pCachedSqlWhereInternal & ")"
                ElseIf WindowCoords IsNot Nothing AndAlso String.IsNullOrWhiteSpace(pCachedSqlWhereInternal) = True Then
                    SelStr &= " WHERE " & getSdoFilterSql(SourceTableName, WindowCoords)
                ElseIf WindowCoords Is Nothing AndAlso String.IsNullOrWhiteSpace(pCachedSqlWhereInternal) = False Then
                    SelStr &= " WHERE " & pCachedSqlWhereInternal
                End If

                Dim RetValTable As DataTable = Nothing

                ' In multitasking mode the query runs on a separate connection built from the
                ' settings and closed afterwards; DbConn is not used then.
                If MultiTasking = True Then
                    Dim ValisOraConnClone As OracleConnection = getOraConnClone(My.Settings.VALIS_ORA_LoginUser,
                                                                                My.Settings.VALIS_ORA_LoginPwd,
                                                                                My.Settings.VALIS_ORA_ConnIP,
                                                                                My.Settings.VALIS_ORA_ConnPort,
                                                                                My.Settings.VALIS_ORA_SID,
                                                                                My.Settings.VALIS_ORA_SIDasSERVICE)

                    RetValTable = getData3(ValisOraConnClone, SelStr, False, False, SourceTableName,
                                           False, False, False)

                    closeOraConnClone(ValisOraConnClone)

                Else
                    If DbConn Is Nothing Then
                        RetValTable = getData(SelStr, False, False, SourceTableName)
                    Else
                        RetValTable = getData2(DbConn, SelStr, False, False, SourceTableName)
                    End If
                End If


                ' The ID primary key lets callers and addDbContent look rows up by ID.
                ' AcceptChanges marks the loaded rows as unchanged.
                If RetValTable IsNot Nothing AndAlso RetValTable.Rows.Count > 0 Then
                    RetValTable.PrimaryKey = {RetValTable.Columns("ID")}
                    RetValTable.AcceptChanges()
                    RetDaTa = RetValTable
                    pCachedWindowCoordsInternal = WindowCoords
                    SyncLock pCachedTablesLock
                        pCachedTables.Add(SourceTableName.ToUpper, RetDaTa)
                        pCachedWindowCoords.Add(SourceTableName.ToUpper, pCachedWindowCoordsInternal)
                        ' The WHERE text is cached only when non-blank, which matches the
                        ' comparison rule above.
                        If String.IsNullOrWhiteSpace(pCachedSqlWhereInternal) = False Then
                            pCachedSqlWhere.Add(SourceTableName.ToUpper, pCachedSqlWhereInternal)
                        End If
                    End SyncLock
                End If

            End If

            Dim T2 As DateTime = Now

            ' Logs the thread and elapsed seconds for each call, whether the cache was hit or not.
            Debug.Print("ThreadID: " & Threading.Thread.CurrentThread.ManagedThreadId.ToString & " ... used: " & (T2 - T1).TotalSeconds.ToString)

            Return RetDaTa

        End Function

        ''' <summary>
        ''' Loads the rows whose ColumnNameID is in the comma-separated IDs. Up to 50000 IDs go into
        ''' one query; larger lists are queried in batches of 50000 and merged into the first
        ''' non-empty result with ImportRow. Blank IDs or no matching rows give Nothing. Nothing is
        ''' cached.
        ''' </summary>
        Private Function getDbContentByIDs(IDs As String,
                                           SourceTableName As String, ColumnNameID As String) As DataTable

            Dim RetDaTa As DataTable = Nothing

            If String.IsNullOrWhiteSpace(IDs) = False Then

                Dim IDArr() As String = IDs.Split(",")
                Dim uBound As Integer = IDArr.GetUpperBound(0)

                If uBound < 50000 Then
                    Dim WhereStr As String = splitWherePart(IDs.Split(","), ColumnNameID)
                    Dim SelStr As String = "SELECT * FROM " & SourceTableName & " " & WhereStr
                    Dim tmpDaBaseTab As DataTable = getData(SelStr, False, False, SourceTableName)
                    If tmpDaBaseTab IsNot Nothing AndAlso tmpDaBaseTab.Rows.Count > 0 Then
                        RetDaTa = tmpDaBaseTab
                    End If
                Else
                    Dim T1 As DateTime = Now
                    ' Example: 120000 IDs give uBound 119999, so batches start at 0, 50000 and
                    ' 100000. The last batch has 119999-100000+1 = 20000 IDs, because uBound is an
                    ' index, not a count.
                    For i As Integer = 0 To uBound Step 50000
                        Dim tRestChars As Integer = uBound - i
                        If tRestChars >= 50000 Then
                            tRestChars = 50000
                        Else
                            tRestChars += 1
                        End If

                        Dim newIDArr(tRestChars - 1) As String

                        Array.Copy(IDArr, i, newIDArr, 0, tRestChars)

                        Dim WhereStr As String = splitWherePart(newIDArr, ColumnNameID)
                        Dim SelStr As String = "SELECT * FROM " & SourceTableName & " " & WhereStr

                        Dim tmpDaBaseTab As DataTable = getData(SelStr, False, False, SourceTableName)

                        If tmpDaBaseTab IsNot Nothing AndAlso tmpDaBaseTab.Rows.Count > 0 Then
                            If RetDaTa Is Nothing Then
                                RetDaTa = tmpDaBaseTab
                            Else
                                For Each newRow As DataRow In tmpDaBaseTab.Rows
                                    RetDaTa.ImportRow(newRow)
                                Next
                            End If
                        End If

                    Next

                    Dim FullTime As Double = (Now - T1).TotalSeconds
                    Debug.Print("Time used for " & uBound.ToString & " IDs: " & FullTime.ToString & "s")

                End If


            End If

            Return RetDaTa

        End Function

        ''' <summary>
        ''' Runs SqlStr as given and names the result ReturnTableName. It returns Nothing for blank
        ''' SQL or an empty result and does not touch the caches.
        ''' </summary>
        Friend Function getDbContent(SqlStr As String, ReturnTableName As String) As DataTable

            Dim RetDaTa As DataTable = Nothing

            If String.IsNullOrWhiteSpace(SqlStr) = False Then
                Dim tmpDaBaseTab As DataTable = getData(SqlStr, False, False, ReturnTableName)
                If tmpDaBaseTab IsNot Nothing AndAlso tmpDaBaseTab.Rows.Count > 0 Then
                    RetDaTa = tmpDaBaseTab
                End If
            End If

            Return RetDaTa

        End Function

        ''' <summary>
        ''' Appends the rows of SourceTB to the cached table for DestTableName. If none is cached,
        ''' it first creates an empty copy of the table structure found by suffix. Rows whose ID is
        ''' already present are skipped, so repeated merges do not duplicate rows. The returned
        ''' table is the cache entry itself.
        ''' </summary>
        Private Function addDbContent(SourceTB As DataTable, DestTableName As String) As DataTable

            Dim RetDaTa As DataTable = Nothing

            Dim cachedTB As DataTable

            If pCachedTables.ContainsKey(DestTableName.ToUpper) Then
                RetDaTa = pCachedTables(DestTableName.ToUpper)
            Else
                cachedTB = getDBTableStructByFullName(DestTableName, False)
                If cachedTB IsNot Nothing Then cachedTB = cachedTB.Clone()
                ' cachedTB is a copy of the structure held in the Shared structure cache, so rows
                ' added below stay out of that cached structure, and clearCachedTables later
                ' disposes only the copy.
                pCachedTables.Add(DestTableName.ToUpper, cachedTB)
                ' The entry has no window and no WHERE text, so a later getDbContent call without
                ' a window and with blank SqlWhere reuses this merged table. If no structure was
                ' found, the entry holds Nothing and later calls for this name return Nothing
                ' until clearCachedTables runs.
                pCachedWindowCoords.Add(DestTableName.ToUpper, Nothing)
                RetDaTa = cachedTB
            End If

            If RetDaTa IsNot Nothing Then
                For Each row As DataRow In SourceTB.Rows
                    If Not (RetDaTa.Rows.Contains(row("ID").ToString)) Then
                        ' ItemArray copies values by position, so SourceTB must have its columns
                        ' in the same order as the destination structure.
                        RetDaTa.Rows.Add(row.ItemArray)
                    End If
                Next
            End If

            Return RetDaTa

        End Function


    End Class


End Namespace
