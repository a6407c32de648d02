' Links AutoCAD entities to rows of System.Data tables and copies row contents into the drawing
' and back. Three writers tag an entity with extended entity data under an application name, each
' storing a 'TableName:ID:value' reference. The application name is a fixed base-data name, a name
' chosen by entity type, or a per-table name whose references accumulate. A fourth writer stores
' every column of a row as text in an Xrecord of the entity's extension dictionary, and the reader
' rebuilds detached rows of a given table from those Xrecords. All methods work inside the
' caller's open Transaction, and the writers share pEEDAppNamesRegistered, so each application
' name goes to registerEEDAppNames_ValisDataIndividuell only the first time it is met.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports TORTERIO.TORTERIOTools
Imports System.Data.DataTableExtensions
Imports System.Linq
Imports System.Math
Imports Autodesk.AutoCAD
Imports TORTERIO.TORTERIOAcadGisConn
Imports TORTERIO.HMap.HMapDGM
Imports TORTERIO.HMap.HMapAcadRender

Namespace HMapValis
Partial Public Class VDocument
    Inherits HMapVerkDB2.HMapVerkDBDocument


#Region "Gis-Daten speichern/auslesen"

#Region "ValisDataIndividuell-Save(EED)/Read(EED/DBContent)"

    ''' <summary>
    ''' Tags Ent with xdata under the fixed application name ValisGisBaseData. It stores the 1001
    ''' name, then a 1000 string such as 'Leitung:ID:42' for row ID 42 of table Leitung, then a 1005
    ''' handle of the entity itself. Row must have an ID column.
    ''' </summary>
    Private Function saveDataToEnt_isGisEnt(ByRef TrAct As Transaction, ByRef Ent As Entity,
                                            ByRef Row As System.Data.DataRow) As Boolean
        Dim retValue = False
        Dim EEDAppName = "ValisGisBaseData"

        If String.IsNullOrWhiteSpace(EEDAppName) = False Then

            ' Names already handed to registerEEDAppNames_ValisDataIndividuell are remembered
            ' here, so later calls for the same name skip registration.
            If Not pEEDAppNamesRegistered.ContainsKey(EEDAppName) Then
                Dim db As Database = Ent.Database
                registerEEDAppNames_ValisDataIndividuell(db, TrAct, EEDAppName)
                pEEDAppNamesRegistered.Add(EEDAppName, EEDAppName)
            End If

            Dim xData = New ResultBuffer
            xData.Add(New TypedValue(1001, EEDAppName))
            xData.Add(New TypedValue(1000, Row.Table.TableName & ":ID:" & Row.Item("ID").ToString))
            xData.Add(New TypedValue(1005, Ent.Handle))

            ' Assigning XData replaces only the data held for this application name, so an earlier
            ' base-data reference on the entity is overwritten, not appended.
            Ent.XData = xData
            retValue = True
        End If


        Return retValue
    End Function

    ''' <summary>
    ''' Tags Ent like the base-data variant, but the application name depends on EntType, and the
    ''' xdata holds the enum name (e.g. 'GIS_Punkt') before the row reference. EntType values not
    ''' listed leave the name empty, so nothing is written and False is returned.
    ''' </summary>
    Private Function saveDataToEnt_ValisEntType(ByRef TrAct As Transaction, ByRef Ent As Entity,
                                                ByRef Row As System.Data.DataRow, EntType As VEntType) As Boolean
        Dim retValue = False
        Dim EEDAppName As String = ""
        Select Case EntType
            Case VEntType.GIS_Punkt
                EEDAppName = "ValisGisPunkt"
            Case VEntType.GIS_Grafik
                EEDAppName = "ValisGisGrafik"
            Case VEntType.GIS_Flaeche
                EEDAppName = "ValisGisFlaeche"
            Case VEntType.GIS_Bemass
                EEDAppName = "ValisGisBemass"

            Case VEntType.DISPREP_Generic
                EEDAppName = "ValisDispRep"
        End Select

        If String.IsNullOrWhiteSpace(EEDAppName) = False Then

            If Not pEEDAppNamesRegistered.ContainsKey(EEDAppName) Then
                Dim db As Database = Ent.Database
                registerEEDAppNames_ValisDataIndividuell(db, TrAct, EEDAppName)
                pEEDAppNamesRegistered.Add(EEDAppName, EEDAppName)
            End If

            Dim xData = New ResultBuffer
            xData.Add(New TypedValue(1001, EEDAppName))
            xData.Add(New TypedValue(1000, EntType.ToString))
            xData.Add(New TypedValue(1000, Row.Table.TableName & ":ID:" & Row.Item("ID").ToString))

            ' Only this application's xdata is replaced, so one entity can carry tags under
            ' several type names at once.
            Ent.XData = xData
            retValue = True
        End If


        Return retValue
    End Function

    ''' <summary>
    ''' Keeps one xdata block per table, named 'ValisTable_' plus the table name. Its first string
    ''' is the table name and the following strings collect row references: saving rows 4 and 9 of
    ''' table Knoten leaves 'Knoten', 'Knoten:ID:4', 'Knoten:ID:9'.
    ''' </summary>
    Private Function saveDataToEnt_DBTableName(ByRef TrAct As Transaction, ByRef Ent As Entity,
                                            ByRef Row As System.Data.DataRow) As Boolean
        Dim retValue = False

        Dim tablename = Row.Table.TableName

        Dim EEDAppName = "ValisTable_" & tablename


        If Not pEEDAppNamesRegistered.ContainsKey(EEDAppName) Then
            Dim db As Database = Ent.Database
            registerEEDAppNames_ValisDataIndividuell(db, TrAct, EEDAppName)
            pEEDAppNamesRegistered.Add(EEDAppName, EEDAppName)
        End If

        ' Existing data for this name is read back so the new reference is appended to it. There
        ' is no duplicate check, so saving the same row twice stores its reference twice.
        Dim xData = Ent.GetXDataForApplication(EEDAppName)
        If xData Is Nothing Then
            xData = New ResultBuffer
            xData.Add(New TypedValue(1001, EEDAppName))
            xData.Add(New TypedValue(1000, tablename))
        End If

        xData.Add(New TypedValue(1000, Row.Table.TableName & ":ID:" & Row.Item("ID").ToString))

        Ent.XData = xData
        retValue = True


        Return retValue
    End Function

    ''' <summary>
    ''' Speichert den Inhalt einer Datenzeile als Xrecord ('TABLE$' & Datentabellenname & '$' & ID) im Erweiterungswörterbuch des Entity,
    ''' je Spalte ein Eintrag 'Spaltenname:::Wert'
    ''' </summary>
    ''' <param name="TrAct">Transaktion macht's :-)</param>
    Friend Function saveDataToEnt_DBRowContentGIS(ByRef TrAct As Transaction,
                                                  ByRef Ent As Entity, ByRef Row As System.Data.DataRow) As Boolean
        Dim retValue = True
        Try
            ' The extension dictionary is created on demand, which needs Ent to be open for write.
            If Ent.ExtensionDictionary.IsValid = False Then Ent.CreateExtensionDictionary()
            Dim exDict = CType(TrAct.GetObject(Ent.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)

            Dim xRecord As New Xrecord()
            Dim xRecordBuffer As New ResultBuffer()

            ' Each column adds one XTextString entry in column order, even an empty one when its
            ' type is unknown. For example, ID=17, Name='A1' and Tiefe=DBNull give 'ID:::17',
            ' 'Name:::A1', 'Tiefe:::<DbNull>'.
            For Each col As DataColumn In Row.Table.Columns
                Dim RowCellValueTest As Object = Row.Item(col.ColumnName)

                Dim DataType As String = col.DataType.Name
                Dim XValue As String = ""

                If Not IsDBNull(RowCellValueTest) Then

                    Select Case DataType
                        Case "SdoGeometry"
                            XValue = col.ColumnName & ":::<notSaved>"

                        Case "DateTime"
                            ' Dates and numbers are written with ToString in the current culture,
                            ' and getDataFromEnt_DBRowContentGIS parses them back with CDate/CDbl,
                            ' which follow the current culture as well.
                            XValue = col.ColumnName & ":::" & RowCellValueTest.ToString

                        Case "Decimal", "Double"
                            XValue = col.ColumnName & ":::" & RowCellValueTest.ToString

                        Case "Int32", "Int64", "Integer"
                            XValue = col.ColumnName & ":::" & RowCellValueTest.ToString

                        Case "Int32[]", "Int64[]", "Integer[]"
                            ' Arrays are joined with ';', so {3,5,8} becomes 'Arr:::3;5;8'. An
                            ' empty array gives an empty value, which the reader leaves unset.
                            XValue = col.ColumnName & ":::" & String.Join(";", CType(RowCellValueTest, Array).Cast(Of Object)())

                        Case "Double[]"
                            XValue = col.ColumnName & ":::" & String.Join(";", CType(RowCellValueTest, Double()).ToArray)

                        Case "String"
                            XValue = col.ColumnName & ":::" & RowCellValueTest.ToString
                        Case Else
                            TORTERIOMessaging.MessageAdd2("Unbekannter Datentyp '" & DataType & "'", Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)

                    End Select
                Else
                    Select Case DataType
                        Case "SdoGeometry"
                            XValue = col.ColumnName & ":::<notSaved>"
                        Case "DateTime"
                            XValue = col.ColumnName & ":::<DbNull>"
                        Case "Decimal", "Double"
                            XValue = col.ColumnName & ":::<DbNull>"
                        Case "Int32", "Int64", "Integer"
                            XValue = col.ColumnName & ":::<DbNull>"
                        Case "Int32[]", "Int64[]", "Integer[]"
                            XValue = col.ColumnName & ":::<DbNull>"
                        Case "Double[]"
                            XValue = col.ColumnName & ":::<DbNull>"
                        Case "String"
                            XValue = col.ColumnName & ":::<DbNull>"
                        Case Else
                            TORTERIOMessaging.MessageAdd2("Unbekannter Datentyp '" & DataType & "'", Nothing, TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
                    End Select
                End If


                xRecordBuffer.Add(New TypedValue(DxfCode.XTextString, XValue))
            Next

            xRecord.Data = xRecordBuffer
            ' The key carries the row ID, so each row of a table gets its own record. SetAt with
            ' an existing key replaces that entry.
            exDict.SetAt("TABLE$" & Row.Table.TableName & "$" & Row.Item("ID").ToString, xRecord)
            TrAct.AddNewlyCreatedDBObject(xRecord, True)
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Unbekannter Fehler beim Speichern der DB-Daten an Entity.",
                                     ex,
                                     TORTERIOMessaging.MsgTypes.MsgError)
            retValue = False
        End Try

        Return retValue
    End Function

    ''' <summary>
    ''' Rebuilds rows of DestTable from the Xrecords written by saveDataToEnt_DBRowContentGIS and
    ''' returns them keyed by ID. The rows come from NewRow and are not added to DestTable. DBObj
    ''' must have an extension dictionary, and the result is Nothing when no matching record is
    ''' found.
    ''' </summary>
    Private Function getDataFromEnt_DBRowContentGIS(ByRef TrAct As Transaction, ByRef DBObj As DBObject,
                                                    ByRef DestTable As DataTable) As Dictionary(Of Int32, DataRow)

        Dim retValue As New Dictionary(Of Int32, DataRow)
        Dim exDict As DBDictionary = CType(TrAct.GetObject(DBObj.ExtensionDictionary, OpenMode.ForRead), DBDictionary)


        Dim retColl As New ObjectIdCollection 'enthält die relevanten xRecords

        '--> aus default-Liste suchen
        Dim idXRecord = ObjectId.Null
        ' A record keyed 'TABLE$' plus the bare table name is preferred. GetAt throws when that
        ' key is missing, and the exception is swallowed so the search falls through to the prefix
        ' scan.
        Try
            idXRecord = exDict.GetAt("TABLE$" & DestTable.TableName)
        Catch ex As Exception

        End Try


        If idXRecord.IsValid = True Then
            retColl.Add(idXRecord) 'data-xRec direkt zur Collection hinzufügen
        Else
            Dim dictEnumerator = exDict.GetEnumerator
            Do While dictEnumerator.MoveNext
                Dim DbDictEntry As DBDictionaryEntry = dictEnumerator.Current
                ' The trailing '$' limits the match to exactly this table, so table 'Knoten' does
                ' not pick up records of 'KnotenAlt'.
                If DbDictEntry.Key.StartsWith("TABLE$" & DestTable.TableName & "$") = True Then
                    retColl.Add(DbDictEntry.Value) 'Rcords mit Daten-Entry-Key zur Collection hinzugfügen
                End If
            Loop
        End If

        If retColl.Count > 0 Then
            For Each Id As ObjectId In retColl

                Dim rec = CType(TrAct.GetObject(Id, OpenMode.ForRead), Xrecord)
                If rec IsNot Nothing Then
                    Dim result = rec.Data

                    Dim newRow = DestTable.NewRow
                    For Each entry As TypedValue In result.AsArray
                        Dim wert As String = entry.Value.ToString
                        ' Blank entries and entries starting 'SDO:::' are skipped. Every other
                        ' entry must have the form 'column:::value' and name a column that exists
                        ' in DestTable.
                        If Not String.IsNullOrWhiteSpace(wert) AndAlso wert.StartsWith("SDO:::") = False Then

                            Dim data = Split(wert, ":::")
                            Dim fileDataType As String = data(0) 'Spalten-Name
                            Dim writeDataType As String = data(1) 'XData-Wert der Tabellen-Spalte
                            Dim col As DataColumn = DestTable.Columns(fileDataType)

                            ' '<DbNull>' is only accepted for String columns, where it is stored
                            ' as literal text. For other types a warning is logged and the column
                            ' keeps the new row's default.
                            If writeDataType <> "<DbNull>" OrElse col.DataType.Name = "String" Then
                                Select Case col.DataType.Name
                                    ' Geometry columns, saved as '<notSaved>', are left untouched.
                                    Case "SdoGeometry"

                                    Case "DateTime"
                                        newRow(col.ColumnName) = CDate(data(1))
                                    Case "Decimal", "Double"
                                        newRow(col.ColumnName) = CDbl(data(1))
                                    Case "Int32", "Int64", "Integer"
                                        ' CLng turns e.g. '17' into 17, and the DataRow converts
                                        ' that to the column's own integer type on assignment.
                                        newRow(col.ColumnName) = CLng(data(1))
                                    Case "Int32[]", "Integer[]"
                                        If String.IsNullOrWhiteSpace(data(1)) = False Then
                                            ' Reverses the ';' join: '3;5;8' becomes {3,5,8}. A
                                            ' non-numeric part makes Integer.Parse throw.
                                            newRow(col.ColumnName) = Array.ConvertAll(CStr(data(1)).Split({";"c}), Function(str) Integer.Parse(str))
                                        End If
                                    Case "Int64[]"
                                        If String.IsNullOrWhiteSpace(data(1)) = False Then
                                            newRow(col.ColumnName) = Array.ConvertAll(CStr(data(1)).Split({";"c}), Function(str) Long.Parse(str))
                                        End If

                                    Case "Double[]"
                                        If String.IsNullOrWhiteSpace(data(1)) = False Then
                                            newRow(col.ColumnName) = Array.ConvertAll(CStr(data(1)).Split({";"c}), Function(str) Double.Parse(str))
                                        End If

                                    Case "String"
                                        newRow(col.ColumnName) = data(1).ToString

                                    Case Else
                                        TORTERIOMessaging.MessageAdd2("Unbekannter Datentyp '" & col.DataType.Name & "'",
                                                                 Nothing,
                                                                 TORTERIOMessaging.MsgTypes.MsgError)

                                End Select
                            Else
                                TORTERIOMessaging.MessageAdd2("Werteintrag 'DBNull' noch nicht unterstützt.",
                                                         Nothing,
                                                         TORTERIOMessaging.MsgTypes.MsgWarning)
                            End If
                        End If
                    Next
                    ' The key is the row's ID converted to Int32, so two records with the same ID
                    ' make Dictionary.Add throw.
                    retValue.Add(Convert.ToInt32(newRow.Item("ID")), newRow)
                Else
                    retValue = Nothing
                End If
            Next
            ' An empty result is reported as Nothing, so callers only need to test for Nothing.
            If retValue.Count = 0 Then retValue = Nothing
        Else
            retValue = Nothing
        End If

        Return retValue
    End Function

#End Region
#End Region


End Class
End Namespace
