' Connects the buttons and controls of the HMap main user control to the program's drawing,
' terrain, profile, traffic and database routines. Most handlers pass a fixed command-name string
' to HMapCommandStartFromInternal. A few call a routine directly, and only after
' HMapCommandCanStart returns True. Many handlers save MessagesLastID before the work and
' afterwards show only the messages added since then. The setting HMapVerk_UseProgVersion chooses
' between two sets of database command names. The Civil style handlers initialize HMapDGM, import
' or read style names, and refill the matching combo boxes through FillStyleNameCombos while
' keeping the user's previous choice.
Option Explicit On

Imports Autodesk.AutoCAD.ApplicationServices
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Partial Public Class UC_HMapMainUI

    Inherits System.Windows.Forms.UserControl

#Region "Variables / Declaration"

    ''' <summary>
    ''' Break-line mode ("2D", "3D" or "3DHL") that the break-line button handler writes just before
    ''' it calls createBreakLines. Because the field is Shared, every instance of the control sees
    ''' one value, and it keeps its last value between clicks.
    ''' </summary>
    Friend Shared BreakLineTypeStr As String

#End Region

#Region "Selection tab"
    ''' <summary>
    ''' Loads the properties for the object type named by the combo's current text. MessagesLastID
    ''' is saved first, so only messages added during the load are shown, and nothing is shown if
    ''' none were added.
    ''' </summary>
    Private Sub COMB_HMapProperties_SelectedObjects_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_HMapProperties_SelectedObjects.SelectedIndexChanged
        Dim msgLastID As Long = MessagesLastID
        getAcadSelectionPropertiesByType(Me.COMB_HMapProperties_SelectedObjects.Text)
        If MessagesLastID > msgLastID Then MessagesShow(msgLastID)
    End Sub

    ''' <summary>
    ''' Saves the properties currently shown as defaults for the type named in the same combo, so
    ''' the selection combo also decides which type gets the defaults. It uses the same
    ''' show-only-new-messages pattern.
    ''' </summary>
    Private Sub CMD_SavePropertiesAsDefaults_Click(sender As Object, e As EventArgs) Handles CMD_SavePropertiesAsDefaults.Click
        Dim msgLastID As Long = MessagesLastID
        saveHMapObjPropsAsDefaults(Me.COMB_HMapProperties_SelectedObjects.Text)
        If MessagesLastID > msgLastID Then MessagesShow(msgLastID)
    End Sub

    ''' <summary>
    ''' Passes every edit made in the property grid to PGPropertyValueChanged together with the grid
    ''' itself, so that routine can read the edited object from it.
    ''' </summary>
    Private Sub PG_HMapMain_PropertyValueChanged(s As Object, e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PG_HMapMain.PropertyValueChanged
        PGPropertyValueChanged(Me.PG_HMapMain)
    End Sub


#End Region

#Region "Drawing / Dwg Tab"

    ''' <summary>
    ''' The drawing-tab buttons only start named commands. The literal string is the only link
    ''' between a button and its command, so changing the text changes which command runs or stops
    ''' it from running.
    ''' </summary>
    Private Sub CMD_DWGProperties_UpdateMassstab_Click(sender As Object, e As EventArgs) Handles CMD_DWGProperties_UpdateMassstab.Click
        HMapCommandStartFromInternal("rescalePointsAndDiv")
    End Sub
    ''' <summary>
    ''' Signature update from the drawing tab starts "updateSig2", while the update button on the
    ''' signature tab starts "updateSig1". The two are separate commands.
    ''' </summary>
    Private Sub CMD_DWGProperties_UpdateSignaturen_Click(sender As Object, e As EventArgs) Handles CMD_DWGProperties_UpdateSignaturen.Click
        HMapCommandStartFromInternal("updateSig2")
    End Sub
    Private Sub CMD_DWGProperties_TemplateReimport_Click(sender As Object, e As EventArgs) Handles CMD_DWGProperties_TemplateReimport.Click
        HMapCommandStartFromInternal("insertTemplate")
    End Sub
    Private Sub CMD_DWGProperties_GeomRaster_Click(sender As Object, e As EventArgs) Handles CMD_DWGProperties_GeomRaster.Click
        HMapCommandStartFromInternal("rasterGeom")
    End Sub


#End Region

