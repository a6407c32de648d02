' Lets the user choose which of the drawing's annotation scales are active and whether scale
' management is on at all, then applies that choice to AutoCAD objects. A single shared form
' instance is created on demand and filled from a cached, per-drawing list of scale items. When
' the user clicks OK, the grid state is written back to the shared active-name array. That array
' drives a drawing-wide pass over auto-scaled symbol blocks, dimensions and signature objects. The
' shared array and the form's checkbox are the state every static helper reads, so the form must
' exist before those helpers run. A nested class records a block's position, rotation and scale
' under each active scale, so one insertion point can be copied to all of them.
Imports Autodesk.AutoCAD.Runtime

Public Class F_HMapScaleListEdit

#Region "Form Initialization and Finalization"
#Region "Form Init, Check, Show, Hide, Finalization"
    ''' <summary>
    ''' The one shared form instance. Static helpers and the active-scaling check read its grid and
    ''' checkbox directly. It stays Nothing until initFormObj succeeds, and becomes Nothing again
    ''' after myFinalize.
    ''' </summary>
    Private Shared pFormObj As F_HMapScaleListEdit = Nothing

    ''' <summary>
    ''' Builds the shared form when there is none, when the old one is disposed, or when
    ''' resetIfAlive asks for a fresh one. Returns False only if construction or setup threw, and
    ''' True also when nothing needed to be done.
    ''' </summary>
    Friend Shared Function initFormObj(ByVal resetIfAlive As Boolean) As Boolean
        initFormObj = True
        If pFormObj Is Nothing OrElse pFormObj.IsDisposed OrElse resetIfAlive Then
            Try
                Dim tPI As System.Reflection.PropertyInfo
                ' A live old instance is disposed before it is replaced. The Finally clears the
                ' reference even when Dispose throws, so a half-disposed form is never reused.
                If Not pFormObj Is Nothing AndAlso Not pFormObj.IsDisposed Then
                    Try
                        pFormObj.Dispose()
                    Catch ex As Exception
                    Finally
                        pFormObj = Nothing
                    End Try
                End If
                pFormObj = New F_HMapScaleListEdit
                ' DoubleBuffered is a protected member of the grid control, so it is set through
                ' reflection with NonPublic binding to reduce flicker when the grid repaints.
                tPI = pFormObj.DGV_HMapScales.GetType().GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                tPI.SetValue(pFormObj.DGV_HMapScales, True, Nothing)

                ' Runs the checkbox handler once by hand so the grid and the two bulk buttons
                ' start enabled or disabled to match the checkbox's initial state. No
                ' CheckedChanged event fires until the value actually changes.
                pFormObj.CHK_HMapScalingActiv_CheckedChanged(Nothing, Nothing)
                initFormObj = True
            Catch ex As Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("FormInit failed.", "TORTERIO.HMap.F_HMapScaleListEdit.initFormObj", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll, False, Nothing)
                initFormObj = False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Tears down the shared form and the cached scale list. On Error Resume Next lets the cache
    ''' reset run even if disposing the form fails.
    ''' </summary>
    Friend Shared Sub myFinalize()
        On Error Resume Next
        If Not pFormObj Is Nothing Then
            If Not pFormObj.IsDisposed Then pFormObj.Dispose()
            pFormObj = Nothing
        End If
        Call HMapScaleItemsList.myFinalize()
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Returns False if anything from form creation to opening the dialog threw; the error is
    ''' reported through the messaging helper.
    ''' </summary>
    Public Shared Function showFormObj(ByVal showModal As Boolean) As Boolean
        showFormObj = True
        Try
            Dim tFormObj As F_HMapScaleListEdit = SharedFormObj()

            ' SharedFormObj must run first, because fillListFromCurrentDrawing uses pFormObj
            ' without a check. Passing True discards the cached list even for the same drawing, so
            ' scales added since the last show appear.
            Call fillListFromCurrentDrawing(True)
            ' The active names and the enabled state are snapshotted just before the dialog opens.
            pHMapAnnoScaleNamesActive_beforeShow = HMapAnnoScaleNamesActive
            pHMapAnnoScaleEnabled_beforeShow = HMapAnnoScalingIsCurrentlyActive
            ' Reset on every show: under Mono OK's Click handler runs after FormClosed and would leave it set.
            tFormObj.pSaveClicked = False

            ' The modal call returns only after the form has closed, so FormClosed has already
            ' saved or reverted. The modeless call returns at once.
            If showModal Then
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(tFormObj)
            Else
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(tFormObj)
            End If
            Return showFormObj

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("FormShow failed.", "TORTERIO.HMap.F_HMapScaleListEdit.showFormObj", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll, False, Nothing)
            showFormObj = False
        End Try
    End Function

    ''' <summary>
    ''' Closing runs FormClosed, which saves only when OK was clicked and otherwise reverts. If no
    ''' live form exists, SharedFormObj creates one first and the Visible check then skips the
    ''' close.
    ''' </summary>
    Public Shared Function hideFormObj() As Boolean
        hideFormObj = True
        Try
            Dim tFormObj As F_HMapScaleListEdit = SharedFormObj()
            If tFormObj.Visible Then tFormObj.Close()

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("FormHide failed.", "TORTERIO.HMap.F_HMapScaleListEdit.hideFormObj", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll, False, Nothing)
            hideFormObj = False
        End Try
    End Function

    ''' <summary>
    ''' Creates the form on demand and throws when creation failed. initFormObj reports its errors
    ''' through the messaging helper and returns False instead of throwing.
    ''' </summary>
    Private Shared ReadOnly Property SharedFormObj() As F_HMapScaleListEdit
        Get
            If pFormObj Is Nothing OrElse pFormObj.IsDisposed Then initFormObj(False)
            If pFormObj Is Nothing Then Throw New Exception("Error creating shared instance of F_HMapScaleListEdit")
            Return pFormObj
        End Get
    End Property

    ''' <summary>
    ''' Pushes the shared active-name array into the grid's bound items, changing an item only when
    ''' its state differs. The Contains match is exact and case-sensitive, so "1:500" does not match
    ''' "1:500 ". Items named "1:1000" stay checked whatever the array holds, because their IsActive
    ''' setter forces it.
    ''' </summary>
    Private Shared Sub ScaleNamesActiveToDGV()
        For Each tRow As System.Windows.Forms.DataGridViewRow In pFormObj.DGV_HMapScales.Rows
            Dim tItem As HMapScaleItem = tRow.DataBoundItem
            If pHMapAnnoScaleNamesActive.Contains(tItem.DisplayName) Then
                ' Element muss auf AKTIV hin geprüft werden
                If Not tItem.IsActive = Windows.Forms.CheckState.Checked Then tItem.IsActive = Windows.Forms.CheckState.Checked
            Else
                ' Element muss auf INAKTIV hin geprüft werden
                If Not tItem.IsActive = Windows.Forms.CheckState.Unchecked Then tItem.IsActive = Windows.Forms.CheckState.Unchecked
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the shared array from the checked rows, in grid order. Example: rows 1:1, 1:500 and
    ''' 1:1000 with the last two checked give ";1:500;1:1000"; the leading semicolon is cut and the
    ''' split yields {"1:500","1:1000"}. With nothing checked the result is an empty array, not one
    ''' empty string.
    ''' </summary>
    Private Shared Sub ScaleNamesActiveFromDGV()
        Dim tNameActiveStr As String = ""
        For Each tRow As System.Windows.Forms.DataGridViewRow In pFormObj.DGV_HMapScales.Rows
            Dim tItem As HMapScaleItem = tRow.DataBoundItem
            If tItem.IsActive = Windows.Forms.CheckState.Checked Then tNameActiveStr &= ";" & tItem.DisplayName
        Next
        ' Beginnenden Semikolon löschen
        If tNameActiveStr.StartsWith(";") Then tNameActiveStr = Mid(tNameActiveStr, 2)
        ' String-Array aus Ergebnis erstellen
        pHMapAnnoScaleNamesActive = If(tNameActiveStr.Length > 0, tNameActiveStr.Split(";"), New String() {})
    End Sub

    ''' <summary>
    ''' Joins the names with semicolons; Nothing and an empty array both give an empty string.
    ''' Example: {"1:500","1:1000"} gives "1:500;1:1000".
    ''' </summary>
    Friend Shared Function ScaleNamesToString(ByRef ScaleListNames() As String) As String
        ScaleNamesToString = ""
        If Not ScaleListNames Is Nothing Then
            If ScaleListNames.Length > 0 Then
                ' String-Array aus Ergebnis erstellen
                ScaleNamesToString = Join(ScaleListNames, ";")
            End If
        End If
    End Function

    ''' <summary>
    ''' Parses a semicolon list into trimmed, non-empty names. Nothing, an empty string, or a string
    ''' of only semicolons and spaces gives an empty array. Example: " 1:500; ;1:1000 " yields
    ''' {"1:500","1:1000"}.
    ''' </summary>
    Friend Shared Function ScaleNamesToArr(ByRef ScaleListNamesStr As String) As String()
        ScaleNamesToArr = New String() {}
        If Not ScaleListNamesStr Is Nothing Then
            If ScaleListNamesStr.Replace(";", "").Trim.Length > 0 Then
                For Each tItemStr As String In ScaleListNamesStr.Trim.Split(";")
                    If tItemStr.Trim.Length > 0 Then
                        ' Grows the array by one slot per kept name. On the empty starting array
                        ' GetUpperBound(0) is -1, so the first ReDim creates slot 0, and each
                        ' later name goes into the new last slot.
                        ReDim Preserve ScaleNamesToArr(ScaleNamesToArr.GetUpperBound(0) + 1)
                        ScaleNamesToArr.SetValue(tItemStr.Trim, ScaleNamesToArr.GetUpperBound(0))
                    End If
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Rebinds the grid to the cached scale list of the active drawing. With no database, or an
    ''' empty list, the grid stays empty and unbound. Layout is suspended around the swap to avoid
    ''' intermediate redraws.
    ''' </summary>
    Private Shared Sub fillListFromCurrentDrawing(ByVal ResetCurrentScaleList As Boolean)
        With pFormObj.DGV_HMapScales
            .SuspendLayout()
            ' Clearing DataSource first unbinds the grid, because Rows.Clear throws on a
            ' data-bound grid. AutoGenerateColumns is off, so only the designer's columns are
            ' used.
            .DataSource = Nothing
            .Rows.Clear()
            .AutoGenerateColumns = False

            If Not AcadDocHandler.AcadDocDB Is Nothing Then
                Dim tScaleList As Dictionary(Of String, HMapScaleItem) = HMapScaleItemsList.getScaleListFromAutoCAD(AcadDocHandler.AcadDocDB, ResetCurrentScaleList)
                If Not tScaleList Is Nothing AndAlso tScaleList.Count > 0 Then
                    ' Rows are sorted by AnnotationScale.Scale descending. Scale is paper units
                    ' over drawing units, so scales 1 (1:1), 0.002 (1:500) and 0.001 (1:1000)
                    ' appear in that order. ToList gives the grid a list to bind to.
                    .DataSource = (From tItem In tScaleList.Values Order By tItem.HMapScale Descending).ToList
                End If
            End If
            .ResumeLayout()
        End With
    End Sub

#End Region
#End Region

#Region "Declarations, Properties"
    ''' <summary>
    ''' Set only by OK's Click handler and cleared on each show. FormClosed reads it together with
    ''' DialogResult to decide between saving and reverting.
    ''' </summary>
    Private pSaveClicked As Boolean = False

    ''' <summary>
    ''' The shared list of active annotation scale names. Every static helper and the nested classes
    ''' check it with exact, case-sensitive Contains.
    ''' </summary>
    Private Shared pHMapAnnoScaleNamesActive() As String = New String() {}
    ''' <summary>
    ''' Copies of the active names and of the enabled state, taken in showFormObj just before the
    ''' dialog opens.
    ''' </summary>
    Private Shared pHMapAnnoScaleNamesActive_beforeShow() As String = New String() {}
    Private Shared pHMapAnnoScaleEnabled_beforeShow As Boolean = False

    ''' <summary>
    ''' The setter compares old and new lists joined, upper-cased and trimmed. A change in letter
    ''' case alone is ignored, but a change in order counts. Example: {"1:500","1:1000"} against
    ''' {"1:1000","1:500"} is a change. Only a real change replaces the array and refreshes the
    ''' grid, and that refresh needs the shared form.
    ''' </summary>
    Friend Shared Property HMapAnnoScaleNamesActive() As String()
        Get
            HMapAnnoScaleNamesActive = pHMapAnnoScaleNamesActive
        End Get
        Set(ByVal value As String())
            If Not ScaleNamesToString(value).ToUpper.Trim = ScaleNamesToString(pHMapAnnoScaleNamesActive).ToUpper.Trim Then
                pHMapAnnoScaleNamesActive = value
                ScaleNamesActiveToDGV()
            End If
        End Set
    End Property

    Friend Shared Property HMapAnnoScalingIsCurrentlyActive() As Boolean
        Get
            ' Scaling counts as active only when the form's checkbox is ticked and at least one
            ' name is active. An empty list sends every helper into the inactive branch even with
            ' the box ticked. This reads pFormObj, so it throws if the form was never created.
            Return (pFormObj.CHK_HMapScalingActiv.Checked AndAlso HMapAnnoScaleNamesActive.Length > 0)
        End Get
        Set(ByVal value As Boolean)
            ' Assigning the checkbox raises CheckedChanged, so the grid and the bulk buttons
            ' follow the new value.
            If Not value = pFormObj.CHK_HMapScalingActiv.Checked Then pFormObj.CHK_HMapScalingActiv.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Copies a new insertion point to the block's representation at every active scale, but only
    ''' while scaling is active; otherwise it returns False and does nothing. Any failure is
    ''' reported through the messaging helper and also yields False. This includes the
    ''' annotation-info constructor throwing for an object without usable per-scale data.
    ''' </summary>
    Friend Shared Function syncBlockPositions(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef BlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference, _
                                              ByVal newBlockPos As Autodesk.AutoCAD.Geometry.Point3d) As Boolean
        syncBlockPositions = False

        Try
            If HMapAnnoScalingIsCurrentlyActive Then
                Dim tBlInfoAnnoItems As New HMapObjAnnotationInfo(TrAct, BlRef)
                If Not tBlInfoAnnoItems Is Nothing Then
                    syncBlockPositions = tBlInfoAnnoItems.syncBlockPos(TrAct, newBlockPos)
                End If
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Synchronisieren der BlockEinfügepunkte in verschiedenen Maßstäben", "TORTERIO.HMap.F_HMapScaleListEdit.syncBlockPositions", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll, False, Nothing)
        End Try
    End Function
#End Region

#Region "Form EventHandlers"
    Private Sub CMD_OK_Click(sender As Object, e As EventArgs) Handles CMD_OK.Click
        pSaveClicked = True
    End Sub

    ''' <summary>
    ''' Only OK sets pSaveClicked. Cancel and the window's close box take the Else branch and reload
    ''' the stored setting into the grid. The flag is reset when the form is shown.
    ''' </summary>
    Private Sub F_HMapScaleListEdit_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Mono closes a modal form as soon as OK sets its DialogResult, before OK's Click handler runs.
        If pSaveClicked OrElse DialogResult = DialogResult.OK Then
            ' The grid state must be read into the shared array first, because setDwgScale, the
            ' update pass and the combo refresh all read HMapAnnoScaleNamesActive.
            ScaleNamesActiveFromDGV()

            AppGlobal.setDwgScale(HMapAnnoScaleNamesActive, HMapAnnoScalingIsCurrentlyActive)
            ' Reapplies the saved choice to every auto-scaled symbol, dimension and signature in
            ' the drawing, in one transaction.
            Call updateAnnoSettings()
            Call UC_HMapMainUI.setScaleComboContent(HMapLoad.HMapMainUI.COMB_DWGProperties_MassStab)
        Else
            AppGlobal.getDwgScale()
            ' Resetting the grid from the reloaded names discards the ticks the user changed but
            ' did not save.
            ScaleNamesActiveToDGV()
        End If
    End Sub

    ''' <summary>
    ''' Ticks every row; the "1:1000" row is already forced on by its item setter.
    ''' </summary>
    Private Sub CMD_CheckAll_Click(sender As System.Object, e As System.EventArgs) Handles CMD_CheckAll.Click
        DGV_HMapScales.SuspendLayout()
        For Each tRow As System.Windows.Forms.DataGridViewRow In DGV_HMapScales.Rows
            Dim tItem As F_HMapScaleListEdit.HMapScaleItem = tRow.DataBoundItem
            tItem.IsActive = Windows.Forms.CheckState.Checked
        Next
        ' The bound items raise no change notification, so Refresh is needed for the grid to
        ' repaint the new checkbox states.
        DGV_HMapScales.Refresh()
        DGV_HMapScales.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Unticks every row except "1:1000", the scale that must always stay active; its item setter
    ''' would keep it checked anyway.
    ''' </summary>
    Private Sub CMD_UncheckAll_Click(sender As System.Object, e As System.EventArgs) Handles CMD_UncheckAll.Click
        DGV_HMapScales.SuspendLayout()
        For Each tRow As System.Windows.Forms.DataGridViewRow In DGV_HMapScales.Rows
            Dim tItem As F_HMapScaleListEdit.HMapScaleItem = tRow.DataBoundItem
            If Not tItem.DisplayName = "1:1000" Then tItem.IsActive = Windows.Forms.CheckState.Unchecked
        Next
        DGV_HMapScales.Refresh()
        DGV_HMapScales.ResumeLayout()
    End Sub

    ''' <summary>
    ''' The grid and both bulk buttons can be used only while scale management is ticked. Unticking
    ''' leaves the row states untouched, so they are still there when the box is ticked again.
    ''' </summary>
    Private Sub CHK_HMapScalingActiv_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CHK_HMapScalingActiv.CheckedChanged
        If CHK_HMapScalingActiv.Checked Then
            DGV_HMapScales.Enabled = True
            CMD_CheckAll.Enabled = True
            CMD_UncheckAll.Enabled = True
        Else
            DGV_HMapScales.Enabled = False
            CMD_CheckAll.Enabled = False
            CMD_UncheckAll.Enabled = False
        End If
    End Sub
