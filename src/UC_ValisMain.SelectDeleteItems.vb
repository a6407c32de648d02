Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.HMap.HMapValis

Partial Public Class UC_ValisMain

#Region "03 Objekt des aktuellen Datensatzes in der Zeichnung wählen"

    ''' <summary>
    ''' Wählt die Zeichnungsobjekte der im Eigenschaftenfenster gezeigten Datensätze (ein Datensatz
    ''' oder alle der gewählten Tabelle).
    ''' </summary>
    Private Sub CMD_03_SelectItemInCAD_Click(sender As Object, e As EventArgs) Handles CMD_03_SelectItemInCAD.Click
        ' The property grid shows either one row wrapper or an array of descriptors. In an array,
        ' only the items that are row wrappers contribute an id, and any other item is skipped.
        Dim ids As New ObjectIdCollection
        Dim so As Object = PG_02_ObjectProperties.SelectedObject
        If TypeOf so Is VDbDataRowWrapper Then
            ids.Add(CType(so, VDbDataRowWrapper).ObjectID)
        ElseIf TypeOf so Is TORTERIOTypeDescriptor.TORTERIOTypeDescArray Then
            For Each it As TORTERIOTypeDescriptor.TORTERIOTypeDesc In CType(so, TORTERIOTypeDescriptor.TORTERIOTypeDescArray).Items
                If TypeOf it Is VDbDataRowWrapper Then ids.Add(CType(it, VDbDataRowWrapper).ObjectID)
            Next
        End If
        ' Ids that are invalid or erased are dropped, and so are repeats. If two rows point to the
        ' same entity, that entity is selected once.
        Dim valid As New ObjectIdCollection
        For Each id As ObjectId In ids
            If id.IsValid AndAlso Not id.IsErased AndAlso Not valid.Contains(id) Then valid.Add(id)
        Next
        ' When nothing is left, a message is shown and the current drawing selection is not
        ' touched.
        If valid.Count = 0 Then
            MessageAdd2("Kein Datensatz mit Zeichnungsobjekt gewählt.", Nothing, MsgTypes.Valis, True, Nothing)
            Return
        End If
        setImpliedSelection(valid)
        TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
    End Sub

#End Region

#Region "Erstellen und Bearbeiten: GIS-Objekte löschen"

    ''' <summary>
    ''' Löscht die gewählten GIS-Objekte des Typs der Schaltfläche samt ihren Darstellungselementen aus
    ''' der Zeichnung (wie alle Änderungen der Palette nur in der Zeichnung, nicht in der Datenbank).
    ''' Symbole hängen an ihrem Punkt: dort werden nur die Symboldaten und ihre Darstellung entfernt.
    ''' </summary>
    Private Sub CMD_EditAndCreate_Delete_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_PointDelete.Click,
            CMD_EditAndCreate_LineDelete.Click, CMD_EditAndCreate_PolygonDelete.Click, CMD_EditAndCreate_BemassungDelete.Click,
            CMD_EditAndCreate_BeschriftungDelete.Click, CMD_EditAndCreate_HektarDelete.Click, CMD_EditAndCreate_RasterDelete.Click,
            CMD_EditAndCreate_SymbolDelete.Click
        ' The newest message id is stored before any work, so the check at the end shows only
        ' messages added during this click.
        Dim lastMsg As Long = MessagesLastID(MsgTypes.All)
        Dim suffix As String = ""
        ' Select Case True takes the first case whose test is True, which maps the clicked button
        ' to a table suffix. A sender not listed leaves the suffix empty, and the check below
        ' reports it as no active drawing.
        Select Case True
            Case sender Is CMD_EditAndCreate_PointDelete : suffix = "PUNKT"
            Case sender Is CMD_EditAndCreate_LineDelete : suffix = "GRAFIK"
            Case sender Is CMD_EditAndCreate_PolygonDelete : suffix = "FLAECHE"
            Case sender Is CMD_EditAndCreate_BemassungDelete : suffix = "BEMASS"
            Case sender Is CMD_EditAndCreate_BeschriftungDelete : suffix = "BESCH"
            Case sender Is CMD_EditAndCreate_HektarDelete : suffix = "HEKTAR"
            Case sender Is CMD_EditAndCreate_RasterDelete : suffix = "RASTER"
            Case sender Is CMD_EditAndCreate_SymbolDelete : suffix = "SYMBOL"
        End Select
        Dim vDoc As VDocument = VApplication.activeDocument
        Dim doc As Document = TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
        If suffix = "" OrElse vDoc Is Nothing OrElse Not vDoc.isValid OrElse doc Is Nothing Then
            MessageAdd2("Keine DWG mit Valis-Anbindung aktiv.", Nothing, MsgTypes.Valis, False, Nothing)
        Else
            ' If getTableName returns "X", appName is "ValisTable_X". This is the XData
            ' application that marks entities belonging to that table.
            Dim tableName As String = VApplication.getTableName(suffix)
            Dim appName As String = "ValisTable_" & tableName
            Dim docLock As DocumentLock = Nothing
            Dim tr As Transaction = Nothing
            Try
                ' The user picks objects before the document is locked. The lock and the
                ' transaction start only when at least one object was picked.
                Dim sset As SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet(doc.Editor, "*", True, True, "Objekte (" & tableName & ") zum Löschen wählen: ")
                If sset IsNot Nothing AndAlso sset.Count > 0 Then
                    docLock = doc.LockDocument()
                    tr = doc.Database.TransactionManager.StartTransaction()
                    Dim hits As New List(Of Entity)
                    For Each id As ObjectId In sset.GetObjectIds
                        ' Every picked object is opened for read. Only those carrying XData of
                        ' this table's application are kept, and any other picked object is
                        ' ignored without a message.
                        Dim ent As Entity = CType(tr.GetObject(id, OpenMode.ForRead), Entity)
                        If ent.GetXDataForApplication(appName) IsNot Nothing Then hits.Add(ent)
                    Next
                    If hits.Count = 0 Then
                        MessageAdd2("Keine Objekte der Tabelle '" & tableName & "' gewählt.", Nothing, MsgTypes.Valis, False, Nothing)
                    ElseIf suffix = "SYMBOL" Then
                        For Each ent As Entity In hits
                            removeSymbolData(tr, doc.Editor, ent, tableName, appName)
                        Next
                    Else
                        ' The handles are collected from the hits and handed to removeDispRepItems
                        ' inside the same transaction, before any entity is erased.
                        vDoc.removeDispRepItems(tr, hits.Select(Function(x) x.Handle).ToList)
                        For Each ent As Entity In hits
                            ' The entities were opened for read above, so they must be upgraded
                            ' before Erase.
                            ent.UpgradeOpen()
                            ent.Erase()
                        Next
                    End If
                    ' The transaction is also committed when there were no hits, which changes
                    ' nothing. If an exception occurs before this line, the transaction is
                    ' disposed uncommitted and every change from this click is aborted.
                    tr.Commit()
                    ' For symbols, this count is the number of points whose symbol data was
                    ' cleared.
                    If hits.Count > 0 Then TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbNewLine & hits.Count.ToString & " Objekt(e) '" & tableName & "' gelöscht.")
                End If
            Catch ex As Exception
                MessageAdd2("Fehler beim Löschen von GIS-Objekten (" & suffix & ")", ex, MsgTypes.Valis, False, Nothing)
            Finally
                ' The transaction is disposed before the document lock is released.
                If tr IsNot Nothing Then tr.Dispose()
                If docLock IsNot Nothing Then docLock.Dispose()
            End Try
        End If
        If lastMsg < MessagesLastID(MsgTypes.All) Then MessagesShow(lastMsg, MsgTypes.All, Nothing, True, False, False)
        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
    End Sub

    ''' <summary>
    ''' Entfernt die Symboldaten (XData-App, XRecords "TABLE$&lt;Tabelle&gt;$&lt;ID&gt;") vom Trägerpunkt und die
    ''' Darstellungselemente, die zu diesen Symbolen gehören.
    ''' </summary>
    Private Sub removeSymbolData(ByRef TrAct As Transaction, ByVal Ed As Editor, ByRef PointEnt As Entity, ByVal TableName As String, ByVal AppName As String)
        ' Darstellung der Symbole: DispRep-Objekte mit Bezug auf den Punkt und Datensatz "<Tabelle>:ID:n"
        Dim dispSet As SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByEEDAppName(Ed, "ValisDispRep", False, "", True)
        ' If no display entity was found, only the point's own data is cleared.
        If dispSet IsNot Nothing Then
            For Each id As ObjectId In dispSet.GetObjectIds
                Dim dEnt As Entity = CType(TrAct.GetObject(id, OpenMode.ForRead), Entity)
                Dim xd() As TypedValue = dEnt.GetXDataForApplication("ValisDispRep").AsArray
                ' xd(0) holds the application name, xd(1) the record reference, and xd(2) the
                ' carrier's handle as hex text. For example, "2A5" converts to 677 and is compared
                ' with Handle.Value. The Length test makes sure indexes 1 and 2 exist.
                If xd.Length > 2 AndAlso xd(1).Value.ToString.StartsWith(TableName & ":ID:") AndAlso
                   Convert.ToInt64(xd(2).Value.ToString, 16) = PointEnt.Handle.Value Then
                    dEnt.UpgradeOpen()
                    dEnt.Erase()
                End If
            Next
        End If
        ' The caller opened the point for read, so it is upgraded before its XData is changed.
        PointEnt.UpgradeOpen()
        ' Assigning a buffer that holds only the application name removes that application's
        ' XData. XData of other applications stays on the point.
        PointEnt.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, AppName))
        If PointEnt.ExtensionDictionary.IsValid Then
            Dim dict As DBDictionary = CType(TrAct.GetObject(PointEnt.ExtensionDictionary, OpenMode.ForWrite), DBDictionary)
            ' Keys are collected first and removed afterwards, because the dictionary is being
            ' enumerated. The trailing "$" means table "SYM" matches "TABLE$SYM$12" but not
            ' "TABLE$SYMX$1".
            Dim keys As New List(Of String)
            For Each de As DBDictionaryEntry In dict
                If de.Key.StartsWith("TABLE$" & TableName & "$") Then keys.Add(de.Key)
            Next
            For Each k As String In keys
                ' Remove only takes the entry out of the dictionary and returns its id, so the
                ' record is erased separately.
                Dim recId As ObjectId = dict.Remove(k)
                If recId.IsValid AndAlso Not recId.IsErased Then TrAct.GetObject(recId, OpenMode.ForWrite).Erase()
            Next
        End If
    End Sub

#End Region

End Class
