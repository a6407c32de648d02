' Sets up a user control from saved settings and fills its query, template and table controls for
' the database chosen in COMB_01_DbSelect, whose entries have the form "Name [ID]". Load restores
' checkbox, toolbar image and combo selections, stores the instance in pSharedInstance for the
' shared members, then runs a refresh. Selecting a database parses the bracketed ID and the name
' into pVID and pProjName and calls DbTreeRefresh, which loads the table names into the filter
' combo and the tree. Most selection and text handlers write their value to My.Settings and save
' at once, so the next Load restores it.
Partial Public Class UC_ValisMain
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Order matters here: pSharedInstance is assigned before the refresh call, and pIsInitializing
    ''' is cleared only at the very end, after every combo is filled. Setting SelectedIndex or Text
    ''' below fires the change handlers, which save the same values straight back to My.Settings.
    ''' </summary>
    Private Sub UC_ValisMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        HMapValis.VGeom.VGeomCoordSysList.init()

        CHK_01_PanVisible_DbSelect.Checked = My.Settings.VALIS_UI_DbSelect_PanelMinimized
        CHK_03_PanVisible_DbConnectionDetails.Checked = My.Settings.VALIS_UI_DbConnectionDetails_PanelMinimized
        CHK_04_PanVisible_AsciiConfigDetails.Checked = My.Settings.VALIS_UI_AsciiConfigDetails_PanelMinimized

        ' Only the stored values 0, 1 and 2 pick an image; any other value leaves the button image
        ' unchanged.
        Select Case My.Settings.VALIS_QRY_Geom_ModelSpacePaperSpace
            Case 0
                TS01_ModelSpacePaperSpace.Image = TS01_MSy_PSn.Image
            Case 1
                TS01_ModelSpacePaperSpace.Image = TS01_MSn_PSy.Image
            Case 2
                TS01_ModelSpacePaperSpace.Image = TS01_MSy_PSy.Image
        End Select

        Select Case My.Settings.VALIS_QRY_Geom_GIS_CAD
            Case 0
                TS01_GIS_CAD.Image = TS01_GISy_CADn.Image
            Case 1
                TS01_GIS_CAD.Image = TS01_GISy_CADy.Image
        End Select


        ' getTemplates returns an empty list rather than Nothing, so with no files the loop adds
        ' nothing and the selection is skipped. If no file name matches the saved one, index 0
        ' stays and the first template is selected.
        Dim myNewTemplateFileLastID As Integer = -1
        Dim pTemplates As List(Of String) = getTemplates()
        If pTemplates IsNot Nothing Then
            myNewTemplateFileLastID = 0
            For Each T In pTemplates
                Dim TFileName As String = My.Computer.FileSystem.GetFileInfo(T).Name
                COMB_02_NewTemplateFile.Items.Add(TFileName)
                ' The name match ignores case through ToUpper, but the query function match below
                ' is case-sensitive.
                If TFileName.ToUpper = My.Settings.VALIS_TemplateFileLast.ToUpper Then myNewTemplateFileLastID = COMB_02_NewTemplateFile.Items.Count - 1
            Next
            If COMB_02_NewTemplateFile.Items.Count > 0 Then COMB_02_NewTemplateFile.SelectedIndex = myNewTemplateFileLastID
        End If

        Dim pItemIDLast As Integer = 0
        For Each pItem In pQryFunctions
            COMB_02_QueryFunction.Items.Add(pItem)
            If pItem = My.Settings.VALIS_QRY_FunctionLast Then
                pItemIDLast = COMB_02_QueryFunction.Items.Count - 1
            End If
        Next
        If COMB_02_QueryFunction.Items.Count > 0 Then COMB_02_QueryFunction.SelectedIndex = pItemIDLast


        If Not String.IsNullOrWhiteSpace(My.Settings.VALIS_QRY_FilterValue) Then TXT_02_QueryFilter_Value.Text = My.Settings.VALIS_QRY_FilterValue
        UC_HMapMainUI.setScaleComboContent(COMB_ValisMassStab)
        ' The scale combo copies the main UI's selected index, and its TextChanged handler pushes
        ' the resulting text back to the main UI combo.
        COMB_ValisMassStab.SelectedIndex = HMapLoad.HMapMainUI.COMB_DWGProperties_MassStab.SelectedIndex

        pSharedInstance = Me

        CMD_01_DbSelect_Refresh_Click(Nothing, Nothing)

        pIsInitializing = False


    End Sub

    ''' <summary>
    ''' Records the last message ID, runs one of six queryItemsFromDB variants chosen by combo
    ''' position, then shows only the messages the query added.
    ''' </summary>
    Private Sub CMD_02_QueryFunction_Execute_Click(sender As Object, e As EventArgs) Handles CMD_02_QueryFunction_Execute.Click
        Dim pLastNr As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        Dim pVDoc As HMapValis.VDocument

        pVDoc = HMapValis.VApplication.activeDocument
        If pVDoc IsNot Nothing AndAlso pVDoc.isValid Then

            ' Indexes 0, 2 and 4 pass the filter table and filter value, while 1, 3 and 5 pass
            ' Nothing; for example, index 2 calls with True, False, False, True plus both filter
            ' texts. An index of -1 or above 5 runs no query.
            Select Case COMB_02_QueryFunction.SelectedIndex
                Case 0
                    pVDoc.queryItemsFromDB(False, False, True, True, COMB_02_QryFilterTablename.Text, TXT_02_QueryFilter_Value.Text, True, False)

                Case 1
                    pVDoc.queryItemsFromDB(True, False, False, False, Nothing, Nothing, True, False)

                Case 2
                    pVDoc.queryItemsFromDB(True, False, False, True, COMB_02_QryFilterTablename.Text, TXT_02_QueryFilter_Value.Text, True, False)

                Case 3
                    pVDoc.queryItemsFromDB(False, True, False, False, Nothing, Nothing, True, False)

                Case 4
                    pVDoc.queryItemsFromDB(False, True, False, True, COMB_02_QryFilterTablename.Text, TXT_02_QueryFilter_Value.Text, True, False)

                Case 5
                    pVDoc.queryItemsFromDB(False, False, True, False, Nothing, Nothing, True, True)

            End Select

        Else
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine DWG mit Valis-Anbindung aktiv.", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)

        End If

        ' Only messages newer than pLastNr are shown, so if the ID was 10 and two messages were
        ' added, the display starts after 10.
        If pLastNr < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All) Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(pLastNr, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, True, False, False)
        End If

    End Sub

    ''' <summary>
    ''' Shared by the combo's selection change and the toolbar refresh click. For "Proj [12]" it
    ''' saves 12 as the last ID and sets pProjName to "Proj"; text without "[" gives pID -1 and an
    ''' empty name, and both fields are overwritten either way before the refresh.
    ''' </summary>
    Private Sub COMB_DBSelect_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_01_DbSelect.SelectedIndexChanged, TS01_CMD_Refresh.Click
        Dim pLastNr As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        Dim pID As Integer = -1
        Dim pDbProjName As String = ""
        If COMB_01_DbSelect.Text.Contains("[") Then
            ' Val reads the leading number and yields 0 for non-numeric text, so a bad ID is not
            ' saved and leaves the project name empty.
            pID = CInt(Val(COMB_01_DbSelect.Text.Split("["c)(1).Replace("]", "")))
            If pID > 0 Then
                My.Settings.VALIS_SQL_DbLastSelectedID = pID
                My.Settings.Save()
            End If
            If pID > 0 AndAlso COMB_01_DbSelect.Text.Contains("[") Then pDbProjName = COMB_01_DbSelect.Text.Split("["c)(0).Trim
        End If


        Dim pVDoc As HMapValis.VDocument = HMapValis.VApplication.activeDocument

        pVID = pID
        pProjName = pDbProjName
        DbTreeRefresh(False, False, True)


        ' A Nothing sender marks a direct call, which suppresses the message display.
        If sender IsNot Nothing AndAlso pLastNr < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.All) Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(pLastNr, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
        End If

    End Sub


    ''' <summary>
    ''' Selects the combo entry whose bracketed number equals ID, which fires
    ''' COMB_DBSelect_SelectedIndexChanged and so saves and refreshes. The index is set only when it
    ''' differs, and no match leaves the selection as it is. It relies on pSharedInstance set in
    ''' Load.
    ''' </summary>
    Public Shared Sub setIDfromDWG(ID As Integer)
        With pSharedInstance.COMB_01_DbSelect
            Dim pDwgCurrentELementIndex As Integer = 0
            Dim pDbID As Integer = -1

            For Each pDwgCurrentELement As String In .Items
                If pDwgCurrentELement.Contains("[") AndAlso pDwgCurrentELement.Contains("]") Then
                    pDbID = CInt(Val(TORTERIOTools.TORTERIOString.TORTERIO_StringPart2(pDwgCurrentELement, 0, "[", "]", True)))
                    If pDbID = ID Then
                        If .SelectedIndex <> pDwgCurrentELementIndex Then .SelectedIndex = pDwgCurrentELementIndex
                        Exit Sub
                    End If
                End If
                pDwgCurrentELementIndex += 1
            Next

        End With


    End Sub

    ''' <summary>
    ''' Needs combo text containing "[". resetConnection clears the admin tables first and is also
    ''' passed to getTables, which takes the ID from VApplication.getDbID rather than from the
    ''' combo. An empty result leaves the combo and tree untouched.
    ''' </summary>
    Friend Sub DbTreeRefresh(resetConnection As Boolean, outputMsgBox As Boolean, outputErrMsg As Boolean)
        Dim pRetBool As Boolean
        Dim pVDB_Tables As Dictionary(Of String, HMapValis3_AdminTables.ValisAdmin_TableNameItem)
        Try
            If Not String.IsNullOrWhiteSpace(COMB_01_DbSelect.Text) AndAlso COMB_01_DbSelect.Text.Contains("[") Then
                If resetConnection Then
                    HMapValis3_AdminTables.resetValisAdminALL()
                End If
                pRetBool = True

                If pRetBool Then


                    pVDB_Tables = HMapValis3_AdminTables.ValisAdmin_TableNameItem.getTables(HMapValis.VApplication.getDbID, resetConnection, outputMsgBox, outputErrMsg)
                    If pVDB_Tables IsNot Nothing Then
                        If pVDB_Tables.Count > 0 Then
                            ' Mid is 1-based. For a saved "V_12_ABC_XY", Mid(...,3) gives
                            ' "12_ABC_XY", IndexOf("_") is 2, Mid(...,4) gives "ABC_XY", and the
                            ' pattern "V_*_ABC_XY" finds the same table under any database ID.
                            Dim pTableNameShort As String = Mid(My.Settings.VALIS_QRY_FilterTableName, 3)
                            Dim pTableNameOverall As String = Mid(pTableNameShort, pTableNameShort.IndexOf("_") + 2)
                            Dim pTableNameComp As String = "V_*_" & pTableNameOverall
                            COMB_02_QryFilterTablename.Items.Clear()
                            COMB_02_QryFilterTablename.Items.AddRange(pVDB_Tables.Keys.ToArray)
                            Dim pSelRes As Boolean = False
                            ' Setting SelectedItem fires the handler that saves the table name
                            ' again.
                            For Each lastElement As String In COMB_02_QryFilterTablename.Items
                                If lastElement.ToString Like pTableNameComp Then
                                    COMB_02_QryFilterTablename.SelectedItem = lastElement
                                    pSelRes = True
                                    Exit For
                                End If
                            Next
                            ' Count > 0 was checked above, so index 0 always exists here.
                            If Not pSelRes Then COMB_02_QryFilterTablename.SelectedIndex = 0
                            COMB_02_QryFilterTablename.ResumeLayout()
                            TREE_03_PlotViews.Nodes.Clear()
                            ' The root node is labelled with the combo text and holds one child
                            ' per table key.
                            Dim pViewNode As TreeNode = TREE_03_PlotViews.Nodes.Add(COMB_01_DbSelect.Text)
                            For Each pTableName As String In pVDB_Tables.Keys
                                pViewNode.Nodes.Add(pTableName)
                            Next
                            pViewNode.Expand()
                        End If
                        pRetBool = True
                    Else
                        pRetBool = False
                        If outputMsgBox Then MsgBox("Fehler beim Einlesen der Datentabellen")
                        If outputErrMsg Then
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Datentabellen", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        Else
                            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Datentabellen", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.LogFile, False, Nothing)

                        End If
                    End If
                End If

            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error getting DB-Tables to TreeView ... not PlotView/Db-Version selected (or loaded)", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End If

        Catch ex As Exception
            ' Exceptions are reported through messaging and not rethrown, so callers such as Load
            ' carry on.
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error getting PlotViewTables to CheckedListBox", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Parses lazily only while pVID is negative. Non-blank combo text must contain "[" followed by
    ''' digits, because CInt is applied directly rather than through Val.
    ''' </summary>
    Friend Function getDbId() As Integer
        If pVID < 0 Then
            If Not String.IsNullOrWhiteSpace(COMB_01_DbSelect.Text) Then pVID = CInt(COMB_01_DbSelect.Text.Split("["c)(1).Replace("]", ""))
        End If
        getDbId = pVID
    End Function

    Friend Function getVDbID() As String
        ' For ID 12 this returns "V_12_", the prefix of the table names for that database.
        getVDbID = "V_" & getDbId() & "_"
    End Function

    ''' <summary>
    ''' Cached once non-empty; stays empty while the combo text has no "[".
    ''' </summary>
    Friend Function getProjName() As String
        If String.IsNullOrWhiteSpace(pProjName) Then
            If COMB_01_DbSelect.Text.Contains("[") Then pProjName = COMB_01_DbSelect.Text.Split("["c)(0).Trim
        End If
        getProjName = pProjName
    End Function

    ''' <summary>
    ''' Collects top-level .dwg and .dwt files in the folder resolved from VALIS_TemplateFolder. A
    ''' missing or empty folder adds an error message and returns an empty list, never Nothing.
    ''' </summary>
    Private Function getTemplates() As List(Of String)

        Dim pTemplatesAll As New List(Of String)
        Dim pDirectory = AppGlobal.HMapDirName(My.Settings.VALIS_TemplateFolder)

        If My.Computer.FileSystem.DirectoryExists(pDirectory) Then
            Dim pFiles = My.Computer.FileSystem.GetFiles(pDirectory, FileIO.SearchOption.SearchTopLevelOnly, "*.dwg", "*.dwt")
            If pFiles IsNot Nothing AndAlso pFiles.Count > 0 Then
                pTemplatesAll = pFiles.ToList
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler: Verzeichnis für Vorlagen enthält keine Vorlagedateien", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End If
        Else
            TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler: kein Verzeichnis für Vorlagen definiert", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End If

        Return pTemplatesAll


    End Function

    Private Sub COMB_02_QueryFunction_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_02_QueryFunction.SelectedIndexChanged
        My.Settings.VALIS_QRY_FunctionLast = COMB_02_QueryFunction.Text
        My.Settings.Save()
    End Sub

    Private Sub COMB_02_NewTemplateFile_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_02_NewTemplateFile.SelectedIndexChanged
        My.Settings.VALIS_TemplateFileLast = COMB_02_NewTemplateFile.Text
        My.Settings.Save()
    End Sub

    Private Sub COMB_02_QryFilterTablename_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_02_QryFilterTablename.SelectedIndexChanged
        My.Settings.VALIS_QRY_FilterTableName = COMB_02_QryFilterTablename.Text
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Saves on every keystroke, and also when Load restores the filter value.
    ''' </summary>
    Private Sub TXT_02_QueryFilter_TextChanged(sender As Object, e As EventArgs) Handles TXT_02_QueryFilter_Value.TextChanged
        My.Settings.VALIS_QRY_FilterValue = TXT_02_QueryFilter_Value.Text
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Writes only when the text differs, which keeps it from refiring
    ''' COMB_ValisMassStab_TextChanged, and does nothing before Load has set the shared instance.
    ''' </summary>
    Friend Shared Sub setMassstabText(NewText As String)
        If pSharedInstance IsNot Nothing Then
            If pSharedInstance.COMB_ValisMassStab.Text <> NewText Then pSharedInstance.COMB_ValisMassStab.Text = NewText
        End If
    End Sub

    Private Sub COMB_ValisMassStab_TextChanged(sender As Object, e As EventArgs) Handles COMB_ValisMassStab.TextChanged
        HMapLoad.HMapMainUI.COMB_DWGProperties_MassStab.Text = COMB_ValisMassStab.Text
    End Sub

    Public Shared ReadOnly Property SharedInstance As UC_ValisMain
        Get
            Return pSharedInstance
        End Get
    End Property

    Public Shared ReadOnly Property ValisIsInitializing As Boolean
        Get
            Return pIsInitializing
        End Get
    End Property

    ''' <summary>
    ''' Reads through SharedInstance, so any instance returns the lists of the instance stored in
    ''' Load.
    ''' </summary>
    Public ReadOnly Property TableNames_Objects As List(Of String)
        Get
            Return SharedInstance.pTableNames_Objects
        End Get
    End Property
    Public ReadOnly Property TableNames_Gis As List(Of String)
        Get
            Return SharedInstance.pTableNames_Gis
        End Get
    End Property

    ''' <summary>
    ''' Checked collapses the panel to the label height plus 1; unchecked extends it to 3 pixels
    ''' below the SQL statement button. The checked state is what gets stored as the minimized
    ''' setting.
    ''' </summary>
    Private Sub CHK_01_PanVisible_DbSelect_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_01_PanVisible_DbSelect.CheckedChanged
        If CHK_01_PanVisible_DbSelect.Checked Then
            PAN_01_DbSelect.Height = L_01_DbSelect.Height + 1
        Else
            PAN_01_DbSelect.Height = CMD_01_DbSelect_SqlStatement.Top + CMD_01_DbSelect_SqlStatement.Height + 3
        End If

        My.Settings.VALIS_UI_DbSelect_PanelMinimized = CHK_01_PanVisible_DbSelect.Checked
        My.Settings.Save()
    End Sub


End Class
