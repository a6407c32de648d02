' Part of an AutoCAD-hosted user control that handles the collapsible panels, the database
' chooser, query-mode menus, new drawings from templates, and the database rows behind selected
' drawing objects. Most UI choices are written to My.Settings and saved at once, so they persist
' without a separate save step. Most handlers share one messaging pattern. They read
' TORTERIOMessaging.MessagesLastID before working, log errors through MessageAdd2, and afterwards
' show only the messages added since that ID. The object-inspection path runs in order:
' CMD_02_SelectObjects fills COMB_02_SelectedObjects, its change handler builds row wrappers for
' the property grid and the scroll bar, and setImpliedSelection highlights the matching objects in
' the editor.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput 'Using Editor object when addressing AutoCAD

Partial Public Class UC_ValisMain
    Inherits System.Windows.Forms.UserControl

#Region "00 Control Persistence Events and Functions: Themes"
    ''' <summary>
    ''' When checked, the panel shrinks to its header label so only the label shows. When unchecked,
    ''' it grows to reach just below the connection-check button.
    ''' </summary>
    Private Sub CHK_03_PanVisible_DbConnect_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_03_PanVisible_DbConnectionDetails.CheckedChanged
        If CHK_03_PanVisible_DbConnectionDetails.Checked = True Then
            PAN_03_DbConnectionDetails.Height = L_03_DbConnectionDetails.Height + 1 '+1 because of distance between Elements
        Else
            PAN_03_DbConnectionDetails.Height = CMD_04_ConnectionCheck.Top + CMD_04_ConnectionCheck.Height + 3 '3 for adding more Space to bottom
        End If

        '02b Save State
        My.Settings.VALIS_UI_DbConnectionDetails_PanelMinimized = CHK_03_PanVisible_DbConnectionDetails.Checked
        ' The checked state is stored as the minimized flag and saved on every toggle, so the
        ' panel state survives a restart.
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Same collapse logic as the connection panel. Expanded, this panel ends just below the
    ''' error-message button.
    ''' </summary>
    Private Sub CHK_04_PanVisible_AsciiConfigDetails_CheckChanged(sender As Object, e As EventArgs) Handles CHK_04_PanVisible_AsciiConfigDetails.CheckedChanged
        If CHK_04_PanVisible_AsciiConfigDetails.Checked = True Then
            PAN_04_AsciiConfigDetails.Height = L_04_AsciiConfigDetails.Height + 1  '+1 because of distance between Elements
        Else
            PAN_04_AsciiConfigDetails.Height = CMD_04_ShowErrMsg.Top + CMD_04_ShowErrMsg.Height + 3 '3 for adding more Space to bottom
        End If

        '02b Save State
        My.Settings.VALIS_UI_AsciiConfigDetails_PanelMinimized = CHK_04_PanVisible_AsciiConfigDetails.Checked
        My.Settings.Save()
    End Sub
#End Region