#Region "Generelle Punktbearbeitung"

    ''' <summary>
    ''' Point-editing buttons. Each click hands a command name to the internal command starter and
    ''' does nothing else here, so no message display happens in these handlers.
    ''' </summary>
    Private Sub CMD_AcadCreatePoints_Click(sender As Object, e As EventArgs) Handles CMD_AcadCreatePoints.Click
        HMapCommandStartFromInternal("createPointsFromHMapSymbols")
    End Sub

    Private Sub CMD_AcadDrawOrder_Click(sender As Object, e As EventArgs) Handles CMD_AcadDrawOrder.Click
        HMapCommandStartFromInternal("setHMapSymbDrawOrder")
    End Sub

    Private Sub CMD_Point_Textlesbar_Click(sender As Object, e As EventArgs) Handles CMD_Point_Textlesbar.Click
        HMapCommandStartFromInternal("setTextLesbar")
    End Sub

    Private Sub CMD_AcadRenumberPoints_Click(sender As Object, e As EventArgs) Handles CMD_AcadRenumberPoints.Click
        HMapCommandStartFromInternal("renumPoints")
    End Sub

    Private Sub CMD_AcadPointsZtoHeight_Click(sender As Object, e As EventArgs) Handles CMD_AcadPointsZtoHeight.Click
        HMapCommandStartFromInternal("setPointsZtoHeight")
    End Sub

    Private Sub CMD_Point_InterpolateHeight_Click(sender As Object, e As EventArgs) Handles CMD_Point_InterpolateHeight.Click
        HMapCommandStartFromInternal("interpolatePoints")
    End Sub


    ''' <summary>
    ''' Hides points whose height is zero. It pairs with the next handler, which shows them again
    ''' through a separate command.
    ''' </summary>
    Private Sub CMD_Point_HeightZeroOff_Click(sender As Object, e As EventArgs) Handles CMD_Point_HeightZeroOff.Click
        HMapCommandStartFromInternal("setPointsHeightZeroInvisible")
    End Sub

    Private Sub CMD_Point_HeightZeroOn_Click(sender As Object, e As EventArgs) Handles CMD_Point_HeightZeroOn.Click
        HMapCommandStartFromInternal("setPointsHeightZeroVisible")
    End Sub

    ''' <summary>
    ''' One handler serves two buttons. It tells them apart by comparing the sender's Name. Button 0
    ''' starts the 2D polyline command and any other sender starts the 3D one. The sender must be a
    ''' Button, or the CType cast throws.
    ''' </summary>
    Private Sub CMD_AcadDraw_PlinePointToPoint_Click(sender As Object, e As EventArgs) Handles CMD_AcadDraw_PlinePointToPoint0.Click, CMD_AcadDraw_PlinePointToPoint1.Click
        If CType(sender, Button).Name = CMD_AcadDraw_PlinePointToPoint0.Name Then
            HMapCommandStartFromInternal("drawPlineByPNr2D")
        Else
            HMapCommandStartFromInternal("drawPlineByPNr3D")
        End If
    End Sub

#End Region

#Region "Signaturen"

    ''' <summary>
    ''' Signature creation buttons. The button index does not match the command suffix: Mauer0
    ''' starts "createSigMauer2K" and Mauer1 starts "createSigMauer1K", and Zaun0 and Zaun1 map to
    ''' Zaun2 and Zaun1 in the same crossed way.
    ''' </summary>
    Private Sub CMD_AcadSig_Boeschung_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Boeschung.Click
        HMapCommandStartFromInternal("createSigBoesch")
    End Sub

    Private Sub CMD_AcadSig_Mauer0_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Mauer0.Click
        HMapCommandStartFromInternal("createSigMauer2K")
    End Sub

    Private Sub CMD_AcadSig_Mauer1_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Mauer1.Click
        HMapCommandStartFromInternal("createSigMauer1K")
    End Sub

    Private Sub CMD_AcadSig_Zaun0_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Zaun0.Click
        HMapCommandStartFromInternal("createSigZaun2")
    End Sub

    Private Sub CMD_AcadSig_Zaun1_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Zaun1.Click
        HMapCommandStartFromInternal("createSigZaun1")
    End Sub

    Private Sub CMD_AcadSig_Treppe_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Treppe.Click
        HMapCommandStartFromInternal("createSigTreppe")
    End Sub

    Private Sub CMD_AcadSig_Update_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Update.Click
        HMapCommandStartFromInternal("updateSig1")
    End Sub

    ''' <summary>
    ''' The explode buttons map index 0 to "explodeSig1" and index 1 to "explodeSig2", shifted by
    ''' one from the button names.
    ''' </summary>
    Private Sub CMD_AcadSig_Explode0_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Explode0.Click
        HMapCommandStartFromInternal("explodeSig1")
    End Sub

    Private Sub CMD_AcadSig_Explode1_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Explode1.Click
        HMapCommandStartFromInternal("explodeSig2")
    End Sub
