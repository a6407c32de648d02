' Hosts the main palette UI for drawing, terrain, traffic and survey-coding tools, and prepares it
' on Load. Load runs in a fixed order. Each collapsible panel's full height is stored in its Tag
' before panels are shrunk. Controls are then disabled according to module flags, symbols and
' configuration are loaded, and the combos are filled. A local ok flag stops the remaining steps
' once a required step fails. At run time the checkbox handler toggles panels between the
' header-label height and the Tag height. Choosing a block group refills the block-code list,
' which redraws the thumbnail that the user drags into AutoCAD. The scale combo is filled by a
' shared function that sets pComboListIsCurrentlyFilling, so that the TextChanged handler ignores
' the changes it makes.
Imports System.IO
Imports TORTERIO.TORTERIOTools
Imports System.Drawing.Drawing2D

Imports Autodesk.AutoCAD.DatabaseServices

Imports TORTERIO.HMap.HMapSymbols
Imports TORTERIO.HMap.HMapObjects
Imports enHMapVerk = TORTERIO.HMap.HMapVerkDB.HMapVerkDBMain.FeatureCodeEnum
Imports TORTERIO.HMap.HMapVerkDBControls
Imports enMsgTypes = TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes

Partial Public Class UC_HMapMainUI
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The order of steps matters here. Tag heights must be captured before any panel is collapsed,
    ''' and every step after the symbol initialisation runs only while ok is still True.
    ''' </summary>
    Private Sub UC_HMapMainUI_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ok As Boolean = True

        ' Tag holds the expanded height that CHK_PanVisible_DrawEdit_CheckedChanged reads back
        ' when it reopens a collapsed panel, so it must be set while the panel still has its
        ' design height.
        PAN_HMapMain_DrawEdit.Tag = PAN_HMapMain_DrawEdit.Height
        ' Without DGMV2, the remembered DGM height only reaches the bottom of PAN_HMapDGM plus 4
        ' pixels, so reopening the panel shows just that segment and hides the controls below it.
        If ModuleEnabled_DGMV2 Then
            PAN_HMapMain_DGM.Tag = PAN_HMapMain_DGM.Height
        Else
            '5.4
            PAN_HMapMain_DGM.Tag = PAN_HMapDGM.Top + PAN_HMapDGM.Height + 4 ' only return segment control
        End If

        PAN_HMapMain_Verkehr.Tag = PAN_HMapMain_Verkehr.Height
        PAN_HMapMain_VerkehrDB.Tag = PAN_HMapMain_VerkehrDB.Height
        PAN_HMapMain_Properties.Tag = PAN_HMapMain_Properties.Height

        ' These three panels start collapsed to the height of the header label, while DrawEdit and
        ' Properties keep their design height.
        PAN_HMapMain_DGM.Height = L_HMapMain_DrawEdit.Height
        PAN_HMapMain_Verkehr.Height = L_HMapMain_DrawEdit.Height
        PAN_HMapMain_VerkehrDB.Height = L_HMapMain_DrawEdit.Height

        L_HMapMain_DrawEdit.Enabled = True
        L_HMapMain_DGM.Enabled = True
        L_HMapMain_Verkehr.Enabled = True
        L_HMapMain_VerkehrDatenbank.Enabled = True

        'DGM Module with or without Break lines and islands
        If Not ModuleEnabled_DGM And Not ModuleEnabled_DGM_BC Then
            ' Neither DGM module is licensed. The collapsed height set above is replaced by a
            ' height reaching just past PAN_HMapDGM, and every control in PAN_DGMFunctions is
            ' disabled.
            PAN_HMapMain_DGM.Height = PAN_HMapDGM.Top + PAN_HMapDGM.Height + 2 ' only return segment control
            Panel15.Enabled = False 'only module DGM
            For Each mDGMItem As Control In PAN_DGMFunctions.Controls
                mDGMItem.Enabled = False
            Next
        ElseIf Not ModuleEnabled_DGM And ModuleEnabled_DGM_BC Then

            ' Only the break-line variant is licensed, so both island commands are disabled
            ' outright.
            PAN_HMapMain_DGM.Height = PAN_HMapDGM.Top + PAN_HMapDGM.Height + 2 ' only return segment control
            CMD_DGMSurface_CreateIslands.Enabled = False
            CMD_DGMSurface_CreateIslandsOfIslands.Enabled = False

            ' The empty Case arms act as an allow-list: the five named commands keep their current
            ' state, and every other control in PAN_DGMFunctions is disabled.
            For Each mDGMItem As Control In PAN_DGMFunctions.Controls
                Select Case mDGMItem.Name
                    Case CMD_DGMSurface0.Name
                    Case CMD_DGMSurface6.Name
                    Case CMD_DGMBruchkanteDraw_2D.Name
                    Case CMD_DGMBruchkanteDraw_3D.Name
                    Case CMD_DGMSurface8.Name
                    Case Else
                        mDGMItem.Enabled = False
                End Select
            Next
        End If
        '---init Verkehr ---
        Dim ParentfsDGMV20 = False
        ' The traffic database is initialised only for program version 2. It uses two symbol
        ' folders under the apps path, searched with all subdirectories. A False result or an
        ' exception turns ModuleEnabled_VerkehrDB off, and the next block reads that flag.
        If ModuleEnabled_VerkehrDB Then
            If My.Settings.HMapVerk_UseProgVersion = 2 Then
                Dim V_SymbolPaths As New Collection ' eigene Objekte
                V_SymbolPaths.Add(My.Computer.FileSystem.CombinePath(My.Settings.TORTERIOAcadAppsPath, "Symbols/HMap/CARLO/CO"))
                V_SymbolPaths.Add(My.Computer.FileSystem.CombinePath(My.Settings.TORTERIOAcadAppsPath, "Symbols/HMap/CARLO/SW"))
                Try
                    Dim inits_ok As Boolean = HMapVerkDB2.VerkehrObjFunctions.init(V_SymbolPaths, FileIO.SearchOption.SearchAllSubDirectories)
                    If Not inits_ok Then
                        ModuleEnabled_VerkehrDB = False
                    End If
                Catch ex As Exception
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Verkehr-Symbole/-pfade definiert",
                                                         "TORTERIO.UC_HMapMainUI.Load",
                                                         Nothing, enMsgTypes.ErrMessageBoxNow, False, Nothing)
                    ModuleEnabled_VerkehrDB = False
                End Try
            End If
        End If
        ' This check also covers a module that was disabled from the start, not only one switched
        ' off by a failed initialisation above.
        If Not ModuleEnabled_VerkehrDB Then
            PAN_HMapMain_VerkehrDB.Enabled = False
            PAN_Dist03.Enabled = False
            L_HMapMain_VerkehrDatenbank.Enabled = False
        End If
        If Not ModuleEnabled_SurveyCoding Then
            PAN_SurveyCoding.Enabled = False
            L_SurveyCoding.Enabled = False
        End If
        '5.4 DGM Edit Funktionenbutton enable ?()
        If ModuleEnabled_DGM Then
            'cut higher levels
            If Not AppGlobal.DGMFunctionsEnabled Then
                PAN_DGMFunctions.Enabled = True

            Else
                PAN_DGMFunctions.Enabled = True
            End If
        End If
        ' 5.4 CrossSectionView editing
        If ModuleEnable_CrossSectionView Then
            PAN_CrossSectionView.Visible = True
        Else
            PAN_CrossSectionView.Visible = False
        End If
        '--- ende init verkehr ---
        If Not HMapSymbols.InitSymbols() Then
            ' Missing symbols raise the application-ending message type, and ok = False skips the
            ' dimension style, traffic configuration, traffic database, survey coding, DGM panel
            ' restore and Dkm initialisation steps.
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Symbole gefunden, Symbolpfad in Einstellungen auf das entsprechende Verzeichnis der Symbole einstellen",
                                                      "TORTERIO.UC_HMapMainUI.Load",
                                                      Nothing, enMsgTypes.ErrMessageBoxNowAppEnd, False, Nothing)
            ok = False
        Else
            Dim BlockGroupsLastSelectedItemText As String = ""
            Dim BlockGroupsLastSelectedItemIndex As Integer = 0
            ' The settings read is wrapped in Try, so a failed read just means no group is
            ' reselected by name.
            Try
                BlockGroupsLastSelectedItemText = My.Settings.LastSelected_COMB_AcadBlockCodeGroups
            Catch ex As Exception
            End Try
            Dim NewBlockGroupsText As Integer
            ' BlockGroupsLastSelectedItemIndex counts in step with Items.Add, so it names the item
            ' just added as long as the combo starts empty. Setting SelectedItem raises
            ' SelectedIndexChanged, which fills the block-code combo.
            For Each thisBlockGroup As Type2BlockGroups In HMapSymbols.HMapBlockGroups
                NewBlockGroupsText = COMB_AcadBlockCodeGroups.Items.Add(thisBlockGroup.GroupName)
                If thisBlockGroup.GroupName = BlockGroupsLastSelectedItemText Then ' funzt nicht :sel.setselectedvalue('trap',-1)
                    COMB_AcadBlockCodeGroups.SelectedItem = COMB_AcadBlockCodeGroups.Items.Item(BlockGroupsLastSelectedItemIndex)
                End If
                BlockGroupsLastSelectedItemIndex += 1
            Next thisBlockGroup
            ' This falls back to the first group when no remembered name matched. With no groups
            ' at all, the selection stays empty.
            If COMB_AcadBlockCodeGroups.SelectedItem Is Nothing And COMB_AcadBlockCodeGroups.Items.Count > 0 Then
                COMB_AcadBlockCodeGroups.SelectedItem = COMB_AcadBlockCodeGroups.Items.Item(0)
            End If
        End If
        Dim SearchInExt As String
        Dim linitems As Integer
        Dim itemfound As Boolean

        '--- Bemassungstypen ---
        If ok Then
            ' The dimension style is chosen by a case-insensitive suffix match against the
            ' setting. For example, a setting "sperr" matches an item "HMAP_SPERR". The first
            ' match wins, and index 0 is used when nothing matches.
            SearchInExt = My.Settings.HMapDim_StyleNameSperrmass.ToUpper

            itemfound = False
            For linitems = 0 To COMB_AcadBemStil.Items.Count - 1
                If COMB_AcadBemStil.Items(linitems).ToString.ToUpper.EndsWith(SearchInExt) Then
                    COMB_AcadBemStil.SelectedIndex = linitems
                    itemfound = True
                    Exit For
                End If
            Next
            If itemfound = False Then
                COMB_AcadBemStil.SelectedIndex = 0
            End If
        End If
        '---------------------------------------------------
        '--- Verkehr ---
        If ok Then
            ' The result is combined into ok, so a failure to read the traffic configuration into
            ' the three marking-type combos stops the later steps.
            ok = ok And HMapObjects.HMapVerkBase.HMapVerkTypes.getConfigFileData(COMB_Verkehr_BodenMarkierungen_Flaechen_Typ,
                                                                                COMB_Verkehr_BodenMarkierungen_Linien_Typ,
                                                                                COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ)
        End If
        '========================== Init Verkehr Database ============================



        If ok AndAlso ModuleEnabled_VerkehrDB Then
            Try
                ' A False result clears ok. An exception only disables PAN_HMapSkatDB and leaves
                ' ok unchanged.
                ok = TORTERIO.HMap.HMapVerkDB.HMapVerkDBMain.InititalizeValues(My.Settings.TORTERIOAcadAppsPath, My.Settings.HMapSymbolDir,
                                                                           My.Settings.HMapVerk_BoundarySegDist) '???? init brauch App und symbol 
            Catch ex As Exception
                PAN_HMapSkatDB.Enabled = False
            End Try
        End If

        'wie geht CAD mit dem "/"-> SKAT.CO??

        '==============================================================

        '========================== Init Survey Coding ============================
        If ok AndAlso ModuleEnabled_SurveyCoding Then
            ' The outer Finally checks the list however the inner block ended. An empty or Nothing
            ' file collection, or an exception, which clears the list, disables the survey-coding
            ' panel and its label.
            Try

                Dim ConfigFiles As Collection

                Try
                    COMB_SurveyCodingFileName.Items.Clear()
                    ConfigFiles = HMapSurveyCoding.getConfigFiles

                    If Not ConfigFiles Is Nothing AndAlso ConfigFiles.Count > 0 Then
                        Dim ConfigFileName As String
                        ' LastConfigFile stays 0 when no file name equals the saved one, so the
                        ' first file is selected. If several names were equal, the last of them
                        ' would win.
                        Dim LastConfigFile As Integer = 0
                        For Each ConfigFileName In ConfigFiles
                            COMB_SurveyCodingFileName.Items.Add(ConfigFileName)
                            If ConfigFileName = My.Settings.HMapSurveyCoding_LastConfig Then
                                LastConfigFile = COMB_SurveyCodingFileName.Items.Count - 1
                            End If
                        Next
                        COMB_SurveyCodingFileName.SelectedIndex = LastConfigFile
                    End If

                Catch ex As Exception
                    COMB_SurveyCodingFileName.Items.Clear()
                End Try

            Finally
                If COMB_SurveyCodingFileName.Items.Count = 0 Then
                    PAN_SurveyCoding.Enabled = False
                    L_SurveyCoding.Enabled = False
                End If
            End Try
        End If

        '==============================================================

        If ok Then
            ' The toggle handler is called directly with the DGM checkbox as sender and e as
            ' Nothing, which it does not use. This flips the DGM panel once, to match the saved
            ' visible flag.
            If My.Settings.AppForm_PanDGM_visible Then
                CHK_PanVisible_DrawEdit_CheckedChanged(CHK_PanVisible_DGM, Nothing)
            End If
        End If

        If ok Then
            ' Any exception from the Dkm initialisation is ignored, so it cannot stop the control
            ' from loading.
            Try
                'new 5.4.0.1
                TORTERIODkmTools.DkmTools.HMapDummyInit()
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Sub setOwnCombos(ByRef PalSet As Autodesk.AutoCAD.Windows.PaletteSet)

    End Sub
    ''' <summary>
    ''' The control is released through the base class Dispose.
    ''' </summary>
    Public Sub myFinalize()
        MyBase.Dispose()
    End Sub
    ''' <summary>
    ''' Unlike Load, this only adds group names not already in the combo, so repeated calls do not
    ''' create duplicates. It returns False when the symbols cannot be initialised.
    ''' </summary>
    Friend Function reInitSymbols() As Boolean
        '-----------------------------------------

        reInitSymbols = True
        If Not HMapSymbols.InitSymbols() Then
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Symbole gefunden, Symbolpfad in Einstellungen auf das entsprechende Verzeichnis der Symbole einstellen",
                                                      "TORTERIO.UC_HMapMainUI.Load",
                                                      Nothing, enMsgTypes.ErrMessageBoxNowAppEnd, False, Nothing)
            reInitSymbols = False
        Else
            '=====================================
            Dim BlockGroupsLastSelectedItemText As String = ""
            Dim BlockGroupsLastSelectedItemIndex As Integer = 0
            Try
                BlockGroupsLastSelectedItemText = My.Settings.LastSelected_COMB_AcadBlockCodeGroups
            Catch ex As Exception
            End Try

            For Each thisBlockGroup As Type2BlockGroups In HMapSymbols.HMapBlockGroups
                If Not COMB_AcadBlockCodeGroups.Items.Contains(thisBlockGroup.GroupName) Then
                    'nur hinzufügen, wenn nicht vorhanden
                    Dim NewBlockGroupsText As Integer = COMB_AcadBlockCodeGroups.Items.Add(thisBlockGroup.GroupName)
                    If thisBlockGroup.GroupName = BlockGroupsLastSelectedItemText Then ' funzt nicht :sel.setselectedvalue('trap',-1)
                        ' The index returned by Add is used here, so the remembered group is found
                        ' even when the combo already holds items.
                        COMB_AcadBlockCodeGroups.SelectedItem = COMB_AcadBlockCodeGroups.Items.Item(NewBlockGroupsText)
                    End If
                    BlockGroupsLastSelectedItemIndex += 1
                End If
            Next thisBlockGroup
            ' This is the same fallback as in Load: the first group is selected when nothing
            ' matched by name.
            If COMB_AcadBlockCodeGroups.SelectedItem Is Nothing And COMB_AcadBlockCodeGroups.Items.Count > 0 Then
                COMB_AcadBlockCodeGroups.SelectedItem = COMB_AcadBlockCodeGroups.Items.Item(0)
            End If
        End If
    End Function

    ''' <summary>
    ''' A left-button move over the thumbnail starts the drag. The Type2Block is looked up under
    ''' "TORTERIOKey_" plus the upper-cased block code. It is wrapped in a DataObject whose format
    ''' is the type's full name and handed to AutoCAD's DoDragDrop with an HMapBlockDropTarget. Any
    ''' exception is reported with the application-ending message type.
    ''' </summary>
    Private Sub PIC_DWGThumbNail_FileName_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PIC_DWGThumbNail_FileName.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Try
                Dim DropBlockInfoDat As Type2Block = CType(HMapSymbols.HMapBlockInfos("TORTERIOKey_" & COMB_AcadBlockCodes.Text.ToUpper), Type2Block)
                Dim DropBlockDataObject As New DataObject(GetType(Type2Block).ToString, DropBlockInfoDat)
                Dim dropTarget As New HMapBlockDropTarget
                Autodesk.AutoCAD.ApplicationServices.Application.DoDragDrop(PIC_DWGThumbNail_FileName, DropBlockDataObject, DragDropEffects.Copy, dropTarget)
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Block einfügen (DragDrop-Definition)",
                                                     "TORTERIO.UC_HMapMainUI.PIC_DWGThumbNail_FileName_MouseMove",
                                                       ex, enMsgTypes.ErrMessageBoxNowAppEnd, False, Nothing)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' One handler serves five checkboxes, and the sender's name selects the panel. An expanded
    ''' panel stores its current height in Tag and shrinks to the label height. For example, a 300
    ''' px panel with a 20 px label gets Tag = 300 and Height = 20, and the next toggle restores
    ''' 300.
    ''' </summary>
    Private Sub CHK_PanVisible_DrawEdit_CheckedChanged(ByVal sender As System.Object,
                                                      ByVal e As System.EventArgs) Handles CHK_PanVisible_DrawEdit.CheckedChanged, CHK_PanVisible_DGM.CheckedChanged, CHK_PanVisible_Verkehr.CheckedChanged, CHK_PanVisible_VerkehrDB.CheckedChanged, CHK_PanVisible_Properties.CheckedChanged

        Dim LPAN As Panel = Nothing

        Select Case CType(sender, CheckBox).Name
            Case CHK_PanVisible_DrawEdit.Name : LPAN = PAN_HMapMain_DrawEdit
            Case CHK_PanVisible_DGM.Name : LPAN = PAN_HMapMain_DGM
            Case CHK_PanVisible_Verkehr.Name : LPAN = PAN_HMapMain_Verkehr
            Case CHK_PanVisible_VerkehrDB.Name : LPAN = PAN_HMapMain_VerkehrDB
            Case CHK_PanVisible_Properties.Name : LPAN = PAN_HMapMain_Properties
        End Select

        If Not LPAN Is Nothing Then
            ' A panel exactly at label height counts as collapsed, so it is restored from Tag.
            If LPAN.Height > L_HMapMain_DrawEdit.Height Then
                LPAN.Tag = LPAN.Height
                LPAN.Height = L_HMapMain_DrawEdit.Height
            Else
                LPAN.Height = CInt(LPAN.Tag)
            End If

            ' Only the DGM panel's open or closed state is written to the settings and saved
            ' immediately.
            If LPAN.Name = PAN_HMapMain_DGM.Name Then
                My.Settings.AppForm_PanDGM_visible = LPAN.Height > L_HMapMain_DrawEdit.Height
                My.Settings.Save()
            End If
        End If
        L_Dummy.Focus() 'damit die Eigenschaften im BrowserControl auch gesetzt werden können

    End Sub

    ''' <summary>
    ''' The chosen group name is stored in the settings. The block-code list is then rebuilt from
    ''' the first group with that name, and its first code is selected, which triggers the preview.
    ''' A group without blocks leaves the code list empty and unselected.
    ''' </summary>
    Private Sub COMB_AcadBlockCodeGroups_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles COMB_AcadBlockCodeGroups.SelectedIndexChanged
        My.Settings.LastSelected_COMB_AcadBlockCodeGroups = COMB_AcadBlockCodeGroups.Text
        Me.COMB_AcadBlockCodes.Items.Clear()
        For Each thisBlockGroup As Type2BlockGroups In HMapSymbols.HMapBlockGroups
            If CType(sender, ComboBox).Text = thisBlockGroup.GroupName Then
                For Each BlName As String In thisBlockGroup.BlockNameList
                    Me.COMB_AcadBlockCodes.Items.Add(BlName)
                Next
                If Me.COMB_AcadBlockCodes.Items.Count > 0 Then
                    Me.COMB_AcadBlockCodes.SelectedItem = Me.COMB_AcadBlockCodes.Items.Item(0)
                End If
                Exit For
            End If
        Next
    End Sub

    Private Sub COMB_AcadBlockCodes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles COMB_AcadBlockCodes.SelectedIndexChanged
        ShowPreviewImage()
    End Sub
    ''' <summary>
    ''' The picture surface is cleared to white, then the thumbnail of the block's drawing file is
    ''' loaded through the picture box handle. Here the key uses the code text as typed, not
    ''' upper-cased. Any exception is swallowed, so a failed lookup leaves the picture as it was.
    ''' </summary>
    Sub ShowPreviewImage()

        Try
            If Not COMB_AcadBlockCodes.Text Is Nothing AndAlso COMB_AcadBlockCodes.Text.Length > 0 Then
                Using sureDraw As Graphics = PIC_DWGThumbNail_FileName.CreateGraphics()
                    sureDraw.Clear(Color.White)
                End Using
                Dim DropBlockInfoDat As Type2Block = CType(HMapSymbols.HMapBlockInfos("TORTERIOKey_" & COMB_AcadBlockCodes.Text), Type2Block)
                PIC_DWGThumbNail_FileName.Image = TORTERIOAcadConn.TORTERIOAcadDwgThumbNail.getThumbNail(DropBlockInfoDat.BlockFullName,
                                                                                                PIC_DWGThumbNail_FileName.Handle, 0)
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Changes are ignored while setScaleComboContent refills the list. The last message id is
    ''' noted before the scale is applied, so that only messages raised by the Valis update or
    ''' setDwgScale are shown afterwards.
    ''' </summary>
    Private Sub COMB_DWGProperties_MassStab_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles COMB_DWGProperties_MassStab.TextChanged

        Dim lastmessageid As Long
        If Not pComboListIsCurrentlyFilling Then
            lastmessageid = TORTERIOTools.TORTERIOMessaging.MessagesLastID(enMsgTypes.MessageInfo Or enMsgTypes.ErrMessageBoxNow)
            If My.Settings.ModuleUse_Valis Then
                UC_ValisMain.setMassstabText(COMB_DWGProperties_MassStab.Text)
            End If
            ' A comma is swapped for a point before Val, so "2,5" becomes 2.5. Text that Val
            ' cannot read gives 0.
            AppGlobal.setDwgScale(Val(Replace(COMB_DWGProperties_MassStab.Text, ",", ".")))
            If TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(enMsgTypes.MessageInfo Or enMsgTypes.ErrMessageBoxNow) > lastmessageid Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(lastmessageid, enMsgTypes.MessageInfo Or enMsgTypes.ErrMessageBoxNow, Nothing, False, False, False)
            End If
        End If

    End Sub
    ''' <summary>
    ''' The combo is filled either with the active annotation scale names or with a fixed list, and
    ''' a leading "1:" is stripped, so "1:500" becomes "500". The old text is reselected
    ''' case-insensitively at its first match. The function returns True when the displayed text
    ''' ended up different. The fill flag is written from a Shared method, so it is shared by all
    ''' instances.
    ''' </summary>
    Friend Shared Function setScaleComboContent(ByRef CombCont As ComboBox) As Boolean
        setScaleComboContent = False
        pComboListIsCurrentlyFilling = True
        CombCont.SuspendLayout()
        Dim OldActiveValue As String = CombCont.Text
        'komplett von .autocad 
        Dim NewAnnoScaleNames() As String = {}
        If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
            NewAnnoScaleNames = F_HMapScaleListEdit.HMapAnnoScaleNamesActive
        Else
            NewAnnoScaleNames = {"10", "20", "25", "50", "100", "200", "250", "500", "1000", "2000", "2500", "5000", "10000"}
        End If
        CombCont.Items.Clear()
        Dim Luboundary As Int32 = NewAnnoScaleNames.GetLowerBound(0)
        Dim Luboundary2 As Int32 = NewAnnoScaleNames.GetUpperBound(0)
        For LupItems As Int32 = Luboundary To Luboundary2
            Dim lupitem As String = NewAnnoScaleNames(LupItems)
            If lupitem.StartsWith("1:") Then lupitem = Mid(lupitem, 3)
            CombCont.Items.Add(lupitem)
            If CombCont.SelectedIndex < 0 Then
                If lupitem.ToUpper = OldActiveValue.ToUpper Then
                    ' The loop index equals the new item's position only because the list was
                    ' cleared and the array starts at 0.
                    CombCont.SelectedIndex = LupItems
                End If
            End If
        Next
        ' When no item matched, annotation scaling selects the first scale. Otherwise the old text
        ' is put back as free text, so a custom scale survives the refill.
        If CombCont.SelectedIndex < 0 Then
            If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                CombCont.SelectedIndex = 0
            Else
                CombCont.Text = OldActiveValue
            End If
        End If
        CombCont.ResumeLayout()
        pComboListIsCurrentlyFilling = False
        If CombCont.Text <> OldActiveValue Then setScaleComboContent = True
    End Function
    ''' <summary>
    ''' The input is trimmed, upper-cased and, if it holds a colon, passed through
    ''' TORTERIO_StringPart with ":" as separator before being matched case-insensitively against
    ''' the items. When nothing matches, an error message is queued and the selection is left
    ''' unchanged.
    ''' </summary>
    Public Sub setScaleComboActiveItem(ByVal AnnoScaleStr As String, ByVal EnableEvents As Boolean)
        AnnoScaleStr = AnnoScaleStr.Trim.ToUpper
        If AnnoScaleStr.Contains(":") Then
            AnnoScaleStr = TORTERIOString.TORTERIO_StringPart(AnnoScaleStr, -1, ":")
        End If
        With COMB_DWGProperties_MassStab
            Dim ActIndex As Integer = .SelectedIndex
            Dim FoundIndex As Integer = -1
            For lupA As Integer = 0 To .Items.Count - 1
                If .Items(lupA).ToString.ToUpper = AnnoScaleStr Then
                    FoundIndex = lupA
                    Exit For
                End If
            Next
            If FoundIndex = -1 Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Annotationscale gewählt, der in HMap nicht aktiviert wurde",
                                             "TORTERIO.HMap.UC_HMapMainUI.setScaleComboActiveItem",
                                             Nothing, enMsgTypes.ErrMessageBoxNow, False, Nothing)
            Else
                ' A changed selection changes the combo text, which runs the TextChanged handler
                ' and applies the scale, unless a refill is in progress.
                .SelectedIndex = FoundIndex
            End If
        End With

    End Sub

End Class