#Region "01 DataBase Management - Definiert die Projekt Einstellungen"
    ''' <summary>
    ''' Every key release rebuilds the list, so getDbTables runs once per keystroke. Nothing is
    ''' passed for sender and e because the refresh handler does not read them.
    ''' </summary>
    Private Sub TXT_01_DbSelect_Filter_KeyUp(sender As Object, e As KeyEventArgs) Handles TXT_01_DbSelect_Filter.KeyUp
        CMD_01_DbSelect_Refresh_Click(Nothing, Nothing)
    End Sub

    Private Sub CMD_01_DbSelect_Refresh_Click(sender As Object, e As EventArgs) Handles CMD_01_DbSelect_Refresh.Click
        ' Captured before any work so that only messages raised by this refresh are shown at the
        ' end.
        Dim oLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        Try
            ' The list is cleared and rebuilt on each call, so the previous selection is dropped
            ' and chosen again below.
            COMB_01_DbSelect.SuspendLayout()
            COMB_01_DbSelect.Items.Clear()

            'Check Filter Item
            Dim oItemFilter As String = TXT_01_DbSelect_Filter.Text.ToUpper
            ' Both the filter and each FullStr are upper-cased before the Like test, so matching
            ' ignores case.
            Dim oFilterValid As Boolean = (Not String.IsNullOrWhiteSpace(oItemFilter))
            ' A filter with no wildcard becomes a contains-search. For example, "abc" turns into
            ' "*ABC*", which matches "XABCY". A filter that already holds * or ? is used as typed
            ' and must match the whole string. Other Like pattern characters such as # and [ are
            ' never escaped.
            If oFilterValid AndAlso Not (oItemFilter.Contains("*") OrElse oItemFilter.Contains("?")) Then
                oItemFilter = "*" & oItemFilter & "*"
            End If

            ' The returned table must provide the FullStr and DbID columns. Nothing or zero rows
            ' leads to the placeholder branch.
            Dim oDbTables As System.Data.DataTable = HMapValis.VApplication.getDbTables(TXT_IP.Text)
            'Hinzufügen der VValisDbTable
            If Not oDbTables Is Nothing AndAlso oDbTables.Rows.Count > 0 Then
                ' Stays 0, the first listed item, when the last used DbID is not among the
                ' filtered rows.
                Dim IdxLastSelected As Integer = 0
                For Each oTable As System.Data.DataRow In oDbTables.Rows
                    Dim AddItem As Boolean = True
                    If oFilterValid Then
                        AddItem = oTable.Item("FullStr").ToString.ToUpper Like oItemFilter
                    End If
                    If AddItem Then
                        COMB_01_DbSelect.Items.Add(oTable.Item("FullStr").ToString)
                        ' DbID is converted with CInt, so a non-integer value throws. The Catch
                        ' below then logs it, leaving only the items added so far.
                        If My.Settings.VALIS_SQL_DbLastSelectedID = CInt(oTable.Item("DbID").ToString) Then
                            ' The index of the item just added. If several rows share the stored
                            ' ID, the last one wins.
                            IdxLastSelected = COMB_01_DbSelect.Items.Count - 1
                        End If
                    End If
                Next
                If COMB_01_DbSelect.Items.Count > 0 Then
                    ' Setting SelectedIndex raises the combo box's SelectedIndexChanged event.
                    COMB_01_DbSelect.SelectedIndex = IdxLastSelected
                End If
            Else
                ' This placeholder appears only when the query returns no rows. If rows exist but
                ' the filter rejects them all, the list is simply left empty.
                COMB_01_DbSelect.Text = "<no valid PlotViews found>"
            End If

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error getting PlotViews to SelectionList", ex)
        Finally
            COMB_01_DbSelect.ResumeLayout()
        End Try

        ' While the control is initializing, messages from this refresh are not shown.
        If Not pIsInitializing AndAlso (oLastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID) Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(oLastMsgID)
        End If
    End Sub

    Private Sub CMD_01_DbSelect_SqlStatement_Click(sender As Object, e As EventArgs) Handles CMD_01_DbSelect_SqlStatement.Click
        ' The dialog starts from the user's current query, with the default query and help text
        ' available to it.
        Dim SqlStr As String = getNewSqlStatement(My.Settings.VALIS_SQL_DbTablesQueryUser,
                                                  My.Settings.VALIS_SQL_DbTablesQueryDefault,
                                                  My.Settings.VALIS_SQL_QueryHelptext)
        ' The query is stored only when it is non-blank and differs from the saved one. A
        ' cancelled dialog returns the old query unchanged, so nothing is written.
        If Not String.IsNullOrWhiteSpace(SqlStr) AndAlso SqlStr <> My.Settings.VALIS_SQL_DbTablesQueryUser Then
            My.Settings.VALIS_SQL_DbTablesQueryUser = SqlStr
            My.Settings.Save()
            CMD_01_DbSelect_Refresh_Click(Nothing, Nothing) 'Refresh PlotVies with new TemplateStatement 
        End If
    End Sub

    ''' <summary>
    ''' Selects the first entry whose text starts with the given name followed by " [". For example,
    ''' "ABC" matches "ABC [...]" but not "ABCD [...]". The list is loaded first if it is empty.
    ''' </summary>
    Public Sub CMD_01_SetDbFromDWG(ByVal ValisDbName As String)
        If COMB_01_DbSelect.Items Is Nothing OrElse COMB_01_DbSelect.Items.Count = 0 Then
            CMD_01_DbSelect_Refresh_Click(Nothing, Nothing)
        End If
        Dim oFound As Boolean = False

        If Not COMB_01_DbSelect.Items Is Nothing AndAlso COMB_01_DbSelect.Items.Count > 0 Then
            For Each oItem As String In COMB_01_DbSelect.Items
                If oItem.StartsWith(ValisDbName.ToString & " [") Then
                    COMB_01_DbSelect.SelectedItem = oItem
                    oFound = True
                    Exit For
                End If
            Next
            ' With no match, the current selection stays as it was and only a debug line is
            ' written.
            If Not oFound Then
                Debug.Print("Add Item To List od DB")
            End If
        End If
    End Sub

    Private Sub CMD_04_ConnectionCheck_Click(sender As Object, e As EventArgs) Handles CMD_04_ConnectionCheck.Click
        Dim oLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        ' A success box appears only when the check returns True and no message, including a
        ' warning, was logged during it. A failed check shows nothing here, so its messages are
        ' shown below.
        If Not ValisDbConnect.connectionCheck(TXT_UserName.Text, TXT_UserPwd.Text, TXT_IP.Text, TXT_IPPort.Text, TXT_IPSID.Text, CHK_SidAsService.Checked, False, True) Then
        ElseIf oLastMsgID = TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
            'No Error, No Warning
            MsgBox("Connection successfull")
            ' Settings are saved only after a check that returned True and logged nothing.
            My.Settings.Save()
        End If
        If oLastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(oLastMsgID)
        End If
    End Sub

    ''' <summary>
    ''' True when the GIS/CAD mode is 0, which the TS01_GISy_CADn menu item sets.
    ''' </summary>
    Friend Function drawGisOnly() As Boolean
        Return (My.Settings.VALIS_QRY_Geom_GIS_CAD = 0)
    End Function

    Private ReadOnly Property ScaleCodeStr As String
        Get
            Return My.Settings.VALIS_DRAW_ScaleTemp
        End Get
    End Property

    ''' <summary>
    ''' Returns the statement edited in the dialog when it closes with OK. Otherwise it returns
    ''' SqlStrUser unchanged, so a caller can detect "no change" by comparing the two.
    ''' </summary>
    Private Function getNewSqlStatement(ByVal SqlStrUser As String, ByVal SqlStrDefault As String, ByVal SqlStrHelptext As String) As String
        Dim resultSql As String = SqlStrUser
        Dim SqlStatementDlg As F_SqlStatement = New F_SqlStatement
        SqlStatementDlg.SQLStatementUser = SqlStrUser
        SqlStatementDlg.SQLStatementDefault = SqlStrDefault
        SqlStatementDlg.SQLStatementHelpText = SqlStrHelptext
        If SqlStatementDlg.ShowDialog() = DialogResult.OK Then
            resultSql = SqlStatementDlg.SQLStatementUser
        End If
        ' Forms shown with ShowDialog are not disposed on close, so Dispose is needed here to free
        ' the dialog.
        SqlStatementDlg.Dispose()
        SqlStatementDlg = Nothing
        Return resultSql
    End Function

#End Region

#Region "03 PlotView Filter - Auswahl der über Datenbank zu ziephenden Objekte, definiert wie diese angelegt werden"

    ''' <summary>
    ''' Checking or unchecking a parent pushes the same state to its children. Each child change
    ''' raises AfterCheck again, so the state cascades through the whole subtree. Parents are never
    ''' updated when a child changes.
    ''' </summary>
    Private Sub TREE_03_PlotViews_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TREE_03_PlotViews.AfterCheck
        If (Not e.Node Is Nothing AndAlso e.Node.Nodes.Count > 0) Then
            Dim BoolStatus As Boolean = e.Node.Checked
            For Each oChildNode As TreeNode In e.Node.Nodes
                ' Only children whose state differs are assigned, so the recursive events run only
                ' where something actually changes.
                If Not oChildNode.Checked = BoolStatus Then oChildNode.Checked = BoolStatus
            Next
        End If
    End Sub
