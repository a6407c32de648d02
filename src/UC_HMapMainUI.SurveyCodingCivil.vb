Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

' Handlers of palette controls that had none in the first commit; each starts what the program
' already has for the control.
Partial Public Class UC_HMapMainUI

    ''' <summary>
    ''' True while setScaleComboContent refills the scale combo, so the TextChanged handler does not
    ''' write the scale back into the drawing.
    ''' </summary>
    Friend Shared pComboListIsCurrentlyFilling As Boolean = False

    ' The constructor is the one the compiler generates for the DesignerGenerated class (it calls
    ' InitializeComponent); only Dispose is added, so the components (tooltip TTMain) are released.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private Sub CMD_DKMAttsVisible_Click(sender As Object, e As EventArgs) Handles CMD_DKMAttsVisible.Click
        AppGlobal.HMapCommandStartFromInternal("HMapDkmAttVisible")
    End Sub

    Private Sub CMD_DWGProperties_ScaleListEdit_Click(sender As Object, e As EventArgs) Handles CMD_DWGProperties_ScaleListEdit.Click
        F_HMapScaleListEdit.showFormObj(True)
    End Sub

    Private Sub CMD_PointSearch_Click(sender As Object, e As EventArgs) Handles CMD_PointSearch.Click
        ' The number is asked on the command line (also while another command runs); the zoom
        ' factor is the one of the Autograf action "Punkt zoomen".
        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
        Dim res As Autodesk.AutoCAD.EditorInput.PromptResult = AcadDocHandler.AcadDocED.GetString("Punktnummer: ")
        If res.Status <> Autodesk.AutoCAD.EditorInput.PromptStatus.OK OrElse res.StringResult.Trim = "" Then Exit Sub
        AppGlobal.zoomToPoint(res.StringResult.Trim, False, My.Settings.HMapAG_PunktZoom_ZoomFactor)
    End Sub

    Private Sub CMD_SurveyCodingDraw_Point_Click(sender As Object, e As EventArgs) Handles CMD_SurveyCodingDraw_Point.Click
        AppGlobal.HMapCommandStartFromInternal("drawPointsSurveyCoded")
    End Sub

    Private Sub CMD_SurveyCodingDraw_Line_Click(sender As Object, e As EventArgs) Handles CMD_SurveyCodingDraw_Line.Click
        AppGlobal.HMapCommandStartFromInternal("drawLinesSurveyCoded")
    End Sub

    Private Sub CMD_SurveyCodingDraw_PointAndLine_Click(sender As Object, e As EventArgs) Handles CMD_SurveyCodingDraw_PointAndLine.Click
        AppGlobal.HMapCommandStartFromInternal("drawPointsAndLinesSurveyCoded")
    End Sub

    Private Sub COMB_SurveyCodingFileName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_SurveyCodingFileName.SelectedIndexChanged
        My.Settings.HMapSurveyCoding_LastConfig = COMB_SurveyCodingFileName.Text
    End Sub

    Private Sub COMB_AcadBemStil_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_AcadBemStil.SelectedIndexChanged
        ' The style name is the last word of the entry ("- xx.xx -  .... HMap_Sperr_01B").
        Dim words As String() = COMB_AcadBemStil.Text.Trim.Split(" "c)
        If words(words.Length - 1) <> "" Then My.Settings.HMapDim_StyleNameSperrmass = words(words.Length - 1)
    End Sub

    Private Sub PG_HMapMain_SelectedObjectsChanged(sender As Object, e As EventArgs) Handles PG_HMapMain.SelectedObjectsChanged
        HMapSelection.PGSelectedObjectsChanged(PG_HMapMain)
    End Sub

    ''' <summary>The Civil 3D create command of each button, sent when Civil is available.</summary>
    Private Sub CMD_HMapCivilObj_Create_Click(sender As Object, e As EventArgs) Handles CMD_HMapCivilObj_ProfileCreate.Click, CMD_HMapCivilObj_ProfileViewCreate.Click, CMD_HMapCivilObj_SampleLineCreate.Click, CMD_HMapCivilObj_SectionViewCreate.Click
        Dim msgLastID As Long = MessagesLastID()
        If ModuleEnabled_DGMV2 AndAlso HMapDGM.Init(AcadDocHandler.AcadAppCOM) Then
            Dim cmd As String = "_CreateProfileFromSurface"
            If sender Is CMD_HMapCivilObj_ProfileViewCreate Then cmd = "_CreateProfileView"
            If sender Is CMD_HMapCivilObj_SampleLineCreate Then cmd = "_CreateSampleLines"
            If sender Is CMD_HMapCivilObj_SectionViewCreate Then cmd = "_CreateMultipleSectionView"
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendCommand(cmd & vbCr)
        Else
            MessageAdd2("Civil not available or not initialized")
        End If
        If MessagesLastID() > msgLastID Then MessagesShow(msgLastID)
    End Sub
End Class
