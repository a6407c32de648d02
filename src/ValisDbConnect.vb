Imports System.CodeDom
Imports System.ComponentModel
Imports System.Net.NetworkInformation
Imports Autodesk.AutoCAD.Publishing
Imports HMapDGM
Imports TORTERIO.HMap.HMapValis3_AdminTables
Imports TORTERIO.HMap.HMapValis.VGeom
Imports TORTERIOAcadTextLesbar.HDll.Common
Imports TORTERIOAcadTextLesbar.HDll.Ui.Tools
Imports TORTERIOGisConn
Imports TORTERIOTypeDescriptor
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports MSGH = TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports Oracle.DataAccess.Client
Imports Oracle.DataAccess.Types

''' <summary>
''' Wraps one master OracleConnection in a process-wide shared instance and adds shared helpers
''' around it: building connection strings, reusing or rebuilding that instance, running statements
''' while keeping a connection's open or closed state as it was, loading query results into
''' DataTables with a cache scoped to the current command ID, joining through session temporary
''' tables, and generating spatial and VARRAY-unnesting SQL.
''' </summary>
Public Class ValisDbConnect

    ''' <summary>
    ''' Name of the column that the manual row copy in getData, getData2 and getData3 recognises;
    ''' for this column the loop only prints a debug line, so its cell in each loaded row stays
    ''' Nothing.
    ''' </summary>
    Public Const ColumnName_TORTERIOSpatialObject As String = "TORTERIO_SpatialObject"
    Public Const ValisTableName_OBJEKTTYP As String = "V_<ID>_OBJEKTTYP"
#Region "Properties / Variables"
    ''' <summary>
    ''' The one OracleConnection owned by an instance; isValid looks only at whether this is set,
    ''' not at its open state. getDbConnMaster disposes it when the shared instance is replaced, and
    ''' connectionCheck disposes it when opening fails.
    ''' </summary>
    Private pOraConnMaster As OracleConnection = Nothing
    Private Const CoordRemove5MIO As Boolean = False
    ''' <summary>
    ''' Instance that getDbConnMaster hands back for reuse until a reset is requested or the
    ''' credentials change. Every failure path in getDbConnMaster and connectionCheck sets it back
    ''' to Nothing, so the next call builds a new one instead of reusing a broken connection.
    ''' </summary>
    Private Shared pSharedInstance As ValisDbConnect = Nothing

    ''' <summary>
    ''' Cloned connections handed out by getOraConnClone, keyed by the connection object's
    ''' GetHashCode; closeOraConnClone removes the entry with the same key before it closes and
    ''' disposes the connection.
    ''' </summary>
    Private Shared pOraConnObjects As New Dictionary(Of Integer, OracleConnection)

    Private Shared pTimerCumulated As Double = 0.0

#Region "Caching of queried data"
    ''' <summary>
    ''' Command ID the cache belongs to. The start value of -1 makes the first query allocate a
    ''' fresh dictionary, unless the current ValisCommandID is itself -1.
    ''' </summary>
    Private Shared pCachedGetData_CommandID As Integer = -1
    ''' <summary>
    ''' Cache shared by getData, getData2 and getData3, keyed by the exact SQL text as passed in,
    ''' before trimming. Callers receive the cached DataTable instance itself, so changes a caller
    ''' makes to a returned table are seen by later callers of the same SQL within the same command.
    ''' </summary>
    Private Shared pCachedGetData As Dictionary(Of String, DataTable) = Nothing
#End Region

