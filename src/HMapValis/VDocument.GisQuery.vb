#Region "Imports"

Imports System.Security.Cryptography
Imports System.Threading
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Internal.Calculator
Imports Autodesk.AutoCAD.Internal.StatusBar
Imports Autodesk.AutoCAD.Runtime
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.DateTimeAdditional
Imports TORTERIO.TORTERIOTools.Extensions
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports Oracle.DataAccess.Client

#End Region

Namespace HMapValis
Partial Public Class VDocument

    ''' <summary>
    ''' Loads GIS features from the database into the current drawing, either inside a window or
    ''' through a user-supplied table filter, then inserts points, lines, symbols, hectare marks,
    ''' labels, dimensions and areas in model space or a layout. Everything is written in one
    ''' transaction that is committed only when every step succeeds.
    ''' </summary>
    Public Sub queryItemsFromDB(ByVal AskForQueryWindow As Boolean, ByVal AskForPointAndDist As Boolean, ByVal zoomExtents As Boolean, ByVal AskWithFilter As Boolean, ByVal FilterTableName As String, ByVal FilterSqlWhere As String, ByVal clearCacheBefore As Boolean, ByVal isPlotVIew As Boolean)

        Dim hmapEventsEnabled = VApplication.HMapEventsEnabled
        VApplication.HMapEventsEnabled = False
        VApplication.createValisCommandID()

        Dim showDebugger As Boolean = True

        ' Clearing the cache first forces the following table queries to read fresh data when the
        ' caller asks for it.
        If clearCacheBefore Then
            clearCachedTables()
        End If

        Dim doc As Document = Me.pAcadDoc
        Dim docLock As DocumentLock = Nothing
        Dim tr As Transaction = Nothing
        Dim trCommit As Boolean = False
        Dim queryLayout As ValisLayout = Nothing

        Dim queryOk As Boolean = True
        Try

            ' Every later step works on doc.Database, so a missing document or database stops the
            ' query before any prompt is shown.
            If doc Is Nothing OrElse doc.Database Is Nothing Then
                MessageAdd2("Keine Zeichnung geöffnet bzw. aktiv, Funktion abgebrochen!")
                queryOk = False
            End If

            If queryOk Then
                If Me.isValid Then
                    ' Blocks and lines are appended to model space, so the query refuses to run
                    ' while a layout is the current space.
                    If doc.Database.CurrentSpaceId <> TORTERIOAcTools.getModelSpaceID(doc.Database) Then
                        MessageAdd2("Abfrage funktioniert nur in Modellbereich, Funktion abgebrochen! Bitte in Modellbereich wechseln und Abfrage erneut durchführen.")
                        queryOk = False
                    End If
                Else
                    MessageAdd2("Fehler bei Zugriff auf DWG, Basiseinstellungen können nicht gespeichert werden. Funktion abgebrochen!")
                    queryOk = False
                End If
            End If

            ' A Nothing window means no spatial restriction. In the filter path below this is the
            ' case where no SDO clause is added.
            Dim queryWindow As List(Of VGeom.VGeomPoint) = Nothing
            If queryOk Then

                If queryOk Then
                    If AskForQueryWindow = True Then
                        queryWindow = DwgTools.getRectangle(doc, "Punkt 1 für Fensterauswahl zeigen: ", "Punkt 2 für Fensterauswahl zeigen: ")
                        ' getRectangle must return exactly two corners. Anything else, including a
                        ' cancelled prompt, aborts the query.
                        If Not queryWindow Is Nothing AndAlso queryWindow.Count = 2 Then
                            queryOk = True
                        Else
                            MessageAdd2("Ungültige oder abgebrochene Fensterdefinition, Funktion abgebrochen!")
                            queryOk = False
                        End If
                    End If
                End If

                If queryOk Then
                    If AskForPointAndDist Then
                        Dim pt1 As VGeom.VGeomPoint = DwgTools.getPoint(doc, "Punkt zeigen: ")
                        If Not pt1 Is Nothing Then
                            ' The square is centred on the picked point and uses dist as its
                            ' half-width, with Z dropped. For example, point (100,200) with dist 5
                            ' gives corners (95,195) and (105,205). A zero or negative distance
                            ' aborts.
                            Dim dist As Double = DwgTools.getDistValue(doc, 0, "Abstand: ")
                            If dist > 0 Then
                                queryWindow = New List(Of VGeom.VGeomPoint)
                                queryWindow.Add(New VGeom.VGeomPoint(pt1.X - dist, pt1.Y - dist))
                                queryWindow.Add(New VGeom.VGeomPoint(pt1.X + dist, pt1.Y + dist))
                            Else
                                MessageAdd2("Ungültige oder abgebrochene Abstanddefinition, Funktion abgebrochen!")
                                queryOk = False
                            End If
                        Else
                            MessageAdd2("Ungültige oder abgebrochene Fensterdefinition, Funktion abgebrochen!")
                            queryOk = False
                        End If
                    End If
                End If

                If queryOk Then
                    If AskWithFilter = True Then
                        ' A filtered query needs both a table name and a WHERE condition. Either
                        ' one alone is rejected.
                        If String.IsNullOrWhiteSpace(FilterTableName) OrElse String.IsNullOrWhiteSpace(FilterSqlWhere) Then
                            MessageAdd2("Keine Filtertabelle bzw. kein Filterkriterium eingegeben, Funktion abgebrochen!")
                            queryOk = False
                        End If
                    End If
                End If

                Dim dtPkt As DataTable = Nothing
                ' Logical keys are mapped to the real table names here. The same names are later
                ' compared with FilterTableName and used as target names for merged results.
                Dim tabNamePkt As String = VApplication.getTableName("PUNKT")
                Dim dtGrafik As DataTable = Nothing
                Dim tabNameGrafik As String = VApplication.getTableName("GRAFIK")
                Dim dtSym As DataTable = Nothing
                Dim tabNameSym As String = VApplication.getTableName("SYMBOL")
                Dim dtHektar As DataTable = Nothing
                Dim tabNameHektar As String = VApplication.getTableName("HEKTAR")
                Dim dtBesch As DataTable = Nothing
                Dim tabNameBesch As String = VApplication.getTableName("BESCH")
                Dim dtBemass As DataTable = Nothing
                Dim tabNameBemass As String = VApplication.getTableName("BEMASS")
                Dim dtFlaeche As DataTable = Nothing
                Dim tabNameFlaeche As String = VApplication.getTableName("FLAECHE")

                If isPlotVIew Then
                    Dim projName As String = UC_ValisMain.SharedInstance.getProjName
                    If tr Is Nothing Then tr = doc.Database.TransactionManager.StartTransaction
                    queryLayout = New ValisLayout(doc.Database, tr, projName)
                    ' The query stops if the layout for the current project cannot be built,
                    ' because paper-space inserts depend on it.
                    If queryLayout Is Nothing OrElse Not queryLayout.isValid Then
                        MessageAdd2("Fehler beim Erstellen des Layouts (Projekt: " & projName & "´).")
                        queryOk = False
                    End If
                End If

                ' Without a filter, each of the seven tables is queried for the window. Only the
                ' execution mode differs between the branches below.
                If queryOk AndAlso Not AskWithFilter Then
                    If showDebugger Then TORTERIOAcConn.AcSendMessage(vbNewLine & "Abfragen (ohne Filter) starten ...")
                    Dim dbQueryType As Integer = VApplication.ValidDbQueryType
                    Dim startTime As Date = Now

                    Dim useConnOpen As Boolean = False
                    Dim useTaskAsync As Boolean = True
                    ' Values other than 1, 2 or 3 keep the defaults, which are the same as mode 3
                    ' (parallel tasks, no shared connection).
                    Select Case dbQueryType
                        Case 1 'alle Abfragen mit ConnOpen (keine Threads)
                            useConnOpen = True
                            useTaskAsync = False
                        Case 2 'alle Abfragen ohne ConnOpen (keine Threads)
                            useConnOpen = False
                            useTaskAsync = False
                        Case 3 'alle Abfragen als parallele Threads
                            useConnOpen = False
                            useTaskAsync = True
                    End Select

                    Dim oraConnMaster As ValisDbConnect = Nothing
                    If useConnOpen Then
                        oraConnMaster = ValisDbConnect.getData2_ConnOpen(False, False, True)
                    End If
                    Try

                    If useTaskAsync Then 'im Thread 
                        ' Each of the six window queries runs on the thread pool. Each lambda
                        ' captures oraConnShare, which stays Nothing, so every task gets Nothing
                        ' as its connection argument.
                        Dim dictTasks As New Dictionary(Of String, Task(Of DataTable))
                        Dim oraConnShare As ValisDbConnect = Nothing
                        dictTasks.Add("PUNKT", Task.Run(Function() getDbContent(queryWindow, FilterSqlWhere, tabNamePkt, False, oraConnShare, False)))
                        dictTasks.Add("GRAFIK", Task.Run(Function() getDbContent(queryWindow, FilterSqlWhere, tabNameGrafik, False, oraConnShare, False)))
                        dictTasks.Add("HEKTAR", Task.Run(Function() getDbContent(queryWindow, FilterSqlWhere, tabNameHektar, False, oraConnShare, False)))
                        dictTasks.Add("BESCH", Task.Run(Function() getDbContent(queryWindow, FilterSqlWhere, tabNameBesch, False, oraConnShare, False)))
                        dictTasks.Add("BEMASS", Task.Run(Function() getDbContent(queryWindow, FilterSqlWhere, tabNameBemass, False, oraConnShare, False)))
                        dictTasks.Add("FLAECHE", Task.Run(Function() getDbContent(queryWindow, FilterSqlWhere, tabNameFlaeche, False, oraConnShare, False)))
                        Dim endTimeA As Date = Now
                        Debug.Print("DbQueryTimeA vor WaitAll: " & (endTimeA - startTime).TotalSeconds.ToString)
                        ' The symbol query is built from the point rows, so only the PUNKT task is
                        ' awaited here. The symbol task then starts while the other five keep
                        ' running.
                        Task.WaitAny(dictTasks.Item("PUNKT"))
                        dtPkt = dictTasks.Item("PUNKT").Result
                        dictTasks.Add("SYMBOL", Task.Run(Function() getDbContentSymbolsForPoints(dtPkt, tabNameSym, Nothing, False)))
                        Task.WaitAll(dictTasks.Values.ToArray)
                        Dim endTimeB As Date = Now
                        Debug.Print("DbQueryTimeB nach WaitAll: " & (endTimeB - startTime).TotalSeconds.ToString)
                        TORTERIOAcConn.AcSendMessage("DbQueryTimeB nach WaitAll: " & (endTimeB - startTime).TotalSeconds.ToString)
                        dtPkt = dictTasks.Item("PUNKT").Result
                        dtGrafik = dictTasks.Item("GRAFIK").Result
                        dtSym = dictTasks.Item("SYMBOL").Result
                        dtHektar = dictTasks.Item("HEKTAR").Result
                        dtBesch = dictTasks.Item("BESCH").Result
                        dtBemass = dictTasks.Item("BEMASS").Result
                        dtFlaeche = dictTasks.Item("FLAECHE").Result

                    Else 'nicht im Thread
                        dtPkt = getDbContent(queryWindow, FilterSqlWhere, tabNamePkt, False, oraConnMaster, False)
                        dtGrafik = getDbContent(queryWindow, FilterSqlWhere, tabNameGrafik, False, oraConnMaster, False)
                        ' The symbol query receives the raw Oracle connection of the master
                        ' object, or Nothing when mode 2 opened none.
                        dtSym = getDbContentSymbolsForPoints(dtPkt, tabNameSym, If(oraConnMaster Is Nothing, Nothing, oraConnMaster.OraConnMaster), False)
                        dtHektar = getDbContent(queryWindow, FilterSqlWhere, tabNameHektar, False, oraConnMaster, False)
                        dtBesch = getDbContent(queryWindow, FilterSqlWhere, tabNameBesch, False, oraConnMaster, False)
                        dtBemass = getDbContent(queryWindow, FilterSqlWhere, tabNameBemass, False, oraConnMaster, False)
                        dtFlaeche = getDbContent(queryWindow, FilterSqlWhere, tabNameFlaeche, False, oraConnMaster, False)
                    End If

                    ' The null-conditional count turns a Nothing table into 0, so the console
                    ' report works even when a query returned nothing.
                    Dim cntPkt As Integer = If(dtPkt?.Rows.Count, 0)
                    If showDebugger Then TORTERIOAcConn.AcSendMessage(tabNamePkt & " - Abfrage 1: " & cntPkt.ToString)
                    Dim cntGrafik As Integer = If(dtGrafik?.Rows.Count, 0)
                    If showDebugger Then TORTERIOAcConn.AcSendMessage(tabNameGrafik & " - Abfrage 2: " & cntGrafik.ToString)
                    Dim cntSymbole As Integer = If(dtSym?.Rows.Count, 0)
                    If showDebugger Then TORTERIOAcConn.AcSendMessage(tabNameSym & " - Abfrage 3: " & cntSymbole.ToString)
                    Dim cntHektar As Integer = If(dtHektar?.Rows.Count, 0)
                    If showDebugger Then TORTERIOAcConn.AcSendMessage(tabNameHektar & " - Abfrage 4: " & cntHektar.ToString)
                    Dim cntBesch As Integer = If(dtBesch?.Rows.Count, 0)
                    If showDebugger Then TORTERIOAcConn.AcSendMessage(tabNameBesch & " - Abfrage 5: " & cntBesch.ToString)
                    Dim cntBemass As Integer = If(dtBemass?.Rows.Count, 0)
                    If showDebugger Then TORTERIOAcConn.AcSendMessage(tabNameBemass & " - Abfrage 6: " & cntBemass.ToString)
                    Dim cntFlaeche As Integer = If(dtFlaeche?.Rows.Count, 0)
                    If showDebugger Then TORTERIOAcConn.AcSendMessage(tabNameFlaeche & " - Abfrage 7: " & cntFlaeche.ToString)
                    Dim endTime As Date = Now
                    TORTERIOAcConn.AcSendMessage("DbQueryTime1: " & (endTime - startTime).TotalSeconds.ToString)
                    Debug.Print("XXX")

                    Finally
                    ' Runs even when a query throws, and closes the shared connection only if it
                    ' was opened and is still open.
                    If Not oraConnMaster Is Nothing AndAlso Not oraConnMaster.OraConnMaster Is Nothing Then
                        If oraConnMaster.OraConnMaster.State = ConnectionState.Open Then oraConnMaster.OraConnMaster.Close()
                    End If
                    End Try

                ElseIf queryOk AndAlso AskWithFilter Then
                    If showDebugger Then TORTERIOAcConn.AcSendMessage(vbNewLine & "Abfragen (mit Filter) starten ...")
                    ' The user's condition is wrapped in parentheses so that an OR inside it stays
                    ' separate from the spatial AND. For example, "A=1 OR B=2" becomes "WHERE (A=1
                    ' OR B=2) AND (...)".
                    Dim sqlFilter As String = "SELECT * FROM " & FilterTableName & " WHERE (" & FilterSqlWhere & ")"
                    If Not queryWindow Is Nothing Then
                        sqlFilter &= " AND (" & ValisDbConnect.getSdoFilterSql(FilterTableName, queryWindow) & ")"
                    End If
                    Try
                        ' The result starts under a neutral name and is renamed below to the real
                        ' table name. That name later drives the xdata application names and the
                        ' merges.
                        Dim dtQuery As DataTable = ValisDbConnect.getData(sqlFilter, False, False, "TB_QueryBaseItems")
                        If Not dtQuery Is Nothing AndAlso dtQuery.Rows.Count > 0 Then
                            If showDebugger Then TORTERIOAcConn.AcSendMessage(dtQuery.TableName & " - Abfrage X: " & dtQuery.Rows.Count.ToString)

                            ' Gives the result an ID primary key when the database supplied none.
                            If dtQuery.PrimaryKey.Length = 0 Then setDBTablePrimaryKey(dtQuery, "ID")

                            ' The result is classified by its columns. LAYER without HOOK_ID is a
                            ' base table chosen by name, HOOK_ID marks symbol rows, and SEGMENT_ID
                            ' marks a segment list. A table with both LAYER and HOOK_ID therefore
                            ' takes the symbol branch.
                            If dtQuery.Columns.Contains("LAYER") AndAlso Not dtQuery.Columns.Contains("HOOK_ID") Then
                                Select Case FilterTableName
                                    Case tabNamePkt
                                        dtPkt = dtQuery
                                        dtQuery.TableName = tabNamePkt
                                    Case tabNameGrafik
                                        dtGrafik = dtQuery
                                        dtQuery.TableName = tabNameGrafik
                                        ' Connections need their end points, so the matching point
                                        ' rows are fetched. They are merged through addDbContent,
                                        ' whose return value replaces dtPkt.
                                        Dim dtPkt2 As DataTable = getDbContentPointsForGrafik(dtGrafik, tabNamePkt)
                                        If Not dtPkt2 Is Nothing AndAlso dtPkt2.Rows.Count > 0 Then
                                            If showDebugger Then TORTERIOAcConn.AcSendMessage(dtPkt2.TableName & " - Abfrage X: " & dtPkt2.Rows.Count.ToString & " (Punkte für Verbindungen)")
                                            dtPkt = addDbContent(dtPkt2, tabNamePkt)
                                        End If
                                    Case tabNameHektar
                                        dtHektar = dtQuery
                                        dtQuery.TableName = tabNameHektar
                                    Case tabNameBesch
                                        dtBesch = dtQuery
                                        dtQuery.TableName = tabNameBesch
                                    Case tabNameBemass
                                        dtBemass = dtQuery
                                        dtQuery.TableName = tabNameBemass
                                        Dim dtPkt2 As DataTable = getDbContentPointsForBemass(dtBemass, tabNamePkt)
                                        If Not dtPkt2 Is Nothing AndAlso dtPkt2.Rows.Count > 0 Then
                                            If showDebugger Then TORTERIOAcConn.AcSendMessage(dtPkt2.TableName & " - Abfrage X: " & dtPkt2.Rows.Count.ToString & " (Punkte für Bemassungen)")
                                            dtPkt = addDbContent(dtPkt2, tabNamePkt)
                                        End If
                                    Case tabNameFlaeche
                                        dtFlaeche = dtQuery
                                        dtQuery.TableName = tabNameFlaeche
                                        ' The order matters here. The connections of the areas are
                                        ' merged first, and the points are then derived from the
                                        ' combined dtGrafik, so every connection brought in by an
                                        ' area also gets its points.
                                        Dim grafik As DataTable = getDbContentGrafikForFlaechen(dtFlaeche, tabNameGrafik)
                                        If Not grafik Is Nothing AndAlso grafik.Rows.Count > 0 Then
                                            If showDebugger Then TORTERIOAcConn.AcSendMessage(grafik.TableName & " - Abfrage X: " & grafik.Rows.Count.ToString & " (Verbindungen für Flächen)")
                                            dtGrafik = addDbContent(grafik, tabNameGrafik)
                                        End If
                                        Dim dtPkt2 As DataTable = getDbContentPointsForGrafik(dtGrafik, tabNamePkt)
                                        If Not dtPkt2 Is Nothing AndAlso dtPkt2.Rows.Count > 0 Then
                                            If showDebugger Then TORTERIOAcConn.AcSendMessage(dtPkt2.TableName & " - Abfrage X: " & dtPkt2.Rows.Count.ToString & " (Punkte für Verbindungen)")
                                            dtPkt = addDbContent(dtPkt2, tabNamePkt)
                                        End If

                                    ' RASTER is accepted as a filter table but loads nothing, and
                                    ' queryOk stays True.
                                    Case "RASTER"

                                    Case Else
                                        MessageAdd2("Ungültiger Tabellenname für Filter ('" & FilterTableName & "')")
                                        queryOk = False
                                End Select

                            ElseIf dtQuery.Columns.Contains("HOOK_ID") Then
                                ' The rows of this symbol table need their hook points. The points
                                ' are merged first, and the symbol rows are then added to the
                                ' symbol table.
                                If dtQuery.Rows.Count > 0 Then
                                    'zuerst die Punkte mit id=hook_id holen ...
                                    Dim dtSymP As DataTable = getDbContentPointsForSymbols(dtQuery, tabNamePkt)
                                    If Not dtSymP Is Nothing AndAlso dtSymP.Rows.Count > 0 Then
                                        If showDebugger Then TORTERIOAcConn.AcSendMessage(dtSymP.TableName & " - Abfrage X: " & dtSymP.Rows.Count.ToString & " (Punkte für Symbole)")
                                        dtPkt = addDbContent(dtSymP, tabNamePkt)
                                    End If
                                    'dann die Symbole ...
                                    dtSym = addDbContent(dtQuery, tabNameSym)
                                End If

                            ElseIf dtQuery.Columns.Contains("SEGMENT_ID") Then
                                For Each drPkt As DataRow In dtQuery.Rows
                                    Dim arrSegs() As Integer = Me.convertVArrayDataToIntArr(drPkt.Item("SEGMENT_ID"))
                                    Dim arrTyps() As Integer = Me.convertVArrayDataToIntArr(drPkt.Item("SEGMENT_TYPE"))
                                    For i As Integer = 0 To arrSegs.GetUpperBound(0)
                                        Dim id As Integer = arrSegs(i)
                                        Dim typ As Integer = arrTyps(i)
                                        ' Only types 0 (point), 2 (symbol plus its points) and 4
                                        ' (connection) load data. Types 1, 3, 5 and 6 only log a
                                        ' message, type 8 is ignored, and any other type is logged
                                        ' with the row ID.
                                        Select Case typ
                                            Case 0 'GIS_PUNKT
                                                Dim dtSeg As DataTable = getDbContentByIDs(arrSegs(i).ToString, tabNamePkt, "ID")
                                                If Not dtSeg Is Nothing AndAlso dtSeg.Rows.Count > 0 Then
                                                    If showDebugger Then TORTERIOAcConn.AcSendMessage(dtSeg.TableName & " - Abfrage X: " & dtSeg.Rows.Count.ToString)
                                                    dtPkt = addDbContent(dtSeg, tabNamePkt)
                                                End If
                                            Case 1 'X_GEO_LINE ?
                                                MessageAdd2("Sprungmarke sollte nicht erreicht werden: SEGMENT_TYPE = " & typ.ToString)
                                            Case 2 'SYMBOL ?
                                                Dim dtSeg2 As DataTable = getDbContentByIDs(arrSegs(i).ToString, tabNameSym, "ID")
                                                If Not dtSeg2 Is Nothing AndAlso dtSeg2.Rows.Count > 0 Then
                                                    If showDebugger Then TORTERIOAcConn.AcSendMessage(dtSeg2.TableName & " - Abfrage X: " & dtSeg2.Rows.Count.ToString)
                                                    dtSym = addDbContent(dtSeg2, tabNameSym)
                                                End If
                                                ' The points are looked up for the whole accumulated
                                                ' dtSym, not only for the segment just added. Points
                                                ' for earlier symbols are therefore requested again
                                                ' on every type-2 segment.
                                                Dim dtSeg As DataTable = getDbContentPointsForSymbols(dtSym, tabNamePkt)
                                                If Not dtSeg Is Nothing AndAlso dtSeg.Rows.Count > 0 Then
                                                    If showDebugger Then TORTERIOAcConn.AcSendMessage(dtSeg.TableName & " - Abfrage X: " & dtSeg.Rows.Count.ToString)
                                                    dtPkt = addDbContent(dtSeg, tabNamePkt)
                                                End If
                                            Case 3 'x_GEO_POINT ?
                                                MessageAdd2("Sprungmarke sollte nicht erreicht werden: SEGMENT_TYPE = " & typ.ToString)
                                            Case 4 'GRAFIK ?
                                                Dim dtSeg As DataTable = getDbContentByIDs(arrSegs(i).ToString, tabNameGrafik, "ID")
                                                If Not dtSeg Is Nothing AndAlso dtSeg.Rows.Count > 0 Then
                                                    If showDebugger Then TORTERIOAcConn.AcSendMessage(dtSeg.TableName & " - Abfrage X: " & dtSeg.Rows.Count.ToString)
                                                    dtGrafik = addDbContent(dtSeg, tabNameGrafik)
                                                End If
                                            Case 5 'TEXT ?
                                                MessageAdd2("Sprungmarke sollte nicht erreicht werden: SEGMENT_TYPE = " & typ.ToString)
                                            Case 6 'GIS_FLAECHE ?
                                                MessageAdd2("Sprungmarke sollte nicht erreicht werden: SEGMENT_TYPE = " & typ.ToString)
                                            Case 8 'ForNet_ID

                                            Case Else
                                                MessageAdd2("Ungültiger SEGMENT_TYPE: " & typ.ToString & " in Table '" & FilterTableName & "' / ID=" & drPkt.Item("ID").ToString)
                                        End Select
                                    Next
                                Next
                            End If
                        Else
                            MessageAdd2("Keine Daten für den gegebenen Filter gefunden ('" & FilterSqlWhere & "')")
                            queryOk = False
                        End If
                    Catch ex As Exception
                        MessageAdd2("Ungültiger SQL String" & vbCrLf & sqlFilter, ex)
                        queryOk = False
                    End Try

                End If

                'wenn zu viele Abfragen dann Warnung ausgeben,  
                If queryOk Then
                    ' Above 10000 rows the user must confirm. No and Cancel both abort. The check
                    ' uses ElseIf, so when the points already trigger the prompt, the connection
                    ' count is not checked as well.
                    If Not dtPkt Is Nothing AndAlso dtPkt.Rows.Count > 10000 Then
                        Dim ret As MsgBoxResult = MsgBox("Anzahl der abgefragten Punkte > " & 10000.ToString &
                                                         vbCrLf & "Anlegen in Zeichnungsbereich kann zu Verzögerungen führen" & vbCrLf &
                                                         "Dennoch fortsetzen?", vbYesNoCancel)
                        If Not ret = MsgBoxResult.Yes Then
                            MessageAdd2("Wegen zu vieler Element Abfrage nicht ausgeführt")
                            queryOk = False
                        End If

                    ElseIf Not dtGrafik Is Nothing AndAlso dtGrafik.Rows.Count > 10000 Then
                        Dim ret As MsgBoxResult = MsgBox("Anzahl der abgefragten Verbindungen > " & 10000.ToString &
                                                         vbCrLf & "Anlegen in Zeichnungsbereich kann zu Verzögerungen führen" & vbCrLf &
                                                         "Dennoch fortsetzen?", vbYesNoCancel)
                        If Not ret = MsgBoxResult.Yes Then
                            MessageAdd2("Wegen zu vieler Element Abfrage nicht ausgeführt")
                            queryOk = False
                        End If
                    End If
                End If

                ' Drawing work starts only when points, hectare marks or labels have rows. Results
                ' that contain only connections, symbols, dimensions or areas open no transaction
                ' here.
                If queryOk AndAlso ((Not dtPkt Is Nothing AndAlso dtPkt.Rows.Count > 0) _
                            OrElse (Not dtHektar Is Nothing AndAlso dtHektar.Rows.Count > 0) _
                            OrElse (Not dtBesch Is Nothing AndAlso dtBesch.Rows.Count > 0)) Then
                    'wenn Punkte, Hektar, oder Beschriftungsdaten vorhanden sind dann Dokument und Transaktion initialisieren
                    If docLock Is Nothing Then docLock = doc.LockDocument()
                    If tr Is Nothing Then tr = doc.Database.TransactionManager.StartTransaction

                    Try
                        queryOk = True
                        ' Model space is opened for write once and shared by every insert routine
                        ' below.
                        Dim modelSpaceRecord As BlockTableRecord = TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite)

                        'prüfen, ob layer existiert und bei Bedarf anlegen, Handle zurückgeben
                        If queryOk AndAlso Not dtPkt Is Nothing AndAlso dtPkt.Rows.Count > 0 Then
                            ' createLayer returns the existing layer or a new one. The layer ID
                            ' must be valid before any block is placed on it.
                            Dim layerIDPoints As ObjectId = TORTERIOAcTools.createLayer(tr, doc.Database, ValisGisBase_Point_LayerName, ValisGisBase_Point_LayerColor, -1, 0)

                            ' Loads the point block definition if needed and registers the xdata
                            ' application names, one of which is built from this table's name.
                            Dim blockPointsId As ObjectId = Me.prepareGisBasePointBlock(doc, tr, modelSpaceRecord, layerIDPoints, dtPkt.TableName)

                            If blockPointsId.IsValid AndAlso layerIDPoints.IsValid Then
                                ' Returns the point blocks already in the drawing.
                                ' createGisPointsFromTable relates them to dtPkt by ID and skips
                                ' every row that already has a block.
                                Dim dtPktGIS As DataTable = getGisPointsFromDWG(doc, tr, dtPkt)
                                queryOk = createGisPointsFromTable(doc, tr, modelSpaceRecord, queryLayout, blockPointsId, layerIDPoints, dtPkt, dtPktGIS)

                            Else
                                If Not blockPointsId.IsValid Then
                                    MessageAdd2("Fehler beim Anlegen der Blockdefinition für GIS-Punkte")
                                ElseIf Not layerIDPoints.IsValid Then
                                    MessageAdd2("Fehler beim Anlegen des GIS-Layers 'ValisGisBaseGeom_Point")
                                End If
                                queryOk = False
                            End If

                        End If

                        If queryOk AndAlso Not dtGrafik Is Nothing AndAlso dtGrafik.Rows.Count > 0 Then
                            Dim layerIDLines As ObjectId = TORTERIOAcTools.createLayer(tr, doc.Database, ValisGisBase_Line_LayerName, ValisGisBase_Line_LayerColor, -1, 0)
                            If layerIDLines.IsValid Then
                                Dim dtLineGIS As DataTable = getGisLinesFromDWG(doc, tr, dtGrafik)
                                ' The line routine also receives dtPkt, the points loaded in this
                                ' run.
                                queryOk = createGisLinesFromTable(doc, tr, modelSpaceRecord, queryLayout, layerIDLines, dtGrafik, dtLineGIS, dtPkt)
                            Else
                                MessageAdd2("Fehler beim Anlegen des GIS-Layers 'ValisGisBaseGeom_Line")
                                queryOk = False
                            End If
                        End If

                        If queryOk AndAlso Not dtSym Is Nothing AndAlso dtSym.Rows.Count > 0 Then
                            ' The drawing is read again after the points were inserted, so that
                            ' hook points created in this run are found too. Rows.Find requires
                            ' the returned table to have a primary key.
                            Dim dtPktGIS As DataTable = getGisPointsFromDWG(doc, tr, dtPkt)
                            For Each drSym As DataRow In dtSym.Rows
                                Dim hookId As Integer = Convert.ToInt32(drSym.Item("HOOK_ID"))
                                Dim drHook As DataRow = dtPktGIS.Rows.Find(hookId)
                                ' A symbol whose hook point has no block in the drawing is
                                ' skipped. It is not drawn on its own.
                                If drHook Is Nothing Then Continue For
                                Dim entHandle As Object = drHook.Item("V_ObjID")
                                Dim entId As ObjectId = If(entHandle Is Nothing, Nothing, CType(entHandle, ObjectId))
                                Dim ent As Entity = CType(tr.GetObject(entId, OpenMode.ForWrite), Entity)
                                ' Symbols add no geometry of their own. Their values are written
                                ' as attributes onto the block of the hook point.
                                saveAttValuesToEntity(tr, ent, drSym)
                            Next
                        End If

                        If queryOk AndAlso Not dtHektar Is Nothing AndAlso dtHektar.Rows.Count > 0 Then
                            Dim layerIDHektar As ObjectId = TORTERIOAcTools.createLayer(tr, doc.Database, ValisGisBase_HektarMarker_LayerName, ValisGisBase_HektarMarker_LayerColor, -1, 0)
                            ' Hectare marks use the same point block definition as GIS points, on
                            ' their own layer and with an application name built from their own
                            ' table name.
                            Dim blockHektarId As ObjectId = Me.prepareGisBasePointBlock(doc, tr, modelSpaceRecord, layerIDHektar, dtHektar.TableName)
                            If blockHektarId.IsValid AndAlso layerIDHektar.IsValid Then
                                Dim dtPktGIS As DataTable = getGisPointsFromDWG(doc, tr, dtHektar)
                                queryOk = createGisPointsFromTable(doc, tr, modelSpaceRecord, queryLayout, blockHektarId, layerIDHektar, dtHektar, dtPktGIS)
                            Else
                                If Not blockHektarId.IsValid Then
                                    MessageAdd2("Fehler beim Anlegen der Blockdefinition für Hektarnetzmarken")
                                ElseIf Not layerIDHektar.IsValid Then
                                    MessageAdd2("Fehler beim Anlegen des Hektarnetzmarken 'ValisGisBaseGeom_Hektar")
                                End If
                                queryOk = False
                            End If
                        End If

                        If queryOk AndAlso Not dtBesch Is Nothing AndAlso dtBesch.Rows.Count > 0 Then
                            Dim layerIDBesch As ObjectId = TORTERIOAcTools.createLayer(tr, doc.Database, ValisGisBase_Beschriftung_LayerName, ValisGisBase_Beschriftung_LayerColor, -1, 0)
                            Dim blockBeschId As ObjectId = Me.prepareGisBasePointBlock(doc, tr, modelSpaceRecord, layerIDBesch, dtBesch.TableName)
                            If blockBeschId.IsValid AndAlso layerIDBesch.IsValid Then
                                Dim dtPktGIS As DataTable = getGisPointsFromDWG(doc, tr, dtBesch)
                                ' Labels follow the same block path as points and hectare marks,
                                ' with a separate layer and an application name built from the
                                ' label table name.
                                queryOk = createGisPointsFromTable(doc, tr, modelSpaceRecord, queryLayout, blockBeschId, layerIDBesch, dtBesch, dtPktGIS)
                            Else
                                If Not blockBeschId.IsValid Then
                                    MessageAdd2("Fehler beim Anlegen der Blockdefinition für Beschriftung")
                                ElseIf Not layerIDBesch.IsValid Then
                                    MessageAdd2("Fehler beim Anlegen des Beschriftung 'ValisGisBaseGeom_Besch")
                                End If
                                queryOk = False
                            End If
                        End If

                        If queryOk AndAlso Not dtBemass Is Nothing AndAlso dtBemass.Rows.Count > 0 Then
                            Dim layerIDBemass As ObjectId = TORTERIOAcTools.createLayer(tr, doc.Database, ValisGisBase_BemassungBlock_LayerName, ValisGisBase_BemassungBlock_LayerColor, -1, 0)
                            If layerIDBemass.IsValid Then
                                Dim dtBemassGIS As DataTable = getGisBemassungFromDWG(doc, tr, dtBemass)
                                ' Dimensions receive the point table but no layout, so unlike the
                                ' other features they are not routed to paper space.
                                queryOk = createGisBemassungFromTable(doc, tr, modelSpaceRecord, layerIDBemass, dtBemass, dtBemassGIS, dtPkt)
                            Else
                                MessageAdd2("Fehler beim Anlegen des GIS-Layers 'ValisGisBaseGeom_Bemass")
                                queryOk = False
                                queryOk = False
                            End If
                        End If

                        If queryOk AndAlso Not dtFlaeche Is Nothing AndAlso dtFlaeche.Rows.Count > 0 Then
                            Dim layerIDFlaeche As ObjectId = TORTERIOAcTools.createLayer(tr, doc.Database, ValisGisBase_Flaeche_LayerName, ValisGisBase_Flaeche_LayerColor, -1, 0)
                            If layerIDFlaeche.IsValid Then
                                Dim dtFlaecheGIS As DataTable = getGisFlaecheFromDWG(doc, tr, dtFlaeche)
                                ' Areas receive the connection and point tables loaded in this run
                                ' as well as the layout.
                                queryOk = createGisFlaechenFromTable(doc, tr, modelSpaceRecord, queryLayout, layerIDFlaeche, dtFlaeche, dtFlaecheGIS, dtGrafik, dtPkt)
                            Else
                                MessageAdd2("Fehler beim Anlegen des GIS-Layers 'ValisGisBaseGeom_Flaeche")
                                queryOk = False
                            End If
                        End If

                    Catch ex As Exception
                        MessageAdd2("Unbekannter Fehler, Funktion abgebrochen!", ex)
                        queryOk = False
                    End Try

                End If

            End If

            If Not queryLayout Is Nothing Then queryLayout.freezeGisBaseLayers(tr)

            ' Only a fully successful run is committed. Otherwise the Dispose in Finally ends the
            ' transaction without a commit, and AutoCAD then rolls back every insert.
            If queryOk AndAlso tr IsNot Nothing Then tr.Commit()

        Catch ex As Exception
            MessageAdd2("Error accessing AutoCAD drawing document", ex)

        Finally
            ' The order matters: layout objects are closed first, then the transaction is
            ' disposed, and only then is the document lock released. The lock must stay held while
            ' the transaction is still open.
            If Not queryLayout Is Nothing Then queryLayout.closeLayoutObjects()
            If tr IsNot Nothing Then tr.Dispose() : tr = Nothing
            If docLock IsNot Nothing Then docLock.Dispose() : docLock = Nothing
            TORTERIOAcConn.AcSendCommandPrompt()
        End Try

        VApplication.HMapEventsEnabled = hmapEventsEnabled
    End Sub

End Class

End Namespace