#End Region

#Region "Bemassungen / Messungen"

    ''' <summary>
    ''' Dimension buttons. Sperrmass and Polylinie start the Sperrmass command family, the second
    ''' one on a curve, while Laufmass and RechtWinkelMass have their own commands.
    ''' </summary>
    Private Sub CMD_AcadBem_Sperrmass_Click(sender As Object, e As EventArgs) Handles CMD_AcadBem_Sperrmass.Click
        HMapCommandStartFromInternal("createBemSperrmass")
    End Sub

    Private Sub CMD_AcadBem_Polylinie_Click(sender As Object, e As EventArgs) Handles CMD_AcadBem_Polylinie.Click
        HMapCommandStartFromInternal("createBemSperrmassOnCurve")
    End Sub

    Private Sub CMD_AcadBem_Laufmass_Click(sender As Object, e As EventArgs) Handles CMD_AcadBem_Laufmass.Click
        HMapCommandStartFromInternal("createBemLaufmass")
    End Sub

    Private Sub CMD_AcadBem_RechtWinkelMass_Click(sender As Object, e As EventArgs) Handles CMD_AcadBem_RechtWinkelMass.Click
        HMapCommandStartFromInternal("createBemRechtWinkelMass")
    End Sub

#End Region

#Region "DGM"

    ''' <summary>
    ''' Button 0 starts the command-based "createDGMbyPoints". Variants 0A and 0B below use a direct
    ''' call and a different command.
    ''' </summary>
    Private Sub CMD_DGMSurface_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface0.Click
        HMapCommandStartFromInternal("createDGMbyPoints")
    End Sub

    ''' <summary>
    ''' Calls createDgmByPoints3 directly with False instead of going through a named command, so
    ''' HMapCommandCanStart must be asked first. Messages added since the click are shown even when
    ''' the call was skipped.
    ''' </summary>
    Private Sub CMD_DGMSurface0A_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface0A.Click
        Dim msgLastID As Long = MessagesLastID
        If HMapCommandCanStart() Then createDgmByPoints3(False)
        If msgLastID < MessagesLastID Then MessagesShow(msgLastID)
    End Sub

    ''' <summary>
    ''' Erase counterpart of the 0A handler. It has the same gate and the same message handling, so
    ''' any messages raised by the gate are shown too.
    ''' </summary>
    Private Sub CMD_DGMSurface0Adelete_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface0Adelete.Click
        Dim msgLastID As Long = MessagesLastID
        If HMapCommandCanStart() Then eraseDgmByPoints3()
        If msgLastID < MessagesLastID Then MessagesShow(msgLastID)
    End Sub

    Private Sub CMD_DGMSurface0B_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface0B.Click
        HMapCommandStartFromInternal("createDGMbyPoints2")
    End Sub

    Private Sub CMD_DGMSurfaceCreateIslands_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface_CreateIslands.Click
        HMapCommandStartFromInternal("createDGMIslands")
    End Sub
    Private Sub CMD_DGMSurfaceCreateIslandsOfIslands_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface_CreateIslandsOfIslands.Click
        HMapCommandStartFromInternal("createDGMIslandsOfIslands")
    End Sub
    Private Sub CMD_DGMSurface6_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface6.Click
        HMapCommandStartFromInternal("setDGMBreakLines")
    End Sub

    Private Sub CMD_DGMSurface8_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface8.Click
        HMapCommandStartFromInternal("setDGMBorder")
    End Sub

    Private Sub CMD_DGMSurface1_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface1.Click
        HMapCommandStartFromInternal("setDGMContourText")
    End Sub

    Private Sub CMD_DGMSurface7_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface7.Click
        HMapCommandStartFromInternal("setDGMContourBreaks")
    End Sub

    ''' <summary>
    ''' One handler for three break-line buttons. The sender's Name selects the mode written into
    ''' BreakLineTypeStr, and createBreakLines then runs. If the name matches none of the three,
    ''' BreakLineTypeStr keeps its previous value. This path does not ask HMapCommandCanStart.
    ''' </summary>
    Private Sub CMD_DGMBruchkanteDraw_2D_Click(sender As Object, e As EventArgs) Handles CMD_DGMBruchkanteDraw_2D.Click, CMD_DGMBruchkanteDraw_3DHLKnick.Click, CMD_DGMBruchkanteDraw_3D.Click
        Dim eName As String = CType(sender, Button).Name

        If eName = Me.CMD_DGMBruchkanteDraw_2D.Name Then
            BreakLineTypeStr = "2D"
        ElseIf eName = Me.CMD_DGMBruchkanteDraw_3D.Name Then
            BreakLineTypeStr = "3D"
        ElseIf eName = Me.CMD_DGMBruchkanteDraw_3DHLKnick.Name Then
            BreakLineTypeStr = "3DHL"
        End If
        createBreakLines()

    End Sub

