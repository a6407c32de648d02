' Loads the HMap extension into AutoCAD: it checks the license registration at startup, connects
' through TORTERIOAcConn, adds a support folder to AutoCAD's search path and builds one PaletteSet
' that holds the user-control pages. The shared fields keep single instances of those controls and
' of the palette set, so the nested initializer, the command class and the finalizer all work on
' the same objects. Initialize must run before the palette pages exist, and myFinalize takes them
' down again, ending with the AutoCAD disconnect. Two transparent commands look up a point by its
' number and type its coordinates into the running AutoCAD command.
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Windows

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.RegUpdate.Registration.Registration

Imports System
Imports System.Linq
Imports System.Collections.Generic
Imports System.Drawing

Imports TORTERIO.HMap.Declarations
Imports TORTERIO.HMap.M_Declaration
Imports TORTERIO.HMap.Common.CommonTools
Imports TORTERIO.HMap.HMapVerkDB2

Partial Public Class HMapLoad

    Const AutoLoad As Boolean = True

    'Flow-/Steuervariable
    Private Shared pAppGlobal As AppGlobal
    Private Shared WithEvents pHMapPaletteSet As PaletteSet
    Private Shared pHMapMainUI As UC_HMapMainUI
    Private Shared pHMapDrawUI As UC_HMapDrawUI
    Private Shared pHMapAsciiInOutUI As UC_HMapAsciiInOut
    Private Shared pHMapConfigUI As UC_HMapConfig
    Private Shared pHMapDevEnvUI As UC_HMapDevEnv
    Private Shared pHMapAGMainUI As UC_HMapAGMainUI
    Private Shared pHMapValisUI As UC_ValisMain

    ''' <summary>
    ''' -1 means the product name has not been resolved yet. ProductDisplayName sets it to 0 or 1 on
    ''' first read, and AutografLoad forces it to 1.
    ''' </summary>
    Private Shared pProductNameIndex As Integer = -1
    Private Shared pHMapMainUI_PaletteName As String = "HMap"
    ''' <summary>
    ''' Shared initializers run in textual order, so this one reads ProductDisplayName after the
    ''' index is already -1. That resolves the index from My.Settings, which fixes the Draw page
    ''' name at type initialization; a later AutografLoad does not rename the page.
    ''' </summary>
    Private Shared pHMapDrawUI_PaletteName As String = ProductDisplayName & "Draw"
    Private Shared pHMapAsciiInOutUI_PaletteName As String = "AsciiInOut"
    ''' <summary>
    ''' Holds the position of the AsciiInOut page inside the palette set. It is -1 until the palette
    ''' set is built and is set from Count - 1 right after the page is added.
    ''' </summary>
    Friend Shared pHMapAsciiInOutUI_Index As Integer = -1
    Private Shared pHMapConfigUI_PaletteName As String = "Einstellungen"
    Private Shared pHMapDevEnvUI_PaletteName As String = "DevEnv"

    ''' <summary>
    ''' Stays True until Initialize finishes without errors. While it is True, the PaletteActivated
    ''' handler does not persist the active page, and after a failed start it stays True for good.
    ''' </summary>
    Friend Shared pIsInitializing As Boolean = True
    Private Shared pIsLoading As Boolean = False

    Private Shared pIsExiting As Boolean = False
    Private Shared pHMapValisUI_PaletteName As String = "Valis"

    ''' <summary>
    ''' Starts True so the first Initialize runs the check. Once it is False, the And-style guard
    ''' before the check keeps it False for the rest of the session.
    ''' </summary>
    Private Shared isRegistered As Boolean = True

    ''' <summary>
    ''' Resolves the index once and caches it. A False ModuleUse_Autograf gives index 0, and a True
    ''' one gives index 1, the second entry of ProductDisplayNamesList.
    ''' </summary>
    Friend Shared ReadOnly Property ProductDisplayName As String
        Get
            If pProductNameIndex < 0 Then
                pProductNameIndex = 0
                If My.Settings.ModuleUse_Autograf Then pProductNameIndex = 1
            End If
            Return ProductDisplayNamesList(pProductNameIndex)
        End Get
    End Property

    ''' <summary>
    '''  zugriff auf ContentControls (UserControls)
    ''' </summary>
    Public Shared ReadOnly Property HMapMainUI() As UC_HMapMainUI
        Get
            Return pHMapMainUI
        End Get
    End Property

    Public Shared ReadOnly Property HMapAsciiInOut() As UC_HMapAsciiInOut
        Get
            Return pHMapAsciiInOutUI
        End Get
    End Property
    Public Shared ReadOnly Property HMapDrawUI() As UC_HMapDrawUI
        Get
            Return pHMapDrawUI
        End Get
    End Property

    Public Shared ReadOnly Property isExiting As Boolean
        Get
            Return pIsExiting
        End Get
    End Property
    ''' <summary>
    ''' AutoCAD instantiates this IExtensionApplication when the assembly loads, calls Initialize at
    ''' that point and calls Terminate when it shuts down.
    ''' </summary>
    Public Class HMapInitialize
        Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

        Private Shared pPaletteSetEventHandlerActive As Boolean = False

        ''' <Summary>
        ''' Initialize HMap
        ''' </Summary>
        Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
            ' Remembers the message-log position, so MessagesErrOccured and MessagesShow below
            ' consider only messages added during this start.
            Dim pMsgLastID As Long = MessagesLastID()

            'Check if is registered

            Dim oFileInfo As New System.IO.FileInfo(Reflection.Assembly.GetExecutingAssembly.Location)
            Dim myModuleName As String = "HMap"
            Dim myModuleId As String = "5002"
            Dim myModuleVersion As String = My.Application.Info.Version.Major.ToString
            ' The release date is the assembly file's last write time as eight digits, year then
            ' month then day. It is passed with the module name, id and major version to the
            ' registration check.
            Dim myModuleRelDate As String = oFileInfo.LastWriteTime.ToString("yyyyMMdd")

            Dim AcadRegValueName As String = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current.MachineRegistryProductRootKey
            Dim AcadRegProductName As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\" & AcadRegValueName, "ProductName", "").ToString
            ' Joins the registry product name (empty if the value is absent) and the running
            ' AutoCAD version with "$$" between them, for the registration call.
            Dim AcadProductVersion As String = AcadRegProductName & "$$" & Autodesk.AutoCAD.ApplicationServices.Core.Application.Version.ToString

            Dim cptnam As String = My.Computer.Name

            ' The check passes on a machine-name pattern match or when TORTERIO_isregistered
            ' returns True. Because OrElse is used, a name match skips the registration call
            ' entirely.
            If isRegistered Then isRegistered = cptnam.ToUpper Like "*TORTERIO*MUSTERMANN*" OrElse TORTERIO_isregistered(myModuleName, myModuleId, myModuleVersion, myModuleRelDate, False, True, AcadProductVersion, False)

            If isRegistered Then

                ' Every later step talks to AutoCAD through this connection, so nothing else is
                ' set up when AcConnect fails.
                If TORTERIOAcadConn.TORTERIOAcConn.AcConnect Then
                    'Default Pfad
                    Dim AppPath As String = Reflection.Assembly.GetExecutingAssembly.Location
                    ' Three trailing segments are cut off the assembly path. For example,
                    ' C:\A\B\C\D\HMap.dll gives C:\A\B\C\D, then C:\A\B\C, and finally C:\A\B as
                    ' the apps path.
                    Dim sPath1 As String = Left(AppPath, AppPath.LastIndexOf("\"))
                    Dim sPath2 As String = Left(sPath1, sPath1.LastIndexOf("\"))
                    Dim TORTERIOAcadAppsPath As String = Left(sPath2, sPath2.LastIndexOf("\"))
                    ' The setting keeps a trailing backslash, while the support-path routine
                    ' receives the path without one.
                    My.Settings.TORTERIOAcadAppsPath = TORTERIOAcadAppsPath & "\"
                    InitializeValues_SupportPath(TORTERIOAcadAppsPath)

                    ' Each following step runs only if no error message has appeared since the
                    ' start of Initialize.
                    If Not MessagesErrOccured(pMsgLastID) Then AcSendMessage("Loading " & ProductDisplayName & "-Modules:", True, False, True)

                    If Not MessagesErrOccured(pMsgLastID) Then InitializeValues_UserInterface()

                Else
                    MessageAdd2("Could not initialize " & ProductDisplayName & " (TORTERIOAcConn)")
                End If

            Else
                MessageAdd2("Fehler bei Registrierung der " & ProductDisplayName & "-Lizenz" & vbNewLine _
                    & "Bitte kontaktieren Sie Beispiel Software GmbH (hotline@beispiel-software.example)",)
            End If
            ' On any error the collected messages are shown and an exception is thrown so AutoCAD
            ' reports the load as failed. The text tells a license failure apart from an
            ' initialization failure.
            If MessagesErrOccured(pMsgLastID) Then
                MessagesShow(pMsgLastID)
                If Not isRegistered Then
                    Throw New System.Exception("Fehler bei Registrierung der " & ProductDisplayName & "-Lizenz")
                Else
                    Throw New System.Exception("Fehler bei Initialisieren von " & ProductDisplayName)
                End If
            Else
                pIsInitializing = False
            End If


        End Sub

        ''' <summary>
        ''' Unload work is delegated to myFinalize, which the class also exposes as a shared method.
        ''' </summary>
        Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
            myFinalize()
        End Sub

        ''' <summary>
        ''' Each control is created only if its field is Nothing, so a repeated call reuses existing
        ''' instances. iLock counts the steps reached and appears as "Pos:" in the outer error
        ''' message. The AutoGraf branch adds an extra step, so a failure while creating
        ''' UC_HMapConfig reports Pos:9 with AutoGraf enabled and Pos:8 without it.
        ''' </summary>
        Public Shared Sub InitializeValues_UserInterface()
            Dim pMsgLastID As Long = MessagesLastID()

            'FIX für Fehler im DGM, i234327a, 17.10.2013
            Dim iLock As Integer = 0
            Try
                iLock += 1
                Try
                    ' Any exception from the Civil check counts as the module being unavailable
                    ' instead of aborting the UI build.
                    ModuleEnabled_DGM = HMapDGM.checkAeccApp(TORTERIOAcadConn.TORTERIOAcConn.AcadAppCOM)
                Catch ex As System.Exception
                    ModuleEnabled_DGM = False
                End Try

                iLock += 1
                ' DGMV2 is on if ModuleEnabled_DGM_BC is set, or if DGM is on and the main version
                ' is above "17", or is "17" with a minor version of at least "2". With main "17"
                ' and minor "1", it depends only on ModuleEnabled_DGM_BC.
                ModuleEnabled_DGMV2 = ModuleEnabled_DGM_BC OrElse (ModuleEnabled_DGM AndAlso (TORTERIOAcadConn.TORTERIOAcConn.AcadApp_VersionMain > "17" _
                                                                                             OrElse TORTERIOAcadConn.TORTERIOAcConn.AcadApp_VersionMain = "17" AndAlso TORTERIOAcadConn.TORTERIOAcConn.AcadApp_VersionMinor >= "2"))

                iLock += 1
                If pAppGlobal Is Nothing Then pAppGlobal = New AppGlobal()

                iLock += 1
                If pHMapMainUI Is Nothing Then pHMapMainUI = New UC_HMapMainUI()

                iLock += 1
                If pHMapDrawUI Is Nothing Then pHMapDrawUI = New UC_HMapDrawUI()

                iLock += 1
                If pHMapAsciiInOutUI Is Nothing Then pHMapAsciiInOutUI = New UC_HMapAsciiInOut()

                iLock += 1
                If ModuleEnable_AutoGraf Then
                    If pHMapAGMainUI Is Nothing Then pHMapAGMainUI = New UC_HMapAGMainUI
                    iLock += 1
                End If


                If ModuleEnable_Valis Then
                    If pHMapValisUI Is Nothing Then pHMapValisUI = New UC_ValisMain
                End If

                iLock += 1
                If pHMapConfigUI Is Nothing Then pHMapConfigUI = New UC_HMapConfig()

                iLock += 1
                If pHMapDevEnvUI Is Nothing Then pHMapDevEnvUI = New UC_HMapDevEnv()


                iLock += 1
                ' The palette set is built only once and has its own Try. A failure inside it is
                ' logged as a loading error, yet the "loaded" message after the block is still
                ' sent.
                If pHMapPaletteSet Is Nothing Then
                    Try
                        ' A fixed GUID lets AutoCAD restore this palette set's saved size and
                        ' position across sessions.
                        pHMapPaletteSet = New PaletteSet(ProductDisplayName, New Guid("81D757C4-502F-4d5e-9E75-AB199FEEF036"))
                        pHMapPaletteSet.MinimumSize = New Size(200, 500)
                        pHMapPaletteSet.Dock = DockSides.None
                        ' Below main version "18" the set floats with docking disabled. From "18"
                        ' on it may dock left or right and starts docked right.
                        If TORTERIOAcadConn.TORTERIOAcConn.AcadApp_VersionMain < "18" Then
                            pHMapPaletteSet.DockEnabled = DockSides.None
                        Else
                            pHMapPaletteSet.DockEnabled = DockSides.Left Or DockSides.Right
                            pHMapPaletteSet.Dock = DockSides.Right
                        End If
                        ' The width comes from the configuration control, so that page fits
                        ' without horizontal clipping.
                        pHMapPaletteSet.Size = New Size(pHMapConfigUI.Width, pHMapPaletteSet.Size.Height)

                        ' These controls receive the palette set before any page is added.
                        pHMapMainUI.setOwnCombos(pHMapPaletteSet)
                        pHMapAsciiInOutUI.setOwnCombos(pHMapPaletteSet)
                        pHMapConfigUI.setOwnCombos(pHMapPaletteSet)

                        ' Added first, so the AutoGraf page is the first tab when the module is
                        ' on.
                        If ModuleEnable_AutoGraf AndAlso pHMapAGMainUI IsNot Nothing Then
                            pHMapPaletteSet.Add(UC_HMapAGMainUI.PaletteName, pHMapAGMainUI)
                            AppGlobal.HMapAGMainUI = pHMapAGMainUI
                        End If

                        pHMapPaletteSet.Add(pHMapMainUI_PaletteName, pHMapMainUI)
                        ' The Draw page is added only when its own Initialize returns True.
                        If pHMapDrawUI.Initialize() Then pHMapPaletteSet.Add(pHMapDrawUI_PaletteName, pHMapDrawUI)

                        pHMapPaletteSet.Add(pHMapAsciiInOutUI_PaletteName, pHMapAsciiInOutUI)
                        ' Page order sets the index. With AutoGraf and Draw present, the pages are
                        ' AutoGraf 0, Main 1, Draw 2, AsciiInOut 3. With neither, Main is 0 and
                        ' AsciiInOut is 1.
                        pHMapAsciiInOutUI_Index = pHMapPaletteSet.Count - 1

                        ' The Valis control exists only if ModuleEnable_Valis was set above, so
                        ' this also skips the page when the module is off.
                        If pHMapValisUI IsNot Nothing Then pHMapPaletteSet.Add(pHMapValisUI_PaletteName, pHMapValisUI)

                        pHMapPaletteSet.Add(pHMapConfigUI_PaletteName, pHMapConfigUI)

                        pHMapPaletteSet.Add(pHMapDevEnvUI_PaletteName, pHMapDevEnvUI)

                        AppGlobal.HMapMainUI = pHMapMainUI

                        ' The flag guards against attaching the activation handler to the same set
                        ' a second time.
                        If Not pPaletteSetEventHandlerActive Then
                            AddHandler pHMapPaletteSet.PaletteActivated, AddressOf pHMapPaletteSet_PaletteActivated
                        End If

                    Catch ex As System.Exception
                        MessageAdd2(ProductDisplayName & " loading - Error", ex)
                    End Try
                    AcSendMessage(ProductDisplayName & " loaded", True, False, True)
                End If

            Catch ex As System.Exception
                MessageAdd2(ProductDisplayName & " loading - Error (Pos:" & iLock.ToString & ")", ex)

            End Try
        End Sub

        ''' <summary>
        ''' With Valis in use, activating the page named VALIS (case-insensitive) turns
        ''' AcadDocHandler events off, and activating any other page turns them back on. The page
        ''' name is then saved only for the AutoGraf, main and Valis pages, only outside
        ''' initializing and loading, and only when it differs from the stored value, so reselecting
        ''' the same page writes nothing.
        ''' </summary>
        Private Shared Sub pHMapPaletteSet_PaletteActivated(sender As Object, e As PaletteActivatedEventArgs)
            If My.Settings.ModuleUse_Valis Then
                If e.Activated.Name.ToUpper = "VALIS" Then
                    If AcadDocHandler.EnableEvents Then AcadDocHandler.EnableEvents = False
                Else
                    If Not AcadDocHandler.EnableEvents Then AcadDocHandler.EnableEvents = True
                End If
            End If

            If Not pIsInitializing AndAlso Not pIsLoading AndAlso e.Activated.Name <> My.Settings.HMapPaletteNameLastActivated Then

                Select Case e.Activated.Name
                    Case UC_HMapAGMainUI.PaletteName,
                        pHMapMainUI_PaletteName,
                        pHMapValisUI_PaletteName
                        My.Settings.HMapPaletteNameLastActivated = e.Activated.Name
                        My.Settings.Save()

                    Case Else
                End Select
            End If
        End Sub
        ''' <summary>
        ''' Adds the TORTERIOOoC/AcadSupport folder under the apps path to AutoCAD's support path if
        ''' that folder exists and is not already listed. Errors from the COM preferences are
        ''' ignored, so a failure leaves the path unchanged without stopping start-up.
        ''' </summary>
        Public Shared Sub InitializeValues_SupportPath(ByVal TORTERIOAcadAppsPath As String)

            Dim AcadSupportPath As String = My.Computer.FileSystem.CombinePath(TORTERIOAcadAppsPath, "TORTERIOOoC/AcadSupport")

            If My.Computer.FileSystem.DirectoryExists(AcadSupportPath) Then
                Try
                    Dim ioAcadApp As Autodesk.AutoCAD.Interop.AcadApplication = DirectCast(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, Autodesk.AutoCAD.Interop.AcadApplication)
                    Dim SupportPath As String = ioAcadApp.Preferences.Files.SupportPath
                    ' Wrapping both sides in semicolons and upper-casing them matches whole
                    ' entries only. For example, ";C:\X;D:\SUP;" contains ";D:\SUP;" but not
                    ' ";D:\SUP2;".
                    If Not (";" & SupportPath.ToUpper & ";").Contains(";" & AcadSupportPath.ToUpper & ";") Then
                        Dim SupportPath_New As String = SupportPath & ";" & AcadSupportPath
                        ioAcadApp.Preferences.Files.SupportPath = SupportPath_New
                    End If

                Catch ex As System.Exception

                End Try
            End If

        End Sub
        ''' <summary>
        ''' On Error Resume Next lets every step run even if an earlier one fails. Settings are
        ''' saved first, then external connections are closed, then the palette set is disposed
        ''' before the controls it hosted are finalized, and AcDisConnect comes last.
        ''' </summary>
        Public Shared Sub myFinalize()
            On Error Resume Next

            My.Settings.Save()

            HMapDGM.myFinalize()

            'Close VerkehrDB - Connection
            If UC_HMapConfig.HMapSettings_VerkehrDBInterface.HMapVerkDB_IsInstalled() Then
                HMapVerkDB.HMapVerkDBMain.myFinalize(True)
            End If

            If DBConn.LoginActive Then
                DBConn.doLogout()
            End If

            ' Closing, disposing and then clearing the field lets a repeat call skip this block,
            ' and lets a new UI initialization build a fresh set.
            If pHMapPaletteSet IsNot Nothing AndAlso Not pHMapPaletteSet.IsDisposed Then
                pHMapPaletteSet.Close()
                pHMapPaletteSet.Dispose()
                pHMapPaletteSet = Nothing
            End If

            If pHMapDevEnvUI IsNot Nothing AndAlso Not pHMapDevEnvUI.IsDisposed Then
                pHMapDevEnvUI.myFinalize()
                pHMapDevEnvUI = Nothing
            End If

            If pHMapConfigUI IsNot Nothing AndAlso Not pHMapConfigUI.IsDisposed Then
                pHMapConfigUI.myFinalize()
                pHMapConfigUI = Nothing
            End If

            If pHMapAsciiInOutUI IsNot Nothing AndAlso Not pHMapAsciiInOutUI.IsDisposed Then
                pHMapAsciiInOutUI.myFinalize()
                pHMapAsciiInOutUI = Nothing
            End If

            If pHMapMainUI IsNot Nothing AndAlso Not pHMapMainUI.IsDisposed Then
                pHMapMainUI.myFinalize()
                pHMapMainUI = Nothing
            End If

            If pHMapAGMainUI IsNot Nothing AndAlso Not pHMapAGMainUI.IsDisposed Then
                pHMapAGMainUI.myFinalize()
                pHMapAGMainUI = Nothing
            End If

            If pAppGlobal IsNot Nothing Then
                pAppGlobal.myFinalize()
                pAppGlobal = Nothing
            End If

            AcDisConnect()

            On Error GoTo 0

        End Sub

    End Class

    Partial Public Class HMapCommands

        ''' <summary>
        ''' The product-name index is forced to the AutoGraf entry before HMapLoad runs, so
        ''' ProductDisplayName returns the second list entry from then on.
        ''' </summary>
        <CommandMethod("AutografLoad", CommandFlags.UsePickSet Or CommandFlags.Redraw)>
        Public Shared Sub AutografLoad()
            pProductNameIndex = 1
            HMapLoad()
        End Sub
        <CommandMethod("AutografUnLoad")>
        Public Shared Sub AutografUnLoad()
            HMapUnLoad()
        End Sub

        <CommandMethod("AutografUnDock")>
        Public Shared Sub AutografUnDock()
            HMapUnDock()
        End Sub

        ''' <summary>
        ''' The Session flag runs the handler in the application context instead of a single
        ''' document's context.
        ''' </summary>
        <CommandMethod("AutografCommand", CommandFlags.UsePickSet Or CommandFlags.Session Or CommandFlags.Interruptible Or CommandFlags.NoBlockEditor)>
        Public Shared Sub AutografCommand()
            HMapCommand()
        End Sub

        ''' <summary>
        ''' Any exception becomes a message, and messages are shown only when new ones were added
        ''' during the command.
        ''' </summary>
        <CommandMethod("AG_BOESCH", CommandFlags.Session Or CommandFlags.Interruptible)>
        Public Shared Sub HMapAG_BOESCH()
            Dim pMsgLastID As Long = TORTERIOMessaging.MessagesLastID

            Try
                AppGlobal.createSigBoesch()
            Catch ex As System.Exception
                MessageAdd2("Unbekannter Fehler", ex)
            End Try

            If pMsgLastID < MessagesLastID() Then MessagesShow(pMsgLastID)
        End Sub

        Const createEEDfromRowData As Boolean = False

        Private Shared pEventHandler_ApplicationQuit_Active As Boolean = False


        ''' <summary>
        ''' Meant for transparent use inside another command. With no command in progress it does
        ''' nothing. The transaction is disposed in Finally on every path, including errors.
        ''' </summary>
        <CommandMethod("PN", CommandFlags.Transparent Or CommandFlags.NoPaperSpace Or CommandFlags.NoBlockEditor)>
        Public Shared Sub HMapAG_TransparentPoint2D()
            Dim doc As Document = Nothing
            Dim tr As Transaction = Nothing

            Try
                doc = Core.Application.DocumentManager.MdiActiveDocument

                If Not String.IsNullOrEmpty(doc.CommandInProgress) Then

                    tr = doc.Database.TransactionManager.StartTransaction

                    Dim pStrCoord As PromptResult = doc.Editor.GetString("Punktnummer: ")

                    If pStrCoord IsNot Nothing AndAlso pStrCoord.Status = PromptStatus.OK AndAlso Not String.IsNullOrEmpty(pStrCoord.StringResult) Then
                        Dim pnr As String = pStrCoord.StringResult
                        Dim HMapPointList As SortedList(Of String, HMapObjects.HMapBlock) = AppGlobal.getHMapPointsAsList(False)
                        If HMapPointList IsNot Nothing AndAlso HMapPointList.Count > 0 Then
                            Dim pnrSort As String = HMapObjects.HMapBlock.PnrToSortStr(pnr)
                            ' List keys are "TORTERIOKey_" plus the point number normalised by
                            ' PnrToSortStr, so a lookup must use the same normalisation.
                            If HMapPointList.ContainsKey("TORTERIOKey_" & pnrSort) Then
                                Dim p As HMapObjects.HMapBlock = HMapPointList("TORTERIOKey_" & pnrSort)
                                Dim pnt3d As New Point3d(p.PntX, p.PntY, p.PntZ)
                                ' The transform uses the inverse of the current UCS matrix,
                                ' mapping world coordinates into the user system, because typed
                                ' point input is read in the current UCS.
                                Dim pnt3dWCS As Point3d = pnt3d.TransformBy(doc.Editor.CurrentUserCoordinateSystem.Inverse)

                                ' Comma decimal separators are replaced so the command line parses
                                ' the numbers. For example, X 2500,25 and Y 100 are sent as
                                ' "2500.25,100" followed by Enter.
                                TORTERIOAcConn.AcSendCommand(pnt3dWCS.X.ToString.Replace(",", ".") & "," & pnt3dWCS.Y.ToString.Replace(",", ".") & vbCr)
                            Else
                                AcSendMessage("Punkt '" & pnr & "' in der Zeichnung nicht gefunden")
                            End If
                        Else
                            AcSendMessage("Keine HMapPunkte (mit Punktnummernattribut) in Zeichnung gefunden")
                        End If

                    Else
                    End If

                Else
                End If

            Catch ex As System.Exception
                AcSendMessage("Unbekannter Fehler: " & ex.Message)
            Finally
                If tr IsNot Nothing Then
                    tr.Dispose()
                    tr = Nothing
                End If
            End Try

        End Sub


        ''' <summary>
        ''' Works like PN but also sends Z, for example "2500.25,100,12.5", for prompts that expect
        ''' a 3D point.
        ''' </summary>
        <CommandMethod("PN3", CommandFlags.Transparent Or CommandFlags.NoPaperSpace Or CommandFlags.NoBlockEditor)>
        Public Shared Sub HMapAG_TransparentPoint3D()
            Dim doc As Document = Nothing
            Dim tr As Transaction = Nothing

            Try
                doc = Core.Application.DocumentManager.MdiActiveDocument

                If Not String.IsNullOrEmpty(doc.CommandInProgress) Then

                    tr = doc.Database.TransactionManager.StartTransaction

                    Dim pStrCoord As PromptResult = doc.Editor.GetString("Punktnummer: ")

                    If pStrCoord IsNot Nothing AndAlso pStrCoord.Status = PromptStatus.OK AndAlso Not String.IsNullOrEmpty(pStrCoord.StringResult) Then
                        Dim pnr As String = pStrCoord.StringResult
                        Dim HMapPointList As SortedList(Of String, HMapObjects.HMapBlock) = AppGlobal.getHMapPointsAsList(False)
                        If HMapPointList IsNot Nothing AndAlso HMapPointList.Count > 0 Then
                            Dim pnrSort As String = HMapObjects.HMapBlock.PnrToSortStr(pnr)
                            If HMapPointList.ContainsKey("TORTERIOKey_" & pnrSort) Then
                                Dim p As HMapObjects.HMapBlock = HMapPointList("TORTERIOKey_" & pnrSort)
                                Dim pnt3d As New Point3d(p.PntX, p.PntY, p.PntZ)
                                Dim pnt3dWCS As Point3d = pnt3d.TransformBy(doc.Editor.CurrentUserCoordinateSystem.Inverse)

                                TORTERIOAcConn.AcSendCommand(pnt3dWCS.X.ToString.Replace(",", ".") & "," & pnt3dWCS.Y.ToString.Replace(",", ".") & "," & pnt3dWCS.Z.ToString.Replace(",", ".") & vbCr)
                            Else
                                AcSendMessage("Punkt '" & pnr & "' in der Zeichnung nicht gefunden")
                            End If
                        Else
                            AcSendMessage("Keine HMapPunkte (mit Punktnummernattribut) in Zeichnung gefunden")
                        End If
                    Else
                    End If

                Else
                End If

            Catch ex As System.Exception
                AcSendMessage("Unbekannter Fehler: " & ex.Message)
            Finally
                If tr IsNot Nothing Then
                    tr.Dispose()
                    tr = Nothing
                End If
            End Try

        End Sub
        ''' <summary>
        ''' Updates block definitions only when there is an active document, the main UI exists and
        ''' AutoGraf is enabled; otherwise it silently does nothing. New messages are shown
        ''' afterwards.
        ''' </summary>
        <CommandMethod("Autograf_DwgUpdateBlocks", CommandFlags.UsePickSet Or CommandFlags.Redraw)>
        Public Shared Sub Autograf_DwgUpdateBlocks()
            Dim pMsgLastID As Long = TORTERIOMessaging.MessagesLastID
            If Core.Application.DocumentManager.MdiActiveDocument IsNot Nothing AndAlso pHMapMainUI IsNot Nothing AndAlso ModuleEnable_AutoGraf Then
                HMapClassesAG.updateBlockDefs(Core.Application.DocumentManager.MdiActiveDocument)

            End If
            If pMsgLastID < MessagesLastID() Then MessagesShow(pMsgLastID)
        End Sub


    End Class

End Class