#End Region

#Region "AnnoScale Functions"

    ''' <summary>
    ''' Reapplies the current scale setting to the whole active drawing under a document lock and
    ''' one transaction, in the order symbols, dimensions, signatures. Each pass catches and logs
    ''' its own errors, so a failure in one does not stop the next. An exception outside the passes
    ''' skips Commit, and disposing the uncommitted transaction discards every change.
    ''' </summary>
    Friend Shared Sub updateAnnoSettings()
        ' Messages added after this ID are the ones produced by this run, and only those are shown
        ' at the end.
        Dim tLastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll)
        Dim tAcadDoc As Autodesk.AutoCAD.ApplicationServices.Document = TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
        Dim tDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
        Dim tTrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
        ' The scale collection is fetched once and shared by all three passes instead of being
        ' read again for each object.
        Dim tAnnoScaleOCC As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection = getAnnoScales(tAcadDoc.Database)
        Try
            ' This can run after a modeless dialog closes, outside a command context, where
            ' database writes need an explicit document lock.
            tDocLock = tAcadDoc.LockDocument
            tTrAct = tAcadDoc.Database.TransactionManager.StartTransaction

            Call updateSymbAnnoScalable(tTrAct, tAcadDoc, tAnnoScaleOCC)
            Call updateDimensionsAnnoScalable(tTrAct, tAcadDoc, tAnnoScaleOCC)
            Call updateSignaturesAnnoScaleable(tTrAct, tAcadDoc, tAnnoScaleOCC)

            tTrAct.Commit()
        Catch ex As Exception
        Finally
            ' Disposing a committed transaction just ends it; disposing one without Commit rolls
            ' its changes back. The lock is released after the transaction, the reverse of the
            ' order in which they were taken.
            If Not tTrAct Is Nothing Then tTrAct.Dispose() : tTrAct = Nothing
            If Not tDocLock Is Nothing Then tDocLock.Dispose() : tDocLock = Nothing
        End Try
        ' The collected messages are shown only when new ones exist.
        If TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll) > tLastMsgID Then TORTERIOTools.TORTERIOMessaging.MessagesShow(tLastMsgID, TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll, Nothing, False, False, False)
    End Sub

    ''' <summary>
    ''' Selects every DIMENSION entity through the selection helper and runs the single-dimension
    ''' update on each valid, non-erased one. Objects are opened for read and upgraded only when a
    ''' change is needed.
    ''' </summary>
    Private Shared Sub updateDimensionsAnnoScalable(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef Occ As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection)
        Try
            Dim tSelSet As Autodesk.AutoCAD.EditorInput.SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByObjectType(AcadDoc.Editor, "DIMENSION", "*", True, False, "")
            If Not tSelSet Is Nothing Then
                If tSelSet.GetObjectIds.Length > 0 Then
                    For Each tObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId In tSelSet.GetObjectIds
                        If tObjID.IsValid AndAlso Not tObjID.IsErased Then
                            Dim tDimObj As Autodesk.AutoCAD.DatabaseServices.Dimension = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, tObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                            Call updateDimensionsAnnoScalable_Single(TrAct, tDimObj, Occ)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei AnnoScaleZuweisung.", "TORTERIO.HMap.F_HMapScaleListEdit.updateSymbAnnoScalable", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Aligns one dimension and its style with the scaling mode. Active mode makes the style
    ''' non-annotative before contexts are set and the dimension itself afterwards; inactive mode
    ''' makes both annotative again. When Occ is omitted, the scale collection is read from the
    ''' dimension's own database.
    ''' </summary>
    Friend Shared Sub updateDimensionsAnnoScalable_Single(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef DimObj As Autodesk.AutoCAD.DatabaseServices.Dimension, _
                                                          Optional ByRef Occ As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection = Nothing)
        Try
            Dim tOcc As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection = Occ
            If tOcc Is Nothing Then tOcc = getAnnoScales(DimObj.Database)

            Dim tDimStyle As Autodesk.AutoCAD.DatabaseServices.DimStyleTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, DimObj.DimensionStyle, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            ' The style is opened for read and upgraded only when its annotative flag actually has
            ' to change, so an unchanged style is never written.
            If HMapAnnoScalingIsCurrentlyActive AndAlso tDimStyle.Annotative = Autodesk.AutoCAD.DatabaseServices.AnnotativeStates.True Then
                ' Wenn Maßstabsverwaltung AKTIV ist und Block annotative ist, die Dimensionsdefinition NICHT annotative setzen (jede Anno rechnen)
                If Not (tDimStyle.IsWriteEnabled) Then tDimStyle.UpgradeOpen()
                tDimStyle.Annotative = 0
            ElseIf Not HMapAnnoScalingIsCurrentlyActive AndAlso tDimStyle.Annotative = Autodesk.AutoCAD.DatabaseServices.AnnotativeStates.False Then
                ' Wenn Maßstabsverwaltung INAKTIV ist und Block NICHT annotative ist, die Dimensionsdefinition wieder annotative setzen
                If Not (tDimStyle.IsWriteEnabled) Then tDimStyle.UpgradeOpen()
                tDimStyle.Annotative = 1
            End If

            Dim tAnnoScaleCached As Autodesk.AutoCAD.DatabaseServices.AnnotationScale = Nothing
            ' The :1000 scale, or failing that a scale with value 1, is processed before the rest
            ' of the collection. It also appears in the loop below, where the HasContext checks
            ' make the second visit a no-op.
            If tAnnoScaleCached Is Nothing Then tAnnoScaleCached = getAnnoScale1000(DimObj.Database)

            ' erst die Anno-Cahched setzen
            Call setAnnoScaleContext(DimObj, tAnnoScaleCached)

            ' dann alle in der Liste setzen
            For Each tAnnoScale As Autodesk.AutoCAD.DatabaseServices.AnnotationScale In tOcc
                ' Each scale in the drawing is added to or removed from the dimension according to
                ' the active list, so inactive scales end up with no context on the object.
                Call setAnnoScaleContext(DimObj, tAnnoScale)
            Next

            ' This runs after the context loop, so the contexts are edited while the object still
            ' has its previous annotative state.
            If HMapAnnoScalingIsCurrentlyActive AndAlso DimObj.Annotative = Autodesk.AutoCAD.DatabaseServices.AnnotativeStates.True Then
                ' Wenn Maßstabsverwaltung AKTIV ist und Block annotative ist, den Block NICHT annotative setzen (jede Anno rechnen)
                If Not (DimObj.IsWriteEnabled) Then DimObj.UpgradeOpen()
                DimObj.Annotative = 0
            ElseIf Not HMapAnnoScalingIsCurrentlyActive AndAlso DimObj.Annotative = Autodesk.AutoCAD.DatabaseServices.AnnotativeStates.False Then
                ' Wenn Maßstabsverwaltung INAKTIV ist und Block NICHT annotative ist, den Block wieder annotative setzen
                If Not (DimObj.IsWriteEnabled) Then DimObj.UpgradeOpen()
                DimObj.Annotative = 1
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei AnnoScaleZuweisung.", "TORTERIO.HMap.F_HMapScaleListEdit.updateDimensionsAnnoScalable_DimObj", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Selects block references whose names are in HMapSymbols.BlockNames_AUTOSCALE and runs the
    ''' single-block update on each valid, non-erased one with the shared scale collection.
    ''' </summary>
    Private Shared Sub updateSymbAnnoScalable(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef Occ As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection)
        Try
            Dim tSelSet As Autodesk.AutoCAD.EditorInput.SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDoc.Editor, HMapSymbols.BlockNames_AUTOSCALE, Nothing, True, False, Nothing)
            If Not tSelSet Is Nothing Then
                If tSelSet.GetObjectIds.Length > 0 Then
                    For Each tObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId In tSelSet.GetObjectIds
                        If tObjID.IsValid AndAlso Not tObjID.IsErased Then
                            Dim tBlockRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, tObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                            Call updateSymbAnnoScalable_Single(TrAct, tBlockRef, Occ)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei AnnoScaleZuweisung.", "TORTERIO.HMap.F_HMapScaleListEdit.updateSymbAnnoScalable", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Groups signature block references so that each group is turned into selection objects once.
    ''' Every HMapSigBoesch, HMapSigMauer and HMapSigZaun object found is then told to save its
    ''' cache data within the shared transaction.
    ''' </summary>
    Private Shared Sub updateSignaturesAnnoScaleable(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef Occ As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection)
        Try
            Dim tSelSet As Autodesk.AutoCAD.EditorInput.SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDoc.Editor, HMapObjects.HMapSigBase.getBlockNamesToSelect(), Nothing, True, False, Nothing)
            If Not tSelSet Is Nothing Then
                If tSelSet.GetObjectIds.Length > 0 Then
                    Dim tColSigDBObjsBlockNames As New Microsoft.VisualBasic.Collection
                    Dim tColSigDBObjs As New Microsoft.VisualBasic.Collection
                    ' Auswertung der gefunden BlockReferences
                    For Each tObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId In tSelSet.GetObjectIds
                        If tObjID.IsValid AndAlso Not tObjID.IsErased Then
                            Dim tBlockRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, tObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                            If Not tColSigDBObjsBlockNames.Contains(tBlockRef.Name.ToUpper) Then tColSigDBObjsBlockNames.Add(tBlockRef, tBlockRef.Name.ToUpper)
                            ' The grouping key joins parts 0 and 1 of the block name split on "$".
                            ' Collection keys ignore case, so names that differ only after the
                            ' second part, or only in case, form one group, represented by the
                            ' first reference found.
                            Dim tBlockFull As String = TORTERIOTools.TORTERIOString.TORTERIO_StringPart(tBlockRef.Name, 0, "$") & "$" & TORTERIOTools.TORTERIOString.TORTERIO_StringPart(tBlockRef.Name, 1, "$")
                            If Not tColSigDBObjs.Contains(tBlockFull) Then
                                tColSigDBObjs.Add(tBlockRef, tBlockFull)
                            End If
                        End If
                    Next
                    ' Aufbereitung der Selection Liste für zentrale Steuerung
                    Dim tSigTowerSel As New HMapSelection
                    ' Each representative reference adds its objects to the same selection, which
                    ' collects the objects behind all groups.
                    For Each tDBObj As Autodesk.AutoCAD.DatabaseServices.BlockReference In tColSigDBObjs
                        Call HMapObjects.getHMapSelFromDBObj(TrAct, AcadDoc, tDBObj, tSigTowerSel)
                    Next
                    ' Saving is skipped when the selection's Count("") reports no objects.
                    If Not tSigTowerSel Is Nothing AndAlso tSigTowerSel.Count("") > 0 Then
                        For Each tSigTower As HMapObjects.HMapObjectBase In tSigTowerSel.pSelectedAllObjs
                            ' Dispatch compares exact runtime type names, so only objects whose
                            ' type is exactly one of these three classes are saved; any other
                            ' HMapObjectBase type is skipped.
                            Select Case tSigTower.GetType.ToString
                                Case GetType(HMapObjects.HMapSigBoesch).ToString
                                    DirectCast(tSigTower, HMapObjects.HMapSigBoesch).saveCacheData(TrAct, AcadDoc)
                                Case GetType(HMapObjects.HMapSigMauer).ToString
                                    DirectCast(tSigTower, HMapObjects.HMapSigMauer).saveCacheData(TrAct, AcadDoc)
                                Case GetType(HMapObjects.HMapSigZaun).ToString
                                    DirectCast(tSigTower, HMapObjects.HMapSigZaun).saveCacheData(TrAct, AcadDoc)
                            End Select
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei AnnoScaleZuweisung.", "TORTERIO.HMap.F_HMapScaleListEdit.updateSymbAnnoScalable", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Aligns a block the same way as a dimension, but only the block definition's annotative flag
    ''' is switched. Then the :1000 (or value-1) scale and every drawing scale are added to or
    ''' removed from the reference. Called with only TrAct and BlRef, it reads the scale collection
    ''' from the reference's database.
    ''' </summary>
    Friend Shared Sub updateSymbAnnoScalable_Single(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef BlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference, _
                                                    Optional ByRef Occ As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection = Nothing)
        Try
            Dim tOcc As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection = Occ
            If tOcc Is Nothing Then tOcc = getAnnoScales(BlRef.Database)

            Dim tBlTRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, BlRef.BlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            If HMapAnnoScalingIsCurrentlyActive AndAlso tBlTRec.Annotative = Autodesk.AutoCAD.DatabaseServices.AnnotativeStates.True Then
                ' Wenn Maßstabsverwaltung AKTIV ist und Block annotative ist, den Block NICHT annotative setzen (jede Anno rechnen)
                If Not (tBlTRec.IsWriteEnabled) Then tBlTRec.UpgradeOpen()
                tBlTRec.Annotative = 0
            ElseIf Not HMapAnnoScalingIsCurrentlyActive AndAlso tBlTRec.Annotative = Autodesk.AutoCAD.DatabaseServices.AnnotativeStates.False Then
                ' Wenn Maßstabsverwaltung INAKTIV ist und Block NICHT annotative ist, den Block wieder annotative setzen
                If Not (tBlTRec.IsWriteEnabled) Then tBlTRec.UpgradeOpen()
                tBlTRec.Annotative = 1
            End If

            Dim tAnnoScaleCached As Autodesk.AutoCAD.DatabaseServices.AnnotationScale = Nothing
            If tAnnoScaleCached Is Nothing Then tAnnoScaleCached = getAnnoScale1000(BlRef.Database)

            ' erst die Anno-Cahched setzen
            Call setAnnoScaleContext(BlRef, tAnnoScaleCached)

            ' dann alle in der Liste setzen
            For Each tAnnoScale As Autodesk.AutoCAD.DatabaseServices.AnnotationScale In tOcc
                Call setAnnoScaleContext(BlRef, tAnnoScale)
            Next

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei AnnoScaleZuweisung.", "TORTERIO.HMap.F_HMapScaleListEdit.updateSymbAnnoScalable_Single", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the definition's flag the same way, but then processes only the one scale whose
    ''' ratio matches AnnoScaleValue. Every other context on the reference is left as it was.
    ''' </summary>
    Friend Shared Sub updateSymbAnnoScalable_Single(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef BlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference, _
                                                    ByVal AnnoScaleValue As Double)
        Try
            Dim tAnnoScaleOCC As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection = getAnnoScales(BlRef.Database)

            Dim tBlTRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, BlRef.BlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
            If HMapAnnoScalingIsCurrentlyActive AndAlso tBlTRec.Annotative = Autodesk.AutoCAD.DatabaseServices.AnnotativeStates.True Then
                ' Wenn Maßstabsverwaltung AKTIV ist und Block annotative ist, den Block NICHT annotative setzen (jede Anno rechnen)
                If Not (tBlTRec.IsWriteEnabled) Then tBlTRec.UpgradeOpen()
                tBlTRec.Annotative = 0
            ElseIf Not HMapAnnoScalingIsCurrentlyActive AndAlso tBlTRec.Annotative = Autodesk.AutoCAD.DatabaseServices.AnnotativeStates.False Then
                ' Wenn Maßstabsverwaltung INAKTIV ist und Block NICHT annotative ist, den Block wieder annotative setzen
                If Not (tBlTRec.IsWriteEnabled) Then tBlTRec.UpgradeOpen()
                tBlTRec.Annotative = 1
            End If

            For Each tAnnoScale As Autodesk.AutoCAD.DatabaseServices.AnnotationScale In tAnnoScaleOCC
                ' Example: AnnoScaleValue 500 gives 1/500 = 0.002, so only a scale whose Scale
                ' equals that Double exactly is processed. If none matches, nothing on the
                ' reference changes.
                If tAnnoScale.Scale = (1 / AnnoScaleValue) Then
                    setAnnoScaleContext(BlRef, tAnnoScale)
                End If
            Next

        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei AnnoScaleZuweisung.", "TORTERIO.HMap.F_HMapScaleListEdit.updateSymbAnnoScalable_Single", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll, False, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Decides for one scale whether the block reference should carry it. With scaling active, a
    ''' scale in the active list is added and the scale factors are reset to 1,1,1, while a scale
    ''' not in the list is removed if present. With scaling inactive, the scale is removed if
    ''' present. Errors, including a Nothing scale, go only to the debug output.
    ''' </summary>
    Private Shared Sub setAnnoScaleContext(ByRef BlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference, ByRef AnnoScaleContext As Autodesk.AutoCAD.DatabaseServices.AnnotationScale)
        Try
            If HMapAnnoScalingIsCurrentlyActive Then
                If HMapAnnoScaleNamesActive.Contains(AnnoScaleContext.Name) Then
                    ' Aktive Anno-Scale - wenn nötig hinzufügen
                    If Not BlRef.HasContext(AnnoScaleContext) Then
                        If Not BlRef.IsWriteEnabled Then BlRef.UpgradeOpen()
                        BlRef.AddContext(AnnoScaleContext)
                    End If
                    ' die Skalierung des Blocks noch auf 1,1,1 setzen (nciht zwingend annotative, aber vernüftig)
                    If Not BlRef.ScaleFactors.X = 1 Then
                        ' Only the X factor is tested, so a reference with X = 1 keeps whatever Y
                        ' and Z it has.
                        If Not BlRef.IsWriteEnabled Then BlRef.UpgradeOpen()
                        BlRef.ScaleFactors = New Autodesk.AutoCAD.Geometry.Scale3d(1, 1, 1)
                    End If
                Else
                    ' Inaktive Anno-Scale - wenn nötig entfernen
                    If BlRef.HasContext(AnnoScaleContext) Then
                        If Not BlRef.IsWriteEnabled Then BlRef.UpgradeOpen()
                        BlRef.RemoveContext(AnnoScaleContext)
                    End If
                End If
            Else
                ' prüfen ob AktScale gesetzt ist - wenn nötig entfernen
                If BlRef.HasContext(AnnoScaleContext) Then
                    If Not BlRef.IsWriteEnabled Then BlRef.UpgradeOpen()
                    BlRef.RemoveContext(AnnoScaleContext)
                End If
            End If
        Catch ex As Exception
            Debug.Print("Fehler bei Zuweisung eines Maßstabs zu einem BlockRef-Objekt")
        End Try
    End Sub

    ''' <summary>
    ''' Makes the same add-or-remove decision for a dimension, without the scale-factor reset.
    ''' </summary>
    Private Shared Sub setAnnoScaleContext(ByRef DimObj As Autodesk.AutoCAD.DatabaseServices.Dimension, ByRef AnnoScaleContext As Autodesk.AutoCAD.DatabaseServices.AnnotationScale)
        Try
            If HMapAnnoScalingIsCurrentlyActive Then
                If HMapAnnoScaleNamesActive.Contains(AnnoScaleContext.Name) Then
                    ' Aktive Anno-Scale - wenn nötig hinzufügen
                    If Not DimObj.HasContext(AnnoScaleContext) Then
                        If Not DimObj.IsWriteEnabled Then DimObj.UpgradeOpen()
                        DimObj.AddContext(AnnoScaleContext)
                    End If
                Else
                    ' Inaktive Anno-Scale - wenn nötig entfernen
                    If DimObj.HasContext(AnnoScaleContext) Then
                        If Not DimObj.IsWriteEnabled Then DimObj.UpgradeOpen()
                        DimObj.RemoveContext(AnnoScaleContext)
                    End If
                End If
            Else
                ' prüfen ob AktScale gesetzt ist - wenn nötig entfernen
                If DimObj.HasContext(AnnoScaleContext) Then
                    If Not DimObj.IsWriteEnabled Then DimObj.UpgradeOpen()
                    DimObj.RemoveContext(AnnoScaleContext)
                End If
            End If
        Catch ex As Exception
            Debug.Print("Fehler bei Zuweisung eines Maßstabs zu einem Dimension-Objekt")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the drawing's annotation scale collection from the object context manager under the
    ''' ACDB_ANNOTATIONSCALES name, or Nothing when the lookup throws.
    ''' </summary>
    Private Shared Function getAnnoScales(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database) As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection
        getAnnoScales = Nothing
        Try
            Dim tManager As Autodesk.AutoCAD.DatabaseServices.ObjectContextManager = AcadDocDB.ObjectContextManager()
            Dim tOccc As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection = tManager.GetContextCollection("ACDB_ANNOTATIONSCALES")
            If Not tOccc Is Nothing Then getAnnoScales = tOccc
        Catch ex As Exception
            Debug.Print("Fehler beim Abrufen der AnnoScales")
        End Try
    End Function

    ''' <summary>
    ''' Lists the active scales as drawing-unit ratios, each value once. Example: active 1:500 with
    ''' Scale 0.002 adds 500, and another active scale with the same ratio under a different name is
    ''' skipped. An empty active list gives an empty list.
    ''' </summary>
    Friend Shared Function getAnnoScales_asValueArray(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database) As List(Of Double)
        getAnnoScales_asValueArray = New List(Of Double)
        Try
            Dim tAnnoScales As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection = getAnnoScales(AcadDocDB)
            If Not tAnnoScales Is Nothing Then
                For Each tAnnoScale As Autodesk.AutoCAD.DatabaseServices.AnnotationScale In tAnnoScales
                    If HMapAnnoScaleNamesActive.Contains(tAnnoScale.Name) AndAlso Not getAnnoScales_asValueArray.Contains(1 / tAnnoScale.Scale) Then getAnnoScales_asValueArray.Add(1 / tAnnoScale.Scale)
                Next
            End If
        Catch ex As Exception
            Debug.Print("Fehler beim Abrufen der AnnoScales")
        End Try
    End Function

    ''' <summary>
    ''' Picks the first scale whose name ends in ":1000". If none exists, it falls back to the first
    ''' scale with value 1. Returns Nothing if neither is found or the lookup fails.
    ''' </summary>
    Friend Shared Function getAnnoScale1000(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database) As Autodesk.AutoCAD.DatabaseServices.AnnotationScale
        getAnnoScale1000 = Nothing
        Try
            Dim tAnnoScales As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection = getAnnoScales(AcadDocDB)
            For Each tAnnoScale As Autodesk.AutoCAD.DatabaseServices.AnnotationScale In tAnnoScales
                If tAnnoScale.Name.EndsWith(":1000") Then
                    getAnnoScale1000 = tAnnoScale
                    Exit For
                End If
            Next
            If getAnnoScale1000 Is Nothing Then
                ' Maßstab :1000 nicht gefunden - Maßstab mit Skalierung 1 verwenden
                For Each tAnnoScale As Autodesk.AutoCAD.DatabaseServices.AnnotationScale In tAnnoScales
                    If tAnnoScale.Scale = 1 Then
                        getAnnoScale1000 = tAnnoScale
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Makes the drawing's current annotation scale (CANNOSCALE) the first scale whose name ends
    ''' with ":" plus the short name. Example: "500" matches "1:500" but not "1:1500", since the
    ''' colon must come right before it. When nothing matches, CANNOSCALE stays unchanged.
    ''' </summary>
    Friend Shared Sub setCurrentAnnoScale(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database, ByVal ScaleNameShort As String)
        Try
            Dim tAnnoScaleCol As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection = AcadDocDB.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES")
            For Each tAnnoScale As Autodesk.AutoCAD.DatabaseServices.AnnotationScale In tAnnoScaleCol
                If tAnnoScale.Name.EndsWith(":" & ScaleNameShort.ToString) Then
                    AcadDocDB.Cannoscale = tAnnoScale
                    Exit For
                End If
            Next
        Catch ex As Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim setzen von CANNOSCALE to '" & ScaleNameShort & "')", "TORTERIO.HMap.F_HMapScaleListEdit.setCurrentAnnoScale", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll, False, Nothing)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Keeps the "1:1000" checkbox from being cleared: a click in column 0 on that row cancels the
    ''' pending edit.
    ''' </summary>
    Private Sub DGV_HMapScales_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV_HMapScales.CellContentClick, DGV_HMapScales.CellContentDoubleClick
        ' die Checkboxen für den Standard-Maßstab/Anno-Scale (1:1000) nicht ausschaltbar machen
        If e.ColumnIndex = 0 Then
            Dim tItem As HMapScaleItem = DGV_HMapScales.CurrentRow.DataBoundItem
            If tItem.DisplayName = "1:1000" Then DGV_HMapScales.CancelEdit()
        End If
    End Sub

#Region "Classes"
    ''' <summary>
    ''' Keeps one cached dictionary of scale items for one drawing file, so repeated lookups for the
    ''' same drawing reuse it. Its fields are shared, not per form.
    ''' </summary>
    Friend Class HMapScaleItemsList
        ''' <summary>
        ''' The cache and the file name it was built for.
        ''' </summary>
        Private Shared pScaleListCached As Dictionary(Of String, HMapScaleItem) = Nothing
        Private Shared pScaleListCachedDwgFullName As String = ""
        Friend Shared Sub myFinalize()
            If Not pScaleListCached Is Nothing Then pScaleListCached.Clear() : pScaleListCached = Nothing
            pScaleListCachedDwgFullName = ""
        End Sub
        ''' <summary>
        ''' Returns the cached list, rebuilding it when the database is Nothing, the file name
        ''' differs from the cached one, or a reset is requested. With no database, an empty
        ''' dictionary is cached and returned. The file name is recorded only after a complete
        ''' build.
        ''' </summary>
        Friend Shared Function getScaleListFromAutoCAD(ByRef AcadDocDB As Autodesk.AutoCAD.DatabaseServices.Database, ByVal ResetCurrentScaleList As Boolean) As Dictionary(Of String, HMapScaleItem)
            ' Vorhandene Liste verwerfen, wenn nötig
            If AcadDocDB Is Nothing OrElse Not AcadDocDB.Filename = pScaleListCachedDwgFullName OrElse ResetCurrentScaleList Then
                If Not pScaleListCached Is Nothing Then
                    pScaleListCached.Clear() : pScaleListCached = Nothing
                End If
            End If

            ' Neue Liste erstellen, wenn nötig
            If pScaleListCached Is Nothing Then
                pScaleListCached = New Dictionary(Of String, HMapScaleItem)

                ' Neu füllen
                If Not AcadDocDB Is Nothing Then
                    Dim tTrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
                    Try
                        tTrAct = AcadDocDB.TransactionManager.StartTransaction()

                        ' Called before the items are built; the items take their initial checked
                        ' state from pHMapAnnoScaleNamesActive.
                        AppGlobal.getDwgScale()

                        Dim tAnnoScaleOCC As Autodesk.AutoCAD.DatabaseServices.ObjectContextCollection = AcadDocDB.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES")
                        For Each tAnnoScale As Autodesk.AutoCAD.DatabaseServices.AnnotationScale In tAnnoScaleOCC
                            Dim tsscale As Double = tAnnoScale.Scale
                            Dim tScaleName As String = tAnnoScale.Name
                            ' Both name arguments receive the AutoCAD scale name. An item starts
                            ' checked when its name is in the active list, and always when it is
                            ' "1:1000".
                            Dim tScaleItem As New HMapScaleItem(tsscale, tScaleName, tScaleName, pHMapAnnoScaleNamesActive.Contains(tScaleName))
                            ' The key is the upper-cased, trimmed name, so a later scale whose
                            ' name differs only in case or surrounding spaces is dropped and the
                            ' first one kept.
                            If Not pScaleListCached.ContainsKey(tScaleItem.Key) Then pScaleListCached.Add(tScaleItem.Key, tScaleItem)
                        Next
                        pScaleListCachedDwgFullName = AcadDocDB.Filename
                    Catch ex As Exception
                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Erstellen der Maßstabsliste", "TORTERIO.HMap.HMapAnnoScale.HMapScaleItemsList.getScaleListFromAutoCAD", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.ShowAll, False, Nothing)
                    Finally
                        ' The transaction is used only for reading and is disposed without Commit.
                        If Not tTrAct Is Nothing Then tTrAct.Dispose() : tTrAct = Nothing
                    End Try
                End If
            End If
            getScaleListFromAutoCAD = pScaleListCached
        End Function
    End Class

    ''' <summary>
    ''' One grid row: the scale ratio, its name and a tri-state check value. The item raises no
    ''' property-change events.
    ''' </summary>
    Friend Class HMapScaleItem
        Private pScaleValue As Double = 1
        Private pScaleNameHMap As String = "1:1000"
        Private pScaleNameAnno As String = "1:1000"
        Private pIsActive As Windows.Forms.CheckState = Windows.Forms.CheckState.Unchecked

        Friend Sub New(ByVal ScaleValue As Double, ByVal ScaleNameHMap As String, ByVal ScaleNameAnno As String, ByVal IsActive As Boolean)
            pScaleValue = ScaleValue
            pScaleNameHMap = ScaleNameHMap
            pScaleNameAnno = ScaleNameAnno
            ' The "1:1000" scale starts checked whatever IsActive says.
            If IsActive OrElse pScaleNameAnno = "1:1000" Then pIsActive = Windows.Forms.CheckState.Checked
        End Sub
        ''' <summary>
        ''' Dictionary key: the name upper-cased and trimmed.
        ''' </summary>
        Friend ReadOnly Property Key() As String
            Get
                Key = pScaleNameHMap.ToUpper.Trim
            End Get
        End Property
        Public ReadOnly Property DisplayName() As String
            Get
                DisplayName = pScaleNameHMap
            End Get
        End Property
        Public ReadOnly Property HMapScale() As Double
            Get
                HMapScale = pScaleValue
            End Get
        End Property
        ''' <summary>
        ''' Any value, including Indeterminate, is stored as given. The exception is the "1:1000"
        ''' item, which is forced to Checked so it cannot be switched off from code or from the
        ''' grid.
        ''' </summary>
        Public Property IsActive() As Windows.Forms.CheckState
            Get
                IsActive = pIsActive
            End Get
            Set(ByVal value As Windows.Forms.CheckState)
                If pScaleNameAnno = "1:1000" Then
                    pIsActive = Windows.Forms.CheckState.Checked
                Else
                    pIsActive = value
                End If
            End Set
        End Property
    End Class