#End Region

#Region "Querprofile"

    ''' <summary>
    ''' Cross-section views are created by a direct call, so the start check is done here rather
    ''' than by the command starter.
    ''' </summary>
    Private Sub CMD_AcadCrossSectionView_CreationTools1_Click(sender As Object, e As EventArgs) Handles CMD_AcadCrossSectionView_CreationTools1.Click
        If HMapCommandCanStart() Then createHMapCrossSectionViews()
    End Sub

    Private Sub CMD_AcadProfil_CreationTools1_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools1.Click
        HMapCommandStartFromInternal("createHMapProfile")
    End Sub

    Private Sub CMD_AcadProfil_CreationTools1A_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools1A.Click
        HMapCommandStartFromInternal("createHMapProfileSecondary")
    End Sub

    Private Sub CMD_AcadProfil_CreationTools3_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools3.Click
        HMapCommandStartFromInternal("setProfileBaseStationOffset")
    End Sub

    Private Sub CMD_AcadProfil_CreationTools_SetMultipleStations_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools_SetMultipleStations.Click
        HMapCommandStartFromInternal("setProfileMultipleStations")
    End Sub

    Private Sub CMD_AcadProfil_CreationTools2_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools2.Click
        HMapCommandStartFromInternal("reselectProfileBaseBlocks")
    End Sub

    Private Sub CMD_AcadProfil_CreationTools6_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools6.Click
        HMapCommandStartFromInternal("transferProfileStyle")
    End Sub

    ''' <summary>
    ''' Profile update is the only profile button that shows the messages added while its command
    ''' starts.
    ''' </summary>
    Private Sub CMD_AcadProfil_CreationTools0_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools0.Click
        Dim msgLastID As Long = MessagesLastID
        HMapCommandStartFromInternal("updateProfile")
        If msgLastID < MessagesLastID Then MessagesShow(msgLastID)
    End Sub

    Private Sub CMD_AcadProfil_CreationTools8_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools8.Click
        HMapCommandStartFromInternal("disableProfile")
    End Sub

    Private Sub CMD_AcadProfil_CreationToolsA01_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationToolsA01.Click
        HMapCommandStartFromInternal("moveProfile")
    End Sub

    Private Sub CMD_AcadProfil_CreationTools9_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools9.Click
        HMapCommandStartFromInternal("exportProfileToAscii")
    End Sub

    Private Sub CMD_AcadProfil_CreationTools4_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools4.Click
        HMapCommandStartFromInternal("addManualProfilePoints")
    End Sub
#End Region

#Region "Verkehr"

    Private Sub CMD_Verkehr_LinienTest_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_LinienTest.Click
        HMapCommandStartFromInternal("addVerkehrObj_Linie")
    End Sub
    Private Sub CMD_Verkehr_FlaechenTest1_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_FlaechenTest1.Click
        HMapCommandStartFromInternal("addVerkehrObj_Flaeche")
    End Sub
    Private Sub CMD_Verkehr_InsertBefestigung_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_InsertBefestigung.Click
        HMapCommandStartFromInternal("addVerkehrObj_Befestigung")
    End Sub
    Private Sub CMD_Verkehr_InsertBetrachtung_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_InsertBetrachtung.Click
        HMapCommandStartFromInternal("addVerkehrObj_Betrachtung")
    End Sub
    Private Sub CMD_Verkehr_InsertBodenText_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_InsertBodenText.Click
        HMapCommandStartFromInternal("addVerkehrObj_BodenText")
    End Sub
    Private Sub CMD_Verkehr_FlaechenTest0_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_FlaechenTest0.Click
        HMapCommandStartFromInternal("addVerkehrObj_Richtungspfeil")
    End Sub
    Private Sub CMD_Verkehr_BasisPunkt_Zuweisungen_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_BasisPunkt_Zuweisungen.Click
        HMapCommandStartFromInternal("zuweisenVerkehr_VZMastBetrachtung")
    End Sub
    Private Sub CMD_Verkehr_VerweisLinieDraw_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_VerweisLinieDraw.Click
        HMapCommandStartFromInternal("zuweisenVerkehr_VerweisLinieDraw")
    End Sub

    Private Sub CMD_DrawVzBackgroundBlock_Click(sender As Object, e As EventArgs) Handles CMD_DrawVzBackgroundBlock.Click
        HMapCommandStartFromInternal("drawVzBackgroundBlock")
    End Sub
    Private Sub CMD_DrawVzGroupBlock_Click(sender As Object, e As EventArgs) Handles CMD_DrawVzGroupBlock.Click
        HMapCommandStartFromInternal("drawVzGroupBlock")
    End Sub
    Private Sub CMD_DrawVzGroupEndBlock_Click(sender As Object, e As EventArgs) Handles CMD_DrawVzGroupEndBlock.Click
        HMapCommandStartFromInternal("drawVzGroupEndBlock")
    End Sub