#End Region

    ' ------ Implementation via My.Settings

    Public Sub New()

    End Sub

    ''' <summary>
    ''' This and the following connection properties read and write My.Settings, not instance
    ''' fields. Every instance therefore reports the last saved values, and setting a property on a
    ''' new instance also changes what the settings-based getDbConnMaster overload passes in next
    ''' time.
    ''' </summary>
    Friend Property DBConnIP As String
        Get
            Return My.Settings.VALIS_ORA_ConnIP
        End Get
        Set (value As String)
            My.Settings.VALIS_ORA_ConnIP = value
        End Set
    End Property

    Friend Property DBConnPort As String
        Get
            Return My.Settings.VALIS_ORA_ConnPort
        End Get
        Set (value As String)
            My.Settings.VALIS_ORA_ConnPort = value
        End Set
    End Property

    Friend Property DBSID As String
        Get
            Return My.Settings.VALIS_ORA_SID
        End Get
        Set (value As String)
            My.Settings.VALIS_ORA_SID = value
        End Set
    End Property

    Friend Property DBSIDasSERVICE As Boolean
        Get
            Return My.Settings.VALIS_ORA_SIDasSERVICE
        End Get
        Set (value As Boolean)
            My.Settings.VALIS_ORA_SIDasSERVICE = value
        End Set
    End Property

    Friend Property DBLoginUser As String
        Get
            Return My.Settings.VALIS_ORA_LoginUser
        End Get
        Set (value As String)
            My.Settings.VALIS_ORA_LoginUser = value
        End Set
    End Property

    Friend Property DBLoginPwd As String
        Get
            Return My.Settings.VALIS_ORA_LoginPwd
        End Get
        Set (value As String)
            My.Settings.VALIS_ORA_LoginPwd = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the master connection without opening it; callers such as getData and
    ''' runSqlStatement check State and open it themselves when needed.
    ''' </summary>
    Friend ReadOnly Property OraConnMaster As OracleConnection
        Get
            Return pOraConnMaster
        End Get
    End Property

    ''' <summary>
    ''' True as soon as a master connection object exists, even if it was never opened or the server
    ''' is unreachable; failures only surface at the first Open.
    ''' </summary>
    Friend ReadOnly Property isValid As Boolean
        Get
            Return (pOraConnMaster IsNot Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Concatenates user, password and an Oracle connect descriptor into one ODP.NET connection
    ''' string, inserting every value as given. For host h, port p and name s with asService False,
    ''' the data source becomes
    ''' (DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=h)(PORT=p))(CONNECT_DATA=(SID=s))).
    ''' </summary>
    Friend Shared Function getConnStr(
                               ByVal User As String,
                               ByVal PWD As String,
                               ByVal HostIP As String,
                               ByVal Port As String,
                               ByVal SID As String,
                               ByVal asService As Boolean
                               ) As String

        Dim ConnStr As String = ""
        ConnStr &= "User Id=" & User & ";"
        ConnStr &= "Password=" & PWD & ";"
        ' The same name value goes into CONNECT_DATA either as SID or as SERVICE_NAME; the two
        ' descriptors differ in nothing else.
        If (Not asService) Then
            ConnStr &= "Data Source=(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=" & HostIP & ")(PORT=" & Port & "))(CONNECT_DATA=(SID=" & SID & ")));"
        Else
            ConnStr &= "Data Source=(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=" & HostIP & ")(PORT=" & Port & "))(CONNECT_DATA=(SERVICE_NAME=" & SID & ")));"
        End If
        Return ConnStr
    End Function

    ''' <summary>
    ''' Tests a set of credentials by forcing getDbConnMaster to build a fresh instance, opening it,
    ''' setting the session language and closing it again. On success this also leaves those
    ''' credentials saved in My.Settings as the shared instance. It returns False on failure, and
    ''' also when sendErrMsg is set and any message was logged during the call.
    ''' </summary>
    Friend Shared Function connectionCheck(
                               ByVal UserName As String,
                               ByVal Pwd As String,
                               ByVal IP As String,
                               ByVal Port As String,
                               ByVal SID As String,
                               ByVal SIDasSERVICE As Boolean,
                               ByVal HMapIsInitializing As Boolean,
                               ByVal sendErrMsg As Boolean
                               ) As Boolean

        connectionCheck = False
        ' Snapshot of the last message ID, so that only messages added during this check are shown
        ' at the end.
        Dim MsgLastID As Long = MSGH.MessagesLastID(MSGH.MsgTypes.All)

        ' Passing ResetConnection True forces a new connection (and a ping, if that is enabled)
        ' even when the shared instance already uses these credentials; message and box output are
        ' switched off here because this method reports errors itself.
        Dim TEST As ValisDbConnect = getDbConnMaster(UserName, Pwd, IP, Port, SID, SIDasSERVICE, True, False, False)
        If TEST IsNot Nothing AndAlso TEST.isValid Then
            With TEST
                Try
                    ' The master is created closed by getDbConnMaster, so this Open is the real
                    ' reachability and login test.
                    If (.pOraConnMaster.State <> ConnectionState.Open) Then .pOraConnMaster.Open()
                    Dim session As OracleGlobalization = .OraConnMaster.GetSessionInfo()
                    ' The session language is set to GERMAN through OracleGlobalization for this
                    ' session only; the connection is closed right after, so it has no lasting
                    ' effect on later opens.
                    session.Language = "GERMAN"
                    .OraConnMaster.SetSessionInfo(session)
                    .OraConnMaster.Close()
                    MsgBox("Connection successful")
                    connectionCheck = True
                Catch ex As Exception
                    If (sendErrMsg) Then
                        MSGH.MessageAdd2("Connection failed", ex, MSGH.MsgTypes.All, False, Nothing)
                    End If
                    ' On failure the broken master is disposed and the shared instance cleared, so
                    ' the next getDbConnMaster call rebuilds instead of returning an instance that
                    ' cannot connect.
                    If (.pOraConnMaster IsNot Nothing) Then
                        .pOraConnMaster.Dispose()
                        .pOraConnMaster = Nothing
                    End If
                    ValisDbConnect.pSharedInstance = Nothing
                    connectionCheck = False
                End Try
            End With
        Else
            ' Reached when getDbConnMaster returned Nothing (blank settings, failed ping or an
            ' exception while building); this message is logged whatever sendErrMsg says.
            MSGH.MessageAdd2("Connection failed", Nothing, MSGH.MsgTypes.All, False, Nothing)
            connectionCheck = False
        End If

        ' The empty Then branch means nothing happens when no message was added. Otherwise, with
        ' sendErrMsg set, the new messages are shown and the result is forced to False, even after
        ' the success box; a failure logged by initOracleFunctions while building the master is
        ' enough to trigger this.
        If MsgLastID >= MSGH.MessagesLastID(MSGH.MsgTypes.All) Then
        Else
            If (sendErrMsg) Then
                MSGH.MessagesShow(MsgLastID, MSGH.MsgTypes.All, Nothing, True, False, False)
                connectionCheck = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Opens an extra, independent connection with the given credentials, for work that must not
    ''' share the master, and registers it in pOraConnObjects. A master must already exist: when the
    ''' shared instance is Nothing, reading it throws, the catch logs a message and Nothing is
    ''' returned. Callers must release the connection through closeOraConnClone.
    ''' </summary>
    Friend Shared Function getOraConnClone(
                               ByVal UserName As String,
                               ByVal PWD As String,
                               ByVal IP As String,
                               ByVal Port As String,
                               ByVal SID As String,
                               ByVal asService As Boolean
                               ) As OracleConnection

        getOraConnClone = Nothing
        Try
            If (pSharedInstance.OraConnMaster IsNot Nothing) Then
                Dim ConnStrValue As String = getConnStr(UserName, PWD, IP, Port, SID, asService)
                Dim NewConn As New OracleConnection(ConnStrValue)
                NewConn.Open()
                ' The registry key is the object's hash code, so closeOraConnClone can find the
                ' entry again from the same connection object.
                Dim ID As Integer = NewConn.GetHashCode()
                pOraConnObjects.Add(ID, NewConn)
                getOraConnClone = NewConn
            Else
                MSGH.MessageAdd2("Fehler bei geOraConnClone .. Master noch nicht definiert", Nothing, MSGH.MsgTypes.All, False, Nothing)
            End If
        Catch ex As Exception
            MSGH.MessageAdd2("Fehler bei geOraConnClone .. OracleConnection konnte nicht von Master abgeleitet und geöffnet werden.", Nothing, MSGH.MsgTypes.All, False, Nothing)
            getOraConnClone = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Deregisters, closes and disposes a cloned connection, and through ByRef sets the caller's
    ''' variable to Nothing. It returns True for a Nothing argument and for a normal close; False
    ''' only when close or dispose throws, in which case a warning is logged.
    ''' </summary>
    Friend Shared Function closeOraConnClone(
                               ByRef OraConnObj As OracleConnection
                               ) As Boolean

        closeOraConnClone = True
        If (OraConnObj IsNot Nothing) Then
            Try
                Dim ID As Integer = OraConnObj.GetHashCode()
                If (pOraConnObjects.ContainsKey(ID)) Then
                    pOraConnObjects.Remove(ID)
                End If
                If (OraConnObj.State = ConnectionState.Open) Then OraConnObj.Close()
                OraConnObj.Dispose()
                OraConnObj = Nothing
                closeOraConnClone = True
            Catch ex As Exception
                MSGH.MessageAdd2("Cloned OracleConnection kann nicht geschlossen werden.", ex, MSGH.MsgTypes.Warning, False, Nothing)
                closeOraConnClone = False
            End Try
        End If

    End Function


    ''' <summary>
    ''' Convenience overload that passes the saved My.Settings values. Since the instance properties
    ''' read those same settings, the credential comparison in the full overload always matches, so
    ''' reuse then depends only on ResetConnection and on whether the shared instance is valid.
    ''' </summary>
    Friend Shared Function getDbConnMaster(
                                ByVal ResetConnection As Boolean,
                                ByVal outputMsgBox As Boolean,
                                ByVal outputErrMsg As Boolean
                                ) As ValisDbConnect

        Return getDbConnMaster(
            My.Settings.VALIS_ORA_LoginUser,
            My.Settings.VALIS_ORA_LoginPwd,
            My.Settings.VALIS_ORA_ConnIP,
            My.Settings.VALIS_ORA_ConnPort,
            My.Settings.VALIS_ORA_SID,
            My.Settings.VALIS_ORA_SIDasSERVICE,
            ResetConnection,
            outputMsgBox,
            outputErrMsg
        )

    End Function


    ''' <summary>
    ''' Returns the shared instance when no reset is requested and the arguments equal the saved
    ''' settings. Otherwise it checks that user, IP, port and SID are not blank (the password may
    ''' be), optionally pings the host, builds an unopened connection, saves the credentials, swaps
    ''' the shared instance and runs initOracleFunctions. Every failure returns Nothing and clears
    ''' the shared instance.
    ''' </summary>
    Friend Shared Function getDbConnMaster(
                                ByVal UserName As String,
                                ByVal Pwd As String,
                                ByVal IP As String,
                                ByVal Port As String,
                                ByVal SID As String,
                                ByVal SIDasSERVICE As Boolean,
                                ByVal ResetConnection As Boolean,
                                ByVal outputMsgBox As Boolean,
                                ByVal outputErrMsg As Boolean
                                ) As ValisDbConnect

        getDbConnMaster = Nothing
        ' The comparison is against My.Settings through the instance properties, so the
        ' credentials of the last successful build are what count here.
        If Not (ResetConnection) AndAlso pSharedInstance IsNot Nothing AndAlso pSharedInstance.isValid AndAlso
           UserName = pSharedInstance.DBLoginUser AndAlso
           Pwd = pSharedInstance.DBLoginPwd AndAlso
           IP = pSharedInstance.DBConnIP AndAlso
           Port = pSharedInstance.DBConnPort AndAlso
           SID = pSharedInstance.DBSID AndAlso
           SIDasSERVICE = pSharedInstance.DBSIDasSERVICE Then

            getDbConnMaster = pSharedInstance
        Else

            Try
                If (Not String.IsNullOrWhiteSpace(UserName) AndAlso Not String.IsNullOrWhiteSpace(IP) AndAlso Not String.IsNullOrWhiteSpace(Port) AndAlso Not String.IsNullOrWhiteSpace(SID)) Then
                    Dim ConnectionCorrect As Boolean = True
                    ' With ping checking on, only an IPStatus.Success reply lets the build go on;
                    ' a timeout, any other status, or an exception from Ping (for example an
                    ' unresolvable host) leaves ConnectionCorrect False.
                    If (My.Settings.VALIS_CheckIpViaPing) Then
                        ConnectionCorrect = False
                        Try
                            Dim IPCheck As New Ping
                            Dim PingSuccess As PingReply = IPCheck.Send(IP)
                            If PingSuccess.Status = IPStatus.Success Then ConnectionCorrect = True
                        Catch ex As Exception

                        End Try
                    End If
                    If (ConnectionCorrect) Then
                        Dim ConnStrValue As String = getConnStr(UserName, Pwd, IP, Port, SID, SIDasSERVICE)
                        Dim NewConn As OracleConnection = New OracleConnection(ConnStrValue)
                        If NewConn IsNot Nothing Then
                            Dim InstName As New ValisDbConnect
                            InstName.pOraConnMaster = NewConn
                            ' These setters write into My.Settings, and the Save below persists
                            ' them, so a successful build makes these credentials the defaults for
                            ' the settings-based overload and for later sessions.
                            InstName.DBLoginUser = UserName
                            InstName.DBLoginPwd = Pwd
                            InstName.DBConnIP = IP
                            InstName.DBConnPort = Port
                            InstName.DBSID = SID
                            InstName.DBSIDasSERVICE = SIDasSERVICE
                            My.Settings.Save()

                            ' The previous master is disposed before it is replaced; anyone still
                            ' holding the old instance now holds a disposed connection.
                            If (pSharedInstance IsNot Nothing AndAlso pSharedInstance.pOraConnMaster IsNot Nothing) Then pSharedInstance.pOraConnMaster.Dispose()
                            pSharedInstance = InstName
                            getDbConnMaster = InstName

                            ' Runs on the new instance while its master is still closed;
                            ' runSqlStatement opens it for the DDL and closes it again, so the
                            ' instance is handed back closed.
                            initOracleFunctions(InstName)
                        Else
                            If (outputErrMsg) Then MSGH.MessageAdd2("Error connecting to OracleDB", Nothing, MSGH.MsgTypes.All, False, Nothing)
                            If (outputMsgBox) Then MsgBox("Error connecting to OracleDB")
                            pSharedInstance = Nothing
                        End If
                    Else
                        If (outputErrMsg) Then MSGH.MessageAdd2("Error connecting to Valis-DB (IP:" & IP & ")", Nothing, MSGH.MsgTypes.All, False, Nothing)
                        If (outputMsgBox) Then MsgBox("Error connecting to Valis-DB (IP:" & IP & ")")
                        pSharedInstance = Nothing
                    End If
                Else
                    ' While the application is initialising, blank settings are logged as an
                    ' AutoErase message without a message box; otherwise they are reported as a
                    ' normal error, and as a box if requested.
                    If (Not UC_ValisMain.ValisIsInitializing) Then
                        If (outputErrMsg) Then MSGH.MessageAdd2("Error connecting to OracleDB (Database settings not valid)", Nothing, MSGH.MsgTypes.All, False, Nothing)
                        If (outputMsgBox) Then MsgBox("Error connecting to OracleDB (Database settings not valid)")
                    Else
                        If (outputErrMsg) Then MSGH.MessageAdd2("Error connecting to OracleDB (Database settings not valid)", Nothing, MSGH.MsgTypes.AutoErase, False, Nothing)
                    End If
                    pSharedInstance = Nothing
                End If
            Catch ex As Exception
                If (outputErrMsg) Then MSGH.MessageAdd2("Error connecting to OracleDB (2)", ex, MSGH.MsgTypes.All, False, Nothing)
                pSharedInstance = Nothing
            End Try
        End If
    End Function

    ''' <summary>
    ''' Executes one non-query statement and returns True, or logs the SQL with the exception and
    ''' returns False. With OraConnObj Nothing it uses the shared master. Whatever connection it
    ''' uses ends in its original state: one that was closed on entry, for example, is opened, used
    ''' and closed again in Finally, while one that was already open stays open.
    ''' </summary>
    Public Shared Function runSqlStatement(
                               ByVal SqlStr As String,
                               ByRef OraConnObj As OracleConnection) As Boolean

        runSqlStatement = True
        Dim OraCommand As OracleCommand = Nothing
        Dim DbConn As ValisDbConnect = Nothing
        Dim OraConnToUse As OracleConnection
        Dim OraConnHadBeenOpen As Boolean = False
        Try
            If (OraConnObj Is Nothing) Then
                ' No reset is requested, so a valid shared instance is reused. If this returns
                ' Nothing, the following property access throws and the catch turns that into a
                ' False result with a logged message.
                DbConn = getDbConnMaster(False, False, True)
                If DbConn.OraConnMaster.State <> ConnectionState.Open Then
                    OraConnHadBeenOpen = False
                    DbConn.OraConnMaster.Open()
                Else
                    OraConnHadBeenOpen = True
                End If
                OraConnToUse = DbConn.OraConnMaster
            Else
                OraConnToUse = OraConnObj
                If (OraConnToUse.State = ConnectionState.Open) Then
                    OraConnHadBeenOpen = True
                Else
                    OraConnToUse.Open()
                End If
                OraConnToUse = OraConnObj
            End If

            OraCommand = New OracleCommand(SqlStr, OraConnToUse)
            OraCommand.ExecuteNonQuery()
        Catch ex As Exception
            MSGH.MessageAdd2("Fehler bei SqlStatement: '" & SqlStr & "'", ex, MSGH.MsgTypes.All, False, Nothing)
            Return False
        Finally
            If (OraCommand IsNot Nothing) Then OraCommand.Dispose()
            ' Only connections this method opened itself are closed, so a caller's open
            ' connection, which may be in the middle of a transaction or temporary-table work, is
            ' left open.
            If (OraConnObj Is Nothing AndAlso Not OraConnHadBeenOpen) Then
                If (DbConn IsNot Nothing AndAlso DbConn.OraConnMaster IsNot Nothing AndAlso DbConn.OraConnMaster.State = ConnectionState.Open) Then
                    DbConn.OraConnMaster.Close()
                End If
            End If
            If (OraConnObj IsNot Nothing AndAlso Not OraConnHadBeenOpen AndAlso OraConnObj.State = ConnectionState.Open) Then OraConnObj.Close()
        End Try

    End Function

    ''' <summary>
    ''' Fetches the shared instance and leaves its master open, for use with getData2, which neither
    ''' opens nor closes the connection. Closing it afterwards is up to the caller. It returns
    ''' Nothing, after logging, when no valid instance can be obtained or opening fails.
    ''' </summary>
    Public Shared Function getData2_ConnOpen(
                                ByVal resetConnection As Boolean,
                                ByVal outputMsgBox As Boolean,
                                ByVal outputErrMsg As Boolean
                                ) As ValisDbConnect

        Dim DbInstance As ValisDbConnect = Nothing
        Dim DbConn As ValisDbConnect = Nothing
        Try
            DbConn = getDbConnMaster(resetConnection, outputMsgBox, outputErrMsg)
            If DbConn IsNot Nothing AndAlso DbConn.isValid Then
                If DbConn.OraConnMaster.State <> ConnectionState.Open Then
                    DbConn.OraConnMaster.Open()
                End If
                DbInstance = DbConn
            Else
                If (UC_ValisMain.ValisIsInitializing) Then
                    MSGH.MessageAdd2("Error getting connection To database", Nothing, MSGH.MsgTypes.AutoErase, False, Nothing)
                Else
                    MSGH.MessageAdd2("Error getting connection To database", Nothing, MSGH.MsgTypes.All, False, Nothing)
                End If
            End If
        Catch ex As Exception
            If (UC_ValisMain.pIsInitializing) Then
                MSGH.MessageAdd2("Connection To database failed (2)", ex, MSGH.MsgTypes.Initializing, False, Nothing)
            Else
                MSGH.MessageAdd2("Connection to database failed (2)", ex, MSGH.MsgTypes.All, False, Nothing)
            End If
        End Try

        Return DbInstance
    End Function
    ''' <summary>
    ''' Same loading and caching as getData, but on the master of the instance passed in, which must
    ''' already be open (see getData2_ConnOpen); it does not open or close it and does not run
    ''' initOracleFunctions. Because the cache is keyed only by SQL text, a query already loaded
    ''' through getData or getData3 under the same command ID is served from the cache whatever
    ''' connection is passed.
    ''' </summary>
    Public Shared Function getData2(
                                ByRef DbConn As ValisDbConnect,
                                ByVal SqlStr As String,
                                Optional ByVal EvalSpatialGeom As Boolean = False,
                                Optional ByVal convertVARRAY As Boolean = False,
                                Optional ByVal ReturnTableName As String = "",
                                Optional ByVal resetConnection As Boolean = False,
                                Optional ByVal outputMsgBox As Boolean = False,
                                Optional ByVal outputErrMsg As Boolean = True
                                ) As DataTable

        Dim ReturnValue As DataTable = Nothing

        ' Cache hit only when the cached command ID equals the current ValisCommandID and this
        ' exact SQL string was loaded before; the stored table is returned without touching the
        ' database.
        If (pCachedGetData_CommandID = HMapValis.VApplication.ValisCommandID) AndAlso (pCachedGetData IsNot Nothing) AndAlso pCachedGetData.ContainsKey(SqlStr) Then
            ReturnValue = pCachedGetData(SqlStr)
        Else
            ' A new command ID throws away the whole previous cache, so cached results live only
            ' as long as one command.
            If (pCachedGetData_CommandID <> HMapValis.VApplication.ValisCommandID) Then
                pCachedGetData_CommandID = HMapValis.VApplication.ValisCommandID
                pCachedGetData = New Dictionary(Of String, DataTable)
            End If

            Dim OraAdapt As Oracle.DataAccess.Client.OracleDataAdapter = Nothing
            Dim OraReader As Oracle.DataAccess.Client.OracleDataReader = Nothing
            Dim OraCommand2 As Oracle.DataAccess.Client.OracleCommand = Nothing
            Dim Ok As Boolean

            Try
                ' Strips trailing spaces and then trailing semicolons, which ODP.NET does not
                ' accept at the end of a plain statement. For "SELECT 1 ; " the first step gives
                ' "SELECT 1 ;" and the second "SELECT 1 ", so spaces before the semicolon remain,
                ' and the cache still keys on the untrimmed text.
                Dim SqlStrTrim As String = SqlStr.TrimEnd(" ").TrimEnd(";")

                Dim returnTable As New DataTable(ReturnTableName)

                ' The match is case-sensitive and anywhere in the statement text, including column
                ' names or literals. This branch builds the schema first and copies each row by
                ' hand; every other statement goes through DataTable.Load further down.
                If SqlStrTrim.Contains("_FLAECHE") Then 'Hot fix ... fehlender spatial-Index -> Daten werden mit üblicher Methode geladen
                    OraAdapt = New OracleDataAdapter(SqlStrTrim, DbConn.OraConnMaster)
                    If OraAdapt IsNot Nothing Then
                        ' FillSchema with SchemaType.Mapped only creates the columns and their
                        ' constraints from the statement's metadata; no rows are fetched here, the
                        ' reader below fetches them.
                        OraAdapt.FillSchema(returnTable, SchemaType.Mapped)

                        Dim SdoColName As String = ""
                        If (EvalSpatialGeom) Then
                            Debug.Print("EvalSpatialGeom not implemented (ValisDbConnect.getData (1))")
                            If (outputErrMsg) Then MSGH.MessageAdd2("'EvalSpatialGeom' nicht unterstützt", Nothing, MSGH.MsgTypes.All, False, Nothing)
                        End If

                        Dim listVarrays As List(Of String) = Nothing
                        If (convertVARRAY) Then
                            listVarrays = New List(Of String)
                            For Each col As DataColumn In returnTable.Columns
                                ' Array-typed columns, such as those mapped to Double() or
                                ' Integer(), are turned into String columns before any row is
                                ' added and recorded by name, so the row loop can later join their
                                ' elements into text.
                                If (col.DataType.BaseType.Equals(GetType(Array))) Then
                                    col.DataType = GetType(String) 'Make string column to combine values
                                    listVarrays.Add(col.ColumnName)
                                End If
                            Next
                        End If

                        OraCommand2 = New OracleCommand(SqlStrTrim, DbConn.OraConnMaster)
                        OraReader = OraCommand2.ExecuteReader
                        Do While OraReader.Read
                            ' One object array per reader row, filled by position; ordinal i of
                            ' the reader lines up with column i of the table because the schema
                            ' and the reader come from the same statement.
                            Dim NewRowData(returnTable.Columns.Count - 1) As Object
                            Dim ValSDO As HMapValisDbConnector.TORTERIOOraDefs.SdoGeometry = Nothing
                            For i = 0 To returnTable.Columns.Count - 1
                                Try
                                    Dim ColName As String = returnTable.Columns(i).ColumnName
                                    ' Any ReadOnly flag set by FillSchema is cleared before values
                                    ' are placed into the new row.
                                    If (returnTable.Columns(i).ReadOnly) Then returnTable.Columns(i).ReadOnly = False
                                    Select Case ColName
                                        Case SdoColName
                                            ValSDO = CType(OraReader.Item(i), HMapValisDbConnector.TORTERIOOraDefs.SdoGeometry)
                                            NewRowData(i) = OraReader.Item(i)

                                        Case ColumnName_TORTERIOSpatialObject
                                            Debug.Print("EvalSpatialGeom not implemented (ValisDbConnect.getData (2))")
                                        Case Else
                                            ' For recorded array columns the elements are joined
                                            ' with commas, e.g. an Integer() of 3, 7 and 12
                                            ' becomes "3,7,12"; a Nothing value stays Nothing, any
                                            ' other value type is stored unchanged, and a read
                                            ' error leaves the cell Nothing.
                                            If (convertVARRAY AndAlso listVarrays.Contains(ColName)) Then
                                                Dim Val As Object = Nothing
                                                Try
                                                    Val = OraReader.Item(i)
                                                    If (Val Is Nothing) Then
                                                        NewRowData(i) = Nothing
                                                    Else
                                                        If (TypeOf (Val) Is Double()) Then
                                                            NewRowData(i) = String.Join(",", TryCast(Val, Double()))
                                                        ElseIf (TypeOf (Val) Is Integer()) Then
                                                            NewRowData(i) = String.Join(",", TryCast(Val, Integer()))
                                                        Else
                                                            NewRowData(i) = Val
                                                        End If
                                                    End If
                                                Catch ex As Exception
                                                    NewRowData(i) = Nothing
                                                End Try
                                            Else
                                                ' Other columns go through getValueFromReader, which
                                                ' yields Nothing instead of throwing when the
                                                ' provider cannot convert the value.
                                                NewRowData(i) = getValueFromReader(OraReader, i)
                                            End If
                                    End Select

                                Catch ex As Exception
                                    ' A failure in one column empties only that cell; the row is
                                    ' still added with the remaining values.
                                    NewRowData(i) = Nothing
                                End Try
                            Next

                            returnTable.Rows.Add(NewRowData)
                            ValSDO = Nothing
                        Loop
                    Else
                        MSGH.MessageAdd2("Connection To database failed (3)", Nothing, MSGH.MsgTypes.All, False, Nothing)
                    End If
                Else 'Call with same function
                    ' Without the special substring, DataTable.Load builds the columns and rows
                    ' straight from the reader, so VARRAY conversion and the spatial-column
                    ' handling do not apply on this path.
                    Dim IsVc As Boolean = False, IsVcStr As Boolean = True
                    OraCommand2 = New OracleCommand(SqlStrTrim, DbConn.OraConnMaster)
                    OraReader = OraCommand2.ExecuteReader
                    returnTable.Load(OraReader)
                End If

                ReturnValue = returnTable

            Catch ex As Exception
                ' The same failure is logged with the Initializing message type while the
                ' application is initialising, and as a normal message otherwise; in both cases
                ' ReturnValue stays Nothing.
                If (UC_ValisMain.pIsInitializing) Then
                    MSGH.MessageAdd2("Connection To database failed (2)" & vbNewLine & "SqlStr: " & SqlStr, ex, MSGH.MsgTypes.Initializing, False, Nothing)
                Else
                    MSGH.MessageAdd2("Connection to database failed (2)" & vbNewLine & "SqlStr: " & SqlStr, ex, MSGH.MsgTypes.All, False, Nothing)
                End If
            Finally
                ' Command, reader and adapter are released here in every case; the connection
                ' itself is left as it was.
                If (OraCommand2 IsNot Nothing) Then OraCommand2.Dispose()
                If (OraReader IsNot Nothing) Then OraReader.Dispose()
                If (OraAdapt IsNot Nothing) Then OraAdapt.Dispose()
            End Try
            ' Only successful results are cached, so a failed query is tried again on the next
            ' call. An empty table counts as success and is cached.
            If (ReturnValue IsNot Nothing) Then pCachedGetData.Add(SqlStr, ReturnValue)
        End If

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Variant of getData2 that takes a raw OracleConnection, which must already be open; it does
    ''' not open, close or initialise it and shares the same SQL-keyed cache as getData and
    ''' getData2.
    ''' </summary>
    Public Shared Function getData3(
                                ByRef DbConn As Oracle.DataAccess.Client.OracleConnection,
                                ByVal SqlStr As String,
                                Optional ByVal EvalSpatialGeom As Boolean = False,
                                Optional ByVal convertVARRAY As Boolean = False,
                                Optional ByVal ReturnTableName As String = "",
                                Optional ByVal resetConnection As Boolean = False,
                                Optional ByVal outputMsgBox As Boolean = False,
                                Optional ByVal outputErrMsg As Boolean = True
                                ) As DataTable

        Dim ReturnValue As DataTable = Nothing

        If (pCachedGetData_CommandID = HMapValis.VApplication.ValisCommandID) AndAlso (pCachedGetData IsNot Nothing) AndAlso pCachedGetData.ContainsKey(SqlStr) Then
            ReturnValue = pCachedGetData(SqlStr)
        Else
            If (pCachedGetData_CommandID <> HMapValis.VApplication.ValisCommandID) Then
                pCachedGetData_CommandID = HMapValis.VApplication.ValisCommandID
                pCachedGetData = New Dictionary(Of String, DataTable)
            End If

            Dim OraAdapt As Oracle.DataAccess.Client.OracleDataAdapter = Nothing
            Dim OraReader As Oracle.DataAccess.Client.OracleDataReader = Nothing
            Dim OraCommand2 As Oracle.DataAccess.Client.OracleCommand = Nothing
            Dim Ok As Boolean

            Try
                Dim SqlStrTrim As String = SqlStr.TrimEnd(" ").TrimEnd(";")

                Dim returnTable As New DataTable(ReturnTableName)

                If SqlStrTrim.Contains("_FLAECHE") Then 'Hot fix ... fehlender spatial-Index -> Daten werden mit üblicher Methode geladen
                    OraAdapt = New OracleDataAdapter(SqlStrTrim, DbConn)
                    If OraAdapt IsNot Nothing Then
                        OraAdapt.FillSchema(returnTable, SchemaType.Mapped)

                        Dim SdoColName As String = ""
                        If (EvalSpatialGeom) Then
                            Debug.Print("EvalSpatialGeom not implemented (ValisDbConnect.getData (1))")
                            If (outputErrMsg) Then MSGH.MessageAdd2("'EvalSpatialGeom' nicht unterstützt", Nothing, MSGH.MsgTypes.All, False, Nothing)
                        End If

                        Dim listVarrays As List(Of String) = Nothing
                        If (convertVARRAY) Then
                            listVarrays = New List(Of String)
                            For Each col As DataColumn In returnTable.Columns
                                If (col.DataType.BaseType.Equals(GetType(Array))) Then
                                    col.DataType = GetType(String) 'Make string column to combine values
                                    listVarrays.Add(col.ColumnName)
                                End If
                            Next
                        End If

                        OraCommand2 = New OracleCommand(SqlStrTrim, DbConn)
                        OraReader = OraCommand2.ExecuteReader
                        Do While OraReader.Read
                            Dim NewRowData(returnTable.Columns.Count - 1) As Object
                            Dim ValSDO As HMapValisDbConnector.TORTERIOOraDefs.SdoGeometry = Nothing
                            For i = 0 To returnTable.Columns.Count - 1
                                Try
                                    Dim ColName As String = returnTable.Columns(i).ColumnName
                                    If (returnTable.Columns(i).ReadOnly) Then returnTable.Columns(i).ReadOnly = False
                                    Select Case ColName
                                        Case SdoColName
                                            ValSDO = CType(OraReader.Item(i), HMapValisDbConnector.TORTERIOOraDefs.SdoGeometry)
                                            NewRowData(i) = OraReader.Item(i)

                                        Case ColumnName_TORTERIOSpatialObject
                                            Debug.Print("EvalSpatialGeom not implemented (ValisDbConnect.getData (2))")
                                        Case Else
                                            If (convertVARRAY AndAlso listVarrays.Contains(ColName)) Then
                                                Dim Val As Object = Nothing
                                                Try
                                                    Val = OraReader.Item(i)
                                                    If (Val Is Nothing) Then
                                                        NewRowData(i) = Nothing
                                                    Else
                                                        If (TypeOf (Val) Is Double()) Then
                                                            NewRowData(i) = String.Join(",", TryCast(Val, Double()))
                                                        ElseIf (TypeOf (Val) Is Integer()) Then
                                                            NewRowData(i) = String.Join(",", TryCast(Val, Integer()))
                                                        Else
                                                            NewRowData(i) = Val
                                                        End If
                                                    End If
                                                Catch ex As Exception
                                                    NewRowData(i) = Nothing
                                                End Try
                                            Else
                                                NewRowData(i) = getValueFromReader(OraReader, i)
                                            End If
                                    End Select

                                Catch ex As Exception
                                    NewRowData(i) = Nothing
                                End Try
                            Next

                            returnTable.Rows.Add(NewRowData)
                            ValSDO = Nothing
                        Loop
                    Else
                        MSGH.MessageAdd2("Connection To database failed (3)", Nothing, MSGH.MsgTypes.All, False, Nothing)
                    End If
                Else 'Call with same function
                    Dim IsVc As Boolean = False, IsVcStr As Boolean = True
                    OraCommand2 = New OracleCommand(SqlStrTrim, DbConn)
                    OraReader = OraCommand2.ExecuteReader
                    returnTable.Load(OraReader)
                End If

                ReturnValue = returnTable

            Catch ex As Exception
                If (UC_ValisMain.pIsInitializing) Then
                    MSGH.MessageAdd2("Connection To database failed (2)" & vbNewLine & "SqlStr: " & SqlStr, ex, MSGH.MsgTypes.Initializing, False, Nothing)
                Else
                    MSGH.MessageAdd2("Connection to database failed (2)" & vbNewLine & "SqlStr: " & SqlStr, ex, MSGH.MsgTypes.All, False, Nothing)
                End If
            Finally
                If (OraCommand2 IsNot Nothing) Then OraCommand2.Dispose()
                If (OraReader IsNot Nothing) Then OraReader.Dispose()
                If (OraAdapt IsNot Nothing) Then OraAdapt.Dispose()
            End Try
            If (ReturnValue IsNot Nothing) Then pCachedGetData.Add(SqlStr, ReturnValue)
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Main query entry point: on a cache miss it obtains the shared instance, opens its master,
    ''' makes sure the helper function exists, loads the rows into a DataTable named ReturnTableName
    ''' and closes the master in Finally. It returns Nothing after logging when no connection is
    ''' available or the query fails.
    ''' </summary>
    Public Shared Function getData(
                                ByVal SqlStr As String,
                                Optional ByVal EvalSpatialGeom As Boolean = False,
                                Optional ByVal convertVARRAY As Boolean = False,
                                Optional ByVal ReturnTableName As String = "",
                                Optional ByVal resetConnection As Boolean = False,
                                Optional ByVal outputMsgBox As Boolean = False,
                                Optional ByVal outputErrMsg As Boolean = True
                                ) As DataTable

        Dim ReturnValue As DataTable = Nothing

        If (pCachedGetData_CommandID = HMapValis.VApplication.ValisCommandID) AndAlso (pCachedGetData IsNot Nothing) AndAlso pCachedGetData.ContainsKey(SqlStr) Then
            ReturnValue = pCachedGetData(SqlStr)
        Else
            If (pCachedGetData_CommandID <> HMapValis.VApplication.ValisCommandID) Then
                pCachedGetData_CommandID = HMapValis.VApplication.ValisCommandID
                pCachedGetData = New Dictionary(Of String, DataTable)
            End If

            Dim DbConn As ValisDbConnect = Nothing
            Dim OraAdapt As OracleDataAdapter = Nothing
            Dim OraReader As OracleDataReader = Nothing
            Dim OraCommand2 As OracleCommand = Nothing
            Dim Ok As Boolean

            Try
                DbConn = getDbConnMaster(resetConnection, outputMsgBox, outputErrMsg)
                If DbConn IsNot Nothing AndAlso DbConn.isValid Then
                    If DbConn.OraConnMaster.State <> ConnectionState.Open Then
                        DbConn.OraConnMaster.Open()
                    End If
                    ' Called on every uncached query; initOracleFunctions compares the host with
                    ' the last one it initialised, so after the first success for a host this does
                    ' not reach the database.
                    initOracleFunctions(DbConn)

                    Dim SqlStrTrim As String = SqlStr.TrimEnd(" ").TrimEnd(";")

                    Dim returnTable As New DataTable(ReturnTableName)

                    If SqlStrTrim.Contains("_FLAECHE") Then 'Hot fix ... fehlender spatial-Index -> Daten werden mit üblicher Methode geladen
                        OraAdapt = New OracleDataAdapter(SqlStrTrim, DbConn.OraConnMaster)
                        If OraAdapt IsNot Nothing Then
                            OraAdapt.FillSchema(returnTable, SchemaType.Mapped)

                            Dim SdoColName As String = ""
                            If (EvalSpatialGeom) Then
                                Debug.Print("EvalSpatialGeom not implemented (ValisDbConnect.getData (1))")
                                If (outputErrMsg) Then MSGH.MessageAdd2("'EvalSpatialGeom' nicht unterstützt", Nothing, MSGH.MsgTypes.All, False, Nothing)
                            End If

                            Dim listVarrays As List(Of String) = Nothing
                            If (convertVARRAY) Then
                                listVarrays = New List(Of String)
                                For Each col As DataColumn In returnTable.Columns
                                    If (col.DataType.BaseType.Equals(GetType(Array))) Then
                                        col.DataType = GetType(String) 'Make string column to combine values
                                        listVarrays.Add(col.ColumnName)
                                    End If
                                Next
                            End If

                            OraCommand2 = New OracleCommand(SqlStrTrim, DbConn.OraConnMaster)
                            OraReader = OraCommand2.ExecuteReader
                            Do While OraReader.Read
                                Dim NewRowData(returnTable.Columns.Count - 1) As Object
                                Dim ValSDO As HMapValisDbConnector.TORTERIOOraDefs.SdoGeometry = Nothing
                                For i = 0 To returnTable.Columns.Count - 1
                                    Try
                                        Dim ColName As String = returnTable.Columns(i).ColumnName
                                        If (returnTable.Columns(i).ReadOnly) Then returnTable.Columns(i).ReadOnly = False
                                        Select Case ColName
                                            Case SdoColName
                                                ValSDO = CType(OraReader.Item(i), HMapValisDbConnector.TORTERIOOraDefs.SdoGeometry)
                                                NewRowData(i) = OraReader.Item(i)

                                            Case ColumnName_TORTERIOSpatialObject
                                                Debug.Print("EvalSpatialGeom not implemented (ValisDbConnect.getData (2))")
                                            Case Else
                                                If (convertVARRAY AndAlso listVarrays.Contains(ColName)) Then
                                                    Dim Val As Object = Nothing
                                                    Try
                                                        Val = OraReader.Item(i)
                                                        If (Val Is Nothing) Then
                                                            NewRowData(i) = Nothing
                                                        Else
                                                            If (TypeOf (Val) Is Double()) Then
                                                                NewRowData(i) = String.Join(",", TryCast(Val, Double()))
                                                            ElseIf (TypeOf (Val) Is Integer()) Then
                                                                NewRowData(i) = String.Join(",", TryCast(Val, Integer()))
                                                            Else
                                                                NewRowData(i) = Val
                                                            End If
                                                        End If
                                                    Catch ex As Exception
                                                        NewRowData(i) = Nothing
                                                    End Try
                                                Else
                                                    NewRowData(i) = getValueFromReader(OraReader, i)
                                                End If
                                        End Select

                                    Catch ex As Exception
                                        NewRowData(i) = Nothing
                                    End Try
                                Next

                                returnTable.Rows.Add(NewRowData)
                                ValSDO = Nothing
                            Loop
                        Else
                            MSGH.MessageAdd2("Connection To database failed (3)", Nothing, MSGH.MsgTypes.All, False, Nothing)
                        End If
                    Else 'Call with same function
                        Dim IsVc As Boolean = False, IsVcStr As Boolean = True
                        OraCommand2 = New OracleCommand(SqlStrTrim, DbConn.OraConnMaster)
                        OraReader = OraCommand2.ExecuteReader
                        returnTable.Load(OraReader)
                    End If

                    ' Both loading paths end up here; a valid connection whose query ran always
                    ' yields a table, possibly with zero rows.
                    ReturnValue = returnTable
                Else
                    If (UC_ValisMain.ValisIsInitializing) Then
                        MSGH.MessageAdd2("Error getting connection To database", Nothing, MSGH.MsgTypes.AutoErase, False, Nothing)
                    Else
                        MSGH.MessageAdd2("Error getting connection To database", Nothing, MSGH.MsgTypes.All, False, Nothing)
                    End If
                End If

            Catch ex As Exception
                If (UC_ValisMain.pIsInitializing) Then
                    MSGH.MessageAdd2("Connection To database failed (2)" & vbNewLine & "SqlStr: " & SqlStr, ex, MSGH.MsgTypes.Initializing, False, Nothing)
                Else
                    MSGH.MessageAdd2("Connection to database failed (2)" & vbNewLine & "SqlStr: " & SqlStr, ex, MSGH.MsgTypes.All, False, Nothing)
                End If
            Finally
                If (OraCommand2 IsNot Nothing) Then OraCommand2.Dispose()
                If (OraReader IsNot Nothing) Then OraReader.Dispose()
                If (OraAdapt IsNot Nothing) Then OraAdapt.Dispose()

                ' The master is closed whenever it is open, regardless of whether it was already
                ' open when this method was entered, so a connection kept open through
                ' getData2_ConnOpen is closed by any getData cache miss.
                If (DbConn IsNot Nothing AndAlso DbConn.OraConnMaster IsNot Nothing AndAlso DbConn.OraConnMaster.State = ConnectionState.Open) Then
                    DbConn.OraConnMaster.Close()
                End If
            End Try
            If (ReturnValue IsNot Nothing) Then pCachedGetData.Add(SqlStr, ReturnValue)
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Hidden from the debugger and stepped over, so the expected conversion exceptions swallowed
    ''' inside do not interrupt a debugging session.
    ''' </summary>
    <DebuggerHidden>
    <DebuggerStepThrough>
    Private Shared Function getValueFromReader(
                            ByRef Reader As OracleDataReader,
                            ByVal Index As Integer
                            ) As Object

        ' Stays Nothing when the indexer throws; the cell is then filled with Nothing when the row
        ' is added.
        Dim ReturnValue As Object = Nothing
        Try
            ReturnValue = Reader(Index)
        Catch ex As Exception
            ' Ignore execption -> this occurs if the oracle value is something like "Long-Value" instead of "Int". .. .Data column is empty
            '    -> (just leaving default .net type value setting will be ok)
        End Try
        getValueFromReader = ReturnValue
    End Function

    ''' <summary>
    ''' Returns the column names of one table of the current schema from USER_TAB_COLUMNS,
    ''' optionally in upper case. The table name must match the dictionary exactly, which for
    ''' unquoted Oracle identifiers means upper case, and single quotes are doubled, so O'X becomes
    ''' 'O''X'. It returns Nothing, not an empty list, when no column is found or the query fails.
    ''' </summary>
    Public Shared Function getTableColumns(
                        ByVal TableName As String,
                        ByVal toUpper As Boolean,
                        ByVal outputMsgBox As Boolean,
                        ByVal outputErrMsg As Boolean
                        ) As List(Of String)

        Dim ReturnValue As New List(Of String)

        Dim Sql As String = "SELECT column_name FROM USER_TAB_COLUMNS WHERE table_name = '" & Replace(TableName, "'", "''") & "'"
        ' Goes through getData, so the same table name asked for twice within one command is
        ' served from the cache.
        Dim Dt As DataTable = getData(Sql, False, False, "COLUMNS", False, outputMsgBox, outputErrMsg)
        If (Dt IsNot Nothing) Then
            For Each Row As DataRow In Dt.Rows
                If (toUpper) Then
                    ReturnValue.Add(Row("column_name").ToString.ToUpper)
                Else
                    ReturnValue.Add(Row("column_name").ToString)
                End If
            Next
        End If

        If (ReturnValue IsNot Nothing AndAlso ReturnValue.Count = 0) Then ReturnValue = Nothing

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Returns the first two underscore-separated parts of the row's table name plus a trailing
    ''' underscore, e.g. "V_12_ROHR" gives "V_12_". A table name with no underscore makes the second
    ''' index throw.
    ''' </summary>
    Friend Shared Function getTablePrefix(ByRef Row As DataRow) As String
        Return getTablePrefix(Row.Table)
    End Function
    Friend Shared Function getTablePrefix(ByRef TB As DataTable) As String
        Dim TableName As String = TB.TableName
        Dim TableNameSplit As String() = TableName.Split("_")
        Return TableNameSplit(0) & "_" & TableNameSplit(1) & "_"
    End Function

    ''' <summary>
    ''' Loads the rows of JoinTableName whose IDColNameJoin matches the IDs in SourceTable's
    ''' IDColNameSource column. The IDs are written to a session temporary table with one
    ''' array-bound insert and then inner-joined. It returns Nothing when nothing was inserted,
    ''' nothing matched or anything failed. The connection passed in must already be open, because
    ''' nothing here opens it; with Multitasking a clone connection is opened instead and closed
    ''' again afterwards.
    ''' </summary>
    Friend Shared Function getDbContentByID(
                            ByVal SourceTable As DataTable,
                            ByVal IDColNameSource As String,
                            ByVal JoinTableName As String,
                            ByVal IDColNameJoin As String,
                            ByRef OraConnObj As OracleConnection,
                            Optional ByVal Multitasking As Boolean = False
                            ) As DataTable

        Dim ReturnTable As DataTable = Nothing
        Dim OraCommand As OracleCommand = Nothing
        Dim OraDataAdapter As OracleDataAdapter = Nothing

        Dim DbOraToUse As OracleConnection = Nothing
        Try

            DbOraToUse = OraConnObj
            If (Multitasking) Then
                ' The clone uses the saved settings and needs the shared master to exist; if
                ' getOraConnClone returns Nothing, the next command fails and the catch returns
                ' Nothing.
                DbOraToUse = getOraConnClone(
                                    My.Settings.VALIS_ORA_LoginUser,
                                    My.Settings.VALIS_ORA_LoginPwd,
                                    My.Settings.VALIS_ORA_ConnIP,
                                    My.Settings.VALIS_ORA_ConnPort,
                                    My.Settings.VALIS_ORA_SID,
                                    My.Settings.VALIS_ORA_SIDasSERVICE)
            End If

            ' Each source table gets its own temporary table. Created as a global temporary table
            ' with ON COMMIT PRESERVE ROWS, its rows belong to the current session and survive
            ' commits, so it is truncated first to keep IDs from an earlier call in the same
            ' session out of this join.
            Dim TBName As String = "ISHTEMP_" & SourceTable.TableName
            If (verifyTemporaryTableExists(TBName, DbOraToUse)) Then
                truncateTemporaryTable(TBName, DbOraToUse)
            Else
                createTemporaryTable(TBName, DbOraToUse)
            End If

            Dim ExecNonQueryCount As Integer = -1
            Using CommandInsert As New OracleCommand("INSERT INTO " & TBName & " (ID) VALUES (:" & IDColNameSource & ")", DbOraToUse)
                Dim ParamID = New OracleParameter(IDColNameSource, OracleDbType.Int64)
                ' Every ID is read with Field(Of Long), so the source column must hold Int64
                ' values and no DBNull. Together with ArrayBindCount equal to the row count, one
                ' ExecuteNonQuery inserts all IDs in a single round trip.
                ParamID.Value = (From myrow In SourceTable Select myrow.Field(Of Long)(IDColNameSource)).ToArray
                CommandInsert.Parameters.Add(ParamID)
                CommandInsert.ArrayBindCount = SourceTable.Rows.Count
                ExecNonQueryCount = CommandInsert.ExecuteNonQuery()
            End Using

            ' With array binding ExecuteNonQuery reports the total number of inserted rows; zero
            ' skips the join and leaves the result Nothing.
            If (ExecNonQueryCount > 0) Then
                ' Being a plain inner join, duplicate IDs multiply the result: if ID 5 appears
                ' twice in the source, each matching row of the join table comes back twice.
                Dim SqlStr As String = "SELECT t2.* FROM " & TBName & " t1 INNER JOIN " & JoinTableName & " t2 ON t1.ID = t2." & IDColNameJoin
                OraDataAdapter = New OracleDataAdapter(SqlStr, DbOraToUse)
                If (OraDataAdapter IsNot Nothing) Then
                    Dim ReturnTable2 As New DataTable
                    ReturnTable2.TableName = JoinTableName
                    OraDataAdapter.Fill(ReturnTable2)
                    ' An empty join result is returned as Nothing, not as an empty table, so
                    ' callers only need to test for Nothing.
                    If (ReturnTable2 IsNot Nothing AndAlso ReturnTable2.Rows.Count > 0) Then ReturnTable = ReturnTable2
                End If
            End If

            ' The clone is closed on the normal path here and in the catch on errors, so it is
            ' released on both paths; closeOraConnClone also deregisters it.
            If (Multitasking) Then closeOraConnClone(DbOraToUse)

        Catch ex As Exception
            If (Multitasking) Then closeOraConnClone(DbOraToUse)
            MSGH.MessageAdd2("Fehler bei Anlegen/Füllen Temporärtabelle mit ID-Werten.", ex, MSGH.MsgTypes.All, False, Nothing)
            ReturnTable = Nothing
        Finally
            If (OraDataAdapter IsNot Nothing) Then OraDataAdapter.Dispose()
            If (OraCommand IsNot Nothing) Then OraCommand.Dispose()
        End Try

        Return ReturnTable
    End Function

    ''' <summary>
    ''' Same temporary-table join for an Integer array, always using the temporary table
    ''' ISHTEMP_IDValArr and the caller's connection, which must be open. There is no clone option,
    ''' so concurrent calls on one session would share that table.
    ''' </summary>
    Friend Shared Function getDbContentByID(
                            ByVal IDValArr As Integer(),
                            ByVal JoinTableName As String,
                            ByVal IDColNameJoin As String,
                            ByRef OraConnObj As OracleConnection
                            ) As DataTable

        Dim ReturnTable As DataTable = Nothing

        Dim DbConn As ValisDbConnect = Nothing
        Dim OraCommand As OracleCommand = Nothing
        Dim OraDataAdapter As OracleDataAdapter = Nothing
        Try
            Dim TBName As String = "ISHTEMP_IDValArr"
            Dim ColName As String = "ID"

            ' --- Create TempTable if not exists
            If (verifyTemporaryTableExists(TBName, OraConnObj)) Then
                truncateTemporaryTable(TBName, OraConnObj)
            Else
                createTemporaryTable(TBName, OraConnObj)
            End If

            Dim ExecNonQueryCount As Integer = -1
            Using CommandInsert As New OracleCommand("INSERT INTO " & TBName & " (" & ColName & ") VALUES (:" & ColName & ")", OraConnObj)
                Dim Param = New OracleParameter(ColName, OracleDbType.Int64)
                Param.Value = IDValArr.ToArray
                CommandInsert.Parameters.Add(Param)
                ' Every array element becomes one inserted row; the Integer values are bound to an
                ' Int64 parameter.
                CommandInsert.ArrayBindCount = IDValArr.Length
                ExecNonQueryCount = CommandInsert.ExecuteNonQuery()
            End Using

            If (ExecNonQueryCount > 0) Then
                Dim SqlStr As String = "SELECT t2.* FROM " & TBName & " t1 INNER JOIN " & JoinTableName & " t2 ON t1." & ColName & " = t2." & IDColNameJoin
                OraDataAdapter = New OracleDataAdapter(SqlStr, OraConnObj)
                If (OraDataAdapter IsNot Nothing) Then
                    Dim ReturnTable2 As New DataTable
                    ReturnTable2.TableName = JoinTableName
                    OraDataAdapter.Fill(ReturnTable2)
                    If (ReturnTable2 IsNot Nothing AndAlso ReturnTable2.Rows.Count > 0) Then ReturnTable = ReturnTable2
                End If
            End If

        Catch ex As Exception
            MSGH.MessageAdd2("Fehler bei Anlegen/Füllen Temporärtabelle mit ID-Werten.", ex, MSGH.MsgTypes.All, False, Nothing)
            ReturnTable = Nothing
        Finally
            If (OraDataAdapter IsNot Nothing) Then OraDataAdapter.Dispose()
            If (OraCommand IsNot Nothing) Then OraCommand.Dispose()
        End Try

        Return ReturnTable
    End Function

    ''' <summary>
    ''' Tests for the table in USER_TABLES with a bound parameter. The name is upper-cased because
    ''' Oracle stores unquoted identifiers in upper case. Exceptions are not caught here; they reach
    ''' the caller's handler.
    ''' </summary>
    Private Shared Function verifyTemporaryTableExists(
                            ByVal TableName As String,
                            ByRef DbConn As OracleConnection
                            ) As Boolean

        verifyTemporaryTableExists = True


        Dim SqlCheckExists As String = "SELECT COUNT(*) FROM USER_TABLES WHERE TABLE_NAME = :TableName"
        Using cmd As New OracleCommand(SqlCheckExists, DbConn)
            cmd.Parameters.Add("TableName", OracleDbType.Varchar2).Value = TableName.ToUpper()
            Dim count As Integer = Convert.ToInt32(cmd.ExecuteScalar())
            verifyTemporaryTableExists = count > 0
        End Using

    End Function

    ''' <summary>
    ''' Creates the per-session ID table with a single NUMBER column named ID, matching the column
    ''' the getDbContentByID inserts and joins use. It returns True whenever the DDL does not throw;
    ''' exceptions go to the caller.
    ''' </summary>
    Private Shared Function createTemporaryTable(
                            ByVal TableName As String,
                            ByRef DbConn As OracleConnection
                            ) As Boolean

        createTemporaryTable = True

        Dim ColName As String = "ID"
        Dim SqlCreate As String = "CREATE Global TEMPORARY TABLE " & TableName & " (" & ColName & " NUMBER) On COMMIT PRESERVE ROWS"
        Using cmd As New OracleCommand(SqlCreate, DbConn)
            cmd.CommandType = CommandType.Text
            cmd.ExecuteNonQuery()
        End Using

    End Function
    ''' <summary>
    ''' TRUNCATE empties the table in one DDL statement, not a row-by-row delete; exceptions go to
    ''' the caller.
    ''' </summary>
    Private Shared Function truncateTemporaryTable(
                            ByVal TableName As String,
                            ByRef DbConn As OracleConnection
                            ) As Boolean

        truncateTemporaryTable = True

        Dim SqlTrunc As String = "TRUNCATE TABLE " & TableName
        Using cmd As New OracleCommand(SqlTrunc, DbConn)
            cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Host IP for which the helper function was last created successfully; only the IP is
    ''' compared, so switching user or SID on the same host does not recreate the function.
    ''' </summary>
    Private Shared lastOracleIpInitialized As String = ""
    ''' <summary>
    ''' Creates or replaces a database function that returns the element count of a VARRAY_LONG
    ''' argument, once per host. runSqlStatement gets the master explicitly, so the master ends up
    ''' open or closed exactly as before. The IP is recorded only after success, so a failed
    ''' creation is retried on the next call.
    ''' </summary>
    Private Shared Sub initOracleFunctions(
                            ByRef DbConn As ValisDbConnect
                            )

        Try
            If (DbConn.DBConnIP <> lastOracleIpInitialized) Then
                Dim CreateFct As String
                CreateFct = "CREATE or REPLACE function TORTERIO_GET_ArrayCount(arr in VARRAY_LONG) return number Is begin"
                CreateFct &= vbNewLine & "     Return arr.count;"
                CreateFct &= vbNewLine & "End TORTERIO_GET_ArrayCount;"
                If runSqlStatement(CreateFct, DbConn.OraConnMaster) Then
                    lastOracleIpInitialized = DbConn.DBConnIP
                End If
            End If
        Catch ex As Exception
            MSGH.MessageAdd2("Fehler bei Initialisierung globaler Oracle Einstellungen", Nothing, MSGH.MsgTypes.All, False, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the grid, loads the query through getData with VARRAY conversion on, binds the result
    ''' and inserts a DGVTextBoxColumn for each result column the grid did not generate itself. It
    ''' returns False after logging when anything fails, including a Nothing result, and resumes
    ''' layout in every case.
    ''' </summary>
    Friend Shared Function fillDGV(
                                SqlStr As String,
                                ByRef DestDGV As DataGridView,
                                ReturnTableName As String,
                                ResetConnection As Boolean,
                                outputMsgBox As Boolean,
                                outputErrMsg As Boolean
                               ) As Boolean

        Try
            DestDGV.SuspendLayout()
            ' Unbinding before clearing Rows and Columns keeps the grid from complaining about
            ' clearing rows of a data-bound grid and drops the columns generated for the previous
            ' result.
            DestDGV.DataSource = Nothing
            DestDGV.Rows.Clear()
            DestDGV.Columns.Clear()

            Dim DbAdapt As System.Data.IDbDataAdapter = Nothing
            Dim DbReader As System.Data.IDataReader = Nothing
            Dim ResultTable As DataTable = ValisDbConnect.getData(SqlStr, False, True, ReturnTableName, ResetConnection, outputMsgBox, outputErrMsg)

            With DestDGV
                .AutoGenerateColumns = True
                .DataSource = ResultTable
                With .Columns
                    Dim ColInsertIndex = 0
                    For Each SqlCol As DataColumn In ResultTable.Columns
                        ' The insert index advances for every result column, generated or not, so
                        ' inserted columns keep their position from the DataTable: with columns A,
                        ' B, C where only B was not generated, B is inserted at index 1.
                        If Not .Contains(SqlCol.ColumnName) Then
                            DestDGV.Columns.Insert(ColInsertIndex, New DGVTextBoxColumn(SqlCol))
                        End If
                        ColInsertIndex += 1
                    Next
                End With
                ' Turning auto-generation off and binding again keeps the column set that now
                ' exists, including the inserted columns, instead of regenerating it.
                .AutoGenerateColumns = False

                .DataSource = Nothing
                .DataSource = ResultTable
            End With
            Return True
        Catch ex As Exception
            MSGH.MessageAdd2("Error filling DataGridView", Nothing, MSGH.MsgTypes.All, False, Nothing)
            Return False
        Finally
            DestDGV.ResumeLayout()
        End Try
    End Function

    ''' <summary>
    ''' Runs three data checks over every table returned for the current database ID, gathers a
    ''' heading and one line per hit into a text report, writes it to a temporary .txt file and
    ''' opens it in Notepad. Any exception logs a message and stops the whole run before the file is
    ''' written; new messages are shown at the end.
    ''' </summary>
    Public Shared Sub DbTest()

        Dim Str1 As String
        Dim MsgLastID As Long = MSGH.MessagesLastID(MSGH.MsgTypes.All)
        Dim DbConn As ValisDbConnect = getDbConnMaster(False, False, False)
        ' GetTempFileName creates an empty .tmp file; the report goes to the same path with .txt,
        ' which is a separate file.
        Dim FilePath As String = My.Computer.FileSystem.GetTempFileName().Replace(".tmp", ".txt")
        Dim Res As String = ""

        Try

            ' --- Get all tables
            Dim tables As Dictionary(Of String, HMapValis3_AdminTables.ValisAdmin_TableNameItem) = ValisAdmin_TableNameItem.getTables(HMapValis.VApplication.getDbID(), False, False, False)

            If (tables IsNot Nothing) Then

                Str1 = "Test Spalten PUBL....Anzahl von Daten, die NICHT auf Default stehen"
                AcSendMessage(Str1, True, False, True)
                Res &= Str1
                For Each tab As ValisAdmin_TableNameItem In tables.Values
                    If tab.getColumnNames().Contains("PUBL_USER1") Then
                        ' Counts rows whose PUBL values differ from the defaults 0 and 1970-01-01;
                        ' every table that has a PUBL_USER1 column gets a line, even when the
                        ' count is 0.
                        Dim Sql As String = "SELECT COUNT(*) as ANZ FROM <TABLENAME> WHERE (PUBL_USER1 <> 0) or (PUBL_USER2 <> 0) or (TRUNC(PUBL_DATE1) <> DATE '1970-01-01') or (TRUNC(PUBL_DATE2) <> DATE '1970-01-01')"
                        ' If getData returns Nothing, Rows(0) throws and the outer catch ends the
                        ' run with no report written.
                        Dim Dt As DataTable = getData(Sql.Replace("<TABLENAME>", tab.TableName), False, False, "TB01", False, False, True)
                        Res &= vbNewLine & vbTab & "Tablename: " & tab.TableName & " " & Dt.Rows(0)("ANZ").ToString()
                    End If
                Next
                Res &= vbNewLine & vbNewLine

                Str1 = "Test Spalten SDO und SEGMENT_TYPE vergleichen, ob beide zusammenpassen, also Punkt zu Punkt, Linie zu Linie, Polygon zu Polygon"
                AcSendMessage(Str1, True, False, True)
                Res &= Str1
                For Each tab As ValisAdmin_TableNameItem In tables.Values
                    If tab.getColumnNames().Contains("SDO") AndAlso tab.getColumnNames().Contains("SEGMENT_TYPE") Then
                        ' Counts distinct OBJ_TYPE values in tables that have both SDO and
                        ' SEGMENT_TYPE columns, and lists a table only when it holds more than one
                        ' type.
                        Dim Sql As String = "SELECT COUNT(*) as ANZ FROM (SELECT DISTINCT OBJ_TYPE FROM <TABLENAME>)"
                        Dim Dt As DataTable = getData(Sql.Replace("<TABLENAME>", tab.TableName), False, False, "TB01", False, False, True)
                        Dim Anz As Integer = CInt(Dt.Rows(0)("ANZ"))
                        If (Anz > 1) Then
                            Res &= vbNewLine & vbTab & "Tablename: " & tab.TableName & " " & Anz.ToString()
                        End If
                    End If
                Next
                Res &= vbNewLine & vbNewLine

                Str1 = "Test Spalte USER, die nicht gesetzt sind (auf 0 stehen)"
                AcSendMessage(Str1, True, False, True)
                Res &= Str1
                For Each tab As ValisAdmin_TableNameItem In tables.Values
                    If tab.getColumnNames().Contains("USER") Then
                        ' USER is a reserved word in Oracle, so the column has to be
                        ' double-quoted; only tables with at least one row where it is 0 are
                        ' listed.
                        Dim Sql As String = "SELECT COUNT(*) as ANZ FROM <TABLENAME> WHERE ""USER"" = 0"
                        Dim Dt As DataTable = getData(Sql.Replace("<TABLENAME>", tab.TableName), False, False, "TB01", False, False, True)
                        Dim Anz As Integer = CInt(Dt.Rows(0)("ANZ"))
                        If (Anz > 0) Then
                            Res &= vbNewLine & vbTab & "Tablename: " & tab.TableName & " " & Anz.ToString()
                        End If
                    End If
                Next
                Res &= vbNewLine & vbNewLine

            End If


            My.Computer.FileSystem.WriteAllText(FilePath, Res, False)
            Shell("notepad " & FilePath, AppWinStyle.NormalFocus, False, -1)

        Catch ex As Exception
            MSGH.MessageAdd2("Unbekannter Fehler bei DB-Analyse", ex, MSGH.MsgTypes.All, False, Nothing)
        End Try

        ' Shows only the messages logged since the snapshot taken at the start.
        If (MsgLastID < MSGH.MessagesLastID(MSGH.MsgTypes.All)) Then MSGH.MessagesShow(MsgLastID, MSGH.MsgTypes.All, Nothing, False, False, False)
    End Sub

    ''' <summary>
    ''' Builds the VARRAY pairing query for one fixed table and ID 7 and runs it through getData
    ''' with message boxes on; the trailing semicolon the builder appends is stripped by getData,
    ''' and the result is not used further.
    ''' </summary>
    Public Shared Sub DbTest_VARRAY()

        Dim MsgLastID As Long = MSGH.MessagesLastID(MSGH.MsgTypes.All)
        Dim DbConn As ValisDbConnect = getDbConnMaster(False, False, False)
        Dim TableName As String = "OELLTG_TEIL"
        Dim VarrColSegmentID As String = "SEGMENT_ID"
        Dim VarrColSegmentType As String = "SEGMENT_TYPE"

        Dim Sql As String = getQueryStr_VARRAYS(TableName, VarrColSegmentID, VarrColSegmentType, "7")

        Dim Dt As DataTable = ValisDbConnect.getData(Sql, False, False, "TEST", False, True, True)

        If (MsgLastID < MSGH.MessagesLastID(MSGH.MsgTypes.All)) Then MSGH.MessagesShow(MsgLastID, MSGH.MsgTypes.All, Nothing, False, False, False)
    End Sub
    ''' <summary>
    ''' Generates SQL that unnests two VARRAY columns side by side. Each CTE numbers one array's
    ''' elements per id with ROW_NUMBER, and the outer join on id and position pairs them, giving
    ''' one row per element pair plus every other column. For id 7 with SEGMENT_ID (10, 11) and
    ''' SEGMENT_TYPE (1, 2) the result is two rows, (10, 1) and (11, 2).
    ''' </summary>
    Public Shared Function getQueryStr_VARRAYS(
                            ByVal TableName As String,
                            ByVal ColNameVARR1 As String,
                            ByVal ColNameVARR2 As String,
                            Optional ByVal IDStrArr As String = ""
                            ) As String

        Dim TableName2 As String = TableName
        Dim ColsAll As New List(Of String)
        Dim VarrColSegmentID As String = ColNameVARR1
        Dim VarrColSegmentType As String = ColNameVARR2
        Dim VarrColSegmentID_upc As String = ColNameVARR1.ToUpper
        Dim VarrColSegmentType_upc As String = ColNameVARR2.ToUpper

        ' Names that do not already begin with "V_" are resolved to the full table name through
        ' getTableName; the resolved name is used both for the structure lookup and in the SQL.
        If Not (TableName2.StartsWith("V_")) Then TableName2 = HMapValis.VApplication.getTableName(TableName)
        Dim DbStruct As DataTable = HMapValis.VApplication.activeDocument.getDBTableStructByFullName(TableName2, False)
        ' Copies every column from the table structure except ID, which the query selects
        ' separately as t.id; DATE and USER are wrapped in double quotes because they are reserved
        ' words in Oracle. The VARRAY columns themselves stay in this list, so they appear in the
        ' output next to their unnested values.
        For Each Col As DataColumn In DbStruct.Columns
            Dim ColName As String = Col.ColumnName.ToUpper
            Select Case (ColName)
                Case "ID"
                    Continue For
                Case "DATE"
                    ColsAll.Add(Chr(34) & Col.ColumnName & Chr(34))
                    Continue For
                Case "USER"
                    ColsAll.Add(Chr(34) & Col.ColumnName & Chr(34))
                    Continue For
                Case Else
                    ColsAll.Add(Col.ColumnName)
            End Select
        Next

        Dim InClause As String = ""
        ' IDStrArr is inserted as written, so it must already be a comma-separated list such as
        ' "7" or "7,8"; the same filter is applied in both CTEs.
        If (Not String.IsNullOrWhiteSpace(IDStrArr)) Then InClause = "WHERE t.ID in (" & IDStrArr & ") "

        Dim sqlStr As String = ""
        sqlStr &= "WITH idx_numbered AS "
        sqlStr &= "   (SELECT t.id,"
        For Each Col As String In ColsAll
            sqlStr &= "        t." & Col & ","
        Next
        ' Element values get the alias "<column>_value", which avoids a clash with the original
        ' array column also in the select list.
        sqlStr &= "          i.COLUMN_VALUE as " & VarrColSegmentID & "_value,"
        sqlStr &= "          ROW_NUMBER() OVER (PARTITION BY t.id ORDER BY NULL) as pos"
        sqlStr &= "      FROM " & TableName2 & " t,"
        sqlStr &= "           TABLE(t." & VarrColSegmentID & ") i " & InClause
        sqlStr &= "   ),"
        sqlStr &= "typx_numbered AS "
        sqlStr &= "   (SELECT t.id,"
        sqlStr &= "           ty.COLUMN_VALUE as " & VarrColSegmentType & "_value,"
        sqlStr &= "           ROW_NUMBER() OVER (PARTITION BY t.id ORDER BY NULL) as pos"
        sqlStr &= "      FROM " & TableName2 & " t,"
        sqlStr &= "           TABLE(t." & VarrColSegmentType & ") ty " & InClause
        sqlStr &= "   )"
        sqlStr &= "SELECT i.id, "
        For Each Col As String In ColsAll
            sqlStr &= "    i." & Col & ","
        Next
        sqlStr &= "       i." & VarrColSegmentID & "_value,"
        sqlStr &= "       t." & VarrColSegmentType & "_value"
        sqlStr &= "   FROM idx_numbered i"
        ' Because this is an inner join on position, arrays of unequal length lose their extra
        ' elements: with 3 IDs and 2 types a row yields 2 output rows. The trailing semicolon is
        ' removed by getData before execution.
        sqlStr &= "   JOIN typx_numbered t ON i.id = t.id And i.pos = t.pos;"

        Return sqlStr
    End Function
    ''' <summary>
    ''' Fixed-column variant: unnests SEGMENT_TYPE and SEGMENT_ID of TableName as given, with no
    ''' name resolution, and keeps only pairs whose segment ID is in the IDStrArr list and whose
    ''' type equals SegmentType. All table columns are carried through with t.*.
    ''' </summary>
    Public Shared Function getQueryStr_VARRAYS(
                            ByVal TableName As String,
                            ByVal SegmentType As Integer,
                            ByVal IDStrArr As String
                            ) As String

        Dim sqlStr As String = "WITH idx_numbered AS " & vbCrLf &
        "      (SELECT t.*," & vbCrLf &
        "              i.COLUMN_VALUE as SEGMENT_TYPE_value," & vbCrLf &
        "            ROW_NUMBER() OVER (PARTITION BY t.id ORDER BY NULL) as pos" & vbCrLf &
        "       FROM " & TableName & " t," & vbCrLf &
        "            TABLE(t.SEGMENT_TYPE) i " & vbCrLf &
        "       )," & vbCrLf &
        "       typx_numbered AS" & vbCrLf &
        "       (SELECT t.id," & vbCrLf &
        "               ty.COLUMN_VALUE as SEGMENT_ID_value," & vbCrLf &
        "               ROW_NUMBER() OVER (PARTITION BY t.id ORDER BY NULL) as pos" & vbCrLf &
        "       FROM " & TableName & " t," & vbCrLf &
        "            TABLE(t.SEGMENT_ID) ty " & vbCrLf &
        "        )" & vbCrLf &
        "        " & vbCrLf &
        "        SELECT i.*,t.SEGMENT_ID_value   " & vbCrLf &
        "        FROM idx_numbered i JOIN typx_numbered t ON i.id = t.id And i.pos = t.pos" & vbCrLf &
        "        WHERE t.SEGMENT_ID_value in (" & IDStrArr & ") AND i.SEGMENT_TYPE_value = " & SegmentType.ToString() & ";"

        Return sqlStr
    End Function

    ''' <summary>
    ''' Builds an sdo_anyinteract predicate against TableName.SDO for an axis-aligned rectangle;
    ''' element info (1, 1003, 3) is the Oracle Spatial optimized-rectangle form, given by its
    ''' lower-left and upper-right corners, with no SRID. WindowCoords must hold at least four
    ''' values as X1, Y1, X2, Y2.
    ''' </summary>
    Public Shared Function getSdoFilterSql(
                            ByVal TableName As String,
                            ByVal WindowCoords As Double()
                            ) As String


        Dim X1 As Double = WindowCoords(0)
        Dim Y1 As Double = WindowCoords(1)
        Dim X2 As Double = WindowCoords(2)
        Dim Y2 As Double = WindowCoords(3)

        Dim X1_Corr As Boolean = False
        Dim X2_Corr As Boolean = False
        ' The corners are normalised so the smaller X and Y come first, as the rectangle form
        ' expects: input (10, 20, 5, 8) becomes X 5 to 10 and Y 8 to 20, i.e. ordinates
        ' "5,8,10,20".
        If (X1 > X2) Then
            Dim tmpX1 As Double = X1
            X1 = X2
            X2 = tmpX1
        End If
        If (Y1 > Y2) Then
            Dim tmpY1 As Double = Y1
            Y1 = Y2
            Y2 = tmpY1
        End If

        ' Double.ToString follows the current culture, so a decimal comma is replaced with a dot
        ' to give valid SQL numbers, e.g. "2,5" becomes "2.5"; the commas between the four
        ' ordinates are added afterwards.
        Dim CoordStr As String = X1.ToString().Replace(",", ".") & "," & Y1.ToString().Replace(",", ".") & "," & X2.ToString().Replace(",", ".") & "," & Y2.ToString().Replace(",", ".")
        Dim SdoSql As String = "  sdo_anyinteract(" & TableName & ".SDO, SDO_geometry(2003,NULL,NULL,SDO_elem_info_array(1, 1003, 3), SDO_ordinate_array(" & CoordStr & ")) ) = 'TRUE'"
        Return SdoSql

    End Function

    ''' <summary>
    ''' Same predicate built from the first two points of the list, taken as opposite corners in
    ''' either order; the list needs at least two points.
    ''' </summary>
    Public Shared Function getSdoFilterSql(
                            ByVal TableName As String,
                            ByVal WindowCoords As List(Of VGeomPoint)
                            ) As String


        Dim X1 As Double = WindowCoords(0).X
        Dim Y1 As Double = WindowCoords(0).Y
        Dim X2 As Double = WindowCoords(1).X
        Dim Y2 As Double = WindowCoords(1).Y

        Dim X1_Corr As Boolean = False
        Dim X2_Corr As Boolean = False
        If (X1 > X2) Then
            Dim tmpX1 As Double = X1
            X1 = X2
            X2 = tmpX1
        End If
        If (Y1 > Y2) Then
            Dim tmpY1 As Double = Y1
            Y1 = Y2
            Y2 = tmpY1
        End If

        Dim CoordStr As String = X1.ToString().Replace(",", ".") & "," & Y1.ToString().Replace(",", ".") & "," & X2.ToString().Replace(",", ".") & "," & Y2.ToString().Replace(",", ".")
        Dim SdoSql As String = "  sdo_anyinteract(" & TableName & ".SDO, SDO_geometry(2003,NULL,NULL,SDO_elem_info_array(1, 1003, 3), SDO_ordinate_array(" & CoordStr & ")) ) = 'TRUE'"
        Return SdoSql
    End Function


End Class
