' Lists the Oracle tables named V_<VID>_... that have a LAYER or SEGMENT_ID column, as
' VDbTableItem objects keyed by table name. getTables runs the column query through ValisDbConnect
' and keeps only the names of the requested VID. It stores the resulting dictionary in shared
' fields together with that VID and the connection IP. A later call with the same pair returns the
' stored dictionary without querying again. getTables_GisOnly and getTables_ObjectGeomOnly narrow
' that result by the flags each item collects from all rows of its table.
Namespace HMapValis
Public Class VDbTables
    ''' <summary>
    ''' Returns Nothing when no master connection is obtained or an exception is thrown, and an
    ''' empty dictionary when the query yields no rows; outputMsgBox and outputErrMsg only choose
    ''' where failures are reported.
    ''' </summary>
    Public Shared Function getTables(VID As Integer, Optional resetConnection As Boolean = False, Optional outputMsgBox As Boolean = False, Optional outputErrMsg As Boolean = False) As Dictionary(Of String, VDbTableItem)
        Dim Result As Dictionary(Of String, VDbTableItem) = Nothing
        Try 'Temp Tabelle V_xx_TABLENAMES_TEMP füllen
            Dim DBConn As ValisDbConnect = ValisDbConnect.getDbConnMaster(resetConnection, outputMsgBox, outputErrMsg)
            If Not DBConn Is Nothing Then

                ' The cache is reused only while VID equals the VID cached at the last read
                ' and the connection IP is unchanged; resetConnection always forces a new read.
                Dim tmp_Is_a_Cached_Result As Boolean = (VID = pAllTableNamesCached_forVID AndAlso DBConn.DBConnIP = pAllTableNamesCached_forIP)
                If resetConnection Then tmp_Is_a_Cached_Result = False
                If Not tmp_Is_a_Cached_Result Then
                    ' The cache is cleared before querying, so an empty or failed read leaves
                    ' nothing cached and the next call queries again.
                    pAllTableNamesCached = Nothing : pAllTableNamesCached_forIP = "" : pAllTableNamesCached_forVID = -1
                    ' In VB Like the underscore is literal and * matches any rest, so for VID 12
                    ' the mask accepts "V_12_WEGE" but rejects "V_123_WEGE", where "3" stands in
                    ' place of the expected "_".
                    Dim FilterMask As String = "V_" & VID.ToString & "_*"
                    Result = New Dictionary(Of String, VDbTableItem)
                    Dim tmpTB As DataTable = ValisDbConnect.getData(getAllTableNames_SqlStr, False, False, "V_xx_TABLENAMES_TEMP", resetConnection, outputMsgBox, outputErrMsg)
                    If Not tmpTB Is Nothing AndAlso tmpTB.Rows.Count > 0 Then
                        For Each r As DataRow In tmpTB.Rows
                            Dim TbName As String = r("TABLE_NAME").ToString()
                            If TbName Like FilterMask Then
                                Dim nextItem As New VDbTableItem(r)
                                ' The key is the table name. A table with both columns has two
                                ' rows; its item already covers both, so the second row is skipped.
                                If Not Result.ContainsKey(nextItem.Key) Then Result.Add(nextItem.Key, nextItem)
                            End If
                        Next
                        ' The cache is set only after a non-empty read; later cached calls hand
                        ' out this same dictionary instance.
                        pAllTableNamesCached = Result : pAllTableNamesCached_forIP = DBConn.DBConnIP : pAllTableNamesCached_forVID = VID
                    Else
                        If outputErrMsg Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Liste der Datentabellen aus DB, keine Tabellen abrufbar." & vbNewLine & getAllTableNames_SqlStr)
                        If outputMsgBox Then MsgBox("Fehler beim Einlesen der Liste der Datentabellen aus DB, keine Tabellen abrufbar." & vbNewLine & getAllTableNames_SqlStr)
                    End If
                Else
                    Result = pAllTableNamesCached
                End If
            Else
                If outputErrMsg Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Liste der Datentabellen aus DB")
                If outputMsgBox Then MsgBox("Fehler beim Einlesen der Liste der Datentabellen aus DB")
            End If
        Catch ex As Exception
            Result = Nothing
            If outputErrMsg Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Liste der Datentabellen aus DB", ex)
            If outputMsgBox Then MsgBox("Fehler beim Einlesen der Liste der Datentabellen aus DB")
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Never returns Nothing, because a failed read leaves the dictionary empty. It reads without
    ''' reset or messages, so the cache is used when VID and IP match. Adding by TableName cannot
    ''' collide, because the source is keyed by the same name.
    ''' </summary>
    Public Shared Function getTables_ObjectGeomOnly(VID As Integer) As Dictionary(Of String, VDbTableItem)
        Dim Result As New Dictionary(Of String, VDbTableItem)

        Dim tmp_Result = getTables(VID, False, False, False)
        If Not tmp_Result Is Nothing Then
            For Each _item In tmp_Result.Values
                If _item.isObjectGeomTable Then
                    Result.Add(_item.TableName, _item)
                End If
            Next
        End If
        Return Result

    End Function
    ''' <summary>
    ''' Same procedure as getTables_ObjectGeomOnly, selecting on the LAYER flag.
    ''' </summary>
    Public Shared Function getTables_GisOnly(VID As Integer) As Dictionary(Of String, VDbTableItem)
        Dim Result As New Dictionary(Of String, VDbTableItem)

        Dim tmp_Result = getTables(VID, False, False, False)
        If Not tmp_Result Is Nothing Then
            For Each _item In tmp_Result.Values
                If _item.isGisTable Then
                    Result.Add(_item.TableName, _item)
                End If
            Next
        End If
        Return Result

    End Function
    ''' <summary>
    ''' Checks the columns of a DataTable that is already loaded, independent of the dictionary
    ''' query; Nothing counts as no match.
    ''' </summary>
    Public Shared Function isGisTable(ByRef TB As DataTable) As Boolean
        If TB Is Nothing Then Return False
        Return TB.Columns.Contains("LAYER")
    End Function
    Public Shared Function isObjectTable(ByRef TB As DataTable) As Boolean
        If TB Is Nothing Then Return False
        Return TB.Columns.Contains("SEGMENT_ID")
    End Function
    ''' <summary>
    ''' all_tab_columns gives one row per table and column. The escape makes the underscore after V
    ''' literal, since an unescaped underscore in SQL LIKE matches any single character.
    ''' </summary>
    Private Const getAllTableNames_SqlStr As String = "SELECT table_name,column_name from all_tab_columns WHERE ((column_name = 'LAYER') or (column_name = 'SEGMENT_ID')) and (table_name like 'V\_%' escape '\')"
    ''' <summary>
    ''' One cache entry for the whole process, made of this and the two fields below; -1 and the
    ''' empty IP mean unset.
    ''' </summary>
    Private Shared pAllTableNamesCached As Dictionary(Of String, VDbTableItem) = Nothing
    Private Shared pAllTableNamesCached_forIP As String = ""
    Private Shared pAllTableNamesCached_forVID As Integer = -1
    ''' <summary>
    ''' One table of the column query: a table name plus the columns that matched.
    ''' </summary>
    Public Class VDbTableItem
        Private pTableName As String
        Private pTableVID As String
        Private pTableNameWithoutVersion As String
        Private pColumnNames As List(Of String) = Nothing
        Private pHasColumnLAYER As Boolean = False
        Private pHasColumnSEGMENT_ID As Boolean = False
        ''' <summary>
        ''' Row must belong to the query result, so that the loop below can see the other rows of
        ''' the same table; every construction scans all rows of that result.
        ''' </summary>
        Public Sub New(ByRef Row As DataRow)
            pTableName = Row("TABLE_NAME").ToString()
            ' Each row carries one column name; the other rows of the same table are read too,
            ' so both flags can be true per item.
            pHasColumnLAYER = (Row("COLUMN_NAME").ToString().ToUpper() = "LAYER")
            pHasColumnSEGMENT_ID = (Row("COLUMN_NAME").ToString().ToUpper() = "SEGMENT_ID")
            If Row.Table IsNot Nothing Then
                For Each other As DataRow In Row.Table.Rows
                    If other("TABLE_NAME").ToString() = pTableName Then
                        If other("COLUMN_NAME").ToString().ToUpper() = "LAYER" Then pHasColumnLAYER = True
                        If other("COLUMN_NAME").ToString().ToUpper() = "SEGMENT_ID" Then pHasColumnSEGMENT_ID = True
                    End If
                Next
            End If
            ' For "V_12_WEGE" the parts are V, 12 and WEGE, so the VID is "12" and Mid starts at 2
            ' + 4 = 6, giving "WEGE": three separator characters are skipped, plus Mid's one-based
            ' start.
            Dim TbNameParts() As String = pTableName.Split("_")
            pTableVID = TbNameParts(1)
            pTableNameWithoutVersion = Mid(pTableName, pTableVID.Length + 4) '"V_xxx_Wege" -> "Wege"
        End Sub
        Public ReadOnly Property isGisTable As Boolean
            Get
                Return pHasColumnLAYER
            End Get
        End Property
        Public ReadOnly Property isObjectGeomTable As Boolean
            Get
                Return pHasColumnSEGMENT_ID
            End Get
        End Property
        Public ReadOnly Property TableName As String
            Get
                Return pTableName
            End Get
        End Property
        Public ReadOnly Property TableNameMain As String
            Get
                Return getTableNameMain(TableName)
            End Get
        End Property
        Public ReadOnly Property Key As String
            Get
                Return pTableName
            End Get
        End Property
        ''' <summary>
        ''' Drops the first two underscore parts and rejoins the rest, so "V_12_WEGE_ALT" gives
        ''' "WEGE_ALT"; fewer than three parts give an empty string.
        ''' </summary>
        Public Shared Function getTableNameMain(TableName As String) As String
            Dim TbNameParts() As String = TableName.Split("_")
            Return String.Join("_", TbNameParts.Skip(2))
        End Function
    End Class
End Class 'VDbTables
End Namespace
