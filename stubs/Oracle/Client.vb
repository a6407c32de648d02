' Replaces Oracle's client Oracle.DataAccess.Client (ODP.NET, not available): only what the plug-in calls, handed on
' to a local PostgreSQL through Npgsql. The TNS-style connection string is mapped to Npgsql (HOST, PORT, SID or
' SERVICE_NAME = database, User Id, Password); Oracle SQL is passed through OracleSqlRewrite (:name binds, ROWNUM,
' TABLE(..) COLUMN_VALUE, PL/SQL functions ...); the rest of Oracle's SQL is met by src/Database/oracle_compat.sql.
' Results look as Oracle gives them: unquoted (lower-case) names come back upper-case, user-defined types
' (SDO_GEOMETRY ...) come back as the custom types registered with OracleCustomTypeMappingAttribute, and every
' Npgsql/PostgreSQL error surfaces as OracleException.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Npgsql
Imports Npgsql.PostgresTypes
Imports NpgsqlTypes
Imports Oracle.DataAccess.Types

Namespace Oracle.DataAccess.Client

    ''' <summary>
    ''' Only two members here; ODP.NET's OracleDbType also has Int32, Decimal, Date, Clob, Blob,
    ''' RefCursor and many more, so other types cannot be named with this stub.
    ''' </summary>
    Public Enum OracleDbType
        Int64 = 111
        Varchar2 = 126
    End Enum

    ' Error of the database or of the connection (e.g. a refused login); the message is PostgreSQL's, with its SQLSTATE.
    Public Class OracleException
        Inherits DbException

        ''' <summary>
        ''' ODP.NET's OracleException carries the Oracle error Number and an Errors collection; this
        ''' one holds only the message and the inner exception, so there is no error number to test.
        ''' </summary>
        Friend Sub New(inner As Exception)
            MyBase.New(inner.Message, inner)
        End Sub

        ' Runs a call against Npgsql and rethrows its errors as OracleException.
        Friend Shared Function Wrap(Of T)(f As Func(Of T)) As T
            Try
                Return f()
            Catch ex As NpgsqlException
                Throw New OracleException(ex)
            End Try
        End Function
    End Class

    ' Session settings (NLS); PostgreSQL has no NLS language, so the setting is kept with the connection.
    Public Class OracleGlobalization
        ''' <summary>
        ''' Only Language is kept; ODP.NET's OracleGlobalization also holds Territory, DateFormat,
        ''' NumericCharacters and the other NLS settings.
        ''' </summary>
        Public Property Language As String = "AMERICAN"
    End Class

    Public Class OracleConnection
        Inherits DbConnection

        Friend ReadOnly Inner As New NpgsqlConnection()
        Private pConnStr As String = ""
        Private pSession As New OracleGlobalization

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        ' "User Id=u;Password=p;Data Source=(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=h)(PORT=n))(CONNECT_DATA=(SID=s)))"
        Public Overrides Property ConnectionString As String
            Get
                Return pConnStr
            End Get
            Set(value As String)
                pConnStr = value
                Dim b As New NpgsqlConnectionStringBuilder()
                ' Only keys in parentheses are found, so a TNS alias or an EZConnect Data Source
                ' such as host:port/service, which ODP.NET accepts, leaves host and database
                ' empty; keywords such as Pooling or Connection Timeout are dropped.
                Dim part = Function(key As String) Regex.Match(value, "\(\s*" & key & "\s*=\s*([^)]*?)\s*\)", RegexOptions.IgnoreCase).Groups(1).Value
                b.Host = part("HOST")
                If part("PORT") <> "" Then b.Port = CInt(part("PORT"))
                b.Database = If(part("SID") <> "", part("SID"), part("SERVICE_NAME"))
                b.Username = Regex.Match(value, "(?:^|;)\s*User\s*Id\s*=\s*([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim()
                b.Password = Regex.Match(value, "(?:^|;)\s*Password\s*=\s*([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value
                Inner.ConnectionString = b.ConnectionString
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return Inner.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                ' ODP.NET gives the Data Source named in the connection string; this gives the
                ' PostgreSQL host and port.
                Return Inner.Host & ":" & Inner.Port
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        ' Like ODP.NET: InvalidOperationException when already open; a refused login gives OracleException.
        Public Overrides Sub Open()
            OracleException.Wrap(Function()
                                     Inner.Open()
                                     Return True
                                 End Function)
        End Sub

        Public Overrides Sub Close()
            Inner.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Inner.ChangeDatabase(databaseName)
        End Sub

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            ' The transaction returned is Npgsql's, not an OracleTransaction, so a cast to
            ' OracleTransaction fails.
            Return OracleException.Wrap(Function() Inner.BeginTransaction(isolationLevel))
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OracleCommand("", Me)
        End Function

        Public Function GetSessionInfo() As OracleGlobalization
            If State <> ConnectionState.Open Then Throw New InvalidOperationException("Connection must be open")
            Return New OracleGlobalization With {.Language = pSession.Language}
        End Function

        Public Sub SetSessionInfo(session As OracleGlobalization)
            If State <> ConnectionState.Open Then Throw New InvalidOperationException("Connection must be open")
            ' ODP.NET applies the settings to the server session; here only Language is copied and
            ' PostgreSQL never sees it, so formats in query results do not change.
            pSession = New OracleGlobalization With {.Language = session.Language}
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Inner.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class OracleParameter
        Inherits DbParameter

        Public Sub New(parameterName As String, type As OracleDbType)
            Me.ParameterName = parameterName
            Me.OracleDbType = type
        End Sub

        Public Property OracleDbType As OracleDbType
        Public Overrides Property ParameterName As String
        Public Overrides Property Value As Object
        ''' <summary>
        ''' Direction is stored but never sent: every parameter goes to PostgreSQL as input, and
        ''' Output or ReturnValue parameters are not filled after a call as ODP.NET fills them.
        ''' </summary>
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current

        Public Overrides Property DbType As DbType
            Get
                ' Every type other than Int64 reads as DbType.String, and any DbType other than
                ' Int64 sets Varchar2; ODP.NET maps, for example, DbType.Int32 to
                ' OracleDbType.Int32 and DbType.Decimal to Decimal.
                Return If(OracleDbType = OracleDbType.Int64, DbType.Int64, DbType.String)
            End Get
            Set(value As DbType)
                OracleDbType = If(value = DbType.Int64, OracleDbType.Int64, OracleDbType.Varchar2)
            End Set
        End Property

        Public Overrides Sub ResetDbType()
            OracleDbType = OracleDbType.Varchar2
        End Sub

        ' The Npgsql parameter for one execution (value = element of an array bind, or the value itself).
        Friend Function ToNpgsql(name As String, v As Object) As NpgsqlParameter
            Dim p As New NpgsqlParameter(name, If(OracleDbType = OracleDbType.Int64, NpgsqlDbType.Bigint, NpgsqlDbType.Varchar))
            If v Is Nothing OrElse Convert.IsDBNull(v) Then
                p.Value = DBNull.Value
            Else
                p.Value = If(OracleDbType = OracleDbType.Int64, CObj(Convert.ToInt64(v)), CObj(Convert.ToString(v)))
            End If
            Return p
        End Function
    End Class

    Public Class OracleParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly pList As New List(Of OracleParameter)

        Public Overloads Function Add(param As OracleParameter) As OracleParameter
            pList.Add(param)
            Return param
        End Function

        Public Overloads Function Add(name As String, type As OracleDbType) As OracleParameter
            Return Add(New OracleParameter(name, type))
        End Function

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return pList.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return pList
            End Get
        End Property

        Public Overloads Overrides Function Add(value As Object) As Integer
            Add(CType(value, OracleParameter))
            Return pList.Count - 1
        End Function

        Public Overrides Sub AddRange(values As Array)
            For Each v In values
                Add(v)
            Next
        End Sub

        Public Overrides Sub Clear()
            pList.Clear()
        End Sub

        Public Overloads Overrides Function Contains(value As Object) As Boolean
            Return pList.Contains(TryCast(value, OracleParameter))
        End Function

        Public Overloads Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            CType(pList, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return pList.GetEnumerator()
        End Function

        Public Overloads Overrides Function IndexOf(value As Object) As Integer
            Return pList.IndexOf(TryCast(value, OracleParameter))
        End Function

        Public Overloads Overrides Function IndexOf(parameterName As String) As Integer
            Return pList.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            pList.Insert(index, CType(value, OracleParameter))
        End Sub

        Public Overrides Sub Remove(value As Object)
            pList.Remove(TryCast(value, OracleParameter))
        End Sub

        Public Overloads Overrides Sub RemoveAt(index As Integer)
            pList.RemoveAt(index)
        End Sub

        Public Overloads Overrides Sub RemoveAt(parameterName As String)
            pList.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overloads Overrides Function GetParameter(index As Integer) As DbParameter
            Return pList(index)
        End Function

        Protected Overloads Overrides Function GetParameter(parameterName As String) As DbParameter
            Return pList(IndexOf(parameterName))
        End Function

        Protected Overloads Overrides Sub SetParameter(index As Integer, value As DbParameter)
            pList(index) = CType(value, OracleParameter)
        End Sub

        Protected Overloads Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            pList(IndexOf(parameterName)) = CType(value, OracleParameter)
        End Sub
    End Class

    Public Class OracleCommand
        Inherits DbCommand

        Private pConn As OracleConnection
        Private ReadOnly pParams As New OracleParameterCollection

        Public Sub New(commandText As String, connection As OracleConnection)
            Me.CommandText = commandText
            pConn = connection
        End Sub

        Public Overrides Property CommandText As String
        ''' <summary>
        ''' Starts at 30 seconds and is handed to Npgsql; ODP.NET's OracleCommand defaults to 0, no
        ''' limit, so a longer statement fails here but not against Oracle.
        ''' </summary>
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource

        ' Array binding: > 0 runs the statement once per element of the parameters' array values.
        Public Property ArrayBindCount As Integer

        Public Shadows ReadOnly Property Parameters As OracleParameterCollection
            Get
                Return pParams
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return pParams
            End Get
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return pConn
            End Get
            Set(value As DbConnection)
                pConn = CType(value, OracleConnection)
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction

        ''' <summary>
        ''' Does nothing; ODP.NET's Cancel stops a command running on another thread.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OracleParameter("", OracleDbType.Varchar2)
        End Function

        ' The statement for Npgsql; ODP.NET binds by position, so the n-th distinct :name takes Parameters(n).
        Private Function ToNpgsql(arrayIndex As Integer) As NpgsqlCommand
            ' ODP.NET also runs stored procedures with CommandType.StoredProcedure; here only text
            ' commands run.
            If CommandType <> CommandType.Text Then Throw New NotSupportedException("CommandType " & CommandType.ToString())
            Dim names As New List(Of String)
            Dim cmd As New NpgsqlCommand(OracleSqlRewrite.Rewrite(CommandText, names), pConn.Inner)
            cmd.CommandTimeout = CommandTimeout
            ' ODP.NET has a BindByName property for binding by name; there is none here, and
            ' parameters beyond the number of distinct names are left out.
            For i = 0 To Math.Min(names.Count, pParams.Count) - 1
                Dim p = CType(pParams(i), OracleParameter)
                Dim v = p.Value
                If arrayIndex >= 0 AndAlso TypeOf v Is Array Then v = CType(v, Array).GetValue(arrayIndex)
                cmd.Parameters.Add(p.ToNpgsql(names(i), v))
            Next
            Return cmd
        End Function

        ' Calls on one connection run one at a time (as Oracle serializes the calls of a session).
        Public Overrides Function ExecuteNonQuery() As Integer
            SyncLock pConn
                Return OracleException.Wrap(
                    Function()
                        If ArrayBindCount <= 0 Then
                            Using cmd = ToNpgsql(-1)
                                Return cmd.ExecuteNonQuery()
                            End Using
                        End If
                        Dim total As Integer = 0
                        ' Each array element is a separate execution, while ODP.NET sends the
                        ' whole array in one execution.
                        For i = 0 To ArrayBindCount - 1
                            Using cmd = ToNpgsql(i)
                                total += Math.Max(cmd.ExecuteNonQuery(), 0)
                            End Using
                        Next
                        Return total
                    End Function)
            End SyncLock
        End Function

        Public Overrides Function ExecuteScalar() As Object
            SyncLock pConn
                Using cmd = ToNpgsql(-1)
                    ' Unlike rows read through OracleDataReader, this value does not pass through
                    ' OracleUdt, so a user-defined type is not turned into its registered custom
                    ' type.
                    Return OracleException.Wrap(Function() cmd.ExecuteScalar())
                End Using
            End SyncLock
        End Function

        Public Shadows Function ExecuteReader() As OracleDataReader
            Return CType(ExecuteDbDataReader(CommandBehavior.Default), OracleDataReader)
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            SyncLock pConn
                Using cmd = ToNpgsql(-1)
                    Dim r = OracleException.Wrap(Function() New OracleDataReader(cmd.ExecuteReader(behavior And Not (CommandBehavior.SequentialAccess Or CommandBehavior.CloseConnection)), pConn))
                    ' With CloseConnection the connection closes at once, where ODP.NET closes it
                    ' when the reader is closed; the rows are already buffered, so the reader
                    ' still works, and SequentialAccess has no effect.
                    If (behavior And CommandBehavior.CloseConnection) <> 0 Then pConn.Close()
                    Return r
                End Using
            End SyncLock
        End Function
    End Class

    ' Rows of a query as Oracle gives them (see the file's top comment). The result is read completely when the
    ' command runs: like Oracle's cursors, an open reader does not block further commands on its connection.
    Public Class OracleDataReader
        Inherits DbDataReader

        Private Class ResultSet
            Public Schema As DataTable
            Public Names As String()
            Public Types As Type()
            Public TypeNames As String()
            Public ReadOnly Rows As New List(Of Object())
        End Class

        Private ReadOnly pResults As New List(Of ResultSet)
        Private pResult As Integer = 0
        Private pRow As Integer = -1
        Private ReadOnly pRecordsAffected As Integer
        Private pClosed As Boolean

        Friend Sub New(inner As NpgsqlDataReader, conn As OracleConnection)
            Using inner
                Do
                    If inner.FieldCount > 0 Then
                        Dim rs As New ResultSet With {.Schema = inner.GetSchemaTable()}
                        Dim n = inner.FieldCount
                        Dim pgTypes = Enumerable.Range(0, n).Select(Function(i) inner.GetPostgresType(i)).ToArray()
                        rs.Names = Enumerable.Range(0, n).Select(Function(i) OracleName(inner.GetName(i))).ToArray()
                        rs.Types = Enumerable.Range(0, n).Select(Function(i) FieldType(inner.GetFieldType(i), pgTypes(i))).ToArray()
                        ' Type names are PostgreSQL's upper-cased, such as INTEGER or CHARACTER
                        ' VARYING, not ODP.NET's such as Varchar2 or Decimal; ProviderType and the
                        ' other schema columns also keep Npgsql's values.
                        rs.TypeNames = Enumerable.Range(0, n).Select(Function(i) inner.GetDataTypeName(i).ToUpperInvariant()).ToArray()
                        For Each row As DataRow In rs.Schema.Rows
                            Dim i = CInt(row("ColumnOrdinal"))
                            row("ColumnName") = rs.Names(i)
                            If Not Convert.IsDBNull(row("BaseColumnName")) Then row("BaseColumnName") = OracleName(CStr(row("BaseColumnName")))
                            row("DataType") = rs.Types(i)
                        Next
                        Do While inner.Read()
                            Dim values(n - 1) As Object
                            For i = 0 To n - 1
                                values(i) = OracleUdt.FromPostgres(conn, inner.GetValue(i), pgTypes(i))
                            Next
                            rs.Rows.Add(values)
                        Loop
                        pResults.Add(rs)
                    End If
                Loop While inner.NextResult()
                pRecordsAffected = inner.RecordsAffected
            End Using
        End Sub

        ' Oracle reports unquoted (here: lower-case) names upper-case.
        Private Shared Function OracleName(n As String) As String
            ' A quoted lower-case alias such as "abc" also comes back as ABC, where Oracle keeps
            ' abc.
            Return If(n = n.ToLowerInvariant(), n.ToUpperInvariant(), n)
        End Function

        ' Mapped UDTs as their custom type; arrays (also over a domain such as VARRAY_LONG) as typed arrays.
        Private Shared Function FieldType(t As Type, pgType As PostgresType) As Type
            Dim udt = OracleUdt.MappedType(pgType)
            If udt IsNot Nothing Then Return udt
            If t IsNot GetType(Array) Then Return t
            Do While TypeOf pgType Is PostgresDomainType
                pgType = CType(pgType, PostgresDomainType).BaseType
            Loop
            Select Case If(TypeOf pgType Is PostgresArrayType, CType(pgType, PostgresArrayType).Element.Name, "")
                Case "integer", "int4" : Return GetType(Integer())
                Case "bigint", "int8" : Return GetType(Long())
                Case "smallint", "int2" : Return GetType(Short())
                Case "numeric" : Return GetType(Decimal())
                Case "double precision", "float8" : Return GetType(Double())
                Case "real", "float4" : Return GetType(Single())
                Case "text", "character varying", "varchar" : Return GetType(String())
                Case Else : Return t
            End Select
        End Function

        Private ReadOnly Property Current As ResultSet
            Get
                Return If(pResult < pResults.Count, pResults(pResult), Nothing)
            End Get
        End Property

        Public Overrides Function Read() As Boolean
            If pClosed OrElse Current Is Nothing Then Return False
            pRow += 1
            Return pRow < Current.Rows.Count
        End Function

        Public Overrides Function NextResult() As Boolean
            pResult += 1
            pRow = -1
            Return Current IsNot Nothing
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Return Current?.Schema
        End Function

        Public Overrides Function GetName(ordinal As Integer) As String
            Return Current.Names(ordinal)
        End Function

        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return Current.Types(ordinal)
        End Function

        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return Current.TypeNames(ordinal)
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            ' Values can still be read after Close here; ODP.NET throws InvalidOperationException
            ' on a closed reader.
            If pRow < 0 OrElse pRow >= Current.Rows.Count Then Throw New InvalidOperationException("No current row")
            Return Current.Rows(pRow)(ordinal)
        End Function

        Public Overrides Function GetValues(values() As Object) As Integer
            Dim n = Math.Min(values.Length, FieldCount)
            For i = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function

        Default Public Overloads Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overloads Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return If(Current Is Nothing, 0, Current.Names.Length)
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return Current IsNot Nothing AndAlso Current.Rows.Count > 0
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return pClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return pRecordsAffected
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides Function GetOrdinal(name As String) As Integer
            For i = 0 To FieldCount - 1
                If String.Equals(GetName(i), name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New IndexOutOfRangeException(name)
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return Convert.IsDBNull(GetValue(ordinal))
        End Function

        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return Convert.ToByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Dim v = CType(GetValue(ordinal), Byte())
            If buffer Is Nothing Then Return v.Length
            Dim n = CInt(Math.Max(0, Math.Min(length, v.Length - dataOffset)))
            Array.Copy(v, dataOffset, buffer, bufferOffset, n)
            Return n
        End Function

        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return Convert.ToChar(GetValue(ordinal))
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Dim v = GetString(ordinal)
            If buffer Is Nothing Then Return v.Length
            Dim n = CInt(Math.Max(0, Math.Min(length, v.Length - dataOffset)))
            v.CopyTo(CInt(dataOffset), buffer, bufferOffset, n)
            Return n
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return Convert.ToDateTime(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return Convert.ToDouble(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return Convert.ToSingle(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return CType(GetValue(ordinal), Guid)
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return Convert.ToInt16(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return Convert.ToInt64(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return Convert.ToString(GetValue(ordinal))
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Sub Close()
            pClosed = True
        End Sub
    End Class

    ' Fill / FillSchema through the OracleCommand above (DbDataAdapter does the table work).
    Public Class OracleDataAdapter
        Inherits DbDataAdapter

        Public Sub New(selectCommandText As String, selectConnection As OracleConnection)
            ' Only this constructor; ODP.NET also offers a parameterless one and one taking an
            ' OracleCommand.
            SelectCommand = New OracleCommand(selectCommandText, selectConnection)
        End Sub
    End Class

End Namespace