#Region "AnnoTools - AnnoScale Functions for Blocks"
    ''' <summary>
    ''' Holds, for one drawing object, a snapshot of position, rotation and scale factors under each
    ''' active annotation scale, keyed by upper-cased scale name. New values can be written back per
    ''' scale. Construction throws when no snapshot could be taken.
    ''' </summary>
    Friend Class HMapObjAnnotationInfo
        Private pObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId = Autodesk.AutoCAD.DatabaseServices.ObjectId.Null
        Private pDrawingScales As Dictionary(Of String, String) = Nothing
        Private pDrawingScalesValidFor_DrawingName As String = ""
        ''' <summary>
        ''' Filled by getInfo; the keys are HMapObjAnnotationInfoSingle.Key values.
        ''' </summary>
        Private pAnnoScaleInformations As New Dictionary(Of String, HMapObjAnnotationInfoSingle)

        Friend Sub New(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef DbObj As Autodesk.AutoCAD.DatabaseServices.DBObject)
            ' When reading fails, an object whose type is exactly BlockReference and whose name is
            ' in the auto-scale list gets its scale contexts first and is read again. Any other
            ' object, or a second failure, throws.
            If Not getInfo(TrAct, DbObj) Then
                Dim tSuccessfullyUpdate As Boolean = False
                If DbObj.GetType.Equals(GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference)) Then
                    Dim tBlReference As Autodesk.AutoCAD.DatabaseServices.BlockReference = DbObj
                    Dim tBlName As String = TORTERIOAcadConn.TORTERIOAcTools.getBlockName(TrAct, tBlReference, True)
                    ' The upper-cased name is wrapped in commas before the lookup, so a name that
                    ' is only part of a longer entry does not match.
                    If HMapSymbols.BlockNames_AUTOSCALE.Contains("," & tBlName.ToUpper & ",") Then
                        F_HMapScaleListEdit.updateSymbAnnoScalable_Single(TrAct, tBlReference)
                        tSuccessfullyUpdate = getInfo(TrAct, DbObj)
                    End If
                End If
                If Not tSuccessfullyUpdate Then
                    Throw New Exception("Error getting Annotative-Info from Object")
                End If
            End If
        End Sub
        ''' <summary>
        ''' Opens the object by ID and reads it. Any exception while opening or reading is swallowed
        ''' and turned into the same failure exception.
        ''' </summary>
        Friend Sub New(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal ObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId)
            Dim tSucessfullyRead As Boolean = False
            Try
                tSucessfullyRead = getInfo(TrAct, TrAct.GetObject(ObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead))
            Catch ex As Exception
            End Try
            If Not tSucessfullyRead Then
                Throw New Exception("Error getting Annotative-Info from Object")
            End If
        End Sub
        ''' <summary>
        ''' Records the object's ID. If the object has an extension dictionary and its Annotative
        ''' property reads as False, one snapshot is taken per drawing scale in the active list.
        ''' Objects without an Annotative property, annotative objects and objects without an
        ''' extension dictionary return False.
        ''' </summary>
        Private Function getInfo(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef DbObj As Autodesk.AutoCAD.DatabaseServices.DBObject) As Boolean
            getInfo = False
            Try
                pObjID = DbObj.ObjectId
                If DbObj.ExtensionDictionary.IsValid Then
                    Dim tObjTypeAnnoPI As System.Reflection.PropertyInfo = DbObj.GetType.GetProperty("Annotative")
                    ' Annotative is read by reflection so any DBObject type can be passed. The
                    ' value is converted to Integer and compared with AnnotativeStates.False.
                    If Not tObjTypeAnnoPI Is Nothing AndAlso CInt(tObjTypeAnnoPI.GetValue(DbObj, Nothing)) = Autodesk.AutoCAD.DatabaseServices.AnnotativeStates.False Then
                        For Each tScale As Autodesk.AutoCAD.DatabaseServices.AnnotationScale In F_HMapScaleListEdit.getAnnoScales(DbObj.Database)
                            If pHMapAnnoScaleNamesActive.Contains(tScale.Name) Then
                                Try
                                    ' A failing snapshot or a duplicate key skips only that scale,
                                    ' so the other scales are still recorded.
                                    Dim tInfoSingle As New HMapObjAnnotationInfoSingle(pObjID, TrAct, tScale)
                                    pAnnoScaleInformations.Add(tInfoSingle.Key, tInfoSingle)
                                Catch ex As Exception
                                End Try
                            End If
                        Next
                        ' Success means at least one active scale was captured.
                        getInfo = (pAnnoScaleInformations.Count > 0)
                    End If
                Else
                    ' Kein ExtReposDictEintrag
                End If
            Catch ex As Exception
                getInfo = False
            End Try
        End Function

        ''' <summary>
        ''' Moves, rescales and rotates the object's representation for one scale, found by
        ''' upper-cased name. Returns False when that scale was not captured or the write failed.
        ''' </summary>
        Friend Function setInfoByScale(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal ScaleName As String, ByRef NewInsPnt As Autodesk.AutoCAD.Geometry.Point3d, ByRef NewScale As Autodesk.AutoCAD.Geometry.Scale3d, ByVal NewRot As Double, ByVal UpdateScreen As Boolean) As Boolean
            setInfoByScale = False
            ' The name is upper-cased but not trimmed, while the keys are trimmed, so a name with
            ' surrounding spaces finds nothing.
            If pAnnoScaleInformations.ContainsKey(ScaleName.ToUpper) Then
                Dim tInfo As HMapObjAnnotationInfoSingle = pAnnoScaleInformations(ScaleName.ToUpper)
                setInfoByScale = tInfo.setNewValues(TrAct, NewInsPnt, True, NewScale, True, NewRot, True)
            Else
                ' Maßstab nicht vorhanden
            End If
        End Function

        ''' <summary>
        ''' Applies only the new insertion point to every captured scale. A failure at one scale
        ''' makes the result False, but the loop still updates the others.
        ''' </summary>
        Friend Function syncBlockPos(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal Pnt As Autodesk.AutoCAD.Geometry.Point3d) As Boolean
            syncBlockPos = True
            Try
                For Each tInfo As HMapObjAnnotationInfoSingle In pAnnoScaleInformations.Values
                    If Not tInfo.setNewValues(TrAct, Pnt, True, Nothing, False, 0, False) Then syncBlockPos = False
                Next
            Catch ex As Exception
                syncBlockPos = False
            End Try
        End Function

        ''' <summary>
        ''' Snapshot of one object at one annotation scale, with the values read while that scale
        ''' was current.
        ''' </summary>
        Private Class HMapObjAnnotationInfoSingle
            Private pAnnoScale As Autodesk.AutoCAD.DatabaseServices.AnnotationScale = Nothing
            Private pObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId = Autodesk.AutoCAD.DatabaseServices.ObjectId.Null
            Private pKey As String = ""
            ReadOnly Property Key() As String
                Get
                    Key = pKey.Trim.ToUpper
                End Get
            End Property
            Private pInsPnt As Autodesk.AutoCAD.Geometry.Point3d = Nothing
            Private pRotation As Double
            Private pScale As Autodesk.AutoCAD.Geometry.Scale3d = Nothing
            ''' <summary>
            ''' Only a BlockReference yields values; for other types position, rotation and scale
            ''' keep their defaults.
            ''' </summary>
            Friend Sub New(ByRef ObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId, ByRef Tract As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AnnoScale As Autodesk.AutoCAD.DatabaseServices.AnnotationScale)
                pObjID = ObjID
                pAnnoScale = AnnoScale
                pKey = pAnnoScale.Name.ToUpper

                Dim tDB As Autodesk.AutoCAD.DatabaseServices.Database = ObjID.Database
                Dim tActAnnoScale As Autodesk.AutoCAD.DatabaseServices.AnnotationScale = tDB.Cannoscale
                ' Makes this scale current before the read, so the reference reports its values
                ' for this scale. Names are compared so an equal scale is not reassigned.
                If Not pAnnoScale.Name = tDB.Cannoscale.Name Then tDB.Cannoscale = pAnnoScale

                Dim tDbObj As Autodesk.AutoCAD.DatabaseServices.DBObject = Tract.GetObject(ObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                Select Case tDbObj.GetType.Name
                    Case GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference).Name
                        Dim tBlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = tDbObj
                        pInsPnt = tBlRef.Position
                        pRotation = tBlRef.Rotation
                        pScale = tBlRef.ScaleFactors
                End Select
                ' The original scale is put back, so the user's current scale is the same after
                ' the read as before it.
                If Not tDB.Cannoscale.Name = tActAnnoScale.Name Then tDB.Cannoscale = tActAnnoScale
            End Sub
            ''' <summary>
            ''' Writes the requested values at this scale only where they differ from the snapshot:
            ''' a position more than 0.0001 drawing units away, any scale-factor difference or any
            ''' rotation difference. Returns False only when opening or writing throws. CANNOSCALE
            ''' is restored after the write attempt, even when that attempt failed.
            ''' </summary>
            Friend Function setNewValues(ByRef Tract As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef NewInsPnt As Autodesk.AutoCAD.Geometry.Point3d, ByVal UseNewInsPnt As Boolean, _
                                         ByRef NewScale As Autodesk.AutoCAD.Geometry.Scale3d, ByVal UseNewScale As Boolean, _
                                         ByVal NewRot As Double, ByVal UseNewRot As Boolean) As Boolean
                setNewValues = True
                Dim tDB As Autodesk.AutoCAD.DatabaseServices.Database = pObjID.Database
                Dim tActAnnoScale As Autodesk.AutoCAD.DatabaseServices.AnnotationScale = tDB.Cannoscale

                ' The switch makes the write land on this scale's representation rather than on
                ' the current one.
                tDB.Cannoscale = pAnnoScale
                Dim tIsDiff As Boolean = _
                                        (UseNewInsPnt AndAlso pInsPnt.DistanceTo(NewInsPnt) > 0.0001) OrElse _
                                        (UseNewScale AndAlso pScale <> NewScale) OrElse _
                                        (UseNewRot AndAlso Not pRotation = NewRot)

                If tIsDiff Then
                    Try
                        Dim tDbObj As Autodesk.AutoCAD.DatabaseServices.DBObject = Tract.GetObject(pObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                        Select Case tDbObj.GetType.Name
                            Case GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference).Name
                                Dim tBlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = tDbObj
                                If UseNewInsPnt AndAlso pInsPnt.DistanceTo(NewInsPnt) > 0.0001 Then
                                    ' Attributes move by the same vector as the reference,
                                    ' measured from its current position. Example: moving the
                                    ' position from (10,0,0) to (12,3,0) gives (2,3,0), so an
                                    ' attribute at (11,1,0) goes to (13,4,0).
                                    Dim tShiftVect As Autodesk.AutoCAD.Geometry.Vector3d = tBlRef.Position.GetVectorTo(NewInsPnt)
                                    tBlRef.Position = NewInsPnt
                                    ' Attribute auch noch verschieben
                                    If Not tBlRef.AttributeCollection Is Nothing AndAlso tBlRef.AttributeCollection.Count > 0 Then
                                        For Each tAttObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId In tBlRef.AttributeCollection
                                            If tAttObjID.IsValid AndAlso Not tAttObjID.IsErased Then
                                                Dim tAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = Tract.GetObject(tAttObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                                                Dim tAttPos As Autodesk.AutoCAD.Geometry.Point3d = TORTERIOAcadConn.TORTERIOAcTools.getTextPositionPoint(tAttRef)
                                                TORTERIOAcadConn.TORTERIOAcTools.setPositionPoint(tAttRef, tAttPos + tShiftVect)
                                            End If
                                        Next
                                    End If
                                End If
                                ' Scale3d is compared as a whole, so one differing axis writes all
                                ' three.
                                If UseNewScale AndAlso pScale <> NewScale Then
                                    tBlRef.ScaleFactors = NewScale
                                End If
                                If UseNewRot AndAlso Not pRotation = NewRot Then
                                    tBlRef.Rotation = NewRot
                                End If
                        End Select
                    Catch ex As Exception
                        setNewValues = False
                    End Try
                End If

                If Not tDB.Cannoscale.Name = tActAnnoScale.Name Then tDB.Cannoscale = tActAnnoScale
            End Function
        End Class
    End Class
#End Region
#End Region

End Class
