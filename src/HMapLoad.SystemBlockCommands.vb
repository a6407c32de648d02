' Registers the HMap add-in's AutoCAD commands and two LISP functions. Many of them only hand off
' to shared helpers such as AppGlobal and BlockRotateTools. The load command builds or reuses the
' palette set, shows it, hooks application quit once and creates a new document event handler; the
' unload command clears that handler before finalizing. The commands that edit the drawing here
' record the last message ID, lock the active document, work inside a transaction, and dispose the
' transaction before the lock in Finally. Afterwards they show only the messages added since the
' recorded ID. Shared state read across these commands includes isRegistered, the pHMap* fields
' and the AcadDocHandler event switch.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Partial Public Class HMapLoad

#Region "HMapCommands"

    Partial Public Class HMapCommands

#Region "HMapCommands (Parts)"


#Region "Partial Commands"

#Region "System"

        ''' <summary>
        ''' Loads and shows the user interface. When isRegistered is False, the only effect is
        ''' setting pIsLoading and clearing it again.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapLoad", Autodesk.AutoCAD.Runtime.CommandFlags.UsePickSet + Autodesk.AutoCAD.Runtime.CommandFlags.Redraw)>
        Public Shared Sub HMapLoad()
            '----------------
            'Initialize HMap
            '----------------
            Dim msgID As Long = 0
            ' Declared at method level because the bare "Catch ex" below reuses this variable
            ' instead of declaring its own.
            Dim ex As System.Exception

            ' Marks the span of the load command and is cleared at the end of the method.
            pIsLoading = True
            If isRegistered Then

                'letzter Message to aktuellem Befehl
                msgID = MessagesLastID(MsgTypes.All)

                '----------------------------
                'Start Initialization if not initialized
                '----------------------------
                If pHMapPaletteSet Is Nothing Then
                    ' Runs only when no palette set exists yet, so a repeated HMapLoad reuses the
                    ' existing palettes instead of rebuilding them.
                    HMapInitialize.InitializeValues_UserInterface()
                End If

                '----------------------------
                'Start UserInterface 
                '----------------------------
                If (pHMapPaletteSet IsNot Nothing) AndAlso (Not pHMapPaletteSet.IsDisposed) Then
                    ' Any exception in this block skips every later step in it: if
                    ' ShowPreviewImage throws, neither the quit handler nor the document handler
                    ' is set up.
                    Try
                        ' Activates the first palette by default; the loop further down may switch
                        ' to the palette remembered in the user settings.
                        pHMapPaletteSet.Activate(0)
                        pHMapPaletteSet.Visible = True
                        If pHMapPaletteSet.Dock Then
                            ' Only a docked palette set is changed: when the main version is below
                            ' "18", docking is switched off and the set floats at screen position
                            ' 100,100.
                            If (TORTERIOAcConn.AcadApp_VersionMain < "18") Then
                                pHMapPaletteSet.DockEnabled = False
                                pHMapPaletteSet.Dock = Autodesk.AutoCAD.Windows.DockSides.None
                                pHMapPaletteSet.Location = New System.Drawing.Point(100, 100)
                            End If
                        End If

                        '----------------------------
                        'Show PreviewImage
                        '----------------------------
                        pHMapMainUI.ShowPreviewImage()

                        '----------------------------
                        'EventHandling Loading
                        '----------------------------
                        If Not pEventHandler_ApplicationQuit_Active Then
                            ' The flag makes sure BeginQuit is subscribed only once, even when
                            ' HMapLoad is run several times in a session.
                            AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.BeginQuit, AddressOf BeginQuit
                            pEventHandler_ApplicationQuit_Active = True
                        End If
                        Dim docCollection As DocumentCollection = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager
                        ' A new handler for the document collection is created on every successful
                        ' load and replaces whatever instance was stored before.
                        AppGlobal.AcadDocHandler = New AcadDocHandler(docCollection)

                        'check if last palette to be shown must be activated (activate after reload)
                        If (Not String.IsNullOrEmpty(My.Settings.HMapPaletteNameLastActivated)) Then
                            ' Looks for the remembered palette by name; the first match is
                            ' activated. With no match, palette 0 from above stays active.
                            For i As Int32 = 0 To pHMapPaletteSet.Count - 1
                                If (pHMapPaletteSet.Item(i).Name = My.Settings.HMapPaletteNameLastActivated) Then
                                    pHMapPaletteSet.Activate(i)
                                    Exit For
                                End If
                            Next
                        End If
                    Catch ex
                        ' Queued with the triggering exception; it is shown below only if
                        ' MessagesErrOccured reports an error since msgID.
                        MessageAdd2("UserInterface could not be activated", ex, MsgTypes.All, False, Nothing)
                    End Try
                Else
                    ' Reached when initialization left the palette set Nothing or it has already
                    ' been disposed.
                    MessageAdd2("UserInterface not initialized", Nothing, MsgTypes.All, False, Nothing)
                End If

                '----------------------------
                'Show Error Messages
                '----------------------------
                If MessagesErrOccured(msgID) Then MessagesShow(msgID, MsgTypes.All, Nothing, False, False, False)

            End If 'If isRegistered Then 
            pIsLoading = False

        End Sub

        ''' <summary>
        ''' Drops the document handler reference before finalizing, so the global no longer points
        ''' at it while finalization runs.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapUnLoad")>
        Public Shared Sub HMapUnLoad()
            '------------------
            'Finalize HMap
            '------------------

            AppGlobal.AcadDocHandler = Nothing

            HMapInitialize.myFinalize()

        End Sub

        ''' <summary>
        ''' Undocks the current palette set through the connection helper.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapUnDock")>
        Public Shared Sub HMapUnDock()
            '-----------------
            'undock PaletteSet
            '-----------------

            TORTERIOAcConn.PaletteSetUnDock(pHMapPaletteSet)

        End Sub

        ''' <summary>
        ''' Session flag: runs in application context rather than a single document's context. Does
        ''' nothing unless isRegistered is True.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapCommand", Autodesk.AutoCAD.Runtime.CommandFlags.Session + Autodesk.AutoCAD.Runtime.CommandFlags.Interruptible + Autodesk.AutoCAD.Runtime.CommandFlags.NoBlockEditor + Autodesk.AutoCAD.Runtime.CommandFlags.UsePickSet)>
        Public Shared Sub HMapCommand()

            If (isRegistered) Then
                AppGlobal.HMapCommandStartFromCommandLine()
            End If


        End Sub

        ''' <summary>
        ''' Reinitializes the symbols of the main UI; does nothing if the main UI was never created.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapReinitSymbols", Autodesk.AutoCAD.Runtime.CommandFlags.Session)>
        Public Shared Sub HMapReinitSymbols()
            Dim msgID As Long = 0

            ' Remembers the newest message ID so that only messages created by this command are
            ' shown afterwards.
            msgID = MessagesLastID(MsgTypes.All)

            If (pHMapMainUI IsNot Nothing) Then
                ' A False result from reInitSymbols queues an error message, which the comparison
                ' below then displays.
                If (pHMapMainUI.reInitSymbols = False) Then
                    MessageAdd("Fehler bei Neuinitialisierung der Symbole", "TORTERIO.HMap.HMapLoad.HMapReinitSymbols", Nothing, MsgTypes.All, False, Nothing)
                End If
            End If

            If (msgID < MessagesLastID(MsgTypes.All)) Then
                MessagesShow(msgID, MsgTypes.All, Nothing, False, False, False)
            End If

        End Sub

#End Region

#Region "asciiExport"

        ''' <summary>
        ''' Flags forbid running this export in paper space, in the block editor, or as an OEM
        ''' product.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMap_PointExportToAscii", Autodesk.AutoCAD.Runtime.CommandFlags.NoOem + Autodesk.AutoCAD.Runtime.CommandFlags.NoPaperSpace + Autodesk.AutoCAD.Runtime.CommandFlags.NoBlockEditor)>
        Public Shared Sub HMap_PointExportToAscii()

            AppGlobal.AsciiFileExport()

        End Sub

