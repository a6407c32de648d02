Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports TORTERIO.HMap.HMapVerkDB2
Imports TORTERIO.TORTERIOTools

' Verkehrsdatenbank Version 1: Ziele der Schaltflächen der Skat-Integration (HMapCommandStartFromInternal). Die
' Datenbankarbeit ist dieselbe wie in Version 2 (HMapVerkDB2.DBConn / VerkehrObjFunctions).
Partial Public Class AppGlobal

    ''' <summary>Verkehrszeichen aus der Datenbank zeichnen (bei HMapVerkConfig.QueryByDate nur ab QueryDateStr)</summary>
    Public Shared Sub HMapVerkDB_VZQueryFromDB()
        ' Runs the query through runVerkDB1. When QueryByDate is off, since stays Nothing and
        ' getVzFromDB receives Nothing as the date.
        runVerkDB1("Abfragen von VerkehrDB fehlerhaft, Abbruch",
                   Sub()
                       Dim since As Date? = Nothing
                       Dim d As Date
                       If HMapVerkDB.HMapVerkConfig.QueryByDate Then
                           If Not Date.TryParse(HMapVerkDB.HMapVerkConfig.QueryDateStr, d) Then
                               MsgBox("Ungültiges Datum '" & HMapVerkDB.HMapVerkConfig.QueryDateStr & "'", MsgBoxStyle.Exclamation)
                               ' An unparsable date ends only this lambda, so nothing is queried.
                               ' runVerkDB1 still restores EnableEvents in its Finally block.
                               Return
                           End If
                           since = d
                       End If
                       VerkehrObjFunctions.getVzFromDB(True, False, My.Settings.HMapSymbolDir, My.Settings.TORTERIOAcadAppsPath, since)
                   End Sub)
    End Sub

    Public Shared Sub HMapVerkDB_VZSave()
        ' Passed as a delegate, so saveToDB runs only while the database DLL reports it is
        ' running.
        runVerkDB1("Sichern in VerkehrDB fehlerhaft, Abbruch", AddressOf DBConn.saveToDB)
    End Sub

    Public Shared Sub HMapVerkDB_VZDelete()
        runVerkDB1("Löschen in VerkehrDB fehlerhaft, Abbruch", AddressOf DBConn.deleteFromDB)
    End Sub

    Public Shared Sub HMapVerkDB_BmSave()
        ' Saving and deleting road markings use the same saveBMToDB call. False here saves, and
        ' HMapVerkDB_BmDelete passes True.
        runVerkDB1("Sichern der Bodenmarkierungen fehlerhaft, Abbruch", Sub() DBConn.saveBMToDB(False))
    End Sub

    Public Shared Sub HMapVerkDB_BmDelete()
        runVerkDB1("Löschen der Bodenmarkierungen fehlerhaft, Abbruch", Sub() DBConn.saveBMToDB(True))
    End Sub

    ''' <summary>Gewählte Masten bzw. Betrachtungen samt den zugehörigen Betrachtungen und Verkehrszeichen auswählen.</summary>
    Public Shared Sub HMapVerkDB_selectSkatElements()
        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim psr As PromptSelectionResult = doc.Editor.GetSelection(New PromptSelectionOptions With {.MessageForAdding = "Masten/Betrachtungen wählen: "},
                                                                    New SelectionFilter({New TypedValue(DxfCode.Start, "INSERT")}))
        If psr.Status <> PromptStatus.OK Then Return
        ' The picked INSERT blocks seed the set. Because it is a HashSet, a child reached in both
        ' passes is stored once.
        Dim result As New HashSet(Of ObjectId)(psr.Value.GetObjectIds)
        Using tr As Transaction = doc.TransactionManager.StartTransaction
            Dim objs As VerkehrObjects = VerkehrObjFunctions.getObjectsFromDWG(doc, tr, True, False)
            ' zweimal: Mast -> Betrachtung -> Zeichen
            For pass As Integer = 1 To 2
                ' Two passes are needed because a sign's parent Betrachtung may be added only
                ' later in the same pass. For example, if a Mast is picked and its sign comes
                ' before its Betrachtung in VerkehrObjArr, pass 1 adds the Betrachtung and pass 2
                ' adds the sign.
                For Each o As VerkehrObj_Base In objs.VerkehrObjArr
                    Dim parent As VerkehrObj_Base = Nothing
                    If TypeOf o Is VerkehrObj_Betrachtung Then parent = DirectCast(o, VerkehrObj_Betrachtung).getParentObj(tr, objs, False)
                    If TypeOf o Is VerkehrObj_VZ Then parent = DirectCast(o, VerkehrObj_VZ).getParentObj(tr, objs, False)
                    ' An object is added only when its parent is already in the set. The selection
                    ' therefore grows only downward and never adds a parent of a picked block.
                    If parent IsNot Nothing AndAlso result.Contains(parent.GeomObjID) Then result.Add(o.GeomObjID)
                Next
            Next
        End Using
        ' Replaces the editor's implied selection with the picked blocks plus every child found.
        doc.Editor.SetImpliedSelection(result.ToArray)
        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbLf & result.Count.ToString & " Elemente gewählt", True, False, True)
    End Sub

    ''' <summary>Alle Meldungen (auch die der Datenbankschnittstelle) anzeigen.</summary>
    Public Shared Sub HMapVerkDB_showMessagesSkatInt()
        TORTERIOMessaging.MessagesShow(0)
    End Sub

    ''' <summary>Führt Job bei angemeldeter Datenbank mit abgeschalteten Ereignissen aus; Fehler als Meldungsfenster.</summary>
    Private Shared Sub runVerkDB1(ByVal ErrText As String, ByVal Job As Action)
        ' The current flag is saved so that Finally restores the earlier value instead of forcing
        ' events on.
        Dim bEnableEvents As Boolean = AcadDocHandler.EnableEvents
        Try
            If HMapVerkDB.HMapVerkDBMain.DllIsRunning Then
                AcadDocHandler.EnableEvents = False
                Job()
            Else
                MsgBox("Keine Verbindung zur VerkehrDB, bitte zuerst anmelden", MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
            ' An exception with an empty message ends the job without any message box.
            If ex.Message <> "" Then MsgBox(ErrText & vbNewLine & ex.Message, MsgBoxStyle.Critical)
        Finally
            AcadDocHandler.EnableEvents = bEnableEvents
        End Try
    End Sub

End Class
