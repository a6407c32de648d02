' Reads GIS records attached to drawing entities as XData and draws new polylines from GIS table
' rows. The property display method builds one table of linked rows for the current selection and
' lists it per source table in a ComboBox. The other two methods share the caller's transaction.
' One collects the rows already present as line entities, and the other draws polylines only for
' source rows whose ID is not yet among them. None of these methods commits the transaction they
' use.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports TORTERIO.HMap.Symbols
Imports TORTERIO.HMap.HMapValis.VDbTables
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOGisConn
Imports TORTERIO.TORTERIOTools
Imports Oracle.DataAccess.Client
Imports TORTERIO.HMap.HMapDGM.dgm
Imports TORTERIO.HMap.ValisDbConnect
Imports TORTERIO.TORTERIODkmTools
Imports TORTERIO.HMap.Global
Imports TORTERIO.ValisBasics
Imports TORTERIO.HMap.VerkDB2.DBService
Imports DataTable = System.Data.DataTable

Namespace HMapValis
    Partial Public Class VDocument

#Region "Properties"



#End Region
#Region "functions"


        ''' <summary>
        ''' Takes the pickfirst selection if there is one, otherwise prompts the user. Entities
        ''' tagged "ValisDispRep" are replaced by the GIS base entity their XData points to, and the
        ''' selection is widened to that set. The method then reads each entity's table rows and,
        ''' for each known main table, queries the extra rows that reference those records. The
        ''' outcome reaches the caller through COMBDest's items and Tag, with one entry per table
        ''' name.
        ''' </summary>
        Public Function getValisDataFromObjects(ByRef COMBDest As ComboBox, ByRef PGDest As PropertyGrid) As DataTable
            'ist das nur für Eigenschaftenanzeige
            Dim TableRet As DataTable = Nothing
            Dim TrAct As Transaction = Nothing
            Dim SelectedObjectsIDs As ObjectIdCollection, TempPSRes As PromptSelectionResult

            ' Both outputs are reset first, so a cancelled selection or an exception leaves an
            ' empty combo and grid.
            COMBDest.Items.Clear()
            PGDest.SelectedObject = Nothing

            Try
                SelectedObjectsIDs = Nothing

                ' An existing pickfirst selection takes priority, and GetSelection is used only
                ' when it is empty or absent.
                TempPSRes = pAcadDoc.Editor.SelectImplied
                If Not TempPSRes Is Nothing AndAlso Not TempPSRes.Value Is Nothing AndAlso TempPSRes.Value.Count > 0 Then
                    SelectedObjectsIDs = New ObjectIdCollection(TempPSRes.Value.GetObjectIds)
                Else
                    ' Focus goes to the drawing window before prompting, so the user can pick
                    ' without clicking into it first.
                    AcSetFocus()
                    TempPSRes = pAcadDoc.Editor.GetSelection()
                    If Not TempPSRes Is Nothing AndAlso Not TempPSRes.Value Is Nothing AndAlso TempPSRes.Value.Count > 0 Then
                        SelectedObjectsIDs = New ObjectIdCollection(TempPSRes.Value.GetObjectIds)
                    End If
                End If

                ' TempCol collects the GIS base entities, each at most once, even when several
                ' display entities lead to the same base entity.
                Dim TempCol As ObjectIdCollection = New ObjectIdCollection

                If Not SelectedObjectsIDs Is Nothing AndAlso SelectedObjectsIDs.Count > 0 Then

                    If TrAct Is Nothing Then
                        TrAct = pAcadDoc.Database.TransactionManager.StartTransaction()
                    End If

                    'prüfen welche Objekte es sind, ggf. erweitern
                    For Each TempID As ObjectId In SelectedObjectsIDs
                        ' Invalid or erased IDs are skipped silently, since GetObject would fail
                        ' on them.
                        If TempID.IsValid AndAlso Not TempID.IsErased Then
                            Dim TempObj As DBObject = TrAct.GetObject(TempID, OpenMode.ForRead)

                            'Checken ob GIS-Grafikobjekt
                            Dim ResBuffer As ResultBuffer
                            ResBuffer = TempObj.GetXDataForApplication("ValisGisBaseData")
                            If Not ResBuffer Is Nothing Then
                                ' Entities carrying "ValisGisBaseData" count as GIS objects
                                ' themselves.
                                If Not TempCol.Contains(TempID) Then TempCol.Add(TempID)
                            Else
                                'checken ob Einsatzobjekt
                                ResBuffer = TempObj.GetXDataForApplication("ValisDispRep")
                                If Not ResBuffer Is Nothing Then
                                    Dim TempHandle As Handle
                                    ' A display entity is not shown itself. The handle stored in
                                    ' its XData is resolved to the GIS entity, and that entity is
                                    ' added only if it still exists in the database.
                                    TempHandle = getDataFromEnt_getGisHandleFromDispRepEnt(ResBuffer)
                                    Dim TempID2 As ObjectId
                                    TempID2 = getObjectIDByHandle(pAcadDoc.Database, TempHandle.Value)
                                    If TempID2.IsValid AndAlso Not TempID2.IsErased Then
                                        If Not TempCol.Contains(TempID2) Then TempCol.Add(TempID2)
                                    End If
                                End If
                            End If
                        End If
                    Next

                    'Auswahl erweitern...
                    Dim TempArr(TempCol.Count - 1) As ObjectId

                    ' TempArr is declared with upper bound Count - 1, so it has exactly Count
                    ' slots. With no qualifying entity it has length zero.
                    TempCol.CopyTo(TempArr, 0)

                    ' The widened set becomes the pickfirst selection, so the highlighted objects
                    ' match what the grid will show.
                    pAcadDoc.Editor.SetImpliedSelection(TempArr)


                    SelectedObjectsIDs = TempCol
                End If

                If Not TempCol Is Nothing AndAlso TempCol.Count > 0 Then

                    Dim TempTable As DataTable = New DataTable

                    Dim Tcol1 As DataColumn = TempTable.Columns.Add("TableName", GetType(String))
                    Dim Tcol1b As DataColumn = TempTable.Columns.Add("TableNameMain", GetType(String))
                    Dim Tcol2 As DataColumn = TempTable.Columns.Add("ID", GetType(Long))
                    Dim Tcol3 As DataColumn = TempTable.Columns.Add("ObjID", GetType(ObjectId))
                    Dim Tcol4 As DataColumn = TempTable.Columns.Add("DataRow", GetType(DataRow))

                    ' Each entity's XData is scanned for every application entry, so one entity
                    ' can yield rows from several tables.
                    For Each TempObjID As ObjectId In TempCol
                        Dim TempObj As DBObject = TrAct.GetObject(TempObjID, OpenMode.ForRead)
                        If Not TempObj.XData Is Nothing Then
                            Dim TempVals() As TypedValue = TempObj.XData.AsArray

                            For N As Integer = 0 To TempVals.GetUpperBound(0)
                                ' Group code 1001 marks a registered application name. Entries
                                ' named "ValisTable_..." are followed by the table name at N+1 and
                                ' a colon-separated value at N+2, and the code relies on both
                                ' being present.
                                If TempVals(N).TypeCode = 1001 AndAlso TempVals(N).Value.ToString.StartsWith("ValisTable_") Then
                                    Dim TableName As String = TempVals(N + 1).Value.ToString
                                    Dim TableNameMain As String
                                    TableNameMain = VDbTableItem.getTableNameMain(TableName)
                                    ' The record ID is the third colon-separated field. A value
                                    ' such as "x:y:17" gives 17, and fewer than three fields throw
                                    ' into the outer Catch.
                                    Dim RecID As Integer = Convert.ToInt32(TempVals(N + 2).Value.ToString.Split(":"c)(2))

                                    'Geom lesen
                                    Dim DBTable As DataTable
                                    DBTable = getDBTableStructByFullName(TableName, False)

                                    Dim ResDict As Dictionary(Of Integer, DataRow)
                                    ' The table structure is needed so the helper can return rows
                                    ' shaped like that table. Each row is stored with its table
                                    ' names, record ID and source entity, which lets later queries
                                    ' map back to the entity.
                                    ResDict = getDataFromEnt_DBRowContentGIS(TrAct, TempObj, DBTable)

                                    If Not ResDict Is Nothing AndAlso ResDict.Count > 0 Then
                                        'und zuweisen
                                        For Each Trow As DataRow In ResDict.Values
                                            TempTable.Rows.Add(TableName, TableNameMain, RecID, TempObjID, Trow)
                                        Next
                                    End If
                                End If
                            Next
                        Else
                            'Keine Verknüpfung erstellen
                        End If
                    Next

                    If Not TempTable Is Nothing AndAlso TempTable.Rows.Count > 0 Then
                        Dim TempRes As Dictionary(Of String, VDbTableItem)
                        ' These are the tables whose rows reference geometry records, and each is
                        ' queried below for every main table present.
                        TempRes = VDbTables.getTables_ObjectGeomOnly(VApplication.getDbID)

                        'ListeTables sortieren nach Geo-Typ
                        Dim TView As New DataView(TempTable)
                        ' ToTable with distinct = True yields each main table name once. The
                        ' per-table query then runs once per geometry type, not once per row.
                        Dim TSortedTable = TView.ToTable(True, {"TableNameMain"})
                        Dim TableMainArr() As String = (From myrow In TSortedTable Select myrow.Field(Of String)("TableNameMain")).ToArray

                        ' TypeID lives outside the loop. An unknown main table name is reported
                        ' and its linked data is not queried.
                        Dim TypeID As Integer = -1

                        ' For an unknown name the message is logged and Continue For skips the
                        ' queries, so TypeID from an earlier pass is never used for it.
                        For Each TempMainTable As String In TableMainArr
                            Select Case TempMainTable
                                Case "PUNKT" : TypeID = 0
                                Case "BESCH" : TypeID = 1
                                Case "SYMBOL" : TypeID = 2
                                Case "HEKTAR" : TypeID = 3
                                Case "GRAFIK" : TypeID = 4
                                Case "BEMASS" : TypeID = 5
                                Case "FLAECHE" : TypeID = 6
                                Case "RASTER" : TypeID = 8

                                Case Else
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Objekttyp-ID für Tabellenname: '" & TempMainTable & "'", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Err_unexp_exc, False, Nothing)
                                    Continue For

                            End Select

                            ' RecordIDArr holds the IDs of this main table only, and they are
                            ' joined with commas into the query. For example, IDs 4 and 9 give
                            ' "4,9".
                            Dim RecVw2 As DataView = New DataView(TempTable)
                            RecVw2.RowFilter = "TableNameMain = '" & TempMainTable & "'"
                            Dim RecordIDTable As DataTable = RecVw2.ToTable
                            Dim RecordIDArr() As Long = (From myrow In RecordIDTable Select myrow.Field(Of Long)("ID")).ToArray

                            If Not TempRes Is Nothing AndAlso TempRes.Count > 0 Then
                                For Each TempItem As VDbTableItem In TempRes.Values

                                    Dim SQLstr As String

                                    ' The query is built from the linked table, the type number
                                    ' selected above and the ID list.
                                    SQLstr = getQueryStr_VARRAYS(TempItem.TableName, TypeID, String.Join(",", RecordIDArr))

                                    Dim TResTab As DataTable
                                    TResTab = getData(SQLstr, False, False, TempItem.TableName, False, False, True)

                                    If Not TResTab Is Nothing AndAlso TResTab.Rows.Count > 0 Then
                                        For Each TResRow As DataRow In TResTab.Rows

                                            Dim FiString As String
                                            ' Each returned row is matched back to a row of the
                                            ' same main table whose ID equals its
                                            ' SEGMENT_ID_value.
                                            FiString = "(TableNameMain = '" & TempMainTable & "') AND (ID = " & TResRow("SEGMENT_ID_value").ToString & ")"
                                            Dim TAddDatarows() As DataRow
                                            TAddDatarows = TempTable.Select(FiString)

                                            If Not TAddDatarows Is Nothing AndAlso TAddDatarows.Count > 0 Then
                                                Dim myrowB As DataRow
                                                myrowB = TAddDatarows(0)
                                                ' The linked row is appended with the first match's
                                                ' ObjID, so it stays tied to the same drawing entity
                                                ' as the geometry record it references.
                                                TempTable.Rows.Add(TempItem.TableName, TempItem.TableNameMain, TResRow("ID").ToString, myrowB("ObjID"), TResRow)
                                            Else
                                                ' A returned row whose SEGMENT_ID_value matches no
                                                ' collected record cannot be tied to an entity, so
                                                ' it is only reported and dropped.
                                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Objektdatenabfrage, sollte nicht an diesen Punkt kommen.", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Err_unexp_exc, False, Nothing)
                                            End If
                                        Next
                                    End If

                                Next
                            End If
                        Next


                        'und jetzt noch die Zuweisung managen:
                        Dim list = From tRow In TempTable Group tRow By TableName = tRow.Field(Of String)("TableName") Into Group Select TableName, Anzahl = Group.Count


                        ' Rows are counted per table name and listed alphabetically, so combo
                        ' index N corresponds to sortedlist(N). A table with three rows appears as
                        ' "NAME (3)".
                        Dim sortedlist = (From g In list Order By g.TableName).ToList
                        Dim SortedHits As New List(Of String)

                        For N As Integer = 0 To sortedlist.Count - 1
                            COMBDest.Items.Add(sortedlist(N).TableName & " (" & sortedlist(N).Anzahl.ToString & ")")
                        Next
                        ' The whole table, including the DataRow column, is kept in Tag so the
                        ' rows behind each combo entry stay available to the code reading the
                        ' combo.
                        COMBDest.Tag = TempTable
                        ' Selecting the first entry raises SelectedIndexChanged. It is safe here
                        ' because this branch runs only when TempTable has rows, which means at
                        ' least one item exists.
                        COMBDest.SelectedIndex = 0
                    End If

                End If
            Catch ex As Exception

                ' Any failure is logged and the method still returns normally. COMBDest keeps
                ' whatever items were added before the error.
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Eigenschaften-Anzeigen von Objekt", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Err_unexp_exc, False, Nothing)

                TableRet = Nothing
            Finally
                ' The transaction was used only for reading and is disposed without Commit.
                ' Disposing it aborts it, which releases the opened objects.
                If Not TrAct Is Nothing Then
                    TrAct.Dispose()
                    TrAct = Nothing
                End If
            End Try

            Return TableRet
        End Function


        ''' <summary>
        ''' Selects every entity carrying "ValisGisGrafik" XData and reads its row, using a clone of
        ''' TableStruct plus a V_ObjID column. Objects that yield no row or more than one are logged
        ''' and skipped. The result is Nothing when nothing was selected or no row was read.
        ''' </summary>
        Private Function getGisLinesFromDWG(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef TableStruct As DataTable) As DataTable
            Dim TempTable As DataTable = Nothing

            Dim tDateBegin As DateTime = Now

            Dim PtsSet As SelectionSet
            PtsSet = getSelectionSet_ByEEDAppName(AcadDoc.Editor, "ValisGisGrafik", False, "", True)

            Dim PtIDs() As ObjectId = Nothing
            If Not PtsSet Is Nothing AndAlso PtsSet.Count > 0 Then PtIDs = PtsSet.GetObjectIds
            If Not PtIDs Is Nothing AndAlso PtIDs.Length > 0 Then

                ' Clone copies the columns without rows, and the extra V_ObjID column links each
                ' row back to its polyline.
                TempTable = TableStruct.Clone
                TempTable.Columns.Add("V_ObjID", GetType(ObjectId))

                For Each TempID As ObjectId In PtIDs
                    Dim TempObj As DBObject = TrAct.GetObject(TempID, OpenMode.ForRead)
                    Dim TempRows As Dictionary(Of Integer, DataRow)
                    TempRows = getDataFromEnt_DBRowContentGIS(TrAct, TempObj, TempTable)

                    ' Exactly one row per entity is required, because a line entity stands for a
                    ' single record.
                    If Not TempRows Is Nothing AndAlso TempRows.Count = 1 Then
                        Dim myrow As DataRow
                        myrow = TempRows.Values(0)
                        myrow.Item("V_ObjID") = TempObj.ObjectId
                        TempTable.Rows.Add(myrow)
                    Else
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei GIS-Datenauswertung, keine oder mehrere Daten einem Objekt zugewiesen.", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Err_unexp_exc, False, Nothing)
                    End If
                Next
            Else
                'nothing found 
            End If

            ' An empty table is disposed and replaced by Nothing, so callers have a single case to
            ' test for "no lines in the drawing".
            If Not TempTable Is Nothing AndAlso TempTable.Rows.Count <= 0 Then
                'keine Daten zugewiesen
                TempTable.Dispose()
                TempTable = Nothing
            End If

            If Not TempTable Is Nothing Then
                Debug.Print("TimeLap: " & (Now - tDateBegin).TotalSeconds.ToString & "s ... getGisLinesFromDWG / lines selected: " & TempTable.Rows.Count.ToString)
            End If

            Return TempTable
        End Function


        ''' <summary>
        ''' Draws a polyline for each SourceTB row that has no matching ID in LinesExistTB. Returns
        ''' False on bad arguments, a failed save or an exception.
        ''' </summary>
        Private Function createGisLinesFromTable(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef ModSp As BlockTableRecord, ByRef VLayout As ValisLayout, ByVal LayID As ObjectId, ByRef SourceTB As DataTable, ByRef LinesExistTB As DataTable, ByRef PointsTB As DataTable) As Boolean
            Dim ret As Boolean = False

            Dim tstamp As DateTime = Now

            ' When any required argument is missing, the method only logs the problem and returns
            ' False.
            If Not AcadDoc Is Nothing AndAlso Not TrAct Is Nothing AndAlso Not SourceTB Is Nothing Then

                Try
                    'Check ob jetzt Vergleichstabelle existiert und auch Daten ausgelesen, dann nach neuen Vorschlägen checken
                    Dim ExistisTab As Boolean = False
                    ' A comparison table exists only when LinesExistTB has rows. Without one,
                    ' every source row is treated as new.
                    If Not LinesExistTB Is Nothing AndAlso LinesExistTB.Rows.Count > 0 Then
                        ExistisTab = True
                    End If

                    If ExistisTab Then
                        'create Dataset, 
                        Dim TempDataSet As DataSet = New DataSet
                        ' DataSet table names must be unique, so a clash is resolved by appending
                        ' "_DWG" to the drawing-side table's name.
                        If LinesExistTB.TableName = SourceTB.TableName Then LinesExistTB.TableName = LinesExistTB.TableName & "_DWG"

                        TempDataSet.Tables.Add(SourceTB)
                        ' SourceTB and LinesExistTB must not already belong to another DataSet, or
                        ' Add throws and the method returns False through the Catch.
                        TempDataSet.Tables.Add(LinesExistTB)
                        'create Relations 
                        TempDataSet.Relations.Add("TempRelation", SourceTB.Columns.Item("ID"), LinesExistTB.Columns.Item("ID"), False)
                    Else
                        'Normale Tabelle verwenden, keine Poly erstellen/aktualisieren
                    End If

                    ' The point table structure is loaded only when the caller passes none, and it
                    ' is handed to the polyline builder for each row.
                    If PointsTB Is Nothing Then
                        PointsTB = getDBTableStructBySuffix("PUNKT")
                    End If

                    tstamp = Now

                    Dim SaveFailed As Boolean = False
                    For Each myrow As DataRow In SourceTB.Rows
                        Dim NewExec As Boolean = True
                        If ExistisTab Then
                            Dim LineRows() As DataRow
                            ' Any child row means the line is already drawn, so nothing is created
                            ' for that row. Existing lines are not modified.
                            LineRows = myrow.GetChildRows("TempRelation")
                            If Not LineRows Is Nothing AndAlso LineRows.Count > 0 Then
                                'updateLines
                                NewExec = False
                            Else
                                'neuanlage Linie
                            End If
                        End If

                        If NewExec Then
                            'Linie erstellen...
                            Dim RegLine As Boolean = True
                            Dim polycurve2d As Curve
                            polycurve2d = createPolyline2DFromGrafik(myrow, PointsTB)
                            ' A row whose geometry cannot be built is reported by ID and skipped,
                            ' and the remaining rows still run.
                            If polycurve2d Is Nothing Then
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Erstellung der Linie. GrafikID = " & myrow("ID").ToString)
                                Continue For
                            End If
                            Dim SpaceTyp As Integer
                            Dim TargetSpace As BlockTableRecord = Nothing
                            ' Any failure while preparing the curve, such as a DBNull PLAN value
                            ' in Convert.ToInt32, disposes the unattached curve. The exception is
                            ' then rethrown to the outer Catch, which returns False.
                            Try
                                polycurve2d.SetDatabaseDefaults()
                                polycurve2d.LayerId = LayID

                                SpaceTyp = Convert.ToInt32(myrow("PLAN"))
                                ' PLAN selects the owner space. Values 0 and 3 use model space, 2
                                ' uses the layout's paper space, and 1 or any other value leaves
                                ' TargetSpace as Nothing.
                                Select Case SpaceTyp
                                    Case 0 : TargetSpace = ModSp
                                    Case 1 : TargetSpace = Nothing
                                    Case 2
                                        If Not VLayout Is Nothing Then
                                            TargetSpace = VLayout.getPaperSpaceBlRef(TrAct, OpenMode.ForWrite)
                                            ' The curve is transformed into layout coordinates
                                            ' before it is appended, so it lands in paper space at
                                            ' the right place.
                                            VLayout.transformEntToLayoutCoords(CType(polycurve2d, Entity), SpaceTyp)

                                        End If
                                    Case 3 : TargetSpace = ModSp
                                End Select
                            Catch
                                If Not polycurve2d Is Nothing Then polycurve2d.Dispose()
                                Throw
                            End Try
                            If Not TargetSpace Is Nothing Then
                                TargetSpace.AppendEntity(polycurve2d)
                                ' Registering the curve with the transaction ties its creation to
                                ' the caller's commit or abort.
                                TrAct.AddNewlyCreatedDBObject(polycurve2d, True)

                                'und GIS-Daten zuweisen
                                If Not saveGisValuesToEntity(TrAct, CType(polycurve2d, Entity), myrow, VDocument.VEntType.GIS_Grafik) Then
                                    ' A failed XData save stops drawing the remaining rows, and
                                    ' False is returned.
                                    SaveFailed = True
                                    Exit For
                                End If

                            Else
                                ' A curve that was never appended is not owned by the database, so
                                ' it is disposed here. The row is skipped with a message.
                                polycurve2d.Dispose()
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Element zeigt Eigenschaft PLAN=" & SpaceTyp.ToString & ", aktuell nicht möglich (0 und 1 nicht definiert, wenn 2, dann ist ein Fehler beim Layout erstellen aufgetreten.", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Err_unexp_exc, False, Nothing)
                            End If
                        End If
                    Next

                    Debug.Print("TimeLap02: " & (Now - tstamp).TotalSeconds.ToString & "s ... insert block incl XRecord (2).")

                    ' True means the loop finished without a failed XData save. Rows skipped for
                    ' bad geometry or a missing target space do not make the result False.
                    ret = Not SaveFailed

                Catch ex As Exception
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler bei 'Linien darstellen'.", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Err_unexp_exc, False, Nothing)
                End Try
            Else

                ' Reached when the document, the transaction or SourceTB is Nothing, and the
                ' method returns False without touching the drawing.
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Aufruf Punkte als Blöcke darstellen abgebrochen, Basisparameter bei Funktionsaufruf inkorrekt.", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Err_unexp_exc, False, Nothing)
            End If

            Return ret
        End Function

#End Region
    End Class

End Namespace
