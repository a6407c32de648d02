' Follows ID links between Valis data tables, converts integer-array columns to comma lists and
' back, reads point coordinates, and registers AutoCAD application names and document keys. The
' lookups form a chain: VERB_ID arrays of area rows select graphic rows, and PUNKT_ID arrays of
' graphic or dimension rows select point rows. Point IDs then select symbol rows by HOOK_ID, and
' symbol HOOK_IDs select point rows again. Each lookup returns Nothing for empty input, for a
' query with no rows, or after logging an exception. Two document event handlers mark the
' VDocument invalid once closing starts.
Option Explicit On

Imports Autodesk.AutoCAD

Namespace HMapValis
Partial Public Class VDocument

    ''' <summary>
    ''' Each PUNKT_ID cell holds an Integer array. Every array is joined and prefixed with a comma,
    ''' and Mid from 2 drops the first comma, so rows {1,2} and {3} give "1,2,3". A cell that is not
    ''' an Integer array, such as DBNull, makes CType throw, and the Catch logs it and returns
    ''' Nothing.
    ''' </summary>
    Private Function getDbContentPointsForGrafik(ByRef TBGrafik As DataTable, TBNamePoints As String) As DataTable
        Dim result As DataTable = Nothing
        Try
            If Not TBGrafik Is Nothing AndAlso TBGrafik.Rows.Count > 0 Then
                Dim TBGrafik_PIDSa As New System.Text.StringBuilder
                For Each r As DataRow In TBGrafik.Rows
                    Dim PID_Item As Integer() = CType(r("PUNKT_ID"), Integer())
                    Dim PID_ItemStr As String = convertIntArrToStringWithDelimiter(PID_Item)
                    TBGrafik_PIDSa.Append("," & PID_ItemStr)
                Next
                Dim PIDsInStr As String = Mid(TBGrafik_PIDSa.ToString, 2)
                Dim PointsTB = getDbContentByIDs(PIDsInStr, TBNamePoints, "ID")
                If Not PointsTB Is Nothing AndAlso PointsTB.Rows.Count > 0 Then
                    result = PointsTB
                End If
            Else
                'Keine Rücknahmewerte bei GRAFIK.VERB_ID
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine Daten oder Fehler bei der Abfrage der Punktdaten aus GRAFIK", ex)
            result = Nothing
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Same procedure as getDbContentPointsForGrafik for dimension rows, building the identical
    ''' list by string concatenation.
    ''' </summary>
    Private Function getDbContentPointsForBemass(ByRef TBBemass As DataTable, TBNamePoints As String) As DataTable
        Dim result As DataTable = Nothing
        Try
            If Not TBBemass Is Nothing AndAlso TBBemass.Rows.Count > 0 Then
                Dim TBBemassVerb As String = ""
                For Each r As DataRow In TBBemass.Rows
                    Dim PID_Item As Integer() = CType(r("PUNKT_ID"), Integer())
                    Dim PID_ItemStr As String = convertIntArrToStringWithDelimiter(PID_Item)
                    TBBemassVerb = TBBemassVerb & "," & PID_ItemStr
                Next
                TBBemassVerb = Mid(TBBemassVerb, 2)
                Dim PointsTB = getDbContentByIDs(TBBemassVerb, TBNamePoints, "ID")
                If Not PointsTB Is Nothing AndAlso PointsTB.Rows.Count > 0 Then
                    result = PointsTB
                End If
            Else
                'Keine Rücknahmewerte bei GRAFIK.VERB_ID
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine Daten oder Fehler bei der Abfrage der Punktdaten aus GRAFIK", ex)
            result = Nothing
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Matches the ID column of the points against HOOK_ID of the symbol table over the supplied
    ''' Oracle connection, instead of building an ID string; an empty result is returned as Nothing.
    ''' </summary>
    Private Function getDbContentSymbolsForPoints(ByRef TBPoints As DataTable, SymbolTableName As String, ByRef OraConnObj As Oracle.DataAccess.Client.OracleConnection, Optional MultiTasking As Boolean = False) As DataTable
        Dim result As DataTable = Nothing
        Try
            If Not TBPoints Is Nothing AndAlso TBPoints.Rows.Count > 0 Then
                Dim SymbolsTB As DataTable = ValisDbConnect.getDbContentByID(TBPoints, "ID", SymbolTableName, "HOOK_ID", OraConnObj, False)
                If Not SymbolsTB Is Nothing AndAlso SymbolsTB.Rows.Count > 0 Then
                    result = SymbolsTB
                End If
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine Daten oder Fehler bei der Abfrage der Punktdaten aus GRAFIK", ex)
            result = Nothing
        End Try
        Return result
    End Function
    ''' <summary>
    ''' HOOK_ID holds one value per row and is taken as text, so symbols hooked to 7 and 9 give
    ''' "7,9"; a point shared by two symbols is listed twice.
    ''' </summary>
    Private Function getDbContentPointsForSymbols(ByRef TBSymbols As DataTable, TBNamePoints As String) As DataTable
        Dim result As DataTable = Nothing
        Try
            If Not TBSymbols Is Nothing AndAlso TBSymbols.Rows.Count > 0 Then
                Dim TBGrafikVerb As String = ""
                For Each r As DataRow In TBSymbols.Rows
                    Dim PID_Item As String = r("HOOK_ID").ToString()
                    TBGrafikVerb = TBGrafikVerb & "," & PID_Item
                Next
                TBGrafikVerb = Mid(TBGrafikVerb, 2)
                Dim PointsTB = getDbContentByIDs(TBGrafikVerb, TBNamePoints, "ID")
                If Not PointsTB Is Nothing AndAlso PointsTB.Rows.Count > 0 Then
                    result = PointsTB
                End If
            Else
                'Keine Rücknahmewerte bei GRAFIK.VERB_ID
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine Daten oder Fehler bei der Abfrage der Punktdaten aus GRAFIK", ex)
            result = Nothing
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Flattens every VERB_ID array into one comma list, the same way PUNKT_ID is flattened for
    ''' graphics, and looks it up in the graphic table's ID column.
    ''' </summary>
    Private Function getDbContentGrafikForFlaechen(ByRef TBFlaechen As DataTable, TBNameGrafik As String) As DataTable
        Dim result As DataTable = Nothing
        Try
            If Not TBFlaechen Is Nothing AndAlso TBFlaechen.Rows.Count > 0 Then
                Dim TBFlaechenVerb As New System.Text.StringBuilder
                For Each r As DataRow In TBFlaechen.Rows
                    Dim VERB_ID_Item As Integer() = CType(r("VERB_ID"), Integer())
                    Dim VERB_ID_ItemStr As String = convertIntArrToStringWithDelimiter(VERB_ID_Item)
                    TBFlaechenVerb.Append("," & VERB_ID_ItemStr)
                Next
                Dim VERB_IDsInStr As String = Mid(TBFlaechenVerb.ToString, 2)
                Dim GrafikTB = getDbContentByIDs(VERB_IDsInStr, TBNameGrafik, "ID")
                If Not GrafikTB Is Nothing AndAlso GrafikTB.Rows.Count > 0 Then
                    result = GrafikTB
                End If
            Else
                'Keine Rücknahmewerte bei FLAECHE.VERB_ID
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine Daten oder Fehler bei der Abfrage der Grafikdaten aus FLAECHE", ex)
            result = Nothing
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Entries are joined unchanged, so they must already be valid SQL literals. Up to 1000 entries
    ''' (upper bound 999) give one IN list; larger arrays give IN lists of 1000 joined by Or. For
    ''' 2500 entries the loop copies 0–999 and 1000–1999 and stops when EndArr reaches 2999; the
    ''' rest block then copies the last 500.
    ''' </summary>
    Private Shared Function splitWherePart(ByVal SourceArr() As String, ByVal FieldNameForIN As String) As String
        'Setzt den WHERE Part für Oracle Abfragen zusammen und umgeht das maximale Array-Limit von 1000
        Dim WherePart As String = " WHERE "
        Dim ArrMaxLimit = 1000
        If SourceArr.GetUpperBound(0) >= ArrMaxLimit Then
            Dim BeginArr As Integer = 0
            Dim EndArr As Integer = BeginArr + ArrMaxLimit - 1
            Dim DstArr() As String
            Do While SourceArr.GetUpperBound(0) > EndArr
                ReDim DstArr(ArrMaxLimit - 1)
                System.Array.Copy(SourceArr, BeginArr, DstArr, 0, ArrMaxLimit)
                WherePart = WherePart & " Or (" & FieldNameForIN & " In (" & Join(DstArr, ",") & ")) "
                BeginArr = BeginArr + ArrMaxLimit
                EndArr = EndArr + ArrMaxLimit
            Loop
            If BeginArr <= SourceArr.GetUpperBound(0) Then
                EndArr = SourceArr.GetUpperBound(0)
                ArrMaxLimit = EndArr - BeginArr + 1
                Dim DstArr_Rest(EndArr - BeginArr) As String
                System.Array.Copy(SourceArr, BeginArr, DstArr_Rest, 0, ArrMaxLimit)
                WherePart = WherePart & " Or (" & FieldNameForIN & " In (" & Join(DstArr_Rest, ",") & ")) "
            End If
        Else
            WherePart = WherePart & " " & FieldNameForIN & " In (" & Join(SourceArr, ",") & ")"
        End If
        ' Each chunk begins with " Or (", which after " WHERE " gives "WHERE  Or" with two spaces;
        ' the second Replace removes that leading Or.
        WherePart = WherePart.Replace("WHERE Or", "WHERE").Replace("WHERE  Or", "WHERE")
        Return WherePart
    End Function
    ''' <summary>
    ''' Inverse of convertIntArrToStringWithDelimiter: "4,5,6" gives {4,5,6}. Empty input or an
    ''' empty item, as in "4,,6", throws FormatException, and values outside the Integer range throw
    ''' OverflowException.
    ''' </summary>
    Public Shared Function convertStringWithDelimiterToIntArr(StrDelimited As String) As Integer()
        Dim ia As String() = Split(StrDelimited, ",")
        Return Array.ConvertAll(ia, Function(str) Integer.Parse(str))
    End Function
    Public Shared Function convertIntArrToStringWithDelimiter(IntArr() As Integer) As String
        Return String.Join(",", IntArr)
    End Function
    ''' <summary>
    ''' A plain cast: anything but an Integer array throws InvalidCastException, and Nothing gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function convertVArrayDataToIntArr(SourceValue As Object) As Integer()
        Return CType(SourceValue, Integer())
    End Function
    ''' <summary>
    ''' X and Y go to text and back through the current culture, so the decimal separator stays
    ''' consistent. A PROJEKTION other than 3 is only logged, and the point is still returned.
    ''' Missing or non-numeric values throw.
    ''' </summary>
    Public Shared Function getPnt2D(ByRef Row As DataRow) As Autodesk.AutoCAD.Geometry.Point2d
        Dim Result As New Autodesk.AutoCAD.Geometry.Point2d(Double.Parse(Row("X").ToString), Double.Parse(Row("Y").ToString)) 'Hier wird davon ausgegangen, daß die QS-Datenbank noch alle Werte TORTERIO-original hält
        Dim Projektion As Integer = Integer.Parse(Row("PROJEKTION").ToString)
        If Projektion <> 3 Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Projektion <> 3 aktuell nicht unterstützt (Tabelle: '" & Row.Table.TableName & "' / ID: " & Row("ID").ToString)
        Return Result
    End Function
#Region "AcadDoc - Eigenschaften & Methoden"
    ''' <summary>
    ''' Both close events clear the same flag, so the VDocument turns invalid on whichever
    ''' notification arrives first.
    ''' </summary>
    Private Sub pAcadDoc_BeginDocumentClose(sender As Object, e As Autodesk.AutoCAD.ApplicationServices.DocumentBeginCloseEventArgs) Handles pAcadDoc.BeginDocumentClose
        pIsValid = False
    End Sub
    Private Sub pAcadDoc_CloseWillStart(sender As Object, e As EventArgs) Handles pAcadDoc.CloseWillStart
        pIsValid = False
    End Sub

    ''' <summary>
    ''' Gives each drawing a stable identifier: the first call stores a new GUID under HMapKey in
    ''' UserData, and later calls return it. A missing or disposed document or database gives an
    ''' empty string.
    ''' </summary>
    Public Shared Function getKeyFromAcadDoc(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As String
        Dim result As String = ""
        If Not AcadDoc Is Nothing AndAlso Not AcadDoc.IsDisposed AndAlso Not AcadDoc.Database Is Nothing AndAlso Not AcadDoc.Database.IsDisposed Then
            If Not AcadDoc.UserData Is Nothing AndAlso AcadDoc.UserData.ContainsKey("HMapKey") Then
                result = AcadDoc.UserData("HMapKey").ToString()
            Else
                Dim tmpKey As String = System.Guid.NewGuid.ToString
                AcadDoc.UserData.Add("HMapKey", tmpKey)
                result = tmpKey
            End If
        Else
            result = ""
        End If
        Return result
    End Function
#End Region

#Region "Etst - Eigenschaften & Methoden"
    Public Shared Sub registerEEDAppNames_ValisData(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database, ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction)
        registerEEDAppNames_ValisDataIndividuell(AcadDocDB, TrAct, "ValisDwgSettings")
    End Sub

    ''' <summary>
    ''' XData can only be attached under a registered application name, so the name is added only
    ''' when missing and repeated calls change nothing. TrAct must be open on AcadDocDB, and
    ''' committing it is left to the caller.
    ''' </summary>
    Public Shared Sub registerEEDAppNames_ValisDataIndividuell(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database, ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal EEDAppName As String)
        Dim acRegAppTbl As Autodesk.AutoCAD.DatabaseServices.RegAppTable
        acRegAppTbl = TrAct.GetObject(AcadDocDB.RegAppTableId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
        If Not acRegAppTbl.Has(EEDAppName) Then
            Dim acRegAppTblRec As New Autodesk.AutoCAD.DatabaseServices.RegAppTableRecord
            acRegAppTblRec.Name = EEDAppName
            acRegAppTbl.Add(acRegAppTblRec)
            ' Hands the new record to the transaction, so it is committed or discarded together
            ' with it.
            TrAct.TransactionManager.AddNewlyCreatedDBObject(acRegAppTblRec, True)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Explicit values fix the integer behind each entity type.
    ''' </summary>
    Public Enum VEntType As Integer
        GIS_Punkt = 0
        GIS_Grafik = 1
        GIS_Flaeche = 2
        GIS_Bemass = 3
        DISPREP_Generic = 4
    End Enum

End Class
End Namespace
