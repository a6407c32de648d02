' Shared AutoCAD commands on AppGlobal: converting road markings into blocks, running layer checks
' and ASCII import/export, inserting a catalogue of symbol blocks, applying a layer visibility
' filter, running a draw function and drawing coded survey points. Most of them save
' AcadDocHandler.EnableEvents, switch it off while they work and restore it afterwards so the
' document handler does not react to their own changes. Methods that write lock the document and
' open one transaction, commit only on success and dispose lock and transaction in Finally.
' Several note the last warning ID first and at the end show only the warnings added during the
' run.
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcadTools
Imports TORTERIO.HMap.HMapSymbols
Imports TORTERIO.HMap.HMapObjects
Imports TORTERIO.HMap.HMapVerkDB2

Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Interop.Common

Imports System.Windows.Forms


Partial Public Class AppGlobal

    ''' <summary>
    ''' Reads the traffic objects of the active drawing, picks out the road markings and converts
    ''' each via convertBMtoBlock, counting successes and failures; does nothing but warn when the
    ''' VerkehrDB module is disabled.
    ''' </summary>
    Public Shared Sub convertBM2BLOCK()
        ' Only warnings with an ID above this one are shown at the end, so earlier messages are
        ' not shown again.
        Dim lastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD)
        Dim MyAcadDoc As Document = Nothing
        Dim trans As Transaction = Nothing
        Dim enableEventsOld As Boolean = AcadDocHandler.EnableEvents
        If M_Declaration.ModuleEnabled_VerkehrDB Then
            Try
                AcadDocHandler.EnableEvents = False
                MyAcadDoc = Core.Application.DocumentManager.MdiActiveDocument
                ' The transaction only serves the read below and is disposed without Commit, so
                ' this step writes nothing to the drawing.
                trans = MyAcadDoc.TransactionManager.StartTransaction
                Dim vObjs As VerkehrObjects = VerkehrObjFunctions.getObjectsFromDWG(MyAcadDoc, trans, True, False)
                If Not trans Is Nothing Then trans.Dispose()
                If Not vObjs Is Nothing AndAlso vObjs.Count() > 0 Then
                    Dim countOK As Integer = 0
                    Dim countFail As Integer = 0
                    ' Point markings are added without a key, so each is kept; other markings are
                    ' keyed by their group ID, so only the first member of a group enters the
                    ' list, e.g. three markings sharing one group ID give a single entry.
                    Dim bmList As New Collection
                    For Each vObj As VerkehrObj_Base In vObjs.VerkehrObjArr
                        If vObj.isTypeBM Then
                            ' An exact type comparison, so a subclass of VerkehrObj_BMPoint takes
                            ' the grouped branch.
                            If vObj.GetType.Equals(GetType(VerkehrObj_BMPoint)) Then
                                bmList.Add(vObj)
                            ElseIf Not bmList.Contains(CType(vObj, VerkehrObj_BMBase).HMapInternalBMGroupID) Then
                                bmList.Add(vObj, CType(vObj, VerkehrObj_BMBase).HMapInternalBMGroupID)
                            End If
                        End If
                    Next
                    If bmList.Count > 0 Then
                        ' Each entry is converted as VerkehrObj_BMBase, so everything in bmList
                        ' must derive from that type.
                        For Each bmObj As VerkehrObj_BMBase In bmList
                            Dim doConvert As Boolean = True
                            ' Only markings with a 2D block name are checked against the user
                            ' directory; with no directory configured, or one that does not exist,
                            ' conversion goes ahead.
                            If bmObj.BlockName2D.Trim.Length > 0 Then
                                If VerkehrConfig.DirectoryUserBM = "" Then
                                Else
                                    If My.Computer.FileSystem.DirectoryExists(VerkehrConfig.DirectoryUserBM) Then
                                        Dim fileName As String = My.Computer.FileSystem.CombinePath(VerkehrConfig.DirectoryUserBM, bmObj.BlockName2D & ".DWG")
                                        ' An existing <BlockName2D>.DWG means it was converted
                                        ' before; such a marking is skipped with a warning and
                                        ' counted neither as converted nor as failed.
                                        If My.Computer.FileSystem.FileExists(fileName) Then
                                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Benutzerdefinierte Bodenmarkierung ist schon konvertiert (Name: " & bmObj.BlockName2D & "), Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.convertBM2BLOCK", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
                                            doConvert = False
                                        End If
                                    End If
                                End If
                            End If
                            If doConvert Then
                                Dim blockID As ObjectId = bmObj.convertBMtoBlock(MyAcadDoc.Editor)
                                ' A conversion counts as successful only when the returned block
                                ' ID is valid and not erased.
                                If blockID.IsValid AndAlso Not blockID.IsErased Then
                                    countOK += 1
                                Else
                                    countFail += 1
                                End If
                            End If
                        Next
                    Else
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Bodenmarkierung zu konvertieren, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.convertBM2BLOCK", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
                    End If
                    ' The summary is sent even when no marking was found, then reporting 0
                    ' converted and 0 failed.
                    TORTERIOAcConn.AcSendMessage(vbCrLf & countOK.ToString & " Blöcke konvertiert, " & countFail.ToString & " konnten nicht konvertiert werden", True, True, True)
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Bodenmarkierung selektiert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.convertBM2BLOCK", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
                End If
            Catch e As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.convertBM2BLOCK", e, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
            Finally
                If Not trans Is Nothing Then
                    trans.Dispose()
                    trans = Nothing
                End If
            End Try
            ' Shows only the warnings added since lastMsgID, and only if there are any.
            If lastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD) Then TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsgID, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, Nothing, False, False, False)
            AcadDocHandler.EnableEvents = enableEventsOld
        Else
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Modul VerkehrDB ist nicht aktiviert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.convertBM2BLOCK", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Runs the layer-structure check with events off; an exception with an empty message is
    ''' dropped silently, any other is shown in a message box.
    ''' </summary>
    Public Shared Sub HMapVerkDB2_getObjsWithWrongLayerFilters()
        Dim enableEventsOld As Boolean = AcadDocHandler.EnableEvents
        Try
            AcadDocHandler.EnableEvents = False
            DBConn.getObjsWithWrongLayer()
        Catch e As System.Exception
            If e.Message <> "" Then MsgBox("Prüfung der Layerstruktur endete mit Fehler, Abbruch" & vbCrLf & e.Message, MsgBoxStyle.Critical)
        Finally
            AcadDocHandler.EnableEvents = enableEventsOld
        End Try
    End Sub

    ''' <summary>
    ''' Events are disabled before Try, so Finally restores them even if the import throws; there is
    ''' no Catch, so exceptions reach the caller.
    ''' </summary>
    Public Shared Sub AsciiFileImport()
        Dim enableEventsOld As Boolean = AcadDocHandler.EnableEvents
        AcadDocHandler.EnableEvents = False
        Try
            HMapLoad.HMapAsciiInOut.AsciiFileImport()
        Finally
            AcadDocHandler.EnableEvents = enableEventsOld
        End Try
    End Sub

    ''' <summary>
    ''' Same event handling as AsciiFileImport: restored in Finally, exceptions passed on to the
    ''' caller.
    ''' </summary>
    Public Shared Sub AsciiFileExport()
        Dim enableEventsOld As Boolean = AcadDocHandler.EnableEvents
        AcadDocHandler.EnableEvents = False
        Try
            HMapLoad.HMapAsciiInOut.AsciiFileExport()
        Finally
            AcadDocHandler.EnableEvents = enableEventsOld
        End Try
    End Sub

    ''' <summary>
    ''' Same event handling as AsciiFileImport: restored in Finally, exceptions passed on to the
    ''' caller.
    ''' </summary>
    Public Shared Sub AcadPointToHMapSymbol()
        Dim enableEventsOld As Boolean = AcadDocHandler.EnableEvents
        AcadDocHandler.EnableEvents = False
        Try
            HMapLoad.HMapAsciiInOut.AcadPointToHMapSymbol()
        Finally
            AcadDocHandler.EnableEvents = enableEventsOld
        End Try
    End Sub

    ''' <summary>
    ''' Redefines the drawing's block definitions from the HMap symbol directory under the document
    ''' lock; event handling is left untouched here.
    ''' </summary>
    Public Shared Sub updateAllBlocks()
        Dim lastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD)
        Dim MyAcadDoc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim Lock As DocumentLock = Nothing
        Try
            Lock = MyAcadDoc.LockDocument
            ' Built by plain string concatenation, so TORTERIOAcadAppsPath must end with a path
            ' separator to give a valid directory.
            Dim symbolDir As String = My.Settings.TORTERIOAcadAppsPath & "Symbols/HMap/TALTEVEL"
            TORTERIOAcadTools_BlockTools.BlockDefUpdate(MyAcadDoc.Database, symbolDir, True, True)
        Catch e As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.AppGlobal.updateAllBlocks", e, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
        Finally
            If Not Lock Is Nothing Then
                Lock.Dispose()
                Lock = Nothing
            End If
            ' Regen runs in Finally, so the display is refreshed even after a failed update, and
            ' after the lock has been released.
            MyAcadDoc.Editor.Regen()
        End Try
        If lastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD) Then TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsgID, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, Nothing, False, False, False)
    End Sub

    ''' <summary>
    ''' Prompts for a group filter, inserts every block of HMapBlockInfos whose group name matches
    ''' it on layer "0", and stacks them vertically, each labelled with its block and group name.
    ''' </summary>
    Public Shared Sub insertAllBlocks()
        Dim MyAcadDoc As Document = Nothing
        Dim Lock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing
        Dim enableEventsOld As Boolean = AcadDocHandler.EnableEvents
        Try
            AcadDocHandler.EnableEvents = False
            MyAcadDoc = AcadDocHandler.AcadDoc
            ' "*" matches every group; it stays in force if the prompt is cancelled or fails. The
            ' entered text is used as a VB Like pattern.
            Dim groupFilter As String = "*"
            Dim pr As PromptResult = MyAcadDoc.Editor.GetString("Filter auf BlockGruppenbezeichnungen, die zu listen sind: ")
            If Not pr Is Nothing AndAlso pr.Status = PromptStatus.OK Then groupFilter = pr.StringResult
            Lock = MyAcadDoc.LockDocument
            trans = MyAcadDoc.Database.TransactionManager.StartTransaction
            Dim modelSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(trans, MyAcadDoc.Database, OpenMode.ForWrite)
            Dim layerID As ObjectId = TORTERIOAcTools.getLayerDef(trans, MyAcadDoc.Database, "0", OpenMode.ForRead).ObjectId
            ' yPos holds the top of the previously placed block, and yGap is the gap in drawing
            ' units above it.
            Dim yPos As Double = 0
            Dim yGap As Double = 1
            For Each blockInfo As Type2Block In HMapSymbols.HMapBlockInfos
                If blockInfo.GroupName Like groupFilter Then
                    TORTERIOAcConn.AcSendMessage("Create: '" & blockInfo.BlockName & "'", True, False, True)
                    TORTERIOAcConn.AcSetFocus()
                    ' Each block is first inserted at the origin at scale 1 and rotation 0 and
                    ' moved into place afterwards.
                    Dim blockRefID As ObjectId = TORTERIOAcTools.BlockRefInsert(trans, MyAcadDoc, modelSpace, blockInfo.BlockFullName, New Point3d(0, 0, 0), layerID, New Scale3d(1, 1, 1), 0, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD)
                    If blockRefID.IsValid AndAlso Not blockRefID.IsErased Then
                        Dim blockRef As BlockReference = CType(TORTERIOAcTools.getObjectByObjectID(trans, blockRefID, OpenMode.ForWrite), BlockReference)
                        Try
                            Dim ext As Extents3d = blockRef.GeometricExtents
                            ' Moves the lower-left corner of the extents to (0, yPos + yGap).
                            ' Example: extents minimum (5, -2) and yPos 10 give the vector (-5,
                            ' 13), so the new minimum is (0, 11).
                            Dim mat As Matrix3d = Matrix3d.Displacement(New Vector3d(ext.MinPoint.X * -1, -1 * ext.MinPoint.Y + yPos + yGap, 0))
                            blockRef.TransformBy(mat)
                            Dim txt As New DBText
                            ' The label sits at the lower-left corner of the moved block.
                            txt.Position = blockRef.GeometricExtents.MinPoint
                            txt.TextString = blockInfo.BlockName & "  ......  " & blockInfo.GroupName
                            txt.LayerId = layerID
                            modelSpace.AppendEntity(txt)
                            trans.AddNewlyCreatedDBObject(txt, True)
                            ' Only the block's extents advance yPos, so the next block starts yGap
                            ' above this block's top.
                            yPos = blockRef.GeometricExtents.MaxPoint.Y
                        Catch ex As System.Exception
                            TORTERIOAcConn.AcSendMessage("Fehler bei Block '" & blockInfo.BlockName & "'", True, False, True)
                        End Try
                    End If
                End If
            Next
            ' A single commit after the loop; an exception outside the inner Try skips it, so no
            ' block is kept.
            trans.Commit()
        Catch e As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Bemassungsvoreinstellungen", "TORTERIO.HMap.AppGlobal.createBemRechtWinkelMass", e, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
        Finally
            If Not trans Is Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If Not Lock Is Nothing Then
                Lock.Dispose()
                Lock = Nothing
            End If
            If Not MyAcadDoc Is Nothing Then MyAcadDoc = Nothing
            AcadDocHandler.EnableEvents = enableEventsOld
        End Try
    End Sub

    ''' <summary>
    ''' True only when the host product name matches the Like pattern below, which gates the DGM
    ''' functions.
    ''' </summary>
    Public Shared Function DGMFunctionsEnabled() As Boolean
        Dim prodName As String = TORTERIOAcConn.AcadApp_ProductName
        If prodName Like "Auto* Civil 3D*" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shows or hides layers according to the rows of DGV_LayerReplaces: column 2 holds a name
    ''' pattern and column 0 a visibility check box. In model space the layer itself is frozen or
    ''' thawed; with a viewport entered from paper space, only that viewport's layer state changes.
    ''' </summary>
    Public Shared Sub HMapDraw_SetLayerFilter()
        Dim MyAcadDoc As Document = Nothing
        Dim Lock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing
        Dim bRegen As Boolean = False
        Try
            MyAcadDoc = AcadDocHandler.AcadDoc
            Lock = MyAcadDoc.LockDocument
            trans = MyAcadDoc.Database.TransactionManager.StartTransaction
            ' A layout without an entered viewport has no target for the filter, so it only warns.
            If TORTERIOAcConn.AcadDocCOM.ActiveSpace = AcActiveSpace.acPaperSpace AndAlso Not TORTERIOAcConn.AcadDocCOM.MSpace Then
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Im Papierbereich ist der Layerfilter nicht anwendbar", "TORTERIO.HMap.AppGlobal.HMapDraw_SetLayerFilter", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
            Else
                Dim vp As Viewport = Nothing
                Dim lt As LayerTable = CType(TORTERIOAcTools.getObjectByObjectID(trans, MyAcadDoc.Database.LayerTableId, OpenMode.ForRead), LayerTable)
                For Each layerID As ObjectId In lt
                    If layerID.IsValid AndAlso Not layerID.IsErased Then
                        Dim ltr As LayerTableRecord = CType(TORTERIOAcTools.getObjectByObjectID(trans, layerID, OpenMode.ForRead), LayerTableRecord)
                        Dim layerName As String = ltr.Name
                        ' Layer "0" is never changed by the filter.
                        If layerName <> "0" Then
                            ' Every matching row is applied in turn, so with overlapping patterns
                            ' later rows can undo earlier ones and the last matching row decides.
                            For Each row As DataGridViewRow In HMapLoad.HMapDrawUI.DGV_LayerReplaces.Rows
                                ' Both sides are upper-cased, so matching ignores case. A row
                                ' without a pattern value throws here, which aborts the whole
                                ' filter with a warning and commits nothing.
                                If layerName.ToUpper Like row.Cells(2).Value.ToString.ToUpper Then
                                    Dim visible As Object = CType(row.Cells(0), DataGridViewCheckBoxCell).Value
                                    ' An unset check box leaves the layer unchanged.
                                    If visible Is Nothing Then
                                    Else
                                        Select Case TORTERIOAcConn.AcadDocCOM.ActiveSpace
                                            Case AcActiveSpace.acModelSpace
                                                ' 1 means show and 0 means hide; a layer whose state
                                                ' already matches is left alone, so bRegen stays
                                                ' false when nothing changes.
                                                If ltr.IsFrozen AndAlso Val(visible) = 1 Then
                                                    ltr.UpgradeOpen()
                                                    ltr.IsFrozen = False
                                                    bRegen = True
                                                ElseIf Not ltr.IsFrozen AndAlso Val(visible) = 0 Then
                                                    ' The current layer cannot be frozen, so it is
                                                    ' skipped by name here and checked again by ID
                                                    ' before freezing.
                                                    If TORTERIOAcConn.AcadDocCOM.ActiveLayer.Name.ToUpper <> layerName.ToUpper Then
                                                        ltr.UpgradeOpen()
                                                        If MyAcadDoc.Database.Clayer <> ltr.ObjectId Then ltr.IsFrozen = True
                                                        bRegen = True
                                                    End If
                                                End If
                                            Case AcActiveSpace.acPaperSpace
                                                ' The active viewport is opened for write only once,
                                                ' on the first layer that needs it, and reused for
                                                ' the rest of the loop.
                                                If vp Is Nothing Then
                                                    Dim vpID As ObjectId = MyAcadDoc.Editor.ActiveViewportId
                                                    vp = CType(TORTERIOAcTools.getObjectByObjectID(trans, vpID, OpenMode.ForWrite), Viewport)
                                                End If
                                                If vp.IsLayerFrozenInViewport(layerID) AndAlso Val(visible) = 1 Then
                                                    ' A globally frozen layer is thawed as well, or
                                                    ' thawing it in the viewport alone would not make it
                                                    ' visible.
                                                    If ltr.IsFrozen Then
                                                        ltr.UpgradeOpen()
                                                        ltr.IsFrozen = False
                                                    End If
                                                    Dim thawIDs As New ObjectIdCollection
                                                    thawIDs.Add(ltr.ObjectId)
                                                    vp.ThawLayersInViewport(thawIDs.GetEnumerator)
                                                    bRegen = True
                                                ElseIf Not vp.IsLayerFrozenInViewport(layerID) AndAlso Val(visible) = 0 Then
                                                    Dim freezeIDs As New ObjectIdCollection
                                                    freezeIDs.Add(ltr.ObjectId)
                                                    vp.FreezeLayersInViewport(freezeIDs.GetEnumerator)
                                                    bRegen = True
                                                End If
                                        End Select
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If
            ' Commits only when something changed; otherwise disposing the transaction discards
            ' it.
            If bRegen Then trans.Commit()
        Catch e As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Layerfilter konnte nicht angewendet werden", "TORTERIO.HMap.AppGlobal.HMapDraw_SetLayerFilter", e, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
        Finally
            If Not trans Is Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If Not Lock Is Nothing Then
                Lock.Dispose()
                Lock = Nothing
            End If
            ' Regen follows the release of transaction and lock and only happens when layer states
            ' changed.
            If bRegen Then MyAcadDoc.Editor.Regen()
            If Not MyAcadDoc Is Nothing Then MyAcadDoc = Nothing
            ' Focus and command prompt are restored in every case, including errors.
            TORTERIOAcConn.AcSetFocus()
            TORTERIOAcConn.AcSendCommandPrompt()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the drawing action of the draw UI inside one locked transaction; HMapDrawExecute
    ''' reports whether anything changed, and only then is the transaction committed and the display
    ''' regenerated.
    ''' </summary>
    Public Shared Sub HMapDrawFuncDropped()

        Dim MyAcadDoc As Document = Nothing
        Dim Lock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing
        Dim bRegen As Boolean = False
        Try
            MyAcadDoc = AcadDocHandler.AcadDoc
            Lock = MyAcadDoc.LockDocument
            trans = MyAcadDoc.Database.TransactionManager.StartTransaction
            bRegen = UC_HMapDrawUI.HMapDrawExecute(MyAcadDoc, trans)
            ' The transaction was handed to HMapDrawExecute and may already be disposed when it
            ' comes back, so Commit is guarded.
            If bRegen AndAlso Not trans.IsDisposed Then
                trans.Commit()
            End If
        Catch e As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Darstellung endete mit Fehler, Abbruch", "TORTERIO.HMap.AppGlobal.HMapDrawFuncDropped", e, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
        Finally
            ' Cleanup errors are swallowed so that the lock is still released and regen and focus
            ' handling still run.
            Try
                If Not trans Is Nothing Then
                    If Not trans.IsDisposed Then trans.Dispose()
                    trans = Nothing
                End If
            Catch
            End Try
            Try
                If Not Lock Is Nothing Then
                    Lock.Dispose()
                    Lock = Nothing
                End If
            Catch
            End Try
            If bRegen Then MyAcadDoc.Editor.Regen()
            If Not MyAcadDoc Is Nothing Then
                MyAcadDoc = Nothing
            End If
            TORTERIOAcConn.AcSetFocus()
            ' Without a regen, the command prompt is sent explicitly to bring it back.
            If Not bRegen Then TORTERIOAcConn.AcSendCommandPrompt()
        End Try

    End Sub

    ''' <summary>
    ''' Draws the drawing's HMap points from the survey coding configuration in three gated stages:
    ''' load the code definitions, collect the points, draw them in one transaction. Returns False,
    ''' with a warning, at the first stage that fails.
    ''' </summary>
    Public Shared Function drawPointsSurveyCoded() As Boolean
        Dim ret As Boolean = True
        Dim pCodeDefs As SortedList(Of String, HMapSurveyCoding.CodeDefItem) = Nothing
        If ret Then
            ' The configuration file name is taken from the combo box in the main UI; a missing or
            ' empty result stops everything.
            pCodeDefs = HMapSurveyCoding.getConfigItems(HMapLoad.HMapMainUI.COMB_SurveyCodingFileName.Text, False, False)
            If pCodeDefs Is Nothing OrElse pCodeDefs.Count = 0 Then
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Konfiguration für kodierte Aufnahmen konnte nicht eingelesen werden", "TORTERIO.HMap.AppGlobal.drawPointsSurveyCoded", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
                ret = False
            End If
        End If
        Dim pPoints As SortedList(Of String, HMapBlock) = Nothing
        If ret Then
            ' As the warning text says, only HMap points with a point number attribute are
            ' expected, keyed by string.
            pPoints = getHMapPointsAsList(True)
            If pPoints Is Nothing OrElse pPoints.Count = 0 Then
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine HMapPunkte (mit Punktnummernattribut) in Zeichnung gefunden", "TORTERIO.HMap.AppGlobal.drawPointsSurveyCoded", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
                ret = False
            End If
        End If
        If ret Then
            Dim MyAcadDoc As Document = Nothing
            Dim Lock As DocumentLock = Nothing
            Dim trans As Transaction = Nothing
            Try
                MyAcadDoc = AcadDocHandler.AcadDoc
                Lock = MyAcadDoc.LockDocument
                trans = MyAcadDoc.TransactionManager.StartTransaction
                ' Commits only when doPointDraw reports success; otherwise disposing the
                ' transaction in Finally discards everything it drew.
                If HMapSurveyCoding.doPointDraw(MyAcadDoc.Database, trans, pCodeDefs, pPoints) Then
                    trans.Commit()
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Darstellung der Punkte aufgetreten", "TORTERIO.HMap.AppGlobal.drawPointsSurveyCoded", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
                    ret = False
                End If
            Catch e As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.AppGlobal.drawPointsSurveyCoded", e, TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningCAD, False, Nothing)
                ret = False
            Finally
                If Not trans Is Nothing Then
                    trans.Dispose()
                    trans = Nothing
                End If
                If Not Lock Is Nothing Then
                    Lock.Dispose()
                    Lock = Nothing
                End If
            End Try
        End If
        ' True only when all three stages succeeded and the drawing was committed.
        Return ret
    End Function


End Class
