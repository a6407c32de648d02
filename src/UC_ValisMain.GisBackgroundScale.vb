' Removes program-specific GIS data from selected drawing objects, switches the drawing background
' between light and dark, and reacts to a new scale choice in the panel. The removal handler uses
' one document lock and one transaction for the whole selection. For each object it first collects
' the matching XData application names and extension dictionary keys, and only then removes them.
' Only messages raised during the run are shown at the end. The scale handler shares tScalePrev
' with the document-switch state, so updates run only when the chosen text differs from the last
' applied scale.
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Ribbon
Imports Autodesk.AutoCAD.Runtime

Imports TORTERIO.HMap.HMapValis
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.HMap.TORTERIO_RegUpdate

Partial Public Class UC_ValisMain
    Inherits System.Windows.Forms.UserControl

#Region "Lokale Variablen"

#End Region

#Region "Lokale Methoden: GIS-Getrennt"
    Private Sub CMD_GisDataRemoveFromGeom_Click(sender As Object, e As EventArgs) Handles CMD_GisDataRemoveFromGeom.Click
        ' Remembers the newest message ID before any work, so the final check shows only messages
        ' raised by this run.
        Dim tmsgActive = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        Dim tDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim tDocLock As DocumentLock = Nothing
        Dim tTrans As Transaction = Nothing

        Try
            Dim tEd As Editor = tDoc.Editor
            'Selection-Set aufbauen
            Dim tSset As SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet(tEd, "*", True, True, "Objekte für Entfernung der GIS-Daten wählen: ")
            If Not tSset Is Nothing AndAlso tSset.GetObjectIds.Length > 0 Then
                ' The handler runs from a panel event outside a command, so the document must be
                ' locked before the database is changed.
                tDocLock = tDoc.LockDocument

                tTrans = tDoc.Database.TransactionManager.StartTransaction()
                For Each tOid As ObjectId In tSset.GetObjectIds
                    If tOid.IsValid AndAlso Not tOid.IsErased Then
                        Dim oObj As DBObject = tTrans.GetObject(tOid, OpenMode.ForRead)

                        'Entfernen von XData
                        Dim rb As ResultBuffer = oObj.XData
                        If Not rb Is Nothing AndAlso rb.AsArray.Count > 0 Then
                            Dim tClorKeys As New List(Of String)
                            For Each rbi As TypedValue In rb
                                ' Only group-1001 application names are tested, by
                                ' case-insensitive substring, e.g. "hmap_geo" becomes "HMAP_GEO"
                                ' and matches; other XData values are ignored.
                                If rbi.TypeCode = DxfCode.ExtendedDataRegAppName AndAlso (rbi.Value.ToString.ToUpper.Contains("VALIS") OrElse rbi.Value.ToString.ToUpper.Contains("TORTERIO") OrElse rbi.Value.ToString.ToUpper.Contains("HMAP")) Then
                                    tClorKeys.Add(rbi.Value.ToString)
                                End If
                            Next
                            If tClorKeys.Count > 0 Then
                                ' Objects are opened for read, and writing XData on a read-only
                                ' object throws, so the object is upgraded first.
                                If Not oObj.IsWriteEnabled Then oObj.UpgradeOpen()
                                For Each tClorKey As String In tClorKeys
                                    ' Assigning a buffer that holds only an application name
                                    ' deletes that application's XData and leaves other
                                    ' applications' data in place, so one assignment is made per
                                    ' collected name.
                                    Dim rbx As New ResultBuffer
                                    rbx.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, tClorKey))
                                    oObj.XData = rbx
                                Next
                            End If
                        End If

                        'Entfernen von Extension-Dictionary-Einträgen
                        If oObj.ExtensionDictionary.IsValid Then
                            Dim tDictX As DBDictionary = tTrans.GetObject(oObj.ExtensionDictionary, OpenMode.ForRead)
                            Dim tDictIter = tDictX.GetEnumerator

                            ' Keys are gathered first and removed afterwards, because removing
                            ' entries during enumeration would invalidate the enumerator.
                            Dim tClorKeys As New List(Of String)
                            'Iterieren: alle Einträge durchlaufen
                            Do While tDictIter.MoveNext
                                Dim tDictEntry As DBDictionaryEntry = tDictIter.Current

                                If tDictEntry.Key.ToUpper.Contains("VALIS") OrElse tDictEntry.Key.ToUpper.Contains("TORTERIO") OrElse tDictEntry.Key.ToUpper.Contains("HMAP") Then
                                    tClorKeys.Add(tDictEntry.Key)
                                End If
                            Loop
                            If tClorKeys.Count > 0 Then
                                If Not tDictX.IsWriteEnabled Then tDictX.UpgradeOpen()
                                For Each tClorKey As String In tClorKeys
                                    ' Remove only detaches the entry and returns its ID, so the
                                    ' object is erased explicitly to avoid an orphan in the
                                    ' database.
                                    Dim tEntryId As ObjectId = tDictX.Remove(tClorKey)
                                    If tEntryId.IsValid AndAlso Not tEntryId.IsErased Then tTrans.GetObject(tEntryId, OpenMode.ForWrite).Erase()
                                Next
                            End If
                        End If

                    End If
                Next
            Else
                ' On an empty or cancelled selection, no lock or transaction is created, so the
                ' commit below is skipped.
                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Keine Daten ausgewählt.", True, False, True)
            End If

            ' The commit is reached only without an exception; otherwise Dispose in Finally aborts
            ' the transaction and discards every removal from this run.
            If Not tTrans Is Nothing Then tTrans.Commit()
            tDoc.Editor.Regen()
        Catch ex As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Finally
            ' The transaction is disposed before the lock is released, so all changes end while
            ' the document is still locked.
            If Not tTrans Is Nothing Then tTrans.Dispose() : tTrans = Nothing
            If Not tDocLock Is Nothing Then tDocLock.Dispose() : tDocLock = Nothing
        End Try

        'Anzeigen neuer Messages
        If tmsgActive < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) Then TORTERIOTools.TORTERIOMessaging.MessagesShow(tmsgActive, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, True, False, False)
    End Sub
