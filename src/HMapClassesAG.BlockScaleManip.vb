' Implements property-grid driven edit actions on block references in the active AutoCAD drawing.
' The scale and manipulate actions follow the same path: keep the pick-first selection, or prompt
' for a new selection when it yields no INSERT objects, then lock the document, open every block
' reference for write in one transaction and commit once at the end. Blocks for which
' HMapSymbols.torteRioMapKnownBlock returns True are edited through an HMapObjects.HMapBlock
' wrapper, whose cached data is read and written inside that same transaction; the scale action
' changes other blocks directly. Option values come from My.Settings and are written back, so each
' grid opens with the last used values. Errors go into TORTERIOMessaging, and only the messages
' added since the action started are shown at its end. The point-along-curve action finds a symbol
' drawing and passes it on to a command, while the point-check class only holds its options.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOGeometry
Imports TORTERIO.TORTERIOTools.TORTERIOGeometry.TORTERIOArc
Imports TORTERIO.TORTERIOTools.TORTERIOGeometry.TORTERIOLine
Imports TORTERIO.TORTERIOTools.TORTERIOGeometry.TORTERIOLine.TORTERIOIntersection
Imports TORTERIO.TORTERIOTools.TORTERIOGeometry.TORTERIOMisc


Partial Public Class HMapClassesAG