#End Region

#Region "Betonmauer"

    Private Sub CMD_AcadBM_Explode1_Click(sender As Object, e As EventArgs) Handles CMD_AcadBM_Explode1.Click
        HMapCommandStartFromInternal("explodeBM1")
    End Sub

    Private Sub CMD_Verkehr_ConvertBMtoBLOCK_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_ConvertBMtoBLOCK.Click
        HMapCommandStartFromInternal("convertBM2BLOCK")
    End Sub

#End Region


#Region "Parkplatzfläche"

    Private Sub CMD_AcadPF_Create_Click(sender As Object, e As EventArgs) Handles CMD_AcadPF_Create.Click
        HMapCommandStartFromInternal("addVerkehrObj_ParkplatzFlaeche")
    End Sub
    Private Sub CMD_AcadPF_Explode_Click(sender As Object, e As EventArgs) Handles CMD_AcadPF_Explode.Click
        HMapCommandStartFromInternal("explodeParkplatzFlaeche")
    End Sub

#End Region

#Region "Skat-Integration"
    ''' <summary>
    ''' Every database handler written this way branches on HMapVerk_UseProgVersion. 1 selects the
    ''' "HMapVerkDB_" commands and 2 selects the "HMapVerkDB2_" commands. Any other value makes the
    ''' click do nothing.
    ''' </summary>
    Private Sub CMD_SkatInt_DBConnect0_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_DBConnect0.Click
        If My.Settings.HMapVerk_UseProgVersion = 1 Then
            HMapCommandStartFromInternal("HMapVerkDB_Login")
        ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
            HMapCommandStartFromInternal("HMapVerkDB2_Login")
        End If
    End Sub
    Private Sub CMD_SkatInt_DBConnect1_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_DBConnect1.Click
        If My.Settings.HMapVerk_UseProgVersion = 1 Then
            HMapCommandStartFromInternal("HMapVerkDB_Logout")
        ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
            HMapCommandStartFromInternal("HMapVerkDB2_Logout")
        End If
    End Sub
    ''' <summary>
    ''' Only the version-1 path copies the date filter from the check box and text box into
    ''' HMapVerkConfig, and it does so before the query command starts. The date text is passed
    ''' unchecked. Version 2 reads nothing from these controls here.
    ''' </summary>
    Private Sub CMD_SkatInt_DBgetVZ_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_DBgetVZ.Click
        If My.Settings.HMapVerk_UseProgVersion = 1 Then
            HMapVerkDB.HMapVerkConfig.QueryByDate = Me.CHK_SkatInt_DBgetVZ_DateCheck.Checked
            HMapVerkDB.HMapVerkConfig.QueryDateStr = Me.TXT_SkatInt_DBgetVZ_Date.Text
            HMapCommandStartFromInternal("HMapVerkDB_VZQueryFromDB")
        ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
            HMapCommandStartFromInternal("HMapVerkDB2_VZQueryFromDB")
        End If
    End Sub
    Private Sub CMD_SkatInt_VzSave_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_VzSave.Click
        If My.Settings.HMapVerk_UseProgVersion = 1 Then
            HMapCommandStartFromInternal("HMapVerkDB_VZSave")
        ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
            HMapCommandStartFromInternal("HMapVerkDB2_VZSave")
        End If
    End Sub
    Private Sub CMD_SkatInt_VzDelete_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_VzDelete.Click
        If My.Settings.HMapVerk_UseProgVersion = 1 Then
            HMapCommandStartFromInternal("HMapVerkDB_VZDelete")
        ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
            HMapCommandStartFromInternal("HMapVerkDB2_VZDelete")
        End If
    End Sub
    ''' <summary>
    ''' These database buttons use version-1 command names whatever HMapVerk_UseProgVersion holds.
    ''' </summary>
    Private Sub CMD_SkatInt_BmSave_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_BmSave.Click
        HMapCommandStartFromInternal("HMapVerkDB_BmSave")
    End Sub
    Private Sub CMD_SkatInt_BmDelete_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_BmDelete.Click
        HMapCommandStartFromInternal("HMapVerkDB_BmDelete")
    End Sub

    ''' <summary>
    ''' Element selection and message display also start version-1 commands without checking the
    ''' setting.
    ''' </summary>
    Private Sub CMD_SkatInt_VZSelect_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_VZSelect.Click
        HMapCommandStartFromInternal("HMapVerkDB_selectSkatElements")
    End Sub

    Private Sub CMD_SkatInt_MsgShow_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_MsgShow.Click
        HMapCommandStartFromInternal("HMapVerkDB_showMessagesSkatInt")
    End Sub

#End Region

#Region "Verkehr / Farbe"
    ''' <summary>
    ''' Converts traffic objects from grey to color. The next handler runs the reverse conversion as
    ''' a separate command.
    ''' </summary>
    Private Sub CMD_convertToColor_Click(sender As Object, e As EventArgs) Handles CMD_convertToColor.Click
        HMapCommandStartFromInternal("HMapVerkehr_GreyToColor")
    End Sub
    Private Sub CMD_convertToGrey_Click(sender As Object, e As EventArgs) Handles CMD_convertToGrey.Click
        HMapCommandStartFromInternal("HMapVerkehr_ColorToGrey")
    End Sub
#End Region

#Region "Verkehr / VZ - Layer"


    ''' <summary>
    ''' Starts a version-2 command whatever HMapVerk_UseProgVersion holds.
    ''' </summary>
    Private Sub CMD_VZNotLayerMatching_Click(sender As Object, e As EventArgs) Handles CMD_VZNotLayerMatching.Click
        HMapCommandStartFromInternal("HMapVerkDB2_getObjsWithWrongLayerFilters")
    End Sub