#End Region

#Region "Rotate Block to"

        ''' <summary>
        ''' The three rotate commands differ only in the target reference (view, UCS or WCS) passed
        ''' on to BlockRotateTools.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapBlRotToVIEW", Autodesk.AutoCAD.Runtime.CommandFlags.Session + Autodesk.AutoCAD.Runtime.CommandFlags.Interruptible + Autodesk.AutoCAD.Runtime.CommandFlags.NoBlockEditor)>
        Public Shared Sub HMapBlRotToVIEW()
            BlockRotateTools.BlRotToVIEW()
        End Sub

        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapBlRotToUCS", Autodesk.AutoCAD.Runtime.CommandFlags.Session + Autodesk.AutoCAD.Runtime.CommandFlags.Interruptible + Autodesk.AutoCAD.Runtime.CommandFlags.NoBlockEditor)>
        Public Shared Sub HMapBlRotToUCS()
            BlockRotateTools.BlRotToUCS()
        End Sub

        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapBlRotToWCS", Autodesk.AutoCAD.Runtime.CommandFlags.Session + Autodesk.AutoCAD.Runtime.CommandFlags.Interruptible + Autodesk.AutoCAD.Runtime.CommandFlags.NoBlockEditor)>
        Public Shared Sub HMapBlRotToWCS()
            BlockRotateTools.BlRotToWCS()
        End Sub

#End Region

#Region "Move Block to"

        ''' <summary>
        ''' Sets the insertion Z of every visible block reference in model space to the value of its
        ''' first matching attribute. The model space is opened for read only; each block is
        ''' reopened for write only when it is actually moved.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapBlMoveToAttHeight", Autodesk.AutoCAD.Runtime.CommandFlags.Session + Autodesk.AutoCAD.Runtime.CommandFlags.Interruptible + Autodesk.AutoCAD.Runtime.CommandFlags.NoBlockEditor)>
        Public Shared Sub HMapBlMoveToAttHeight()
            'Move Block (Insert) to Z-Value defined by Attribute(s) - for actual Drawing

            'Usage:
            'Create Block (Insert) with Z-=0 and Insert Point on ground
            'Creata Attribute(s), in which the desired Z-Value is inserted e.g Schachttiefe
            'Use this Command to Move the insert point to the lower pipe with
            ' 1st: Select Inserts
            ' 2nd: Specify Attribute Label to be searched for, e.g. Schachttiefe

            Dim msgID As Long = 0
            Dim AcadDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim DocLock As DocumentLock = Nothing
            Dim Tr As Transaction = Nothing
            '
            Dim ActualPntDstr As String = ""
            Dim ZValRslt As PromptResult
            Dim ZValSLbl As String
            Dim MS As BlockTableRecord
            Dim cnt As Integer
            Dim AttRef As AttributeReference
            Dim BlockRef As BlockReference
            Dim AttFound As Boolean
            Dim Wert As String
            Dim Wert_dbl As Double
            Dim LayerObj As LayerTableRecord

            msgID = MessagesLastID(MsgTypes.All)

            Try
                cnt = 0
                '
                ZValSLbl = ""
                ' The prompt asks for one or more attribute labels, separated by commas.
                ZValRslt = AcadDoc.Editor.GetString("Attributsbezeichnung(en) für Höhenattribute angeben, die anzuheben sind" & " (','" & " für Mehrfachangaben): ")
                ' A cancelled prompt or blank input goes to the Else branch and changes nothing.
                If ZValRslt.Status = PromptStatus.OK AndAlso (ZValRslt.StringResult.Trim.Length > 0) Then
                    ' Builds a ";"-delimited list with a separator at both ends. For example, "
                    ' schachttiefe , Tiefe,,SOHLE " becomes ";SCHACHTTIEFE ; TIEFE;;SOHLE;", which
                    ' the loops below reduce to ";SCHACHTTIEFE;TIEFE;SOHLE;".
                    ZValSLbl = "," & ZValRslt.StringResult.ToUpper.Trim & ","
                    ZValSLbl = ZValSLbl.Replace(",", ";")  'Zeichen in Zeichen konvertieren, kein substring
                    ' Loops because one Replace pass removes only one space per side. "A;  B"
                    ' becomes "A; B" after the first pass and "A;B" after the second. Spaces
                    ' inside a label are kept.
                    Do While ZValSLbl.Contains("; ") OrElse ZValSLbl.Contains(" ;")
                        ZValSLbl = ZValSLbl.Replace("; ", ";").Replace(" ;", ";")
                    Loop
                    ' Collapses empty entries such as ";;;" down to a single separator, so an
                    ' empty tag cannot match.
                    Do While ZValSLbl.Contains(";;")
                        ZValSLbl = ZValSLbl.Replace(";;", ";")  'Zeichen in Zeichen konvertieren, kein substring
                    Loop
                    '
                    DocLock = AcadDoc.LockDocument()
                    ' All moves happen in this one transaction, so either all of them are
                    ' committed or none is.
                    Tr = AcadDoc.TransactionManager.StartTransaction
                    ' Only entities directly in model space are scanned; paper space layouts and
                    ' nested blocks are not visited.
                    MS = getModelSpace(Tr, AcadDoc.Database, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    For Each actID As ObjectId In MS
                        If actID.IsValid AndAlso Not actID.IsErased Then
                            ' The DXF name "INSERT" identifies block references; all other entity
                            ' types are skipped.
                            If actID.ObjectClass.DxfName = "INSERT" Then
                                '
                                BlockRef = CType(getObjectByObjectID(Tr, actID, OpenMode.ForRead), BlockReference)
                                AttFound = False
                                LayerObj = CType(getObjectByObjectID(Tr, BlockRef.LayerId, OpenMode.ForRead), LayerTableRecord)
                                ' Blocks on frozen or switched-off layers are left unchanged even
                                ' when their attribute matches.
                                If (LayerObj.IsFrozen = False) AndAlso (LayerObj.IsOff = False) Then
                                    If (BlockRef.AttributeCollection IsNot Nothing) AndAlso (BlockRef.AttributeCollection.Count > 0) Then
                                        For Each AttRefID As ObjectId In BlockRef.AttributeCollection
                                            AttRef = CType(getObjectByObjectID(Tr, AttRefID, OpenMode.ForRead), AttributeReference)
                                            ' The tag is wrapped in separators so that only whole
                                            ' labels match. "TIEFE" matches ";SCHACHTTIEFE;TIEFE;"
                                            ' through ";TIEFE;" but does not match inside
                                            ' SCHACHTTIEFE. The match is case-insensitive because
                                            ' both sides are upper-cased.
                                            If ZValSLbl.Contains(";" & AttRef.Tag.ToUpper.Trim & ";") Then 'Zeichen in Zeichen konvertieren, kein substring
                                                Wert = AttRef.TextString.Trim
                                                ' A decimal comma is turned into a point before Val.
                                                ' "2,35" gives 2.35, and text that does not start
                                                ' with a number gives 0, which the next test
                                                ' rejects.
                                                Wert_dbl = Val(Wert.Replace(",", "."))
                                                ' Moves only for positive values that differ from
                                                ' the current Z by more than 0.001. A block at Z 0
                                                ' with "2,35" is moved to Z 2.35; a block already at
                                                ' 2.3505 is left alone.
                                                If (Wert_dbl > 0.0) AndAlso (Math.Abs(Wert_dbl - BlockRef.Position.Z) > 0.001) Then
                                                    ' Reopens the same block for write before the move;
                                                    ' X and Y stay unchanged.
                                                    BlockRef = CType(getObjectByObjectID(Tr, actID, OpenMode.ForWrite), BlockReference)
                                                    BlockRefMove(Tr, BlockRef, New Point3d(BlockRef.Position.X, BlockRef.Position.Y, Wert_dbl))
                                                    cnt = cnt + 1
                                                End If
                                                ' Only the first matching attribute of a block is
                                                ' used, even when its value was rejected, so a later
                                                ' matching attribute on the same block is never
                                                ' read.
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' Without a commit, disposing the transaction in Finally aborts it; with zero
                    ' changes this is harmless.
                    If cnt > 0 Then
                        Tr.Commit()
                    End If
                    ' Reports the number of moved blocks on the command line, including zero.
                    AcSendMessage(cnt.ToString & " Blöcke geändert", True, False, True)
                    '
                Else
                    AcSendMessage("Keine (gültige) Attributsbezeichnung angegeben, Abbruch.", True, False, True)
                End If

            Catch ex As System.Exception
                ' An exception skips the commit, so moves already made in this run are discarded
                ' when the transaction is disposed.
                MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapBlMoveToAttHeight", ex, MsgTypes.All, False, Nothing)
            Finally
                ' The transaction is disposed before the document lock is released.
                If Tr IsNot Nothing Then
                    Tr.Dispose()
                    Tr = Nothing
                End If
                If (DocLock IsNot Nothing) Then
                    DocLock.Dispose()
                    DocLock = Nothing
                End If
            End Try

            If MessagesLastID(MsgTypes.All) > msgID Then MessagesShow(msgID, MsgTypes.All, Nothing, False, False, False)

            ' Restores the command prompt after the messages above.
            AcSendCommandPrompt()

        End Sub

#End Region

#Region "TextLesbar"

        ''' <summary>
        ''' Delegates the text readability change to AppGlobal.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapTextLesbar", Autodesk.AutoCAD.Runtime.CommandFlags.Session + Autodesk.AutoCAD.Runtime.CommandFlags.Interruptible + Autodesk.AutoCAD.Runtime.CommandFlags.NoBlockEditor)>
        Public Shared Sub HMapTextLesbar()
            AppGlobal.setTextLesbar()
        End Sub

#End Region

#Region "projectPolyTo3D"

        ''' <summary>
        ''' Uses the pick set (UsePickSet flag), so a pre-selection can reach the projection helper.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapProjectPolyTo3D", Autodesk.AutoCAD.Runtime.CommandFlags.Session + Autodesk.AutoCAD.Runtime.CommandFlags.Interruptible + Autodesk.AutoCAD.Runtime.CommandFlags.NoBlockEditor + Autodesk.AutoCAD.Runtime.CommandFlags.UsePickSet)>
        Public Shared Sub HMapProjectPolyTo3D()
            AppGlobal.projectPolyTo3D()
        End Sub

#End Region

#Region "LISPControl"

        ''' <summary>
        ''' Lets LISP code switch off the document event handlers, for example around bulk edits. It
        ''' returns nil to LISP.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.LispFunction("HMapLSP_EventsDisable")> _
        Public Shared Function HMapLSP_EventsDisable(Args As ResultBuffer) As Object

            'deactivation of EventHanlders of HMapEvents
            AcadDocHandler.EnableEvents = False
            ' A single nil value tells the LISP caller that the function has no result.
            Return New ResultBuffer(New TypedValue(Autodesk.AutoCAD.Runtime.LispDataType.Nil))

        End Function

        ''' <summary>
        ''' Counterpart to HMapLSP_EventsDisable; it switches the same flag back on and also returns
        ''' nil.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.LispFunction("HMapLSP_EventsEnable")> _
        Public Shared Function HMapLSP_EventsEnable(Args As ResultBuffer) As Object

            'activation of EventHandlers of HMapEvents
            AcadDocHandler.EnableEvents = True

            Return New ResultBuffer(New TypedValue(Autodesk.AutoCAD.Runtime.LispDataType.Nil))

        End Function

#End Region

#Region "Insert/Update all Blocks"
        ''' <summary>
        ''' Insert and update of all blocks are blocked in paper space and in the block editor.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapInsertAllBlocks", Autodesk.AutoCAD.Runtime.CommandFlags.Session + Autodesk.AutoCAD.Runtime.CommandFlags.Interruptible + Autodesk.AutoCAD.Runtime.CommandFlags.NoBlockEditor + Autodesk.AutoCAD.Runtime.CommandFlags.NoPaperSpace)>
        Public Shared Sub HMapInsertAllBlocks()

            AppGlobal.insertAllBlocks()

        End Sub
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapUpdateAllBlocks", Autodesk.AutoCAD.Runtime.CommandFlags.Session + Autodesk.AutoCAD.Runtime.CommandFlags.Interruptible + Autodesk.AutoCAD.Runtime.CommandFlags.NoBlockEditor + Autodesk.AutoCAD.Runtime.CommandFlags.NoPaperSpace)>
        Public Shared Sub HMapUpdateAllBlocks()
            AppGlobal.updateAllBlocks()
        End Sub


#End Region

#Region "Punkt auf Polylinie - BPoly, KPoly, PointOnPoly"

        ''' <summary>
        ''' Unlike the neighbouring commands, this one does not record a message ID, so messages
        ''' queued here are not shown by this command.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapBPoly", Autodesk.AutoCAD.Runtime.CommandFlags.Session + Autodesk.AutoCAD.Runtime.CommandFlags.Interruptible)>
        Public Shared Sub HMapBPoly()
            Dim AcadDoc As Document = Nothing
            Dim DocLock As DocumentLock = Nothing
            Try
                AcadDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                DocLock = AcadDoc.LockDocument()
                ' Errors from createBPoly end the command with a message; the lock is still
                ' released in Finally.
                TORTERIOAcBPoly.createBPoly(AcadDoc)
            Catch ex As System.Exception
                MessageAdd2("Unbekannter Fehler", ex, MsgTypes.All, False, Nothing)
            Finally
                If (DocLock IsNot Nothing) Then
                    DocLock.Dispose()
                    DocLock = Nothing
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same lock and Finally pattern as HMapBPoly, but queued messages are shown after the lock
        ''' is released.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapKPoly", Autodesk.AutoCAD.Runtime.CommandFlags.Session + Autodesk.AutoCAD.Runtime.CommandFlags.Interruptible)>
        Public Shared Sub HMapKPoly()
            Dim msgID As Long = 0
            Dim AcadDoc As Document = Nothing
            Dim DocLock As DocumentLock = Nothing

            msgID = MessagesLastID(MsgTypes.All)

            Try
                AcadDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                DocLock = AcadDoc.LockDocument()
                TORTERIOAcKPoly.createKPoly(AcadDoc)
            Catch ex As System.Exception
                MessageAdd2("Unbekannter Fehler", ex, MsgTypes.All, False, Nothing)
            Finally
                If (DocLock IsNot Nothing) Then
                    DocLock.Dispose()
                    DocLock = Nothing
                End If
            End Try

            If MessagesLastID(MsgTypes.All) > msgID Then MessagesShow(msgID, MsgTypes.All, Nothing, False, False, False)

        End Sub

        ''' <summary>
        ''' Places the block chosen in the palette at each stretch point of each selected curve. It
        ''' is not marked Interruptible, and it is blocked in paper space and in the block editor.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapPointOnPoly", Autodesk.AutoCAD.Runtime.CommandFlags.Session + Autodesk.AutoCAD.Runtime.CommandFlags.NoBlockEditor + Autodesk.AutoCAD.Runtime.CommandFlags.NoPaperSpace)>
        Public Shared Sub HMapPointOnPoly()
            Dim msgID As Long = 0
            Dim AcadDoc As Document = Nothing
            Dim DocLock As DocumentLock = Nothing
            Dim Tr As Transaction = Nothing
            Dim SymbBlock As Type2Block
            Dim SelectedIDs As ObjectIdCollection
            Dim stretchPntAct As Point3d
            Dim stretchPnts As Point3dCollection

            msgID = MessagesLastID(MsgTypes.All)

            Try
                AcadDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                DocLock = AcadDoc.LockDocument()
                ' The transaction is used only to read the selected curves; it is never committed,
                ' and disposing it in Finally discards it.
                Tr = AcadDoc.Database.TransactionManager.StartTransaction()

                ' The symbol is looked up under "TORTERIOKey_" plus the upper-cased text of the
                ' palette's block code box, so the palette interface must already be loaded.
                SymbBlock = CType(HMapSymbols.HMapBlockInfos("TORTERIOKey_" & pHMapMainUI.COMB_AcadBlockCodes.Text.ToUpper), Type2Block)

                ' The prompt asks the user to select polylines; a null or empty selection goes to
                ' the Else branch.
                SelectedIDs = TORTERIOAcTools.selectMultipleCurves(AcadDoc, "Linienzüge selektieren: ", "*", True, False, False, True, False, False)
                If SelectedIDs IsNot Nothing AndAlso SelectedIDs.Count > 0 Then
                    For Each idAct As ObjectId In SelectedIDs
                        If idAct.IsValid AndAlso Not idAct.IsErased Then
                            ' TryCast skips selected objects that are not curves instead of
                            ' throwing.
                            Dim crv As Autodesk.AutoCAD.DatabaseServices.Curve = TryCast(Tr.GetObject(idAct, OpenMode.ForRead), Curve)
                            If crv IsNot Nothing Then
                                stretchPnts = New Point3dCollection()
                                ' The curve fills the new collection with its stretch points, and
                                ' each point gets one simulated insert. Three stretch points
                                ' produce three inserts.
                                crv.GetStretchPoints(stretchPnts)
                                If stretchPnts IsNot Nothing AndAlso stretchPnts.Count > 0 Then
                                    For Each stretchPntAct In stretchPnts
                                        AppGlobal.AcadInsertSimulate(SymbBlock.BlockFullName, False, stretchPntAct, False, "")
                                    Next
                                End If
                            End If
                        End If
                    Next
                Else
                    ' Reports that no polylines were selected.
                    AcSendMessage("Keine Linienzüge selektiert", True, False, True)
                End If

            Catch ex As System.Exception
                MessageAdd2("Unbekannter Fehler", ex, MsgTypes.All, False, Nothing)
            Finally
                If Tr IsNot Nothing Then
                    Tr.Dispose()
                    Tr = Nothing
                End If
                If (DocLock IsNot Nothing) Then
                    DocLock.Dispose()
                    DocLock = Nothing
                End If
            End Try

            If MessagesLastID(MsgTypes.All) > msgID Then MessagesShow(msgID, MsgTypes.All, Nothing, False, False, False)

        End Sub