#End Region


#Region "Background schalten"
    '****************************************************************************
    '** Schalten des Background-Colors zwischen hell und dunkel                **
    '****************************************************************************
    Private Sub CMD_DisplayBackgroundBW_Click(sender As Object, e As EventArgs) Handles CMD_DisplayBackgroundBW.Click
        Dim tApp As Object = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        ' CTAB holds the current tab name; "Model" selects the model-space colour, and any layout
        ' name selects the layout colour.
        Dim tCtab As Boolean = Core.Application.GetSystemVariable("CTAB").ToString.ToUpper.StartsWith("MODEL")

        If tCtab Then
            ' The preferences are accessed late-bound through Object. A colour value above 8000000
            ' counts as light and is switched to dark; any other value is switched to light.
            Dim sibg As UInt64 = Convert.ToUInt64(tApp.Preferences.Display.GraphicsWinModelBackgrndColor)
            If sibg > 8000000 Then
                '-- swap-to-> dunkel
                tApp.Preferences.Display.GraphicsWinModelBackgrndColor = AcadBackgroundDark
            Else
                '-- swap-to-> hell
                tApp.Preferences.Display.GraphicsWinModelBackgrndColor = AcadBackgroundLight
            End If
        Else
            ' Same threshold rule as for model space, applied to the layout background colour.
            Dim sibg As UInt64 = Convert.ToUInt64(tApp.Preferences.Display.GraphicsWinLayoutBackgrndColor)
            If sibg > 8000000 Then
                '-- swap-to-> dunkel
                tApp.Preferences.Display.GraphicsWinLayoutBackgrndColor = AcadBackgroundDark
            Else
                '-- swap-to-> hell
                tApp.Preferences.Display.GraphicsWinLayoutBackgrndColor = AcadBackgroundLight
            End If
        End If
    End Sub
#End Region

#Region "Scale Umschalten"
    Private Sub COMB_ValisMassStab_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_ValisMassStab.SelectedIndexChanged
        ' A drawing made active brings its own scale: that is the last applied scale from now on.
        If AppGlobal.pAcadDocChangeActive Then tScalePrev = Me.COMB_ValisMassStab.Text : Exit Sub
        ' Selecting the text that is already applied triggers no update.
        If Me.COMB_ValisMassStab.Text = tScalePrev Then Exit Sub
        ' The point scale is updated before the display representation. tScalePrev is set only
        ' after both updates return, so if either one throws, the old value stays and the same
        ' choice triggers the updates again.
        VApplication.updateGisPntScale()
        VApplication.updateDispRep()
        tScalePrev = Me.COMB_ValisMassStab.Text
    End Sub
#End Region

End Class