#Region "HMap PunktGruppieren AKTION"

    Partial Public Class AGBlockScale
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Scales the selected block references by pScaleFactor. When pScaleFactorIsRelative is
        ''' set, the factor multiplies the current scale, so 2 applied to a block at 0.5 gives 1.0.
        ''' Otherwise the factor replaces the scale, so 2 gives 2 whatever the block had before. The
        ''' factor and mode are saved as defaults only when the run added no new message.
        ''' </summary>
        Public Function startCommand() As Boolean

            Const CommandName = ""
            ' The message ID taken before any work lets the end of the method tell whether this
            ' run raised messages, and show only those.
            Dim lastMsgID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)

            ' These are declared outside the Try so that the Finally block can release whatever
            ' was acquired, even when an exception is thrown part way through.
            Dim AcDoc As Document = Nothing
            Dim AcDocLock As DocumentLock = Nothing
            Dim AcTrans As Transaction = Nothing

            Try
                AcDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                ' With no database there is nothing to edit. Exit Try jumps to Finally, which
                ' finds nothing to dispose yet, and then on to the message check.
                If AcDoc.Database Is Nothing Then Exit Try

                Dim AcSelectionSet_Blocks As New ObjectIdCollection
                Dim AcSelectionSet_Prompt_Result As PromptSelectionResult

                '###################################################################################################################################
                'Selektiertes Objekt bestimmen ODER per Selektionsfenster Objekte wählen
                AcSelectionSet_Prompt_Result = AcDoc.Editor.SelectImplied
                ' The pick-first selection holds objects the user had selected before starting the
                ' action. Only valid, non-erased INSERT objects, meaning block references, are
                ' kept from it.
                If AcSelectionSet_Prompt_Result IsNot Nothing AndAlso AcSelectionSet_Prompt_Result.Value IsNot Nothing AndAlso
                    AcSelectionSet_Prompt_Result.Value.GetObjectIds.Length > 0 Then

                    For Each AcObjectId As ObjectId In AcSelectionSet_Prompt_Result.Value.GetObjectIds
                        ' Invalid or erased IDs are dropped here, so only live objects reach the
                        ' transaction that opens them for write.
                        If Not AcObjectId.IsValid OrElse AcObjectId.IsErased Then Continue For

                        If AcObjectId.ObjectClass.DxfName = "INSERT" Then
                            AcSelectionSet_Blocks.Add(AcObjectId)
                        End If
                    Next
                End If

                ' The user is prompted only when the pick-first set produced no block reference,
                ' so the two sources are never merged.
                If AcSelectionSet_Blocks.Count <= 0 Then
                    TORTERIOAcConn.AcSetFocus()
                    ' The prompt's result is filtered again by DxfName. The collection therefore
                    ' holds only block references, whatever the helper returns.
                    Dim AcSelectionSet_Blocks_sel = TORTERIOAcTools.getSelectionSet_ByObjectType(AcDoc.Editor, "INSERT", "*", True, True, "Blöcke für Skalierung wählen: ")
                    If AcSelectionSet_Blocks_sel IsNot Nothing AndAlso AcSelectionSet_Blocks_sel.GetObjectIds.Length > 0 Then
                        For Each AcObjectId As ObjectId In AcSelectionSet_Blocks_sel.GetObjectIds
                            If Not AcObjectId.IsValid OrElse AcObjectId.IsErased Then Continue For
                            If AcObjectId.ObjectClass.DxfName = "INSERT" Then
                                AcSelectionSet_Blocks.Add(AcObjectId)
                            End If
                        Next
                    End If
                End If

                ' When both selections are empty, no lock or transaction is started and nothing is
                ' changed.
                If AcSelectionSet_Blocks.Count > 0 Then
                    TORTERIOAcConn.AcSetFocus()
                    ' AutoCAD requires the document to be locked when its database is modified
                    ' outside a command's own context. All edits share one transaction that is
                    ' committed once, so an exception in the loop leaves none of them applied.
                    AcDocLock = AcDoc.LockDocument()
                    AcTrans = AcDoc.Database.TransactionManager.StartTransaction()
                    For Each AcObjId As ObjectId In AcSelectionSet_Blocks
                        'HMapBlock laden und skalieren
                        Dim AcBlockRef As BlockReference = CType(AcTrans.GetObject(AcObjId, OpenMode.ForWrite), BlockReference)
                        ' Known blocks are scaled through the wrapper. getCacheData reads its data
                        ' in the current transaction, PntSymbScale is changed, and saveCacheData
                        ' writes it back. When getCacheData returns False, the block stays
                        ' unchanged.
                        If HMapSymbols.torteRioMapKnownBlock(AcBlockRef.Name, False, False) Then
                            Dim HMapObj As New HMapObjects.HMapBlock(AcBlockRef.ObjectId)
                            If HMapObj IsNot Nothing AndAlso HMapObj.getCacheData(AcTrans) Then
                                If pScaleFactorIsRelative Then
                                    HMapObj.PntSymbScale *= pScaleFactor
                                Else
                                    HMapObj.PntSymbScale = pScaleFactor
                                End If
                                HMapObj.saveCacheData(AcTrans, False)
                            End If
                        Else
                            ' Other block references are scaled directly. The relative case takes
                            ' the X scale alone as its base, so a block at X 0.5 with factor 4 is
                            ' set to 2.
                            If pScaleFactorIsRelative Then
                                TORTERIOAcTools.BlockRefScale(AcTrans, AcBlockRef, AcBlockRef.ScaleFactors.X * pScaleFactor)
                            Else
                                TORTERIOAcTools.BlockRefScale(AcTrans, AcBlockRef, pScaleFactor)
                            End If
                        End If
                    Next
                    ' Committing before UpdateScreen makes the redraw show the new scales.
                    AcTrans.Commit()
                    AcDoc.Editor.UpdateScreen()
                End If

            Catch ex As Exception
                ' The exception becomes a message. Because Commit was not reached, disposing the
                ' transaction in Finally discards every change made in the loop.
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Finally
                ' The transaction is ended before the document lock is released, the reverse of
                ' the order in which they were acquired, so the lock is still held while the
                ' transaction closes.
                If AcTrans IsNot Nothing Then
                    AcTrans.Dispose()
                    AcTrans = Nothing
                End If
                If AcDocLock IsNot Nothing Then
                    AcDocLock.Dispose()
                    AcDocLock = Nothing
                End If
            End Try

            ' If any message was added during the run, including one from the Catch, the messages
            ' are shown and the stored defaults are left alone. Otherwise the current factor and
            ' mode become the new defaults.
            If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > lastMsgID Then
                TORTERIOMessaging.MessagesShow(lastMsgID, TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
            Else
                saveAsDefaults()
            End If

        End Function

        ''' <summary>
        ''' Persists the scale factor and its relative flag with My.Settings.Save. A failure is
        ''' recorded as a message rather than thrown to the caller.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean

            Dim pSetWithErrors As Boolean = False

            Try

                My.Settings.HMapAG_BlockScale_ScaleFactor = pScaleFactor
                My.Settings.HMapAG_BlockScale_ScaleFactorIsRelative = pScaleFactorIsRelative
                My.Settings.Save()

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try

        End Function

        ''' <summary>
        ''' When updateCommandNameOnly is False, this object is placed in the property grid so its
        ''' public properties can be edited. setCommandName runs in both cases.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            If Not updateCommandNameOnly Then
                pPG.SelectedObject = Me
            End If
            setCommandName()
        End Function

    End Class


#End Region

#Region "HMap PunktVerbinden AKTION"
    ''' <summary>
    ''' Definition des Settings der ausgewählt wurde ...
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AGBlockAlongCurve
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' This name is passed to the base constructor as the command name of this action.
        ''' </summary>
        Const thisCommandName As String = "HMapPointAlongCurve"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

        Private pObjSettings_calledFromMenu As AGPunktDetail_Menu = Nothing

        ''' <summary>
        ''' From the menu, a new AGPunktDetail_Menu is placed in the grid each time, so its fields
        ''' are reloaded from My.Settings. A non-empty NewBlockName then goes through the BlockName
        ''' setter, which validates it and saves it as the default. When called from a selected
        ''' object the grid is left as it is. Any other source throws before setCommandName runs.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            If Me.pCalledFromMenu Then
                If Not updateCommandNameOnly Then
                    Me.pPG.SelectedObject = New AGPunktDetail_Menu(Me.pPG)
                    If Not String.IsNullOrEmpty(NewBlockName) Then
                        DirectCast(Me.pPG.SelectedObject, AGPunktDetail_Menu).BlockName = NewBlockName
                    End If
                End If
            ElseIf Me.pCalledFromSelectedObject Then
            Else
                Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
            End If
            setCommandName()

        End Function

        ''' <summary>
        ''' Property-grid object for the point-along-curve menu. Its field initializers read the
        ''' layer, block name, next point number and counting flag from My.Settings each time an
        ''' instance is created.
        ''' </summary>
        Public Class AGPunktDetail_Menu
            Private pPG As PropertyGrid = Nothing
            Private pObjLayerName As String = My.Settings.HMapAG_BlockInsert_LayerNameDefault
            Private pObjBlockName As String = My.Settings.HMapAG_BlockInsert_BlocknameDefault
            Private pPnrNext As String = My.Settings.AppForm_Point_VorgabePNR
            Private pPnrCount As Boolean = My.Settings.HMapAG_BlockInsert_PnrCount

            ''' <summary>
            ''' The grid reference is kept so that startCommand can place this object back into the
            ''' grid after the command.
            ''' </summary>
            Public Sub New(ByRef PG As PropertyGrid)
                pPG = PG
            End Sub

            ''' <summary>Layername für Punkt-/Block-Objekt</summary>
            <System.ComponentModel.Browsable(True), System.ComponentModel.DisplayName("Layername"), System.ComponentModel.Description("Layername für Punkt-/Block-Objekt"), System.ComponentModel.Category("Punkt/Block")>
            Public Property LayerName() As String
                Get
                    Return pObjLayerName
                End Get
                Set(ByVal value As String)
                    ' Input is trimmed before it is checked, so "  Punkte " is stored as "Punkte".
                    ' Empty input, or a name such as "A/B" that contains a listed character, shows
                    ' a message box and keeps the previous value.
                    Dim newLayerName As String = value.Trim
                    If String.IsNullOrEmpty(newLayerName) Then
                        MsgBox("Ungültiger Layername, darf nicht leer sein")
                        Return
                    ElseIf newLayerName.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                        MsgBox("Ungültige Zeichen in Layername (ungültig: \/|:;""'=*?<>)")
                        Return
                    End If

                    ' Settings are written only when the name actually changes. Assigning the same
                    ' value again causes no Save, and a new name persists at once, even if the
                    ' command is never run.
                    If newLayerName <> pObjLayerName Then
                        pObjLayerName = newLayerName
                        My.Settings.HMapAG_BlockInsert_LayerNameDefault = newLayerName
                        My.Settings.Save()
                    End If
                End Set
            End Property

            ''' <summary>Blockname für Punkt-/Block-Objekt</summary>
            <System.ComponentModel.Browsable(True), System.ComponentModel.DisplayName("Blockname"), System.ComponentModel.Description("Blockname für Punkt-/Block-Objekt"), System.ComponentModel.Category("Punkt/Block")>
            Public Property BlockName() As String
                Get
                    Return pObjBlockName
                End Get
                Set(ByVal value As String)
                    ' Follows the same trimming, the same forbidden characters and the same
                    ' save-on-change rule as LayerName. The checks apply to the name before
                    ' startCommand turns it into a file path.
                    Dim newBlockName As String = value.Trim
                    If String.IsNullOrEmpty(newBlockName) Then
                        MsgBox("Ungültiger Blockname, darf nicht leer sein")
                        Return
                    ElseIf newBlockName.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                        MsgBox("Ungültige Zeichen in Blockname (ungültig: \/|:;""'=*?<>)")
                        Return
                    End If

                    If newBlockName <> pObjBlockName Then
                        pObjBlockName = newBlockName
                        My.Settings.HMapAG_BlockInsert_BlocknameDefault = newBlockName
                        My.Settings.Save()
                    End If
                End Set
            End Property

            ''' <summary>Punktnummer, welche als nächste zu verwenden ist (gilt nur für Blöcke mit Punktnummer)</summary>
            <System.ComponentModel.DisplayName("Punktnummer nächste"), System.ComponentModel.Description("Punktnummer, welche als nächste zu verwenden ist (gilt nur für Blöcke mit Punktnummer)"), System.ComponentModel.Category("Punkt/Block")>
            Public Property Point_VorgabePNR() As String
                Get
                    Return pPnrNext
                End Get
                Set(ByVal value As String)
                    ' No check is made here. The value reaches My.Settings only through
                    ' saveAsDefaults when the command starts.
                    pPnrNext = value
                End Set
            End Property
            ''' <summary>Punktnummer mit jedem neuen Setzen autom. hochzählen.</summary>
            <System.ComponentModel.DisplayName("Punktnummer hochzählen"), System.ComponentModel.Description("Punktnummer mit jedem neuen Setzen autom. hochzählen."), System.ComponentModel.Category("Punkt/Block")>
            Public Property Point_PnrCount() As Boolean
                Get
                    Return pPnrCount
                End Get
                Set(ByVal value As Boolean)
                    pPnrCount = value
                End Set
            End Property

            ''' <summary>
            ''' The order of steps matters. Defaults are saved first, so the command reads the
            ''' current point number from settings. Next the block file is resolved and AutoCAD gets
            ''' the focus. Then HMapPointAlongCurveInternal runs with the file, the layer and the
            ''' next point number. After it returns, pPnrNext is reloaded from settings, so the grid
            ''' shows whatever value is stored there once the command has finished.
            ''' </summary>
            Public Shared Function startCommand(ByRef HMapObj As AGPunktDetail_Menu) As Boolean
                Dim bRes As Boolean = True

                saveAsDefaults(HMapObj)

                Dim BlockName As String = HMapObj.pObjBlockName
                ' Symbols are looked up in the symbol folder of the settings and searched
                ' recursively for "<BlockName>.dwg"; the first match replaces the name with its
                ' full path.
                Dim SymbDir As String = Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
                Dim filesList As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(SymbDir, FileIO.SearchOption.SearchAllSubDirectories, BlockName & ".dwg")
                Dim filename As String = ""
                ' With no match, BlockName stays the bare name typed in the grid.
                If filesList IsNot Nothing AndAlso filesList.Count > 0 Then
                    BlockName = filesList.Item(0)
                End If
                ' A .DWG extension is added when it is missing. "Baum" becomes "Baum.DWG", while a
                ' found path ending in ".dwg" is left as is, because the comparison is done in
                ' upper case.
                If Not BlockName.ToUpper.EndsWith(".DWG") Then BlockName &= ".DWG"
                TORTERIOAcConn.AcSetFocus()
                HMapLoad.HMapCommands.HMapPointAlongCurveInternal(BlockName, HMapObj.pObjLayerName, HMapObj.pPnrNext)
                ' The setting is read back because the command may have moved the next point
                ' number on while it placed points.
                HMapObj.pPnrNext = My.Settings.AppForm_Point_VorgabePNR

                'PropertygridSelectedObject neu setzen ...
                HMapObj.pPG.SelectedObject = HMapObj
                Return bRes
            End Function

            ''' <summary>
            ''' Saves only the next point number and the counting flag. Layer and block name are
            ''' already saved by their setters.
            ''' </summary>
            Public Shared Function saveAsDefaults(ByRef HMapObj As AGPunktDetail_Menu) As Boolean
                Dim bErr As Boolean = False

                Try
                    My.Settings.AppForm_Point_VorgabePNR = HMapObj.pPnrNext
                    My.Settings.HMapAG_BlockInsert_PnrCount = HMapObj.pPnrCount
                    My.Settings.Save()

                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End Try

            End Function
        End Class

    End Class
#End Region

#Region "HMap PunktManipulieren AKTION"

    ''' <summary>
    ''' Property-grid object that changes the height and/or the point number of the selected known
    ''' blocks. Both constructors load the same five options from My.Settings, and saveAsDefaults
    ''' writes those five back.
    ''' </summary>
    Public Class AGBlockManip
        Inherits HMapClassBaseAG

        Const thisCommandName As String = "AG_POINTSMANIPULATE"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)

            ' The start value for point numbers is shared with the general point number default,
            ' AppForm_Point_VorgabePNR, not stored separately for this action.
            pElevChange = My.Settings.HMapAG_BlockManipulate_ElevChange
            pElevNew = My.Settings.HMapAG_BlockManipulate_ElevValue
            pElevNewIsRelative = My.Settings.HMapAG_BlockManipulate_ElevValueIsRelative
            pPntNrChange = My.Settings.HMapAG_BlockManipulate_PnrChange
            pPntNrNew = My.Settings.AppForm_Point_VorgabePNR
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)

            pElevChange = My.Settings.HMapAG_BlockManipulate_ElevChange
            pElevNew = My.Settings.HMapAG_BlockManipulate_ElevValue
            pElevNewIsRelative = My.Settings.HMapAG_BlockManipulate_ElevValueIsRelative
            pPntNrChange = My.Settings.HMapAG_BlockManipulate_PnrChange
            pPntNrNew = My.Settings.AppForm_Point_VorgabePNR
        End Sub

        Private pElevChange As Boolean
        <System.ComponentModel.DisplayName("Höhe ändern"), System.ComponentModel.Description("Höhenwert ändern JA/NEIN"), System.ComponentModel.Category("Punkt-/Block-Manipulieren - HÖHE")>
        Public Property ElevChange() As Boolean
            Get
                Return pElevChange
            End Get
            Set(ByVal value As Boolean)
                pElevChange = value
            End Set
        End Property

        Private pElevNew As Double
        <System.ComponentModel.DisplayName("Höhe"), System.ComponentModel.Description("Höhenwert neu"), System.ComponentModel.Category("Punkt-/Block-Manipulieren - HÖHE")>
        Public Property ElevNew() As Double
            Get
                Return pElevNew
            End Get
            Set(ByVal value As Double)
                pElevNew = value
            End Set
        End Property

        Private pElevNewIsRelative As Boolean
        <System.ComponentModel.DisplayName("Höhenangabe ist Relativangabe"), System.ComponentModel.Description("Höhenwert ist 'relativ' zu aktueller Höhe (Addition zu bestehender Höhe) oder 'absolut' ... Punkt bekommt diesen Höhenwert zugewiesen."), System.ComponentModel.Category("Punkt-/Block-Manipulieren - HÖHE")>
        Public Property ElevNewIsRelative() As Boolean
            Get
                Return pElevNewIsRelative
            End Get
            Set(ByVal value As Boolean)
                pElevNewIsRelative = value
            End Set
        End Property

        Private pPntNrChange As Boolean
        <System.ComponentModel.DisplayName("Punktnummer ändern"), System.ComponentModel.Description("Punktnummer ändern JA/NEIN"), System.ComponentModel.Category("Punkt-/Block-Manipulieren - PUNKTNUMMER")>
        Public Property PntNrChange() As Boolean
            Get
                Return pPntNrChange
            End Get
            Set(ByVal value As Boolean)
                pPntNrChange = value
            End Set
        End Property

        Private pPntNrNew As String
        <System.ComponentModel.DisplayName("Punktnummer Startwert"), System.ComponentModel.Description("Punktnummer Startwert für neue Nummern"), System.ComponentModel.Category("Punkt-/Block-Manipulieren - PUNKTNUMMER")>
        Public Property PntNrNew() As String
            Get
                Return pPntNrNew
            End Get
            Set(ByVal value As String)
                pPntNrNew = value
            End Set
        End Property

        Public Function startCommand() As Boolean

            Dim lastMsgID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)

            ' When neither change is enabled, only a message is recorded. No selection is made,
            ' and the message is shown by the check at the end.
            If Not (Me.pPntNrChange OrElse Me.pElevChange) Then
                TORTERIOMessaging.MessageAdd2("Keine Modifikation aktiviert, 'Höhe ändern' und 'Punktnummer ändern' sind deaktiviert", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Else
                ' Defaults are saved before the selection, so the chosen options persist even when
                ' the user cancels or nothing is selected.
                saveAsDefaults()

                Dim AcDoc As Document = Nothing
                Dim AcDocLock As DocumentLock = Nothing
                Dim AcTrans As Transaction = Nothing

                Try
                    AcDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
                    If AcDoc.Database Is Nothing Then Exit Try

                    Dim AcSelectionSet_Points As New ObjectIdCollection
                    Dim AcSelectionSet_Prompt_Result As PromptSelectionResult

                    '###################################################################################################################################
                    'Selektiertes Objekt bestimmen ODER per Selektionsfenster Objekte wählen
                    AcSelectionSet_Prompt_Result = AcDoc.Editor.SelectImplied
                    If AcSelectionSet_Prompt_Result IsNot Nothing AndAlso AcSelectionSet_Prompt_Result.Value IsNot Nothing AndAlso
                        AcSelectionSet_Prompt_Result.Value.GetObjectIds.Length > 0 Then

                        For Each AcObjectId As ObjectId In AcSelectionSet_Prompt_Result.Value.GetObjectIds
                            If Not AcObjectId.IsValid OrElse AcObjectId.IsErased Then Continue For

                            If AcObjectId.ObjectClass.DxfName = "INSERT" Then
                                AcSelectionSet_Points.Add(AcObjectId)
                            End If
                        Next
                    End If

                    ' As in the scale action, the user is prompted only when the pick-first set
                    ' holds no block reference.
                    If AcSelectionSet_Points.Count <= 0 Then
                        TORTERIOAcConn.AcSetFocus()
                        Dim AcSelectionSet_Points_sel = TORTERIOAcTools.getSelectionSet_ByObjectType(AcDoc.Editor, "INSERT", "*", True, True, "Punkte für Änderung wählen: ")
                        If AcSelectionSet_Points_sel IsNot Nothing AndAlso AcSelectionSet_Points_sel.GetObjectIds.Length > 0 Then
                            For Each AcObjectId As ObjectId In AcSelectionSet_Points_sel.GetObjectIds
                                If Not AcObjectId.IsValid OrElse AcObjectId.IsErased Then Continue For
                                If AcObjectId.ObjectClass.DxfName = "INSERT" Then
                                    AcSelectionSet_Points.Add(AcObjectId)
                                End If
                            Next
                        End If
                    End If


                    If AcSelectionSet_Points.Count > 0 Then
                        TORTERIOAcConn.AcSetFocus()

                        ' One lock and one transaction cover every block, so either all height and
                        ' number changes are committed or, after an exception, none are.
                        AcDocLock = AcDoc.LockDocument()
                        AcTrans = AcDoc.Database.TransactionManager.StartTransaction()
                        For Each AcObjId As ObjectId In AcSelectionSet_Points
                            Dim AcBlockRef As BlockReference = CType(AcTrans.GetObject(AcObjId, OpenMode.ForWrite), BlockReference)
                            ' Blocks not recognized by HMapSymbols are left untouched.
                            If HMapSymbols.torteRioMapKnownBlock(AcBlockRef.Name, False, False) Then
                                Dim AcBlockRefObjId As ObjectId = AcBlockRef.ObjectId
                                Dim HMapObj As New HMapObjects.HMapBlock(AcBlockRefObjId)
                                ' Height and point number are each changed only when the cached
                                ' data includes HOEHE or PNR respectively.
                                If HMapObj IsNot Nothing AndAlso HMapObj.getCacheData(AcTrans) Then
                                    ' The relative height is based on PntZ. With PntZ 12.5 and
                                    ' pElevNew 0.75, HOEHE becomes 13.25, while the absolute mode
                                    ' sets it to 0.75. The data is saved right away, before any
                                    ' renumbering of the same block.
                                    If pElevChange AndAlso HMapObj.includes_HOEHE Then
                                        If pElevNewIsRelative Then
                                            HMapObj("HOEHE") = HMapObj.PntZ + pElevNew
                                        Else
                                            HMapObj("HOEHE") = pElevNew
                                        End If
                                        HMapObj.saveCacheData(AcTrans, False)
                                    End If

                                    ' Renumbering is handed to AppGlobal.renumPointsDetail with
                                    ' the open transaction. A failure records the block's handle
                                    ' in hex, and the loop goes on with the next block.
                                    If pPntNrChange AndAlso HMapObj.includes_PNR Then
                                        Dim AcElementsId As ObjectId = AcBlockRef.ObjectId
                                        If Not AppGlobal.renumPointsDetail(AcTrans, AcElementsId) Then
                                            TORTERIOMessaging.MessageAdd2("Modifikation Punktnummer neu numerieren fehlgeschlagen (Handle: &h" & Hex(AcBlockRef.ObjectId.Handle.Value) & "')", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                                        End If
                                    End If
                                End If

                            Else
                                'keine spezifischen Symbol Aktionen ...

                            End If
                        Next
                        ' The commit happens only after every block has been processed, and the
                        ' screen is redrawn afterwards so the changes appear.
                        AcTrans.Commit()
                        AcDoc.Editor.UpdateScreen()

                        'PntNrNew wieder mit Original-Vorgabewert Punktnummer hintanstellen
                        pPntNrNew = My.Settings.AppForm_Point_VorgabePNR
                        ' After pPntNrNew has been reloaded from AppForm_Point_VorgabePNR, the
                        ' defaults are saved again and this object is placed back in the grid, so
                        ' it shows the number now stored in settings.
                        saveAsDefaults()
                        'PropertygridSelectedObject neu setzen ...
                        pPG.SelectedObject = Me
                    End If

                Catch ex As Exception
                    ' The exception becomes a message. Without Commit, disposing the transaction
                    ' discards all edits made so far.
                    TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                Finally
                    If AcTrans IsNot Nothing Then
                        AcTrans.Dispose()
                        AcTrans = Nothing
                    End If
                    If AcDocLock IsNot Nothing Then
                        AcDocLock.Dispose()
                        AcDocLock = Nothing
                    End If
                End Try
            End If

            ' Unlike the scale action, defaults are not saved here, because they were already
            ' written before and after the edits.
            If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > lastMsgID Then
                TORTERIOMessaging.MessagesShow(lastMsgID, TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
            End If

        End Function

        ''' <summary>
        ''' Writes the five options back to My.Settings and saves them. A failure is recorded as a
        ''' message and not thrown.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean

            Dim pSetWithErrors As Boolean = False

            Try
                My.Settings.HMapAG_BlockManipulate_ElevChange = pElevChange
                My.Settings.HMapAG_BlockManipulate_ElevValue = pElevNew
                My.Settings.HMapAG_BlockManipulate_ElevValueIsRelative = pElevNewIsRelative
                My.Settings.HMapAG_BlockManipulate_PnrChange = pPntNrChange
                My.Settings.AppForm_Point_VorgabePNR = pPntNrNew
                My.Settings.Save()

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try

        End Function

        ''' <summary>
        ''' Shows this object in the grid unless only the command name is being updated.
        ''' setCommandName runs in both cases.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            If Not updateCommandNameOnly Then
                pPG.SelectedObject = Me
            End If
            setCommandName()
        End Function

    End Class

#End Region

#Region "HMap PunktPrüfen AKTION"

    Partial Public Class AGPunktCheck
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' This name is passed to the base constructor as the command name of the point-check
        ''' action.
        ''' </summary>
        Const thisCommandName As String = "AG_POINTSCHECK"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)

            ' Both constructors load the action type and the renumbering start value from
            ' My.Settings. The start value shares the general point number default.
            pActionType = My.Settings.HMapAG_PunktPruefen_ActionType
            pRenumberPnrStart = My.Settings.AppForm_Point_VorgabePNR
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)

            pActionType = My.Settings.HMapAG_PunktPruefen_ActionType
            pRenumberPnrStart = My.Settings.AppForm_Point_VorgabePNR
        End Sub

        ''' <summary>
        ''' The action is kept as a string, and the grid edits it through ActionTypeConverter.
        ''' </summary>
        Private pActionType As String
        <System.ComponentModel.DisplayName("Aktion bei mehrfachen PNR"), System.ComponentModel.Description("Aktion bei gefundenen doppelten PNR (selektieren, neu numerieren, löschen)"), System.ComponentModel.Category("Punkt-/Block-Prüfen"),
            System.ComponentModel.TypeConverter(GetType(ActionTypeConverter))>
        Public Property ActionType() As String
            Get
                Return pActionType
            End Get
            Set(ByVal value As String)
                pActionType = value
            End Set
        End Property

        ''' <summary>
        ''' Any string is accepted here. The class itself puts no check on the start value.
        ''' </summary>
        Private pRenumberPnrStart As String
        <System.ComponentModel.DisplayName("Numerieren nächste PNr"), System.ComponentModel.Description("Neu numerieren der Punktnummer startet bei diesem Wert"), System.ComponentModel.Category("Punkt-/Block-Prüfen")>
        Public Property RenumberPnrStart() As String
            Get
                Return pRenumberPnrStart
            End Get
            Set(ByVal value As String)
                pRenumberPnrStart = value
            End Set
        End Property

    End Class

#End Region

End Class
