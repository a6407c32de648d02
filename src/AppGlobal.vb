' Holds the application-wide shared state of the HMap AutoCAD add-in: the main UI controls, the
' AutoCAD document handler, the drawing scale and the context in which HMap commands run. A
' command is run in two steps. HMapCommandStartFromInternal stores a method name and sends
' HMapCommand to AutoCAD. HMapCommandStartFromCommandLine then brackets that method between
' HMapCommandBeforeStart and HMapCommandAfterEnd, which share the saved layer, OSMODE, undo-mark
' flag and message ID. When the handler raises AcadDocChanged, the UIs are enabled or disabled and
' the drawing scale is loaded into the scale combo. Scale changes are written to the drawing
' properties, to the annotation scale or the DGM scale, and to AutoLISP variables.
Option Strict On
Option Explicit On

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports System.Runtime.InteropServices

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn

Imports TORTERIO.HMap.HMapValis

Imports TORTERIO.TORTERIOTools.TORTERIOMessaging


Partial Public Class AppGlobal
    'global interface
    ''' <summary>
    ''' Globales Nutzerinterface. Wird im Konstruktor von UC_HMapMainUI gesetzt.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared pHMapMainUI As UC_HMapMainUI
    Public Shared Property HMapMainUI As UC_HMapMainUI
        Get
            Return pHMapMainUI
        End Get
        Set(value As UC_HMapMainUI)
            pHMapMainUI = value
        End Set
    End Property

    ''' <summary>
    ''' Single instance that HMapCommandStartFromCommandLine invokes the stored command name on. It
    ''' is set by the constructor and cleared by myFinalize.
    ''' </summary>
    Private Shared pAppGlobal As AppGlobal
    Private Shared pHMapForm_ScaleListEdit As F_HMapScaleListEdit
    ''' <summary>
    ''' AppGlobal wird als einzig richtige Instanz vom Konstruktor gesetzt.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Prepares the scale list form before this instance becomes the target for late-bound
        ' command calls.
        F_HMapScaleListEdit.initFormObj(True)
        pAppGlobal = Me
    End Sub

    ''' <summary>
    ''' Releases the shared state so a later session starts empty. Each symbol collection is cleared
    ''' before it is dropped. Setting AcadDocHandler to Nothing goes through the property setter,
    ''' which calls the old handler's myFinalize.
    ''' </summary>
    Public Sub myFinalize()
        pAppGlobal = Nothing
        If HMapSymbols.HMapBlockInfos IsNot Nothing Then
            HMapSymbols.HMapBlockInfos.Clear()
            HMapSymbols.HMapBlockInfos = Nothing
        End If
        If HMapSymbols.HMapBlockProperties IsNot Nothing Then
            HMapSymbols.HMapBlockProperties.Clear()
            HMapSymbols.HMapBlockProperties = Nothing
        End If
        If HMapSymbols.HMapBlockGroups IsNot Nothing Then
            HMapSymbols.HMapBlockGroups.Clear()
            HMapSymbols.HMapBlockGroups = Nothing
        End If
        ' The Verk block collection is finalized only when that module reports itself installed
        ' and the collection exists.
        If HMapVerkDB.HMapVerkConfig.IsInstalled() Then
            If HMapVerkDB.HMapVerkConfig.VerkBlockColl IsNot Nothing Then
                HMapVerkDB.HMapVerkConfig.VerkBlockCollFinalize()
            End If
        End If

        F_HMapScaleListEdit.myFinalize()
        AcadDocHandler = Nothing
        pHMapMainUI = Nothing
        pHMapAGMainUI = Nothing
    End Sub

    Public Shared Function HMapDirName(ByVal DirName As String) As String
        ' The prefix test is case-insensitive because the name is upper-cased. Names without the
        ' prefix are returned unchanged.
        If DirName.ToUpper.StartsWith("<ISHACADAPPSPATH>") Then
            ' When the configured path already ends in a backslash, the cut starts one character
            ' later, so the character after the cut point is dropped rather than appended.
            If My.Settings.TORTERIOAcadAppsPath.EndsWith("\") Then
                Return My.Settings.TORTERIOAcadAppsPath & Mid(DirName, ("<TORTERIOAcadAppsBase>").Length + 2)
            Else
                Return My.Settings.TORTERIOAcadAppsPath & Mid(DirName, ("<TORTERIOAcadAppsBase>").Length + 1)
            End If
        Else
            Return DirName
        End If
    End Function
    ''' <summary>
    ''' File names go through the same placeholder expansion as directory names.
    ''' </summary>
    Public Shared Function HMapFileName(ByVal FileName As String) As String
        Return HMapDirName(FileName)
    End Function

    ''' <summary>
    ''' Drawing user name filled by getDwgHMapProperties.
    ''' </summary>
    Private Shared pHMapDWGUser As String = ""
    ''' <summary>
    ''' Name of the AppGlobal method to run. It is set by HMapCommandStartFromInternal and is later
    ''' called by name in HMapCommandStartFromCommandLine, so it must match a parameterless public
    ''' method of this class.
    ''' </summary>
    Private Shared pHMapLastCommand As String = ""
    ''' <summary>
    ''' Does not run the method itself. It only stores the name and queues the AutoCAD command
    ''' HMapCommand, and only when a handler and document exist and the editor is idle. Otherwise it
    ''' reports the reason in a message box, or to the message log for an empty name.
    ''' </summary>
    Public Shared Function HMapCommandStartFromInternal(ByVal HMapFunctionName As String) As Boolean
        Dim ret As Boolean = False

        If pAcadDocHandler IsNot Nothing Then
            If pAcadDocHandler.AcadDoc IsNot Nothing Then
                If pAcadDocHandler.AcadDocED.IsQuiescent Then
                    If HMapFunctionName IsNot Nothing AndAlso HMapFunctionName.Length > 0 Then
                        pHMapLastCommand = HMapFunctionName
                        ' The trailing carriage return submits the command as if Enter had been
                        ' pressed.
                        TORTERIOAcConn.AcSendCommand("HMapCommand" & vbCr)   'start HMapCommand
                    Else
                        TORTERIOMessaging.MessageAdd("Kein gültiger Befehl '" & HMapFunctionName & "'", "TORTERIO.HMap.AppGlobal.HMapCommandStart")
                    End If
                Else
                    MsgBox("AutoCAD-Befehl ist aktiv")
                End If
            Else
                MsgBox("HMap-AutoCAD Handler nicht initialisiert (AcadDoc)")
            End If
        Else
            MsgBox("HMap-AutoCAD Handler nicht initialisiert")
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Makes the same three checks as HMapCommandStartFromInternal without queuing anything. It
    ''' returns True only when the handler, its document and an idle editor are all present.
    ''' </summary>
    Public Shared Function HMapCommandCanStart() As Boolean
        Dim ret As Boolean = False

        If pAcadDocHandler IsNot Nothing Then
            If pAcadDocHandler.AcadDoc IsNot Nothing Then
                If pAcadDocHandler.AcadDocED.IsQuiescent Then
                    ret = True
                Else
                    MsgBox("AutoCAD-Befehl ist aktiv")
                End If
            Else
                MsgBox("HMap-AutoCAD Handler nicht initialisiert (AcadDoc)")
            End If
        Else
            MsgBox("HMap-AutoCAD Handler nicht initialisiert")
        End If
        Return ret
    End Function

    ''' <summary>
    ''' State saved by HMapCommandBeforeStart and restored by HMapCommandAfterEnd. pAcadSave_UndoSet
    ''' records whether an undo mark is open, so it is closed exactly once.
    ''' </summary>
    Friend Shared pAcadSave_CurrentLayer As String = ""
    Private Shared pAcadSave_Osnap As Integer = 0
    Private Shared pAcadSave_UndoSet As Boolean = False
    ''' <summary>
    ''' Highest message ID at command start. HMapCommandAfterEnd shows only the messages added after
    ''' it.
    ''' </summary>
    Private Shared pLastErrID As Long
    Public Shared Function HMapCommandStartFromCommandLine() As Boolean
        Dim ret As Boolean
        If HMapCommandBeforeStart() Then
            Try
                Try
                    ' Late-bound call on the single instance with no arguments. An unknown name or
                    ' a failure inside the method is logged here instead of reaching AutoCAD.
                    CallByName(pAppGlobal, pHMapLastCommand, CallType.Method, Nothing)
                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Befehlsaufruf fehlgeschlagen", ex)
                End Try
            Finally
                ' Runs in Finally, so layer, OSMODE and the undo mark are restored even when the
                ' called method throws.
                HMapCommandAfterEnd()
            End Try
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Opens an undo group and saves the editing context. It returns False, closing any undo mark
    ''' it opened, when the document is missing, when no command name is stored, or when the editor
    ''' is not running HMapCommand. NoCommand skips the last two checks. Any exception, including a
    ''' missing handler, is logged and yields False.
    ''' </summary>
    Public Shared Function HMapCommandBeforeStart(Optional ByVal NoCommand As Boolean = False) As Boolean
        Dim ok As Boolean = True
        pAcadSave_UndoSet = False
        Try
            If ok AndAlso pAcadDocHandler.AcadDoc Is Nothing Then
                ok = False
            End If
            pAcadDocHandler.AcadDocCOM.StartUndoMark()
            pAcadSave_UndoSet = True
            If ok AndAlso Not NoCommand _
                    AndAlso (pHMapLastCommand Is Nothing OrElse pHMapLastCommand.Length = 0) Then
                ok = False
            End If

            ' A command must be in progress and it must be HMapCommand, compared
            ' case-insensitively. An idle editor therefore means the call did not come from the
            ' queued command.
            If ok AndAlso Not NoCommand _
                    AndAlso (pAcadDocHandler.AcadDocED.IsQuiescent OrElse pAcadDocHandler.AcadDoc.CommandInProgress.ToUpper <> "HMapCommand".ToUpper()) Then
                ok = False
            End If

            If ok Then
                pAcadSave_CurrentLayer = pAcadDocHandler.AcadDocCOM.ActiveLayer.Name
                ' OSMODE is read as an integer bit set so that HMapCommandAfterEnd can compare and
                ' restore it.
                pAcadSave_Osnap = CType(pAcadDocHandler.AcadDocCOM.GetVariable("OSMODE"), Integer)
                TORTERIOAcConn.AcSetFocus()
                ' Taken last, so that only messages raised during the command count as new.
                pLastErrID = TORTERIOTools.TORTERIOMessaging.MessagesLastID()
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler von Command-Start", "TORTERIO.HMap.AppGlobal.HMapCommandBeforeStart", ex)
            ok = False
        End Try
        ' The undo mark is closed here only on failure. On success it stays open until
        ' HMapCommandAfterEnd.
        If Not ok AndAlso pAcadSave_UndoSet Then
            pAcadDocHandler.AcadDocCOM.EndUndoMark()
            pAcadSave_UndoSet = False
        End If
        Return ok
    End Function
    ''' <summary>
    ''' Restores the layer and OSMODE that the command may have changed, closes the undo group and
    ''' shows new messages. Restore errors are logged and return False. The undo mark is still
    ''' closed because that step sits in Finally.
    ''' </summary>
    Public Shared Function HMapCommandAfterEnd() As Boolean
        Dim ok As Boolean = True
        Try
            Try
                Dim newLayer As String = pAcadDocHandler.AcadDocCOM.ActiveLayer.Name
                If newLayer <> pAcadSave_CurrentLayer Then
                    ' The saved layer is looked up by name. If the command deleted it, Item throws
                    ' and the failure is logged.
                    pAcadDocHandler.AcadDocCOM.ActiveLayer = pAcadDocHandler.AcadDocCOM.Layers.Item(pAcadSave_CurrentLayer)
                End If
                Dim newOsnap As Integer = CType(pAcadDocHandler.AcadDocCOM.GetVariable("OSMODE"), System.Int32)
                If newOsnap <> pAcadSave_Osnap Then
                    pAcadDocHandler.AcadDocCOM.SetVariable("OSMODE", pAcadSave_Osnap)
                End If
                TORTERIOAcConn.AcSetFocus()
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler von Command-End", "TORTERIO.HMap.AppGlobal.HMapCommandAfterEnd", ex)
                ok = False
            End Try
        Finally
            If pAcadSave_UndoSet Then
                Call pAcadDocHandler.AcadDocCOM.EndUndoMark()
                pAcadSave_UndoSet = False
            End If
        End Try
        ' For example, if pLastErrID was 12 and the command logged two messages, the last ID is 14
        ' and the messages after 12 are displayed.
        If TORTERIOTools.TORTERIOMessaging.MessagesLastID > pLastErrID Then
            TORTERIOTools.TORTERIOMessaging.MessagesShow(pLastErrID)
        End If
        Return ok
    End Function

    ''' <summary>
    ''' Runs saveAcadSelectionProperties inside the same Before and After bracket as normal
    ''' commands, so its edits share one undo group and the layer and snap state are restored
    ''' afterwards.
    ''' </summary>
    Public Shared Function HMapUpdateStartFromCommandLine() As Boolean
        If HMapCommandBeforeStart() Then
            Try
                If pAcadDocHandler IsNot Nothing Then
                    If pAcadDocHandler.AcadDoc IsNot Nothing Then
                        If pAcadDocHandler.AcadDocED.IsQuiescent Then
                            saveAcadSelectionProperties()
                        Else
                            MsgBox("AutoCAD-Befehl ist aktiv")
                        End If
                    Else
                        MsgBox("HMap-AutoCAD Handler nicht initialisiert (AcadDoc)")
                    End If
                Else
                    MsgBox("HMap-AutoCAD Handler nicht initialisiert")
                End If
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Befehlsaufruf fehlgeschlagen", "TORTERIO.HMap.AppGlobal.HMapUpdateStartFromCommandLine", ex)
            Finally
                HMapCommandAfterEnd()
            End Try

        End If
    End Function


    ''' <summary>
    ''' Declared WithEvents so that the handler's AcadDocChanged event reaches
    ''' pAcadDocHandler_AcadDocChanged.
    ''' </summary>
    Private Shared WithEvents pAcadDocHandler As AcadDocHandler
    Public Shared Property AcadDocHandler As AcadDocHandler
        Get
            Return pAcadDocHandler
        End Get
        Set(value As AcadDocHandler)
            ' Only a change to Nothing finalizes the old handler. Assigning a new handler over an
            ' existing one does not.
            If value Is Nothing AndAlso pAcadDocHandler IsNot Nothing Then
                pAcadDocHandler.myFinalize()
            End If
            pAcadDocHandler = value
            If value IsNot Nothing Then
                ' Refreshes the UI for the new handler's document straight away rather than
                ' waiting for its first event.
                pAcadDocHandler_AcadDocChanged()
            End If
        End Set
    End Property

    '  neuen AcadDocHandler
    ' => nach finalize muss AcadDocHandler auf Nothing gesetzt werden
    ' => Rueckgabe auf VBA unkritisch

    Private Shared pHMapAGMainUI As UC_HMapAGMainUI
    Public Shared Property HMapAGMainUI As UC_HMapAGMainUI
        Get
            Return pHMapAGMainUI
        End Get
        Set(value As UC_HMapAGMainUI)
            pHMapAGMainUI = value
        End Set
    End Property
    ''' <summary>
    ''' pHMapMainUI is used without a null check, so the main UI must be set before any handler is
    ''' assigned. The optional AG UI is touched only when present.
    ''' </summary>
    Private Shared Sub pAcadDocHandler_AcadDocChanged() Handles pAcadDocHandler.AcadDocChanged
        If pAcadDocHandler.AcadDoc Is Nothing Then
            pHMapMainUI.Enabled = False
            If pHMapAGMainUI IsNot Nothing Then
                pHMapAGMainUI.Enabled = False
            End If
        Else
            pHMapMainUI.Enabled = True
            If pHMapAGMainUI IsNot Nothing Then
                pHMapAGMainUI.Enabled = True
            End If
            ' Stays True only while the scale combo is being filled and selected from the drawing.
            ' Code that reads it can tell these changes apart from user input.
            pAcadDocChangeActive = True
            Dim dwgMS As Double = getDwgScale()
            Call UC_HMapMainUI.setScaleComboContent(HMapLoad.HMapMainUI.COMB_DWGProperties_MassStab)
            Dim MSFound As Boolean = False
            For ind As Integer = 0 To HMapMainUI.COMB_DWGProperties_MassStab.Items.Count - 1
                ' Val reads the leading number of each item's text. For example, an item "1000"
                ' matches a drawing scale of 1000, and the first match is selected.
                If Val(HMapMainUI.COMB_DWGProperties_MassStab.Items(ind).ToString) = dwgMS Then
                    HMapMainUI.COMB_DWGProperties_MassStab.SelectedItem = HMapMainUI.COMB_DWGProperties_MassStab.Items(ind)
                    MSFound = True
                    Exit For
                End If
            Next
            If Not MSFound Then
                ' A scale with no matching list entry, such as 750, is shown as the text "750". A
                ' scale of zero or below leaves the combo empty.
                If dwgMS > 0 Then
                    HMapMainUI.COMB_DWGProperties_MassStab.Text = dwgMS.ToString
                Else
                    HMapMainUI.COMB_DWGProperties_MassStab.SelectedItem = Nothing
                    HMapMainUI.COMB_DWGProperties_MassStab.Text = ""
                End If
            End If
            pAcadDocChangeActive = False
        End If

        ' Any property-grid selection belongs to the previous document, so it is dropped on every
        ' change.
        HMapSelection.PGSelectedObjects = Nothing
        If ModuleEnable_Valis Then
            VApplication.DocActivationChanged(pAcadDocHandler.AcadDoc)
        End If
    End Sub

    ''' <summary>
    ''' Current drawing scale, defaulting to 1000 until getDwgScale or setDwgScale updates it.
    ''' </summary>
    Public Shared HMapDWGMassstab As Double = 1000
    Public Shared pAcadDocChangeActive As Boolean = False
    Private Shared pLastTeilungNr As Integer = 1

    ''' <summary>
    ''' Reads the stored HMap properties of the drawing through the handler into the shared fields.
    ''' It then returns the scale field, which also refreshes the user name and the active
    ''' annotation scale settings as a side effect.
    ''' </summary>
    Public Shared Function getDwgScale() As Double
        pAcadDocHandler.getDwgHMapProperties(HMapDWGMassstab, pHMapDWGUser, F_HMapScaleListEdit.HMapAnnoScaleNamesActive, F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive)
        Return HMapDWGMassstab
    End Function

    ''' <summary>
    ''' Triggers the same property read as getDwgScale, but returns the active annotation scale
    ''' names.
    ''' </summary>
    Public Shared Function getHMapAnnoScaleNamesActive() As String()
        pAcadDocHandler.getDwgHMapProperties(HMapDWGMassstab, pHMapDWGUser, F_HMapScaleListEdit.HMapAnnoScaleNamesActive, F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive)
        Return F_HMapScaleListEdit.HMapAnnoScaleNamesActive
    End Function

    ''' <summary>
    ''' Returns True on success. Stores the current HMapDWGMassstab and
    ''' the Windows user name with the given annotation scales; the scale itself is not changed.
    ''' </summary>
    Public Shared Function setDwgScale(ByVal activeHMapAnnoScaleNames() As String, ByVal HMapAnnoScalesEnabled As Boolean) As Boolean
        ' Any exception from the handler is swallowed and reported only as False.
        Dim ok As Boolean = True
        Try
            pAcadDocHandler.setDwgHMapProperties(HMapDWGMassstab, System.Environment.UserName, activeHMapAnnoScaleNames, HMapAnnoScalesEnabled)
        Catch ex As Exception
            ok = False
        End Try
        Return ok
    End Function
    ''' <summary>
    ''' Stores the new scale in the drawing properties together with the current annotation
    ''' settings. It then sets either the DGM scale or the current annotation scale, and finally
    ''' updates the shared field and the Lisp variables. An exception before the field update leaves
    ''' HMapDWGMassstab unchanged and returns False.
    ''' </summary>
    Public Shared Function setDwgScale(ByVal HMapDwgScale As Double) As Boolean
        Dim ok As Boolean = True
        Try
            pAcadDocHandler.setDwgHMapProperties(HMapDwgScale, System.Environment.UserName, F_HMapScaleListEdit.HMapAnnoScaleNamesActive, F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive)

            If DGMFunctionsEnabled() Then
                HMapDGM.setAecDwgScale(pAcadDocHandler.AcadDoc, HMapDwgScale)        '###DGM
            Else
                'seit 11.2017
                'Substitution AnnoScale
                Dim dl As DocumentLock = Nothing
                Try
                    ' The database change needs a lock on the active MDI document. Errors in this
                    ' step are ignored, so the scale is still recorded afterwards.
                    dl = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.LockDocument()
                    F_HMapScaleListEdit.setCurrentAnnoScale(pAcadDocHandler.AcadDocDB, HMapDwgScale.ToString)
                Catch ex As Exception
                Finally
                    If dl IsNot Nothing Then
                        ' Disposing the lock releases it, and this happens whether or not
                        ' setCurrentAnnoScale threw.
                        dl.Dispose()
                        dl = Nothing
                    End If
                End Try
            End If
            HMapDWGMassstab = HMapDwgScale
            setVlxSettings(HMapDwgScale)
        Catch ex As Exception
            ok = False
        End Try
        Return ok
    End Function

    ''' <summary>
    ''' Sends the symbol layer and block names from the settings to the ADR_HMAP_Setup_GST and
    ''' ADR_HMAP_Setup_HEKT Lisp functions, then sets the scale variables. Each setting is wrapped
    ''' in double quotes, and the Hekt symbol names get the prefix /HMap/Symb/.
    ''' </summary>
    Public Shared Function setVlxSettings(ByVal NewDwgScale As Double) As Boolean
        Dim ok As Boolean = True
        Dim acadApp As IAcadApplication = pAcadDocHandler.AcadAppCOM
        Dim cmd As String = ""
        '(ADR_HMAP_Setup_GST HMap_Gnr HMap_Eigentuemer HMap_SymbName_Gnr1zeilig HMap_SymbName_Gnr2zeilig HMap_SymbName_Gnr1zeiligGK HMap_SymbName_Gnr2zeiligGK )
        '(ADR_HMAP_Setup_HEKT HMap_Gnr HMap_Eigentuemer HMap_SymbName_Gnr1zeilig HMap_SymbName_Gnr2zeilig HMap_SymbName_Gnr1zeiligGK HMap_SymbName_Gnr2zeiligGK )

        If AcadDocHandler IsNot Nothing AndAlso Not AcadDocHandler.AcadIsQuiescent Then
            Try
                Dim cmdGst As String = ""
                cmdGst = "(ADR_HMAP_Setup_GST "
                cmdGst &= " """ & My.Settings.HMapSymbLayer_Gnr & """ "
                cmdGst &= " """ & My.Settings.HMapSymbLayer_Eigentuemer & """ "
                cmdGst &= " """ & My.Settings.HMapSymbName_Gnr1zeilig & """ "
                cmdGst &= " """ & My.Settings.HMapSymbName_Gnr2zeilig & """ "
                cmdGst &= " """ & My.Settings.HMapSymbName_Gnr1zeiligGK & """ "
                cmdGst &= " """ & My.Settings.HMapSymbName_Gnr2zeiligGK & """ "
                cmdGst &= ")"
                Dim cmdHekt As String = ""
                cmdHekt = "(ADR_HMAP_Setup_HEKT "
                cmdHekt &= " """ & My.Settings.HMapSymbLayer_HektMark & """ "
                cmdHekt &= " """ & My.Settings.HMapSymbLayer_HektText & """ "
                cmdHekt &= " ""/HMap/Symb/" & My.Settings.HMapSymbName_HektMark & """ "
                cmdHekt &= " ""/HMap/Symb/" & My.Settings.HMapSymbName_HektText & """ "
                cmdHekt &= ")"
                cmd = "(defun S::Startup() " & cmdGst & cmdHekt & "(princ ""\nHMapSetVar finished\n""))"
                Call TORTERIOAcadLisp.LispEval(acadApp, cmd)
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Einstellen der Grundstücksblock-/-Layerinformationen", "TORTERIO.HMap.AppGlobal.setVlxSettings", ex)
                ok = False
            End Try
        Else
            ' When AutoCAD is idle, each setup call is evaluated directly in its own Try. A
            ' failing GST call does not stop the HEKT call, but it does set the return value to
            ' False.
            Dim gstError As Boolean = False
            Try
                cmd = "(ADR_HMAP_Setup_GST "
                cmd &= " """ & My.Settings.HMapSymbLayer_Gnr & """ "
                cmd &= " """ & My.Settings.HMapSymbLayer_Eigentuemer & """ "
                cmd &= " """ & My.Settings.HMapSymbName_Gnr1zeilig & """ "
                cmd &= " """ & My.Settings.HMapSymbName_Gnr2zeilig & """ "
                cmd &= " """ & My.Settings.HMapSymbName_Gnr1zeiligGK & """ "
                cmd &= " """ & My.Settings.HMapSymbName_Gnr2zeiligGK & """ "
                cmd &= ")"
                'neu 07.09.2011
                'nach lisp versenden
                Call TORTERIOAcadLisp.LispEval(acadApp, cmd)
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Einstellen der Grundstücksblock-/-Layerinformationen", "TORTERIO.HMap.AppGlobal.setVlxSettings", ex)
                gstError = True
                ok = False
            End Try

            Try
                cmd = "(ADR_HMAP_Setup_HEKT "
                cmd &= " """ & My.Settings.HMapSymbLayer_HektMark & """ "
                cmd &= " """ & My.Settings.HMapSymbLayer_HektText & """ "
                cmd &= " ""/HMap/Symb/" & My.Settings.HMapSymbName_HektMark & """ "
                cmd &= " ""/HMap/Symb/" & My.Settings.HMapSymbName_HektText & """ "
                cmd &= ")"
                'neu 07.09.2011
                'nach lisp versenden
                Call TORTERIOAcadLisp.LispEval(acadApp, cmd)
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Einstellen der Hektarnetzblock-/-Layerinformationen", "TORTERIO.HMap.AppGlobal.setVlxSettings", ex)
                gstError = True
                ok = False
            End Try

            If Not gstError Then
                Try
                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Einstellen der Grundstücksblock-/Hektarnetzblock-/-Layerinformationen", "TORTERIO.HMap.AppGlobal.setVlxSettings", ex)
                    ok = False
                End Try
            End If
        End If
        Try
            ' A scale of zero or below leaves the Lisp variables untouched, and errors here do not
            ' affect the result.
            If NewDwgScale > 0 Then
                ' Commas are replaced because Lisp needs a decimal point. For example, 2500 gives
                ' HMapDwgScale 2500, and HMapDwgScaleDiv 2.5 becomes 2.5 even where the locale
                ' prints "2,5".
                cmd = "(setq HMapDwgScale " & NewDwgScale.ToString.Replace(",", ".") & ")"
                Call TORTERIOAcadLisp.LispEval(acadApp, cmd)
                cmd = "(setq HMapDwgScaleDiv " & (NewDwgScale / 1000).ToString.Replace(",", ".") & ")"
                Call TORTERIOAcadLisp.LispEval(acadApp, cmd)
            End If
        Catch ex As Exception
        End Try

        Return ok
    End Function

    ''' <summary>
    ''' Lists the object types of the new selection in the main UI combo. An empty or missing
    ''' selection clears the combo and drops the property-grid objects.
    ''' </summary>
    Public Shared Sub AcadSelectionChanged(ByVal HMapObjectsSelected As HMapSelection)
        HMapMainUI.COMB_HMapProperties_SelectedObjects.Items.Clear()
        If HMapObjectsSelected IsNot Nothing AndAlso HMapObjectsSelected.Count() > 0 Then
            Dim list As List(Of String) = HMapObjectsSelected.getObjectTypesList
            pHMapMainUI.COMB_HMapProperties_SelectedObjects.Items.AddRange(list.ToArray)
            If pHMapMainUI.COMB_HMapProperties_SelectedObjects.Items.Count > 0 Then
                ' For exactly three types where the second contains BLÖCK and the third contains
                ' PROFIL (upper-cased Like patterns), the second entry is preselected. In every
                ' other case the first entry is preselected.
                If list.Count = 3 _
                        AndAlso list(1).ToUpper Like "*BLÖCK*" _
                        AndAlso list(2).ToUpper Like "*PROFIL*" Then
                    pHMapMainUI.COMB_HMapProperties_SelectedObjects.SelectedItem = pHMapMainUI.COMB_HMapProperties_SelectedObjects.Items(1)
                Else
                    pHMapMainUI.COMB_HMapProperties_SelectedObjects.SelectedItem = pHMapMainUI.COMB_HMapProperties_SelectedObjects.Items(0)
                End If
            End If
        Else
            HMapSelection.PGSelectedObjects = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Per-instance option, True by default, read by code that draws Verkehr reference lines.
    ''' </summary>
    Friend pZuweisenVerkehr_VerweisLinieDraw_Selectmanually As Boolean = True
End Class
