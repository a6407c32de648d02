' Manages the display-representation entities that carry the "ValisDispRep" XData application in
' the drawing of this document: it erases them, either all of them or only those linked to given
' GIS entities, and rebuilds them from GIS base entities. Rebuilding starts from every entity with
' "ValisGisBaseData" XData. It reads table names from its "ValisTable_" registered-application
' names and checks the matching Xrecords in its extension dictionary. For each known table it
' loads the single data row and passes it, with model space and drawing scale, to a row wrapper's
' drawDispRepObj. All work runs inside the caller's transaction and nothing is committed here, so
' the caller decides whether the changes persist. Failures are reported through MessageAdd2 and a
' False result instead of being rethrown, except in the private point collector, which has no Try.
Imports TORTERIO.HMap.HMapGIS
Imports TORTERIO.TORTERIOTools
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports TORTERIO.HMap.HMapDBConn

Imports TORTERIO.HMap.AppGlobal
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadMemHelper.frmLocateMemElement

Imports TORTERIO.HMap.HMapValis.VApplication.VsVDataTableModul
Imports TORTERIO.HMap.HMapValis.VApplication.VsVDataTableItemModul



Namespace HMapValis
Partial Public Class VDocument

  ''' <summary>
  ''' Erases every entity selected by the "ValisDispRep" XData application. It returns True when
  ''' there is nothing to erase and False only when an exception occurs. The erasures take effect
  ''' only when the caller commits TrAct.
  ''' </summary>
  Public Function removeDispRepItems(ByRef TrAct As Transaction) As Boolean

    Dim OK As Boolean = True

    Try
      Dim SSet As SelectionSet
      ' The selection may come back as Nothing or empty. Both cases leave OK True.
      SSet = getSelectionSet_ByEEDAppName(pAcadDoc.Editor, "ValisDispRep", , , True)

      'Validierung, ob Item existent und aktiv ist ... 20200602
      If Not SSet Is Nothing Then
        If SSet.Count > 0 Then


          Dim ObjIds() As ObjectId
          ObjIds = SSet.GetObjectIds()

          For Each ObjId As ObjectId In ObjIds
            ' Ids that are invalid or already erased are skipped. Calling Erase on an erased
            ' object would throw, and the Catch would then end the whole loop.
            If ObjId.IsValid AndAlso Not ObjId.IsErased Then

              ' The entity is opened for write at once, because every selected entity is erased
              ' without any further check.
              Dim pEnt As Entity = TrAct.GetObject(ObjId, OpenMode.ForWrite)
              pEnt.Erase()

            End If

          Next

        Else
          'Nichts zu tun

        End If
      End If

    Catch ex As Exception
      ' Any exception stops the loop part way. Entities erased before the failure stay erased
      ' within TrAct unless the caller aborts it.
      MessageAdd2("Fehler beim Löschen der Valis-DispRep-Elemente.")
      OK = False
    End Try

    Return OK

  End Function

  ''' <summary>
  ''' Erases only those DispRep entities whose "ValisDispRep" XData points back to one of the
  ''' handles in GisEntHandles. Any other DispRep entity is left alone.
  ''' </summary>
  Public Function removeDispRepItems(ByRef TrAct As Transaction, ByVal GisEntHandles As List(Of Handle)) As Boolean

    Dim OK As Boolean = True

    Try
      Dim SSet As SelectionSet
      SSet = getSelectionSet_ByEEDAppName(pAcadDoc.Editor, "ValisDispRep", , , True)

      'Validierung, ob Item existent und aktiv ist ... 20200602
      If Not SSet Is Nothing Then
        If SSet.Count > 0 Then


          Dim ObjIds() As ObjectId
          ObjIds = SSet.GetObjectIds()

          For Each ObjId As ObjectId In ObjIds
            If ObjId.IsValid AndAlso Not ObjId.IsErased Then

              ' The entity is opened for read first and upgraded only when it matches, so
              ' unrelated DispRep entities are never opened for write.
              Dim pEnt As Entity = CType(TrAct.GetObject(ObjId, OpenMode.ForRead), Entity)
              ' The XData buffer must exist and hold at least three values, with index 2 holding
              ' the related GIS handle. A missing buffer or a shorter one throws, and the method
              ' then returns False.
              Dim xDatas() As TypedValue = pEnt.GetXDataForApplication("ValisDispRep").AsArray()
              ' The handle text is parsed as base 16. For example, "1A3F" becomes 6719, which is
              ' then compared against the handles in the list.
              Dim relHandle As Handle = New Handle(Convert.ToInt64(xDatas(2).Value.ToString, 16)) ' XData gives the handle back as hex text

              ' Handles are compared by value. A GisEntHandles of Nothing throws here and the
              ' method returns False.
              If GisEntHandles.Contains(relHandle) Then
                ' UpgradeOpen is required because the entity was opened ForRead, and Erase on a
                ' read-only object throws.
                pEnt.UpgradeOpen()

                pEnt.Erase()
              End If

            End If
          Next

        Else
          'Nichts zu tun

        End If
      End If

    Catch ex As Exception
      MessageAdd2("Fehler beim Löschen der Valis-DispRep-Elemente.")
      OK = False
    End Try

    Return OK

  End Function

  ''' <summary>
  ''' Rebuilds DispRep entities for every GIS base entity. It returns False when there are no base
  ''' entities or an exception occurs. Missing or ambiguous data on a single entity only produces a
  ''' message and leaves OK True.
  ''' </summary>
  Public Function regenDispRepItems(ByRef TrAct As Transaction) As Boolean

    Dim OK As Boolean = True

    Try
      Dim SSet As SelectionSet
      ' GIS base entities are found by their "ValisGisBaseData" XData application, not by a
      ' table-specific name.
      SSet = getSelectionSet_ByEEDAppName(pAcadDoc.Editor, "ValisGisBaseData", , , True)

      ' erstmals sind nur Punkte zu berücksichtigen ...
      If SSet IsNot Nothing AndAlso SSet.GetObjectIds IsNot Nothing AndAlso SSet.GetObjectIds.Count > 0 Then


        ' Model space is opened for write and the drawing scale is read once, outside the loop.
        ' Every drawDispRepObj call then reuses them.
        Dim ObjIds() As ObjectId
        ObjIds = SSet.GetObjectIds()
        '   Modelspace in der Transaktion öffnen...
        Dim ModelSpace As BlockTableRecord = getModelSpace(TrAct, pAcadDoc.Database, OpenMode.ForWrite)
        Dim DwgScale As Double = getDwgScale()

        For Each ObjId As ObjectId In ObjIds
          ' Invalid or erased ids are skipped, so GetObject below is not called on a dead object.
          If ObjId.IsValid AndAlso Not ObjId.IsErased Then


            ' debug -->
            Dim valHandle As String = Hex(ObjId.Handle.Value)
            ' debug <--

            ' zugeordnete GIS-Tabellen überprüfen und Werte auslesen ..


            Dim So As DBObject = TrAct.GetObject(ObjId, OpenMode.ForRead)

            ' XData holds the values of all registered applications; each application name
            ' "ValisTable_<table>" names a table whose rows are stored on the entity.
            For Each tv As TypedValue In So.XData.AsArray()

              ' Only registered-application entries are inspected. They name the applications
              ' whose data groups make up the XData, and the other typed values are skipped.
              If tv.TypeCode = DxfCode.ExtendedDataRegAppName Then

                ' Applications without the "ValisTable_" prefix, including "ValisGisBaseData"
                ' itself, are ignored.
                If tv.Value.ToString.StartsWith("ValisTable_") Then

                  ' Mid is 1-based, so the start index is the prefix length + 1. For example,
                  ' "ValisTable_ABC" gives "ABC".
                  Dim VTableName As String = Mid(tv.Value.ToString, ("ValisTable_".Length + 1))

                  ' The entity needs an extension dictionary. Without one this GetObject fails,
                  ' and the outer Catch ends the whole rebuild with False.
                  Dim dbDic As DBDictionary = CType(TrAct.GetObject(So.ExtensionDictionary, OpenMode.ForRead), DBDictionary)
                  Dim dbDicEnumerator As DbDictionaryEnumerator = dbDic.GetEnumerator

                  Dim lst_xRes As New List(Of ResultBuffer)

                  While dbDicEnumerator.MoveNext
                    Dim dictEntry As DBDictionaryEntry = dbDicEnumerator.Current

                    ' The key must be "TABLE$<name>" exactly or start with "TABLE$<name>$". For
                    ' "ABC", the keys "TABLE$ABC" and "TABLE$ABC$1" match, while "TABLE$ABCD" does
                    ' not, because of the appended "$".
                    If dictEntry.Key = "TABLE$" & VTableName OrElse
                       dictEntry.Key.StartsWith("TABLE$" & VTableName & "$") Then

                      Dim xrec As Xrecord = CType(TrAct.GetObject(dictEntry.Value, OpenMode.ForRead), Xrecord)
                      ' The collected Xrecord buffers decide whether the entity counts as having
                      ' data for this table, and how many passes the loop below makes.
                      lst_xRes.Add(xrec.Data)
                    End If
                  End While

                  ' GisData <--


                  ' Daten erstellen ---->
                  If lst_xRes IsNot Nothing AndAlso lst_xRes.Count > 0 Then

                    ' Each pass dispatches on the table name. The row itself is loaded from the
                    ' entity through getDataFromEnt_DBRowContentGIS using the matching table
                    ' structure.
                    For Each xR As ResultBuffer In lst_xRes

                      ' The cases are compared in order against names from getTableName, and the
                      ' first equal one wins. A table name matching none of them falls to Case
                      ' Else and is ignored without a message.
                      Select Case VTableName

                        ' Point table: the structure comes from getDBTableStructBySuffix, and the
                        ' entity's rows come back keyed by integer.
                        Case VApplication.getTableName("PUNKT")

                          'Alle Punkte ...
                          Dim PointTable As DataTable = getDBTableStructBySuffix("PUNKT")
                          'sämtliche Punkte laden
                          Dim exPointDict As Dictionary(Of Integer, DataRow) = getDataFromEnt_DBRowContentGIS(TrAct, So, PointTable)

                          ' Exactly one row is required. Zero rows or several rows only produce
                          ' the message below, and nothing is drawn.
                          If exPointDict IsNot Nothing AndAlso exPointDict.Count = 1 Then
                            ' Punkt aus Datenbank gelesen
                            '-----------------------------------------
                            Dim actPointDataRow As DataRow = exPointDict.Values(0)

                            ' Integer.Parse throws on an empty or non-numeric MODE value, which
                            ' aborts the whole rebuild through the outer Catch.
                            Dim iPUNKT_MODE As Integer = Integer.Parse(actPointDataRow.Item("MODE").ToString)

                            ' Punktdaten (Datenbank) auf Flächendaten casten ...
                            Dim actPoint As New VDbGisDataRowWrapper.VDbDataPUNKT(actPointDataRow, ObjId)

                            If actPoint IsNot Nothing Then
                              ' hier steht Objekt zur Verfügung und es kann bspw. der
                              ' DispRep zugefügt werden ...

                              ' Punktdaten (Datenbank), auf spezifische Klasse gecastet, können jetzt
                              ' übergeben werden ...
                              actPoint.drawDispRepObj(Me, ObjId, TrAct, ModelSpace, DwgScale)

                            Else

                              MessageAdd2("Punktdaten nicht ableitbar " & _
                                                      "aus Objekt (Handle: &h" & Hex(ObjId.Handle.Value) & " / Table: " & VTableName & " / ID: " & actPointDataRow("ID").ToString & ")",
                                                      , MsgTypes.constOrangeBlue)
                            End If

                          Else
                            MessageAdd2("Punktdaten nicht ableitbar " & _
                                                      "aus Objekt (Handle: &h" & Hex(ObjId.Handle.Value) & " / Table: " & VTableName,
                                                      , MsgTypes.constOrangeBlue)
                          End If
                        ' Line-graphics table: this case is handled like the point case, with a
                        ' single row required before drawing.
                        Case VApplication.getTableName("GRAFIK")
                          'Alle Linien ...
                          Dim GraficTable As DataTable = getDBTableStructBySuffix("GRAFIK")
                          'sämtliche Linien laden
                          Dim exGrafikDict As Dictionary(Of Integer, DataRow) = getDataFromEnt_DBRowContentGIS(TrAct, So, GraficTable)

                          If exGrafikDict IsNot Nothing AndAlso exGrafikDict.Count = 1 Then
                            ' Linie aus Datenbank gelesen
                            '-----------------------------------------
                            Dim actGrafikDataRow As DataRow = exGrafikDict.Values(0)

                            ' Liniendaten (Datenbank) casten ...
                            Dim actGrafik As New VDbGisDataRowWrapper.VDbDataGRAFIK(actGrafikDataRow, ObjId)

                            If actGrafik IsNot Nothing Then
                              ' hier steht Objekt zur Verfügung und es kann bspw. der
                              ' DispRep zugefügt werden ...

                              ' Liniendaten (Datenbank), auf spezifische Klasse gecastet, können jetzt
                              ' übergeben werden ...
                              actGrafik.drawDispRepObj(Me, ObjId, TrAct, ModelSpace, DwgScale)

                            Else

                              MessageAdd2("Liniendaten nicht ableitbar " & _
                                                      "aus Objekt (Handle: &h" & Hex(ObjId.Handle.Value) & " / Table: " & VTableName & " / ID: " & actGrafikDataRow("ID").ToString & ")",
                                                      , MsgTypes.constOrangeBlue)
                            End If

                          Else
                            MessageAdd2("Liniendaten nicht ableitbar " & _
                                                      "aus Objekt (Handle: &h" & Hex(ObjId.Handle.Value) & " / Table: " & VTableName,
                                                      , MsgTypes.constOrangeBlue)
                          End If

                        ' Label table: a single row is required, and then the label wrapper draws
                        ' its DispRep.
                        Case VApplication.getTableName("BESCH")

                          'Alle Beschriftungen ...
                          Dim BeschTable As DataTable = getDBTableStructBySuffix("BESCH")
                          'sämtliche Beschriftungen laden
                          Dim exBeschDict As Dictionary(Of Integer, DataRow) = getDataFromEnt_DBRowContentGIS(TrAct, So, BeschTable)

                          If exBeschDict IsNot Nothing AndAlso exBeschDict.Count = 1 Then
                            ' Beschriftung (Punkt?) aus Datenbank gelesen
                            '-------------------------------------------
                            Dim actBeschDataRow As DataRow = exBeschDict.Values(0)

                            ' Beschriftungsdaten (Datenbank) auf Punktdaten casten ...
                            Dim actBesch As New VDbGisDataRowWrapper.VDbDataBESCH(actBeschDataRow, ObjId)

                            If actBesch IsNot Nothing Then
                              ' hier steht Objekt zur Verfügung und es kann bspw. der
                              ' DispRep zugefügt werden ...

                              ' Punktdaten (Datenbank), auf spezifische Klasse gecastet, können jetzt
                              ' übergeben werden ...
                              actBesch.drawDispRepObj(Me, ObjId, TrAct, ModelSpace, DwgScale)

                            Else

                              MessageAdd2("Punktdaten nicht ableitbar " & _
                                                      "aus Objekt (Handle: &h" & Hex(ObjId.Handle.Value) & " / Table: " & VTableName & " / ID: " & actBeschDataRow("ID").ToString & ")",
                                                      , MsgTypes.constOrangeBlue)
                            End If

                          Else
                            MessageAdd2("Beschriftungsdaten nicht ableitbar " & _
                                                      "aus Objekt (Handle: &h" & Hex(ObjId.Handle.Value) & " / Table: " & VTableName,
                                                      , MsgTypes.constOrangeBlue)
                          End If

                        ' Hectare-marker table: a single row is required, and then the marker
                        ' wrapper draws its DispRep.
                        Case VApplication.getTableName("HEKTAR")
                          'Alle Hektarmarker ...
                          Dim HektTable As DataTable = getDBTableStructBySuffix("HEKTAR")
                          'sämtliche Hektarmarker laden
                          Dim exHektDict As Dictionary(Of Integer, DataRow) = getDataFromEnt_DBRowContentGIS(TrAct, So, HektTable)

                          If exHektDict IsNot Nothing AndAlso exHektDict.Count = 1 Then
                            ' Hektarmarker aus Datenbank gelesen
                            '-------------------------------------------
                            Dim actHektDataRow As DataRow = exHektDict.Values(0)

                            ' Hektarmarkerdaten (Datenbank) casten ...
                            Dim actHekt As New VDbGisDataRowWrapper.VDbDataHEKTAR(actHektDataRow, ObjId)

                            If actHekt IsNot Nothing Then
                              ' hier steht Objekt zur Verfügung und es kann bspw. der
                              ' DispRep zugefügt werden ...

                              ' Hektarmarkerdaten (Datenbank), auf spezifische Klasse gecastet, können jetzt
                              ' übergeben werden ...
                              actHekt.drawDispRepObj(Me, ObjId, TrAct, ModelSpace, DwgScale)

                            Else

                              MessageAdd2("Hektarmarkerdaten nicht ableitbar " & _
                                                      "aus Objekt (Handle: &h" & Hex(ObjId.Handle.Value) & " / Table: " & VTableName & " / ID: " & actHektDataRow("ID").ToString & ")",
                                                      , MsgTypes.constOrangeBlue)
                            End If

                          Else
                            MessageAdd2("Hektarmarkerdaten nicht ableitbar " & _
                                                      "aus Objekt (Handle: &h" & Hex(ObjId.Handle.Value) & " / Table: " & VTableName,
                                                      , MsgTypes.constOrangeBlue)
                          End If

                        ' Area table: a single row is required, and then the area wrapper draws
                        ' its DispRep.
                        Case VApplication.getTableName("FLAECHE")
                          'Alle Flächen ...
                          Dim FlaecheTable As DataTable = getDBTableStructBySuffix("FLAECHE")
                          'sämtliche Flächen laden
                          Dim exFlaecheDict As Dictionary(Of Integer, DataRow) = getDataFromEnt_DBRowContentGIS(TrAct, So, FlaecheTable)

                          If exFlaecheDict IsNot Nothing AndAlso exFlaecheDict.Count = 1 Then
                            ' Fläche aus Datenbank gelesen
                            '-------------------------------------------
                            Dim actFlaecheDataRow As DataRow = exFlaecheDict.Values(0)

                            ' Flächendaten (Datenbank) casten ...
                            Dim actFlaeche As New VDbGisDataRowWrapper.VDbDataFLAECHE(actFlaecheDataRow, ObjId)

                            If actFlaeche IsNot Nothing Then
                              ' hier steht Objekt zur Verfügung und es kann bspw. der
                              ' DispRep zugefügt werden ...

                              ' Flächendaten (Datenbank), auf spezifische Klasse gecastet, können jetzt
                              ' übergeben werden ...
                              actFlaeche.drawDispRepObj(Me, ObjId, TrAct, ModelSpace, DwgScale)

                            Else

                              MessageAdd2("Flächendaten nicht ableitbar " & _
                                                      "aus Objekt (Handle: &h" & Hex(ObjId.Handle.Value) & " / Table: " & VTableName & " / ID: " & actFlaecheDataRow("ID").ToString & ")",
                                                      , MsgTypes.constOrangeBlue)
                            End If

                          Else
                            MessageAdd2("Flächendaten nicht ableitbar " & _
                                                      "aus Objekt (Handle: &h" & Hex(ObjId.Handle.Value) & " / Table: " & VTableName,
                                                      , MsgTypes.constOrangeBlue)
                          End If

                        ' Symbol table: a single row is required as well, but unlike the other
                        ' cases no message is written when the row is missing or ambiguous.
                        Case VApplication.getTableName("SYMBOL")

                          'Alle Symbole ...
                          Dim SymbolTable As DataTable = getDBTableStructBySuffix("SYMBOL")
                          'sämtliche Symbole laden
                          Dim exSymbolDict As Dictionary(Of Integer, DataRow) = getDataFromEnt_DBRowContentGIS(TrAct, So, SymbolTable)

                          If exSymbolDict IsNot Nothing AndAlso exSymbolDict.Count = 1 Then
                            ' Symbol aus Datenbank gelesen
                            '-------------------------------------------
                            Dim actSymbolDataRow As DataRow = exSymbolDict.Values(0)

                            ' Symboldaten (Datenbank) casten ...
                            Dim actSymbol As New VDbGisDataRowWrapper.VDbDataSYMBOL(actSymbolDataRow, ObjId)

                            If actSymbol IsNot Nothing Then
                              ' hier steht Objekt zur Verfügung und es kann bspw. der
                              ' DispRep zugefügt werden ...

                              ' Symboldaten (Datenbank), auf spezifische Klasse gecastet, können jetzt
                              ' übergeben werden ...
                              actSymbol.drawDispRepObj(Me, ObjId, TrAct, ModelSpace, DwgScale)

                            End If

                          End If
                        ' The BEMASS table is recognised but only reported. No DispRep is created
                        ' for it.
                        Case VApplication.getTableName("BEMASS")

                          MessageAdd2("DispRep Erstellung auf Basis Objekttyp: '" & VTableName & "' noch nicht implementiert",
                                      , MsgTypes.constOrangeBlue)
                        ' Any other table is skipped without a message.
                        Case Else

                      End Select

                    Next

                  Else

                    ' The table is named in the XData, but no matching "TABLE$" Xrecord exists in
                    ' the extension dictionary, so nothing can be drawn for it.
                    MessageAdd2("Defektes GIS-Element, Daten nicht am Element auffindbar (Handle: &h" & Hex(So.Handle.Value) &
                                       " / DB-Table: " & VTableName & ")",
                                       , MsgTypes.constOrangeBlue)

                  End If

                End If

              End If

            Next

          End If
        Next


        Debug.Print("xxxxxxx")

      Else
        'Nichts zu tun
        MessageAdd2("Keine Valis-Gis-Elemente vorhanden.", , MsgTypes.strInfo)
        ' With no GIS base entities, an info message is written and False is returned, so callers
        ' cannot tell this case apart from a failure by the result alone.
        OK = False
      End If

    Catch ex As Exception
      ' Unlike the remove methods, the exception text is appended to the message.
      MessageAdd2("Fehler beim Erstellen der Valis-DispRep-Elemente: " & ex.Message)
      OK = False
    End Try

    Return OK

  End Function

  ''' <summary>
  ''' Collects the rows of every entity tagged "ValisTable_&lt;TableStruct.TableName&gt;" into a
  ''' copy of TableStruct with an extra ObjectId column. It returns Nothing when no entity yields a
  ''' row.
  ''' </summary>
  Private Function getGisPointsFromDWG(ByRef AcadDoc As Document, ByRef TrAct As Transaction,
                                       ByRef TableStruct As DataTable) As DataTable

    Dim PointsTable As DataTable = Nothing
    Dim t_from As Date = Now()

    '  ValisTable_<TableName>

    Dim SSet As SelectionSet
    Dim ObjIds() As ObjectId
    ' For a TableStruct named "X", the filter is "ValisTable_X".
    Dim sFilter As String = "ValisTable_" & _
                            TableStruct.TableName   ' z.B. Punkt
    SSet = getSelectionSet_ByEEDAppName(AcadDoc.Editor, sFilter, , , True)


    If Not SSet Is Nothing Then
      If SSet.Count > 0 Then
        ObjIds = SSet.GetObjectIds()
      End If
    End If

    ' ObjIds stays Nothing when the selection is Nothing or empty, and this check covers both
    ' cases.
    If ObjIds IsNot Nothing AndAlso ObjIds.Length > 0 Then

      '  Tabellenstruktur klonen, Spalten übernehmen
      PointsTable = TableStruct.Clone
      ' The "V_ObjID" column lets callers map each row back to its drawing entity. Clone copies
      ' only the schema, so the table starts empty.
      PointsTable.Columns.Add("V_ObjID", GetType(ObjectId))

      ' Every selected entity is cast to BlockReference. A non-block entity makes the cast throw,
      ' and since there is no Try here the exception reaches the caller.
      For Each pObjId As ObjectId In ObjIds
        ' Punktdaten auswerten -->

        Dim pBlkRef As BlockReference = CType(TrAct.GetObject(pObjId, OpenMode.ForRead), BlockReference)

        ' PointsTable is passed instead of TableStruct, so the returned row carries the V_ObjID
        ' column that is filled in below.
        Dim exPointDict As Dictionary(Of Integer, DataRow) = _
              getDataFromEnt_DBRowContentGIS(TrAct, pBlkRef, PointsTable)

        ' An entity with zero rows or several rows is reported and skipped, and the loop goes on
        ' with the next one.
        If exPointDict IsNot Nothing AndAlso exPointDict.Count = 1 Then
          Dim actPointDataRow As DataRow = exPointDict.Values(0)

          If actPointDataRow IsNot Nothing Then
            ' The entity's ObjectId is stored before the row is added, linking the row to its
            ' block reference.
            actPointDataRow("V_ObjID") = pBlkRef.ObjectId
            PointsTable.Rows.Add(actPointDataRow)
          Else

          End If
        Else
          MessageAdd2("Fehler bei Zugriff auf Punktdaten (kein oder mehrere GIS-Daten einem Objekt zugewiesen.")
        End If

        ' <-- Punktdaten auswerten
      Next
    Else

    End If

    If PointsTable IsNot Nothing Then
      ' An empty result table is disposed and replaced by Nothing, so callers test for Nothing
      ' rather than a zero row count.
      If PointsTable.Rows.Count <= 0 Then
        PointsTable.Dispose()
        PointsTable = Nothing
      Else
        ' OK
      End If
    End If

    If PointsTable IsNot Nothing Then
      ' The elapsed time is printed only for a non-empty result.
      Dim dTotSec As Double = (Now - t_from).TotalSeconds
      Debug.Print("TimeLap: " & dTotSec.ToString & "s ... " &
                  "getGisPointsFromDWG / points selected: " & PointsTable.Rows.Count.ToString)
    End If

    Return PointsTable

  End Function

End Class
End Namespace