#End Region

#Region "DGM - Projektion"
    ''' <summary>
    ''' Version 1 projects the polyline through a named command. Version 2 calls projectPolyTo3D
    ''' directly behind HMapCommandCanStart. Other setting values do nothing.
    ''' </summary>
    Private Sub CMD_ProjectPoly_Click(sender As Object, e As EventArgs) Handles CMD_ProjectPoly.Click
        If My.Settings.HMapVerk_UseProgVersion = 1 Then
            HMapCommandStartFromInternal("ProjectPolyTo3D")
        ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
            If HMapCommandCanStart() Then projectPolyTo3D()
        End If
    End Sub
#End Region

#Region "DGM - Verschneidung"
    Private Sub CMD_DGMVerschneidung_Click(sender As Object, e As EventArgs) Handles CMD_DGMVerschneidung.Click
        HMapCommandStartFromInternal("createDtmCutObject")
    End Sub

#End Region

#Region "Civil - Styles"

    ''' <summary>
    ''' One handler for five style-import buttons. Civil is initialized only when
    ''' ModuleEnabled_DGMV2 is set. The sender's Name selects the style type, the import runs, and
    ''' the combo for that one type is refilled. Unlike most handlers, it shows messages only when
    ''' MessagesErrOccured reports an error since msgLastID.
    ''' </summary>
    Private Sub CMD_HMapCivilObj_StyleImport(sender As Object, e As EventArgs) Handles CMD_HMapCivilObj_AlignmentStyleImport.Click, CMD_HMapCivilObj_SectionLineStyleImport.Click, CMD_HMapCivilObj_HoehenplanStyleImport.Click, CMD_HMapCivilObj_LaengenschnittStyleImport.Click, CMD_HMapCivilObj_SectionViewStyleImport.Click
        Dim msgLastID As Long = MessagesLastID

        Dim civilValid As Boolean

        If ModuleEnabled_DGMV2 Then
            civilValid = HMapDGM.Init(AcadDocHandler.AcadAppCOM)
        Else
            civilValid = False
        End If

        ' Stays at its default until a Case matches. It is read only when doIt is still True,
        ' which a matching Case guarantees.
        Dim stictType As HMapDGM.CivilStyleTypeEnum

        If civilValid Then
            Dim doIt As Boolean = True

            Select Case DirectCast(sender, Control).Name


                Case Me.CMD_HMapCivilObj_AlignmentStyleImport.Name
                    stictType = HMapDGM.CivilStyleTypeEnum.AlignmentStyle
                Case Me.CMD_HMapCivilObj_LaengenschnittStyleImport.Name
                    stictType = HMapDGM.CivilStyleTypeEnum.ProfileStyle
                Case Me.CMD_HMapCivilObj_HoehenplanStyleImport.Name
                    stictType = HMapDGM.CivilStyleTypeEnum.ProfileViewStyle
                Case Me.CMD_HMapCivilObj_SectionLineStyleImport.Name
                    stictType = HMapDGM.CivilStyleTypeEnum.SectionLineStyle
                Case Me.CMD_HMapCivilObj_SectionViewStyleImport.Name
                    stictType = HMapDGM.CivilStyleTypeEnum.SectionViewStyle
                ' A sender outside the five buttons adds a message and clears doIt, so no import
                ' is tried.
                Case Else
                    MessageAdd("Unbekannter Stil, aufgerufen durch: '" & DirectCast(sender, Control).Name _
                        & "'", "TORTERIO.HMap.UC_HMapMainUI.CMD_HMapCivilObj_StyleImport")
                    doIt = False
            End Select

            ' Short-circuit chain: the import runs only for a known type, and the combo is
            ' refilled only if importCivilStyle returns True.
            If doIt Then doIt = AcadVersionSpecific.importCivilStyle(stictType)

            If doIt Then
                ' Reads the style names for the imported type from the current COM document and
                ' refills only that type's combo, so the other combos keep their contents.
                FillStyleNameCombos(AcadVersionSpecific.getCivilStyleNames(TORTERIOAcadConn.TORTERIOAcConn.AcadDocCOM, stictType), stictType)
            End If
        Else
            MessageAdd("Civil not available or not initialized", "TORTERIO.HMap.UC_HMapMainUI.CMD_HMapCivilObj_StyleImport")
        End If

        If MessagesErrOccured(msgLastID) Then MessagesShow(msgLastID)
    End Sub

    ''' <summary>
    ''' Refills the combo that belongs to StyleType with StyleNames, sorted, and keeps the user's
    ''' earlier choice where it can. If the module is disabled or the type has no combo, the method
    ''' does nothing. Example: if "Standard" was selected and the new names are B, Standard, A, the
    ''' list becomes A, B, Standard and "Standard" is selected again.
    ''' </summary>
    Private Sub FillStyleNameCombos(ByVal StyleNames As Collection, ByVal StyleType As HMapDGM.CivilStyleTypeEnum)

        Dim combCtrl As ComboBox = Nothing

        If ModuleEnabled_DGMV2 Then
            Select Case StyleType
                Case HMapDGM.CivilStyleTypeEnum.AlignmentStyle
                    combCtrl = Me.COMB_HMapCivilObj_AlignmentStyle
                Case HMapDGM.CivilStyleTypeEnum.ProfileStyle
                    combCtrl = Me.COMB_HMapCivilObj_ProfileStyle
                Case HMapDGM.CivilStyleTypeEnum.ProfileViewStyle
                    combCtrl = Me.COMB_HMapCivilObj_ProfileViewStyle
                Case HMapDGM.CivilStyleTypeEnum.SectionLineStyle
                    combCtrl = Me.COMB_HMapCivilObj_SectionLineStyle
                Case HMapDGM.CivilStyleTypeEnum.SectionViewStyle
                    combCtrl = Me.COMB_HMapCivilObj_SectionViewStyle
            End Select

            If combCtrl IsNot Nothing Then
                ' The selected text is saved before Items.Clear, because clearing also clears the
                ' selection.
                Dim s As String = ""
                If combCtrl.SelectedItem IsNot Nothing Then s = combCtrl.SelectedItem.ToString

                combCtrl.Items.Clear()
                ' A Nothing or empty collection leaves the combo empty. Each item is cast to
                ' String, so the collection must hold strings.
                If StyleNames IsNot Nothing AndAlso StyleNames.Count > 0 Then
                    For Each itm As String In StyleNames
                        combCtrl.Items.Add(itm)
                    Next
                End If

                ' When the list is empty, sorting and selection are skipped, so the combo ends
                ' with no selection. Setting Sorted after the items are added sorts the items
                ' already in the list.
                If combCtrl.Items.Count > 0 Then
                    combCtrl.Sorted = True
                    If s <> "" Then
                        combCtrl.SelectedItem = s
                    Else
                        ' With no earlier choice, the first name in sorted order becomes the
                        ' default.
                        combCtrl.SelectedIndex = 0
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Friend so that other handlers can refresh all five style combos. Passing Nothing as sender
    ''' suppresses the "not available" message, which the alignment handler relies on for its
    ''' internal call.
    ''' </summary>
    Friend Sub CMD_HMapCivilObj_UpdateStyles_Click(sender As Object, e As EventArgs) Handles CMD_HMapCivilObj_UpdateStyles.Click
        Dim msgLastID As Long = MessagesLastID
        Dim civilValid As Boolean

        If ModuleEnabled_DGMV2 Then
            civilValid = HMapDGM.Init(AcadDocHandler.AcadAppCOM)
        Else
            civilValid = False
        End If

        If civilValid Then
            'Alignments
            FillStyleNameCombos(AcadVersionSpecific.getCivilStyleNames(TORTERIOAcadConn.TORTERIOAcConn.AcadDocCOM, HMapDGM.CivilStyleTypeEnum.AlignmentStyle), HMapDGM.CivilStyleTypeEnum.AlignmentStyle)
            'Length chart profiles
            FillStyleNameCombos(AcadVersionSpecific.getCivilStyleNames(TORTERIOAcadConn.TORTERIOAcConn.AcadDocCOM, HMapDGM.CivilStyleTypeEnum.ProfileStyle), HMapDGM.CivilStyleTypeEnum.ProfileStyle)
            'Profile views
            FillStyleNameCombos(AcadVersionSpecific.getCivilStyleNames(TORTERIOAcadConn.TORTERIOAcConn.AcadDocCOM, HMapDGM.CivilStyleTypeEnum.ProfileViewStyle), HMapDGM.CivilStyleTypeEnum.ProfileViewStyle)
            'section lines
            FillStyleNameCombos(AcadVersionSpecific.getCivilStyleNames(TORTERIOAcadConn.TORTERIOAcConn.AcadDocCOM, HMapDGM.CivilStyleTypeEnum.SectionLineStyle), HMapDGM.CivilStyleTypeEnum.SectionLineStyle)
            'section views
            FillStyleNameCombos(AcadVersionSpecific.getCivilStyleNames(TORTERIOAcadConn.TORTERIOAcConn.AcadDocCOM, HMapDGM.CivilStyleTypeEnum.SectionViewStyle), HMapDGM.CivilStyleTypeEnum.SectionViewStyle)
        Else
            ' A message is added only for real clicks. Internal calls pass Nothing and stay quiet.
            If sender IsNot Nothing Then
                MessageAdd("Civil not available or not initialized", "TORTERIO.HMap.UC_HMapMainUI.CMD_HMapCivilObj_UpdateStyles_Click")
            End If
        End If

        If MessagesErrOccured(msgLastID) Then MessagesShow(msgLastID)
    End Sub

    ''' <summary>
    ''' Creates a Civil alignment from a polyline using the alignment style chosen in the combo. A
    ''' Nothing return adds an error message, which makes the error check at the end show the
    ''' messages.
    ''' </summary>
    Private Sub CMD_HMapCivilObj_AlignmentCreate_Click(sender As Object, e As EventArgs) Handles CMD_HMapCivilObj_AlignmentCreate.Click
        Dim msgLastID As Long = MessagesLastID
        Dim civilValid As Boolean

        If ModuleEnabled_DGMV2 Then
            civilValid = HMapDGM.Init(AcadDocHandler.AcadAppCOM)
        Else
            civilValid = False
        End If

        If civilValid Then
            Dim retObj As Object = AcadVersionSpecific.createAlignmentByPolyline(TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current, COMB_HMapCivilObj_AlignmentStyle.Text, COMB_HMapCivilObj_AlignmentStyle.Text)
            If retObj Is Nothing Then
                MessageAdd("Kein Alignment erstellt, return was 'nothing'", "TORTERIO.HMap.UC_HMapMainUI.CMD_HMapCivilObj_AlignmentCreate_Click", , MsgTypes.eErr)
            End If

            ' If creating the alignment added new styles, all style combos are reloaded through
            ' the update handler with a Nothing sender, and the flag is reset so the reload is not
            ' repeated on the next click.
            If AcadVersionSpecific.CivilStylesAdded Then
                CMD_HMapCivilObj_UpdateStyles_Click(Nothing, Nothing)
                AcadVersionSpecific.CivilStylesAdded = False
            End If
        Else
            MessageAdd("Civil not available or not initialized", "TORTERIO.HMap.UC_HMapMainUI.CMD_HMapCivilObj_AlignmentCreate_Click")
        End If

        If MessagesErrOccured(msgLastID) Then MessagesShow(msgLastID)

        ' Runs on every path, including when Civil is not available, so the command line prompt is
        ' restored after each click.
        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
    End Sub

#End Region


End Class
