Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Oracle.DataAccess.Client
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools

Namespace HMapVerkDB2

    ''' <summary>
    ''' Verbindung zur Verkehrsdatenbank (Oracle-Client; Tabellen VERK_MAST, VERK_MASTSICHT, VERK_VZ, VERK_BM, VERK_LAYER,
    ''' siehe Database/verkehr_schema.sql). Werte gehen als Parameter in die SQL-Befehle.
    ''' </summary>
    Public Class DBConn

        ''' <summary>
        ''' The one connection shared by every member of the class. It is Nothing while logged out;
        ''' doLogin sets it and doLogout resets it.
        ''' </summary>
        Private Shared pConn As OracleConnection = Nothing
        ''' <summary>
        ''' Key (descriptor|user|password) of the credentials that were last rejected. doLogin sets
        ''' it on failure and clears it on success, and getLoginData compares against it so the same
        ''' rejected data is not offered again.
        ''' </summary>
        Private Shared pLastFailedLogin As String = Nothing
        ''' <summary>
        ''' Prefix for the message source; each call appends the member name, e.g. MsgSrc &amp;
        ''' "getFromDB".
        ''' </summary>
        Private Const MsgSrc As String = "TORTERIO.HMap.HMapVerkDB2.DBConn."

        Public Shared ReadOnly Property LoginActive As Boolean
            Get
                ' A connection object alone is not enough: it must also be in the Open state, so a
                ' closed or broken connection counts as logged out.
                Return pConn IsNot Nothing AndAlso pConn.State = ConnectionState.Open
            End Get
        End Property

#Region "Login"

        ''' <summary>
        ''' Logindaten aus den Verbindungseinstellungen (Server, Port, SID, Benutzer, Passwort wie bei Valis) nach VerkehrConfig.
        ''' False, wenn kein Benutzer eingestellt ist oder genau diese Daten schon abgewiesen wurden (keine neuen Logindaten).
        ''' </summary>
        Public Shared Function getLoginData() As Boolean
            ' Copies the connection settings into VerkehrConfig; callers then pass
            ' DBConn_ConnectionString, DBConn_UserName and DBConn_UserPWD on to doLogin.
            With My.Settings
                VerkehrConfig.DBConn_UserName = .VALIS_ORA_LoginUser
                VerkehrConfig.DBConn_UserPWD = .VALIS_ORA_LoginPwd
                ' Builds an Oracle connect descriptor. VALIS_ORA_SIDasSERVICE chooses the key
                ' inside CONNECT_DATA: with host h, port 1521, name n and True it ends in
                ' "(CONNECT_DATA=(SERVICE_NAME=n))", with False in "(CONNECT_DATA=(SID=n))".
                VerkehrConfig.DBConn_ConnectionString = String.Format("(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST={0})(PORT={1}))(CONNECT_DATA=({2}={3})))",
                                                                      .VALIS_ORA_ConnIP, .VALIS_ORA_ConnPort, If(.VALIS_ORA_SIDasSERVICE, "SERVICE_NAME", "SID"), .VALIS_ORA_SID)
            End With
            ' Without a user name there is nothing to log in with, so no attempt is offered.
            If String.IsNullOrEmpty(VerkehrConfig.DBConn_UserName) Then Return False
            ' The key is built exactly as in doLogin's Catch, so only an unchanged combination of
            ' descriptor, user and password is refused. Changing any one of the three allows a new
            ' attempt. The match only works if doLogin received the same three values.
            Return pLastFailedLogin <> loginKey(VerkehrConfig.DBConn_ConnectionString, VerkehrConfig.DBConn_UserName, VerkehrConfig.DBConn_UserPWD)
        End Function

        Private Shared Function loginKey(ByVal ConnStr As String, ByVal User As String, ByVal Pwd As String) As String
            ' The key is only compared for equality and never split again.
            Return ConnStr & "|" & User & "|" & Pwd
        End Function

        ''' <summary>Öffnet die Verbindung (Data Source = ConnStr) und prüft die Verkehrstabellen; die Symbole werden registriert.</summary>
        Public Shared Function doLogin(ByVal ConnStr As String, ByVal User As String, ByVal Pwd As String, ByVal SymbolDir As String, ByVal AppsPath As String) As Boolean
            ' Closes any earlier connection first, so LoginActive is False during the attempt and
            ' a failed attempt cannot leave the old connection in use.
            doLogout()
            Try
                ' The descriptor from getLoginData goes straight into Data Source.
                pConn = New OracleConnection("User Id=" & User & ";Password=" & Pwd & ";Data Source=" & ConnStr)
                pConn.Open()
                ' Probe query whose result is discarded. It throws if VERK_MAST is missing or not
                ' readable for this user, and the Catch then treats the login as failed even
                ' though the connection opened.
                Using cmd As New OracleCommand("SELECT COUNT(*) FROM VERK_MAST", pConn)
                    cmd.ExecuteScalar()
                End Using
                ' A successful login forgets the last rejected credentials.
                pLastFailedLogin = Nothing
                ' The symbol setup in the other module runs only after the probe has succeeded.
                HMapVerkDB.HMapVerkDBMain.InititalizeValues(AppsPath, SymbolDir, 0)
                TORTERIOAcConn.AcSendMessage(vbLf & "Verkehrsdatenbank verbunden (" & pConn.DataSource & "/" & pConn.Database & ")", True, False, True)
                Return True
            Catch ex As System.Exception
                ' Remembered so that getLoginData returns False for exactly these data until
                ' something changes.
                pLastFailedLogin = loginKey(ConnStr, User, Pwd)
                TORTERIOMessaging.MessageAdd("Login zur Verkehrsdatenbank fehlgeschlagen: " & ex.Message, MsgSrc & "doLogin", ex, TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                ' Closes the connection that may have opened before the probe failed and sets
                ' pConn back to Nothing.
                doLogout()
                Return False
            End Try
        End Function

        Public Shared Sub doLogout()
            If pConn IsNot Nothing Then
                Try
                    ' Errors from Close or Dispose are swallowed, so logout always ends with pConn
                    ' = Nothing.
                    pConn.Close()
                    pConn.Dispose()
                Catch ex As System.Exception
                End Try
                pConn = Nothing
            End If
        End Sub

#End Region

#Region "Datenzugriff"

        ''' <summary>Abfrage mit Parametern (:p0, :p1 ... bzw. beliebige :name in Reihenfolge); Nothing bei Fehler.</summary>
        Friend Shared Function getFromDB(ByVal Sql As String, ParamArray Values() As Object) As DataTable
            ' Reports the problem and returns Nothing instead of throwing. Every caller must test
            ' the result for Nothing.
            If Not LoginActive Then
                TORTERIOMessaging.MessageAdd("Keine Verbindung zur Verkehrsdatenbank", MsgSrc & "getFromDB", Nothing, TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                Return Nothing
            End If
            Try
                ' newCommand binds Values by position to the placeholders in Sql.
                Using cmd As OracleCommand = newCommand(Sql, Values)
                    Using rd As OracleDataReader = cmd.ExecuteReader()
                        Dim dt As New DataTable("VERK")
                        ' DataTable.Load reads every row of the reader into a table named "VERK".
                        dt.Load(rd)
                        Return dt
                    End Using
                End Using
            Catch ex As System.Exception
                ' Query errors are reported the same way. Callers such as getVzFromDB stop when
                ' they receive Nothing.
                TORTERIOMessaging.MessageAdd("Fehler bei Abfrage der Verkehrsdatenbank: " & ex.Message, MsgSrc & "getFromDB", ex, TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Unlike getFromDB, there is no LoginActive check and no Catch here, so exceptions reach
        ''' the caller (saveToDB, deleteFromDB, saveBMToDB). Returns the number of affected rows.
        ''' </summary>
        Private Shared Function execute(ByVal Sql As String, ParamArray Values() As Object) As Integer
            Using cmd As OracleCommand = newCommand(Sql, Values)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>Befehl mit Parametern in Reihenfolge: ganze Zahlen als Int64, alles andere als Text (Zahlen invariant).</summary>
        Private Shared Function newCommand(ByVal Sql As String, ByVal Values() As Object) As OracleCommand
            ' OracleCommand binds parameters by position by default, so the names "p0", "p1" … are
            ' labels only. This is why any :name works in order, and why upsert's ":pid" receives
            ' the value appended last.
            Dim cmd As New OracleCommand(Sql, pConn)
            For i As Integer = 0 To Values.Length - 1
                Dim v As Object = Values(i)
                ' All integer types are bound as Int64, so a Short 3 and a Long 3 produce the same
                ' parameter.
                If TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short Then
                    cmd.Parameters.Add(New OracleParameter("p" & i.ToString, OracleDbType.Int64)).Value = v
                Else
                    ' Doubles are bound as text with the round-trip format and invariant culture,
                    ' so the decimal separator is always "." (1234.5 becomes "1234.5"). valueExpr
                    ' wraps such columns in CAST … AS NUMBER.
                    If TypeOf v Is Double Then v = CDbl(v).ToString("R", Globalization.CultureInfo.InvariantCulture)
                    ' wie bei Oracle ist ein leerer Text NULL
                    If TypeOf v Is String AndAlso CStr(v) = "" Then v = Nothing
                    cmd.Parameters.Add(New OracleParameter("p" & i.ToString, OracleDbType.Varchar2)).Value = If(v Is Nothing, CObj(DBNull.Value), v)
                End If
            Next
            Return cmd
        End Function

        ''' <summary>Masten der Datenbank (VS_ID, VS_GEOM2D_X, VS_GEOM2D_Y, VS_ROTATION, VS_LAYER ...); nur die IDs MastIDs, wenn angegeben.</summary>
        Public Shared Function getFromDB_MAST(ByVal MastIDs As String(), ByVal ShowErrors As Boolean) As DataTable
            ' Marks the message list so that only the messages produced by this call are shown
            ' afterwards.
            Dim lastMsg As Long = TORTERIOMessaging.MessagesLastID
            ' All masts are loaded and filtered on the client, so the SQL does not depend on how
            ' many IDs are given.
            Dim dt As DataTable = getFromDB("SELECT * FROM VERK_MAST ORDER BY VS_ID")
            If dt IsNot Nothing AndAlso MastIDs IsNot Nothing Then
                ' IDs match case-insensitively. MastIDs = Nothing keeps every row, while an empty
                ' array removes all rows.
                Dim keep As New HashSet(Of String)(MastIDs, StringComparer.OrdinalIgnoreCase)
                ' dt.Select() returns a snapshot array, so deleting rows inside the loop does not
                ' disturb the enumeration.
                For Each r As DataRow In dt.Select()
                    If Not keep.Contains(r("VS_ID").ToString) Then r.Delete()
                Next
                ' AcceptChanges physically removes the rows marked deleted, so callers only see
                ' the kept rows.
                dt.AcceptChanges()
            End If
            ' Shows the new messages only when ShowErrors is set and this call added at least one.
            If ShowErrors AndAlso lastMsg < TORTERIOMessaging.MessagesLastID Then TORTERIOMessaging.MessagesShow(lastMsg)
            Return dt
        End Function

        ''' <summary>Nächste freie ID einer Tabelle (höchste + 1)</summary>
        Private Shared Function nextID(ByVal Table As String, ByVal Column As String) As Long
            ' NVL makes an empty table start at 1; with a highest ID of 41 the result is 42.
            Using cmd As New OracleCommand("SELECT NVL(MAX(" & Column & "), 0) + 1 FROM " & Table, pConn)
                Return Convert.ToInt64(cmd.ExecuteScalar())
            End Using
        End Function

        ''' <summary>Aktualisiert die Zeile der ID oder legt sie an (Werte in Reihenfolge der Spalten, ID zuletzt).</summary>
        Private Shared Sub upsert(ByVal Table As String, ByVal IdColumn As String, ByVal DateColumn As String, ByVal Columns As String(), ByVal Values As Object(), ByVal ID As Long)
            ' Pairs each column with its placeholder by index, e.g. "VS_GEOM2D_X = CAST(:p0 AS
            ' NUMBER), …, VS_LAYER = :p4". The index therefore has to match the position of the
            ' value in Values.
            Dim sets As String = String.Join(", ", Columns.Select(Function(c, i) c & " = " & valueExpr(c, i)))
            ' The ID is appended after the column values. Because binding is by position, it fills
            ' ":pid", the last placeholder in both the UPDATE and the INSERT.
            Dim all As New List(Of Object)(Values) From {ID}
            ' An UPDATE that affects 0 rows means there is no row with this ID, so the row is
            ' inserted. Both branches set the date column to SYSDATE.
            If execute("UPDATE " & Table & " SET " & sets & ", " & DateColumn & " = SYSDATE WHERE " & IdColumn & " = :pid", all.ToArray) = 0 Then
                Dim cols As String = String.Join(", ", Columns) & ", " & IdColumn & ", " & DateColumn
                ' Uses the same placeholders in column order followed by ":pid, SYSDATE", so the
                ' same value list fits the INSERT unchanged.
                Dim vals As String = String.Join(", ", Columns.Select(Function(c, i) valueExpr(c, i))) & ", :pid, SYSDATE"
                execute("INSERT INTO " & Table & " (" & cols & ") VALUES (" & vals & ")", all.ToArray)
            End If
        End Sub

        ''' <summary>Platzhalter einer Spalte: Koordinaten, Drehung und Maßstab als Zahl, Fremd-IDs als Zahl (leer = NULL)</summary>
        Private Shared Function valueExpr(ByVal Column As String, ByVal Index As Integer) As String
            ' Like patterns: "*_GEOM2D_?" matches VS_GEOM2D_X or MS_GEOM2D_Y, and "*_SCALE"
            ' matches VZ_SCALE, while VZ_LAYER stays plain text. VS_ID and MS_ID arrive as strings
            ' from saveToDB's ids dictionary. An empty string becomes NULL in newCommand, and CAST
            ' of NULL stays NULL.
            If Column Like "*_GEOM2D_?" OrElse Column Like "*_ROTATION" OrElse Column Like "*_SCALE" OrElse Column = "VS_ID" OrElse Column = "MS_ID" Then
                Return "CAST(:p" & Index.ToString & " AS NUMBER)"
            End If
            Return ":p" & Index.ToString
        End Function

#End Region

#Region "Speichern / Löschen"

        ''' <summary>
        ''' Speichert Masten, Betrachtungen und Verkehrszeichen der Zeichnung in der Datenbank. Neue Objekte bekommen eine
        ''' ID (MAST_ID, MASTSICHT_ID, DB_ID), Kinder die IDs ihrer Eltern (gefunden über ID oder Verweislinie).
        ''' Objekte ohne Eltern werden gemeldet und nicht gespeichert.
        ''' </summary>
        Public Shared Sub saveToDB()
            ' Message mark, used after the transaction to show only this run's warnings.
            Dim lastMsg As Long = TORTERIOMessaging.MessagesLastID
            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim nMast, nBetr, nVZ As Integer
            ' Attributes of blocks are written below, so the document is locked for the whole
            ' transaction.
            Using docLock As DocumentLock = doc.LockDocument
                Using tr As Transaction = doc.TransactionManager.StartTransaction
                    ' Only model space is read.
                    Dim objs As VerkehrObjects = VerkehrObjFunctions.getObjectsFromDWG(doc, tr, True, False)
                    ' Maps each saved object to its database ID as text. It is filled in the order
                    ' masts, then views, then signs, so each child can look up the ID of its
                    ' parent.
                    Dim ids As New Dictionary(Of VerkehrObj_Base, String)
                    For Each o As VerkehrObj_Mast In objs.VerkehrObjArr.OfType(Of VerkehrObj_Mast)()
                        ' Reuses a numeric MAST_ID attribute; otherwise getOrNewID creates a row
                        ' and writes the new ID onto the block.
                        Dim id As Long = getOrNewID(tr, o, "MAST_ID", "VERK_MAST", "VS_ID")
                        ' The value order must follow the column order, because upsert pairs them
                        ' by index.
                        upsert("VERK_MAST", "VS_ID", "VS_DATUM", {"VS_GEOM2D_X", "VS_GEOM2D_Y", "VS_ROTATION", "VS_BLOCKNAME", "VS_LAYER"},
                               {o.Position.X, o.Position.Y, o.Rotation, o.BlockName, o.LayerName}, id)
                        ids(o) = id.ToString : nMast += 1
                    Next
                    For Each o As VerkehrObj_Betrachtung In objs.VerkehrObjArr.OfType(Of VerkehrObj_Betrachtung)()
                        ' A view whose parent mast cannot be found is reported with its handle and
                        ' skipped; it gets no ID and no entry in ids.
                        Dim mast As VerkehrObj_Mast = o.getParentObj(tr, objs, False)
                        If mast Is Nothing Then
                            TORTERIOMessaging.MessageAdd("Betrachtung ohne Mast nicht gespeichert (Handle &h" & Hex(o.GeomObjID.Handle.Value) & ")", MsgSrc & "saveToDB", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                            Continue For
                        End If
                        Dim id As Long = getOrNewID(tr, o, "MASTSICHT_ID", "VERK_MASTSICHT", "MS_ID")
                        ' Writes the parent's ID onto the view, so the drawing matches the row
                        ' saved next.
                        setAtt(tr, o, "MAST_ID", ids(mast))
                        upsert("VERK_MASTSICHT", "MS_ID", "MS_DATUM", {"VS_ID", "MS_GEOM2D_X", "MS_GEOM2D_Y", "MS_ROTATION"}, {ids(mast), o.Position.X, o.Position.Y, o.Rotation}, id)
                        ids(o) = id.ToString : nBetr += 1
                    Next
                    For Each o As VerkehrObj_VZ In objs.VerkehrObjArr.OfType(Of VerkehrObj_VZ)()
                        Dim betr As VerkehrObj_Betrachtung = o.getParentObj(tr, objs, False)
                        ' ids.ContainsKey also rejects signs whose view was skipped above for
                        ' lacking a mast.
                        If betr Is Nothing OrElse Not ids.ContainsKey(betr) Then
                            TORTERIOMessaging.MessageAdd("Verkehrszeichen ohne Betrachtung nicht gespeichert (Handle &h" & Hex(o.GeomObjID.Handle.Value) & ")", MsgSrc & "saveToDB", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                            Continue For
                        End If
                        ' Reads MAST_ID from the view's block. setAtt wrote it in the same
                        ' transaction, so the sign inherits the mast of its view.
                        Dim mastID As String = TORTERIOAcTools.BlockRefGetAttValue(tr, DirectCast(tr.GetObject(betr.GeomObjID, OpenMode.ForRead), BlockReference).AttributeCollection, "MAST_ID")
                        Dim id As Long = getOrNewID(tr, o, "DB_ID", "VERK_VZ", "VZ_ID")
                        setAtt(tr, o, "MAST_ID", mastID)
                        setAtt(tr, o, "MASTSICHT_ID", ids(betr))
                        ' VS_ID and MS_ID are passed as strings and converted by valueExpr's CAST.
                        ' VZ_IDSTR comes from the sign's DB_IDSTR attribute.
                        upsert("VERK_VZ", "VZ_ID", "VZ_DATUM", {"VS_ID", "MS_ID", "VZ_BLOCKNAME", "VZ_GEOM2D_X", "VZ_GEOM2D_Y", "VZ_ROTATION", "VZ_SCALE", "VZ_LAYER", "VZ_IDSTR"},
                               {mastID, ids(betr), o.BlockName, o.Position.X, o.Position.Y, o.Rotation, o.Scale, o.LayerName, o.AttValue("DB_IDSTR")}, id)
                        nVZ += 1
                    Next
                    ' The database statements have already run on the connection outside this
                    ' drawing transaction. If an exception occurs before this line, the rows stay
                    ' in the database while the attribute changes are discarded.
                    tr.Commit()
                End Using
            End Using
            TORTERIOAcConn.AcSendMessage(String.Format("{0}{1} Masten, {2} Betrachtungen, {3} Verkehrszeichen gespeichert", vbLf, nMast, nBetr, nVZ), True, False, True)
            If lastMsg < TORTERIOMessaging.MessagesLastID Then TORTERIOMessaging.MessagesShow(lastMsg)
        End Sub

        ''' <summary>
        ''' Used by all three loops of saveToDB. Tag is the attribute that holds the ID; Table and
        ''' Column name where a new ID is taken from.
        ''' </summary>
        Private Shared Function getOrNewID(ByVal tr As Transaction, ByVal o As VerkehrObj_Base, ByVal Tag As String, ByVal Table As String, ByVal Column As String) As Long
            Dim id As Long
            ' A numeric attribute is taken as is. An empty or non-numeric attribute leads to a new
            ' ID.
            If Long.TryParse(o.AttValue(Tag), id) Then Return id
            id = nextID(Table, Column)
            ' die ID ist gleich vergeben, damit die nächste neue ID weiterzählt
            execute("INSERT INTO " & Table & " (" & Column & ") VALUES (:p0)", id)
            ' Stores the new ID on the block so the next save reuses it.
            setAtt(tr, o, Tag, id.ToString)
            Return id
        End Function

        Private Shared Sub setAtt(ByVal tr As Transaction, ByVal o As VerkehrObj_Base, ByVal Tag As String, ByVal Value As String)
            ' Writes only when the value differs, so unchanged blocks are not modified.
            Dim br As BlockReference = tr.GetObject(o.GeomObjID, OpenMode.ForRead)
            If TORTERIOAcTools.BlockRefGetAttValue(tr, br.AttributeCollection, Tag) <> Value Then TORTERIOAcTools.BlockRefSetAttValue(tr, br.AttributeCollection, Tag, Value, False, False)
        End Sub

        ''' <summary>
        ''' Löscht die gewählten Verkehrsobjekte aus der Datenbank (Mast mit seinen Betrachtungen und Zeichen, Betrachtung mit
        ''' ihren Zeichen, Zeichen); in der Zeichnung bleiben sie, die IDs gelöschter Zeilen werden geleert.
        ''' </summary>
        Public Shared Sub deleteFromDB()
            Dim lastMsg As Long = TORTERIOMessaging.MessagesLastID
            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
            ' The filter (DXF code 0 = "INSERT") allows only block references in the selection.
            Dim psr As PromptSelectionResult = doc.Editor.GetSelection(New PromptSelectionOptions With {.MessageForAdding = "Verkehrsobjekte zum Löschen aus der Datenbank wählen: "},
                                                                        New SelectionFilter({New TypedValue(0, "INSERT")}))
            ' A cancelled or empty selection ends the command without changes.
            If psr.Status <> PromptStatus.OK Then Return
            Dim n As Integer = 0
            Using docLock As DocumentLock = doc.LockDocument
                Using tr As Transaction = doc.TransactionManager.StartTransaction
                    Dim objs As VerkehrObjects = VerkehrObjFunctions.getObjectsFromDWG(doc, tr, True, False)
                    ' A set of the selected IDs for fast lookup while walking all traffic objects
                    ' of the drawing.
                    Dim sel As New HashSet(Of ObjectId)(psr.Value.GetObjectIds)
                    For Each o As VerkehrObj_Base In objs.VerkehrObjArr
                        ' Only selected objects that carry a numeric ID are deleted; objects never
                        ' saved are skipped.
                        If Not sel.Contains(o.GeomObjID) OrElse o.ID = "" Then Continue For
                        Dim id As Long
                        If Not Long.TryParse(o.ID, id) Then Continue For
                        ' n counts only the rows deleted directly. Rows removed along with their
                        ' mast or view are not included.
                        If TypeOf o Is VerkehrObj_Mast Then
                            n += execute("DELETE FROM VERK_MAST WHERE VS_ID = :p0", id)
                        ElseIf TypeOf o Is VerkehrObj_Betrachtung Then
                            n += execute("DELETE FROM VERK_MASTSICHT WHERE MS_ID = :p0", id)
                        ElseIf TypeOf o Is VerkehrObj_VZ Then
                            n += execute("DELETE FROM VERK_VZ WHERE VZ_ID = :p0", id)
                        End If
                    Next
                    ' Betrachtungen und Zeichen gehen mit ihrem Mast bzw. ihrer Betrachtung (ON DELETE CASCADE): jede ID
                    ' der Zeichnung, deren Zeile nicht mehr besteht, wird geleert
                    For Each o As VerkehrObj_Base In objs.VerkehrObjArr
                        ' Each triple lists the attribute tag, the table and the key column,
                        ' checked for every object in the drawing.
                        For Each t As String() In {({"MAST_ID", "VERK_MAST", "VS_ID"}), ({"MASTSICHT_ID", "VERK_MASTSICHT", "MS_ID"}), ({"DB_ID", "VERK_VZ", "VZ_ID"})}
                            Dim id As Long
                            ' If mast 7 is deleted and its view 12 goes with it, a sign carrying
                            ' MAST_ID 7 and MASTSICHT_ID 12 gets both attributes cleared, while
                            ' its own DB_ID stays if its row still exists.
                            If Long.TryParse(o.AttValue(t(0)), id) AndAlso getFromDB("SELECT 1 FROM " & t(1) & " WHERE " & t(2) & " = :p0", id).Rows.Count = 0 Then setAtt(tr, o, t(0), "")
                        Next
                    Next
                    tr.Commit()
                End Using
            End Using
            TORTERIOAcConn.AcSendMessage(vbLf & n.ToString & " Verkehrsobjekte aus der Datenbank gelöscht", True, False, True)
            If lastMsg < TORTERIOMessaging.MessagesLastID Then TORTERIOMessaging.MessagesShow(lastMsg)
        End Sub

        ''' <summary>
        ''' Speichert (Delete = False) bzw. löscht die Bodenmarkierungen der Zeichnung in der Tabelle VERK_BM (Schlüssel,
        ''' Typ, Layer, Punkte des Grundelements als "x,y;x,y;...").
        ''' </summary>
        Public Shared Sub saveBMToDB(ByVal Delete As Boolean)
            Dim lastMsg As Long = TORTERIOMessaging.MessagesLastID
            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim n As Integer = 0
            ' The transaction here is not committed. The drawing is only read; the changes go to
            ' the database through execute.
            Using tr As Transaction = doc.TransactionManager.StartTransaction
                For Each o As VerkehrObj_BMBase In VerkehrObjFunctions.getObjectsFromDWG(doc, tr, True, False).VerkehrObjArr.OfType(Of VerkehrObj_BMBase)()
                    If Delete Then
                        ' Deletes by the marking's group key; n adds up the deleted rows.
                        n += execute("DELETE FROM VERK_BM WHERE BM_KEY = :p0", o.HMapInternalBMGroupID)
                        Continue For
                    End If
                    Dim pts As New List(Of String)
                    ' Curves are sampled at whole parameters. Other entities contribute only the
                    ' object's position.
                    Dim crv As Curve = TryCast(tr.GetObject(o.GeomObjID, OpenMode.ForRead), Curve)
                    If crv IsNot Nothing Then
                        ' The loop runs from Floor(StartParam) to Ceiling(EndParam) and clamps the
                        ' last value to EndParam. A polyline with 3 vertices (0..2) gives 3
                        ' points; a circle (0..2π ≈ 6.283) gives i = 0..7, the last clamped to 2π,
                        ' so 8 points.
                        For i As Integer = CInt(Math.Floor(crv.StartParam)) To CInt(Math.Ceiling(crv.EndParam))
                            Dim p As Point3d = crv.GetPointAtParameter(Math.Min(i, crv.EndParam))
                            ' Three decimals in invariant culture, e.g. "12.346,7.5". Points are
                            ' joined with ";" below.
                            pts.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.###},{1:0.###}", p.X, p.Y))
                        Next
                    Else
                        pts.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:0.###},{1:0.###}", o.Position.X, o.Position.Y))
                    End If
                    ' Update-or-insert as in upsert, but keyed by the group key and with all four
                    ' values bound by position.
                    If execute("UPDATE VERK_BM SET BM_TYPE = :p0, BM_LAYER = :p1, BM_GEOM = :p2, BM_DATUM = SYSDATE WHERE BM_KEY = :p3", o.TypeID, o.LayerName, String.Join(";", pts), o.HMapInternalBMGroupID) = 0 Then
                        execute("INSERT INTO VERK_BM (BM_TYPE, BM_LAYER, BM_GEOM, BM_KEY, BM_DATUM) VALUES (:p0, :p1, :p2, :p3, SYSDATE)", o.TypeID, o.LayerName, String.Join(";", pts), o.HMapInternalBMGroupID)
                    End If
                    ' In save mode, n counts markings, not rows.
                    n += 1
                Next
            End Using
            TORTERIOAcConn.AcSendMessage(vbLf & n.ToString & If(Delete, " Bodenmarkierungen aus der Datenbank gelöscht", " Bodenmarkierungen gespeichert"), True, False, True)
            If lastMsg < TORTERIOMessaging.MessagesLastID Then TORTERIOMessaging.MessagesShow(lastMsg)
        End Sub

        ''' <summary>
        ''' Wählt die Verkehrsblöcke, deren Layer nicht zur Layerstruktur der Datenbank passt (Tabelle VERK_LAYER: Blockname-
        ''' Muster -> Layer-Muster, Like-Muster ohne Groß-/Kleinschreibung; der erste passende Blockname zählt).
        ''' </summary>
        Public Shared Sub getObjsWithWrongLayer()
            Dim lastMsg As Long = TORTERIOMessaging.MessagesLastID
            ' Rules are read in SORT_NR order, because the first rule whose block pattern matches
            ' decides.
            Dim rules As DataTable = getFromDB("SELECT BLOCK_FILTER, LAYER_FILTER FROM VERK_LAYER ORDER BY SORT_NR")
            ' Without rules there is nothing to check; the query error is shown and nothing is
            ' selected.
            If rules Is Nothing Then
                TORTERIOMessaging.MessagesShow(lastMsg)
                Return
            End If
            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim wrong As New List(Of ObjectId)
            Using tr As Transaction = doc.TransactionManager.StartTransaction
                For Each o As VerkehrObj_Base In VerkehrObjFunctions.getObjectsFromDWG(doc, tr, True, False).VerkehrObjArr
                    ' Markings are not checked.
                    If o.isTypeBM Then Continue For
                    For Each r As DataRow In rules.Rows
                        ' Both sides are uppercased, which makes the VB Like comparison (wildcards
                        ' * ? # […]) case-insensitive.
                        If o.BlockName.ToUpper Like r("BLOCK_FILTER").ToString.ToUpper Then
                            If Not o.LayerName.ToUpper Like r("LAYER_FILTER").ToString.ToUpper Then wrong.Add(o.GeomObjID)
                            ' Leaves the rules after the first block match, whether the layer fit
                            ' or not, so later rules never override it.
                            Exit For
                        End If
                    Next
                Next
            End Using
            ' Preselects the objects with a wrong layer for the next command; an empty list
            ' selects nothing.
            doc.Editor.SetImpliedSelection(wrong.ToArray)
            TORTERIOAcConn.AcSendMessage(vbLf & wrong.Count.ToString & " Verkehrsobjekte mit falschem Layer gewählt", True, False, True)
        End Sub

#End Region

    End Class

End Namespace