#End Region

#End Region

#Region "Debug"

#End Region

#End Region

#Region "DocDependant"

#Region "DocDependant (Commands)"

        ''' <summary>
        ''' Delegates the attribute visibility switch to AppGlobal.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMapDkmAttVisible", Autodesk.AutoCAD.Runtime.CommandFlags.Session + Autodesk.AutoCAD.Runtime.CommandFlags.Interruptible)>
        Public Shared Sub HMapDkmAttVisible()
            AppGlobal.HMapDkmAttVisible()
        End Sub

        ''' <summary>
        ''' Scales the HMap symbol blocks that are flagged as scaling with the plan. Document events
        ''' are switched off meanwhile, and the previous state is restored at the end.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("HMap_DkmSymbScaleable", Autodesk.AutoCAD.Runtime.CommandFlags.Session)>
        Public Shared Sub HMap_DkmSymbScaleable()
            Dim msgID As Long = 0
            Dim AcadDoc As Document = Nothing
            Dim DocLock As DocumentLock = Nothing
            Dim TrAct As Transaction = Nothing
            Dim EventState As Boolean

            msgID = MessagesLastID(MsgTypes.All)
            ' The saved state is restored after the Try block, so it comes back even when an
            ' exception was caught inside.
            EventState = AcadDocHandler.EnableEvents
            AcadDocHandler.EnableEvents = False

            Try
                AcadDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                DocLock = AcadDoc.LockDocument()
                TrAct = AcadDoc.TransactionManager.StartTransaction()

                ' The helper returns True even when some blocks failed one by one, so the
                ' successful blocks are still committed.
                If HMap_DkmSymbScaleable_internal(AcadDoc, TrAct) Then TrAct.Commit()

            Catch ex As System.Exception
                MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_DkmSymbScaleable", ex, MsgTypes.All, False, Nothing)
            Finally
                If TrAct IsNot Nothing Then
                    TrAct.Dispose()
                    TrAct = Nothing
                End If
                If (DocLock IsNot Nothing) Then
                    DocLock.Dispose()
                    DocLock = Nothing
                End If
            End Try

            If MessagesLastID(MsgTypes.All) > msgID Then MessagesShow(msgID, MsgTypes.All, Nothing, False, False, False)
            AcadDocHandler.EnableEvents = EventState

        End Sub

#End Region

#Region "DocDependant (Internal)"

        ''' <summary>
        ''' Selects all HMap symbol blocks and rescales those whose cached data asks for plan
        ''' scaling. It returns False only when the outer Try fails, which tells the caller not to
        ''' commit.
        ''' </summary>
        Friend Shared Function HMap_DkmSymbScaleable_internal(ByRef AcadDoc As Document, ByRef TrAct As Transaction) As Boolean
            Dim rtr As Boolean = True
            Dim selSet As SelectionSet
            Dim actBlRef As BlockReference
            Dim actHMapBl As HMapObjects.HMapBlock

            Try

                ' The filter uses the list of all known symbol block names from HMapSymbols.
                selSet = getSelectionSet_ByBlockNames(AcadDoc.Editor, HMapSymbols.BlockNames_ALL, "*", True, False, "")
                If (selSet IsNot Nothing) AndAlso (selSet.GetObjectIds.Length > 0) Then
                    For Each objID As ObjectId In selSet.GetObjectIds
                        If (objID.IsValid) AndAlso (Not objID.IsErased) Then
                            ' Wraps the object ID in the block helper, whose cache data is loaded
                            ' and saved through the caller's transaction.
                            actHMapBl = New HMapObjects.HMapBlock(objID)
                            If actHMapBl IsNot Nothing Then
                                Try
                                    actHMapBl.getCacheData(TrAct)
                                    ' Only blocks with SymbScaleToPlanscale set are scaled; all
                                    ' others still pass through saveCacheData below.
                                    If actHMapBl.SymbScaleToPlanscale Then
                                        actBlRef = CType(getObjectByObjectID(TrAct, objID, OpenMode.ForRead), BlockReference)
                                        ' The factor is the drawing scale divided by 1000, so a
                                        ' drawing scale of 500 gives a factor of 0.5.
                                        BlockRefScale(TrAct, actBlRef, AppGlobal.HMapDWGMassstab / 1000.0)
                                        ' After the block itself has been scaled, the stored
                                        ' symbol scale is set to 1.0.
                                        actHMapBl.PntSymbScale = 1.0
                                    End If
                                    ' Writes the cache data back inside the caller's transaction;
                                    ' it takes effect only if the caller commits.
                                    actHMapBl.saveCacheData(TrAct, False)
                                Catch ex As Exception
                                    ' A failure on one block is reported with its handle in hex
                                    ' and the loop goes on; the return value stays True.
                                    MessageAdd("Fehler bei Skalierungsaktivierung (Handle: &h" & Hex(objID.Handle.Value) & ")", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_DkmSymbScaleable", ex, MsgTypes.All, False, Nothing)
                                End Try
                            End If
                        End If
                    Next
                End If

            Catch ex As System.Exception
                MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_DkmSymbScaleable_internal", ex, MsgTypes.All, False, Nothing)
                ' Only an error outside the per-block handling gets here, for example during
                ' selection. It makes the caller skip the commit.
                rtr = False
            End Try

            Return rtr

        End Function

#End Region

#End Region

#Region "Partials"

#Region "Partials (Commands)"

#End Region

#End Region

    End Class

#End Region

End Class