#End Region

#Region "11 Environment - Initialisieren"
    Private Sub CMD_11_OpenConfigDialog_Click(sender As Object, e As EventArgs) Handles CMD_11_OpenConfigDialog.Click
        'Show Config Dialog, force reset when forceResetBox is checked
        Dim Force As Boolean = CHK_11_OpenConfigDialog_ForceReset.Checked
        ' The force-reset flag comes from the checkbox beside the button.
        ValisEnvironmentContent.initEnvironment(Force, True, True)
    End Sub

    Private Sub CMD_11_ShowErrMsg_Click(sender As Object, e As EventArgs) Handles CMD_04_ShowErrMsg.Click
        ' Passes 0 instead of a captured ID, so the call does not limit the display to the latest
        ' action.
        TORTERIOTools.TORTERIOMessaging.MessagesShow(0)
    End Sub

    ''' <summary>
    ''' One handler serves three menu items, telling them apart by Name. Each item stores a mode of
    ''' 0, 1 or 2.
    ''' </summary>
    Private Sub TS01_MSy_PSn_Click(sender As Object, e As EventArgs) Handles TS01_MSy_PSn.Click, TS01_MSn_PSy.Click, TS01_MSy_PSy.Click
        Dim selItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Select Case selItem.Name
            Case TS01_MSy_PSn.Name
                My.Settings.VALIS_QRY_Geom_ModelSpacePaperSpace = 0

            Case TS01_MSn_PSy.Name
                My.Settings.VALIS_QRY_Geom_ModelSpacePaperSpace = 1

            Case TS01_MSy_PSy.Name
                My.Settings.VALIS_QRY_Geom_ModelSpacePaperSpace = 2

        End Select
        My.Settings.Save()
        ' The drop-down button copies the chosen item's image, so it shows the active mode.
        TS01_ModelSpacePaperSpace.Image = selItem.Image
    End Sub

    ''' <summary>
    ''' Stores 0 or 1. The value 0 is what drawGisOnly tests for.
    ''' </summary>
    Private Sub TS01_GIS_CAD_Click(sender As Object, e As EventArgs) Handles TS01_GISy_CADn.Click, TS01_GISy_CADy.Click
        Dim selItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Select Case selItem.Name
            Case TS01_GISy_CADn.Name
                My.Settings.VALIS_QRY_Geom_GIS_CAD = 0
            Case TS01_GISy_CADy.Name
                My.Settings.VALIS_QRY_Geom_GIS_CAD = 1
        End Select
        My.Settings.Save()
        TS01_GIS_CAD.Image = selItem.Image
    End Sub
#End Region

#Region "04 Edit and Create - Bearbeiten von Geometrien"
    Private Sub CMD_EditAndCreate_PointCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_PointCreate.Click
        ' The ID is captured before the Try, so any exception caught is logged and shown with only
        ' the messages raised by this click.
        Dim oLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        Try

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex)
        End Try
        If oLastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(oLastMsgID)
        End If
    End Sub

    Private Sub CMD_EditAndCreate_LineCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_LineCreate.Click
        Dim oLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        Try

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex)
        End Try
        If oLastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(oLastMsgID)
        End If
    End Sub

    Private Sub CMD_EditAndCreate_PolygonCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_PolygonCreate.Click
        Dim oLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        Try

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex)
        End Try
        If oLastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(oLastMsgID)
        End If
    End Sub

    Private Sub CMD_EditAndCreate_BemassungCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_BemassungCreate.Click
        Dim oLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        Try

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex)
        End Try
        If oLastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(oLastMsgID)
        End If
    End Sub

    Private Sub CMD_EditAndCreate_BeschriftungCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_BeschriftungCreate.Click
        Dim oLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        Try

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex)
        End Try
        If oLastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(oLastMsgID)
        End If
    End Sub

    Private Sub CMD_EditAndCreate_HektarCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_HektarCreate.Click
        Dim oLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        Try

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex)
        End Try
        If oLastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(oLastMsgID)
        End If
    End Sub

    Private Sub CMD_EditAndCreateRasterCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_RasterCreate.Click
        Dim oLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        Try

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex)
        End Try
        If oLastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(oLastMsgID)
        End If
    End Sub

    Private Sub CMD_EditAndCreate_SymbolCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_SymbolCreate.Click
        Dim oLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        Try

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex)
        End Try
        If oLastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(oLastMsgID)
        End If
    End Sub

    Private Sub CMD_02_NewFile_Create_Click_1(sender As Object, e As EventArgs) Handles CMD_02_NewFile_Create.Click
        Dim oLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        ' The template path is the resolved template folder joined with the file name typed or
        ' chosen in COMB_02_NewTemplateFile.
        Dim pFolder As String = AppGlobal.HMapDirName(My.Settings.VALIS_TemplateFolder)
        Dim pFileName As String = My.Computer.FileSystem.CombinePath(pFolder, COMB_02_NewTemplateFile.Text)
        If My.Computer.FileSystem.FileExists(pFileName) Then
            Try
                ' The flag stays True while the new drawing opens and through the selection
                ' handler call below. Finally resets it even when opening fails.
                fTemplateIsLoading = True
                ' GetTempFileName creates an empty ".tmp" file. The last 4 characters are swapped
                ' for ".dwg", so the template is copied to a new name beside it, e.g.
                ' "tmp1A2B.tmp" becomes "tmp1A2B.dwg". Both files are deleted once the new drawing is made from it.
                Dim NewTempName As String = My.Computer.FileSystem.GetTempFileName()
                Dim ReservedTempName As String = NewTempName
                ' Strings.Left with Length - 4 drops ".tmp", so the copy gets the same base name
                ' with a .dwg extension.
                NewTempName = Strings.Left(NewTempName, NewTempName.Length - 4) & ".dwg"
                ' CopyFile without overwrite throws if the .dwg name already exists. The outer
                ' Catch logs that case.
                My.Computer.FileSystem.CopyFile(pFileName, NewTempName)

                Dim oDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Add(NewTempName)
                ' Add makes a new, unnamed drawing from the copy, so the copy is not needed any more.
                Try
                    ' A delete failure is only printed to debug output and does not stop the new
                    ' drawing from being activated.
                    My.Computer.FileSystem.DeleteFile(NewTempName)
                    My.Computer.FileSystem.DeleteFile(ReservedTempName)
                Catch ex As Exception
                    Debug.Print("Temp file not deleted: " & ex.Message)
                End Try

                ' Makes the new drawing the active MDI document if Add did not.
                If Not oDoc.IsActive Then
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument = oDoc
                End If

                ' Runs the database-select change handler for the newly active drawing while
                ' fTemplateIsLoading is still True.
                COMB_DBSelect_SelectedIndexChanged(Nothing, Nothing)
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Laden der Datei", ex)
            Finally
                fTemplateIsLoading = False
            End Try
        Else
            ' No exception exists here, so Nothing is passed and the message carries the missing
            ' path.
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Laden der Datei (Datei nicht gefunden: " & pFileName & ")", Nothing)
        End If

        If oLastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(oLastMsgID, , , False)
        End If
    End Sub

    Private Sub CMD_EditAndCreate_PointMove_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_PointMove.Click
        Dim oLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        ' Work runs only when a current document with a database exists. Otherwise only the
        ' message check below runs.
        Dim AcDoc As Autodesk.AutoCAD.ApplicationServices.Document = TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
        Dim AcDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
        Dim ActTransaction As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing

        If Not AcDoc Is Nothing AndAlso Not AcDoc.Database Is Nothing Then
            Try
                AcDocLock = AcDoc.LockDocument()
                ActTransaction = AcDoc.Database.TransactionManager.StartTransaction()
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error selecting ValisPUNKT", ex)
            Finally
                ' The transaction is disposed before the lock is released. Disposing it without
                ' Commit aborts it, so no database change is kept.
                If Not ActTransaction Is Nothing Then
                    ActTransaction.Dispose()
                    ActTransaction = Nothing
                End If
                If Not AcDocLock Is Nothing Then
                    AcDocLock.Dispose()
                    AcDocLock = Nothing
                End If
                ' Runs in Finally, so AutoCAD's command prompt is restored even after an error.
                TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
            End Try
        End If


        If oLastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(oLastMsgID, , , False)
        End If
    End Sub

#End Region

#Region "02 Lade Muster - Dateien für definierte Muster laden und fortführen"
    Private Sub CMD_02_SelectObjects_Click(sender As Object, e As EventArgs) Handles CMD_02_SelectObjects.Click
        Dim oLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID
        Try
            ' The combo box and property grid are handed to the active document's method, which
            ' fills them from the selected objects.
            HMapValis.VApplication.activeDocument.getValisDataFromObjects(COMB_02_SelectedObjects, PG_02_ObjectProperties)
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex)
        End Try

        If oLastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(oLastMsgID, , , False)
        End If
        ' Restores the command prompt after the selection work, whether or not an error was
        ' logged.
        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
    End Sub

    Private Sub COMB_02_SelectedObjects_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_02_SelectedObjects.SelectedIndexChanged
        ' The grid and scroll bar are reset first, so a failed lookup leaves nothing stale on
        ' screen.
        PG_02_ObjectProperties.SelectedObject = Nothing
        SCROLL_02_RecordUpDown.Enabled = False
        SCROLL_02_RecordUpDown.Tag = Nothing
        Dim TableName As String = COMB_02_SelectedObjects.Text
        ' Cuts the text before the parenthesis and trims it. For example, "Parcels (3)" gives
        ' "Parcels". Left uses IndexOf - 1, so the character just before "(" is expected to be a
        ' space.
        If TableName.Contains("(") Then
            TableName = Trim(Strings.Left(TableName, TableName.IndexOf("(") - 1))
        End If

        ' The Tag must hold the DataTable built when objects were selected, with TableName,
        ' DataRow and ObjID columns. Without it, the grid stays empty.
        If Not COMB_02_SelectedObjects.Tag Is Nothing Then
            Dim oTable As System.Data.DataTable = DirectCast(COMB_02_SelectedObjects.Tag, System.Data.DataTable)
            Dim DbDataArr As New List(Of HMapValis.VDbDataRowWrapper)
            Dim tmpDbDataArr() As System.Data.DataRow = oTable.Select("TableName = '" & TableName & "'")
            Dim oMultiSelectIDs As New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
            If Not tmpDbDataArr Is Nothing AndAlso tmpDbDataArr.Count > 0 Then
                For Each oRow As System.Data.DataRow In tmpDbDataArr
                    Dim oDataRow As DataRow = DirectCast(oRow("DataRow"), DataRow)
                    Dim oObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId = CType(oRow("ObjID"), Autodesk.AutoCAD.DatabaseServices.ObjectId)
                    Dim oDbDataRowWr As HMapValis.VDbDataRowWrapper = HMapValis.VDbDataRowWrapper.getVDbData(oDataRow, oObjID)
                    DbDataArr.Add(oDbDataRowWr)
                    ' Every wrapped row's object ID is collected, so all records of the chosen
                    ' table are highlighted together.
                    oMultiSelectIDs.Add(oDbDataRowWr.ObjectID)
                Next
            End If
            ' The scroll bar is used only for two or more rows. With one row, the grid shows it
            ' directly.
            If DbDataArr.Count > 1 Then
                'Multple DataRows can be selected, 
                SCROLL_02_RecordUpDown.Enabled = True
                SCROLL_02_RecordUpDown.Minimum = 0
                SCROLL_02_RecordUpDown.Value = 0
                SCROLL_02_RecordUpDown.Maximum = DbDataArr.Count - 1
                SCROLL_02_RecordUpDown.SmallChange = 1
                ' With LargeChange set to 1, the thumb can reach Maximum, which is Count - 1, so
                ' the last record is reachable.
                SCROLL_02_RecordUpDown.LargeChange = 1
                ' The wrapper list is kept in Tag for the Scroll handler, which indexes it by the
                ' bar's value.
                SCROLL_02_RecordUpDown.Tag = DbDataArr
            End If

            'Assign Properties to PropertyGrid
            Dim oTorterioPropline As TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDescArray = TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDescArray.getCommonProperties(DbDataArr.ToArray)
            PG_02_ObjectProperties.SelectedObject = oTorterioPropline
            setImpliedSelection(oMultiSelectIDs)
        End If
    End Sub

    Private Sub SCROLL_02_RecordUpDown_Scroll(sender As Object, e As ScrollEventArgs) Handles SCROLL_02_RecordUpDown.Scroll
        If Not SCROLL_02_RecordUpDown.Tag Is Nothing Then
            ' Index 0 to Count - 1 matches the range set when the list was stored.
            Dim vDbDataArr As List(Of HMapValis.VDbDataRowWrapper) = DirectCast(SCROLL_02_RecordUpDown.Tag, List(Of HMapValis.VDbDataRowWrapper))
            Dim vDbData As HMapValis.VDbDataRowWrapper = vDbDataArr.Item(SCROLL_02_RecordUpDown.Value)
            ' The drawing selection moves only to a valid, non-erased object. The grid still
            ' switches to the record even when its object is gone.
            If vDbData.ObjectID.IsValid AndAlso Not vDbData.ObjectID.IsErased Then
                setImpliedSelection({vDbData.ObjectID})
            End If

            PG_02_ObjectProperties.SelectedObject = vDbData
        End If
    End Sub

    Private Sub setImpliedSelection(ByVal ObjIDs As Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection)
        ' Copies the collection into an array of the same size. An empty collection gives a
        ' zero-length array.
        Dim arrObjIDs(ObjIDs.Count - 1) As Autodesk.AutoCAD.DatabaseServices.ObjectId
        Dim cntID As Integer = 0
        For Each oObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId In ObjIDs
            arrObjIDs(cntID) = oObjID
            cntID += 1
        Next
        setImpliedSelection(arrObjIDs)
    End Sub
    ''' <summary>
    ''' Does nothing when no current editor is available, so callers need no null check.
    ''' </summary>
    Private Sub setImpliedSelection(ByVal ObjIDs() As Autodesk.AutoCAD.DatabaseServices.ObjectId)
        Dim oAcDocED As Autodesk.AutoCAD.EditorInput.Editor = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocEditor_Current
        If Not oAcDocED Is Nothing Then
            oAcDocED.SetImpliedSelection(ObjIDs)
        End If
    End Sub


#End Region

End Class
