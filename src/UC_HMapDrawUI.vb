' Lets the user build, organise and run a library of drawing functions for the AutoCAD drawing.
' Functions are edited in a property grid, arranged in a tree by their backslash-separated
' position, saved to and loaded from XML files or imported from semicolon text, and started by
' dragging a tree entry into the drawing. The drop target stores the dragged function in the
' shared pLastDroppedDrawFunc and starts an internal command. HMapDrawExecute reads that field,
' resolves a target layer from the function's layer pattern and the selected layer-filter row, and
' dispatches on the function name to sent AutoCAD commands or to a DrawFunc_ routine, all in the
' caller's transaction. pDrawFuncConfig is the in-memory model: tree leaves carry its HMapDrawFunc
' objects as Tags, and grid rows come from its LayerFilterList.
Option Explicit On

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Windows

Imports TORTERIO.TORTERIOAcadConn
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports TORTERIO.TORTERIOTools
Imports HMapObjects


Public Class UC_HMapDrawUI
    ''' <summary>
    ''' Default extension for the export dialog; the dialog's filter separately limits the choice to
    ''' *.xml, and Initialize scans only *.xml files.
    ''' </summary>
    Private Const pCfgFileExtension As String = "xml"
    ''' <summary>
    ''' Key of the blank 16×16 image that Initialize adds to TreeImgLst once; addToTree gives it to
    ''' every group node and, as a default, to every function node, and setTreeNodeImage later swaps
    ''' it for a block preview keyed by the upper-cased block name.
    ''' </summary>
    Private Const pTreeNodeIconImg_EmptyKey As String = "TORTERIO_HMapEmptyIcon"
    ''' <summary>
    ''' Shared, so all instances use the same directory; Initialize sets it only when the
    ''' configuration directory exists, and it stays empty otherwise. The combo holds bare file
    ''' names, so SelectedIndexChanged combines them with this path, and the export dialog opens
    ''' here.
    ''' </summary>
    Private Shared pConfigDirName As String = ""
    Private pDkmLayerFilter As String = "K_AL_DK_????_?_LP$?????$*"
    ''' <summary>
    ''' The canonical function names: isReadyForSave accepts only an exact, case-sensitive member of
    ''' this array, and the property grid offers it as the dropdown for FunctionName.
    ''' HMapDrawExecute matches the upper-cased name plus some alternative spellings, so a new entry
    ''' also needs a Case there.
    ''' </summary>
    Private Shared pDrawFuncNames() As String = {"Block einfügen",
                                                 "Polylinie",
                                                 "Linie",
                                                 "Kreis",
                                                 "Bogen",
                                                 "Band",
                                                 "Lisp-Funktion",
                                                 "DKM_to_ÖCAD",
                                                 "DKM_to_PRILEVEX",
                                                 "DKM-Element-Löschen",
                                                 "Trennstück-Rahmen",
                                                 "Trennstück-Block",
                                                 "Trennstück-Export",
                                                 "Kreuzende L brechen",
                                                 "Fernziel Einf Dreh",
                                                 "Block ersetzen"}

    ''' <summary>
    ''' pEnabled is what Initialize returns: True once at least one configuration file is listed in
    ''' the combo. pEnableEvaluated becomes True only after a scan that found files, so while the
    ''' directory is missing or holds no .xml file each Initialize call scans again.
    ''' </summary>
    Private pEnabled As Boolean = False
    Private pEnableEvaluated As Boolean = False
    Private pDrawFuncConfig As HMapDrawFuncConfig = New HMapDrawFuncConfig
    ''' <summary>
    ''' Raised while the tree is filled in bulk; addToTree checks it and skips EnsureVisible, so
    ''' loading many functions does not scroll to each new node.
    ''' </summary>
    Private pIsInitializing As Boolean = False
    ''' <summary>
    ''' Shared handoff between drag source and command: the drop target stores the dragged function
    ''' here, and HMapDrawExecute, getCombinedLayerName() and the DrawFunc_ routines read it. It
    ''' holds the last drop until the next drop replaces it.
    ''' </summary>
    Friend Shared pLastDroppedDrawFunc As TORTERIO.HMap.UC_HMapDrawUI.HMapDrawFunc = Nothing

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    ''' <summary>
    ''' The property grid is reset to an empty function on every call, but the directory scan, combo
    ''' fill and tree load run only until a scan has found configuration files. Filling the combo
    ''' selects an entry, which through SelectedIndexChanged imports that file into the tree and the
    ''' layer-filter grid.
    ''' </summary>
    Public Function Initialize() As Boolean

        PG_HMapDrawFunc.SelectedObject = New HMapDrawFunc

        If Not (pEnableEvaluated) Then
            pIsInitializing = True
            TREE_HMapDraw_Functions.SuspendLayout()

            Dim ConfigDir As String
            ' Configuration files live in the subfolder HMapNET/HMapDrawFunctions below the
            ' application path from the settings; only its top level is searched.
            ConfigDir = My.Computer.FileSystem.CombinePath(My.Settings.TORTERIOAcadAppsPath, "HMapNET/HMapDrawFunctions")
            If My.Computer.FileSystem.DirectoryExists(ConfigDir) Then
                pConfigDirName = ConfigDir
                Dim ConfigFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(ConfigDir, FileIO.SearchOption.SearchTopLevelOnly, "*.xml")
                If Not (ConfigFiles Is Nothing) AndAlso ConfigFiles.Count > 0 Then
                    fillConfigFiles(ConfigFiles)
                    ' getFileInfoForCOMBO returns an empty string for a file that vanished after
                    ' listing, so enablement is judged by the combo entries rather than by the
                    ' file count.
                    pEnabled = (COMB_HMapDrawMain_ConfigFile.Items.Count > 0)
                    pEnableEvaluated = True
                End If
            End If

            ' The tree's height follows the top of the delete button here, while the resize
            ' handler uses the save button, so the two can differ until the first resize event.
            TREE_HMapDraw_Functions.Height = CMD_DrawFunc_DeleteFromTree.Top - 5
            Panel4.Height = CMD_DrawFunc_SaveToTree.Top - 5

            ' The blank icon is added only once per image list; the check keeps a repeated
            ' Initialize after an export from adding the key twice.
            If Not (TreeImgLst.Images.ContainsKey(pTreeNodeIconImg_EmptyKey)) Then
                Dim EmptyImg As Image = New Bitmap(16, 16)
                TreeImgLst.Images.Add(pTreeNodeIconImg_EmptyKey, EmptyImg)
            End If

            TREE_HMapDraw_Functions.ResumeLayout()
            pIsInitializing = False
        End If

        Return pEnabled
    End Function
    ''' <summary>
    ''' Keeps the tree and Panel4 ending five pixels above the save button whenever either of them
    ''' is resized.
    ''' </summary>
    Private Sub UC_HMapDrawUI_Resize(sender As Object, e As EventArgs) Handles TREE_HMapDraw_Functions.Resize, Panel4.Resize
        TREE_HMapDraw_Functions.Height = CMD_DrawFunc_SaveToTree.Top - 5
        Panel4.Height = CMD_DrawFunc_SaveToTree.Top - 5
    End Sub
    ''' <summary>
    ''' Refills the combo and picks the initial entry; each assignment to SelectedIndex raises
    ''' SelectedIndexChanged, which imports that file at once. Precedence: the file named in
    ''' HMapDraw_LastConfig (case-insensitive), otherwise the greatest name starting with
    ''' HMAP_KATASTER by upper-case comparison, otherwise the first file. Example: with no
    ''' remembered name, HMap_Kataster_A.xml, HMap_Kataster_B.xml and Other.xml lead to
    ''' HMap_Kataster_B.xml.
    ''' </summary>
    Private Sub fillConfigFiles(ByRef ConfigFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String))

        COMB_HMapDrawMain_ConfigFile.Items.Clear()
        Dim LastKataster_Index As Integer = -1
        Dim LastKataster_FileInfo As String = ""
        For Each ConfigFileFull As String In ConfigFiles
            Dim ConfigFile As String = getFileInfoForCOMBO(ConfigFileFull)
            If Not (ConfigFile Is Nothing) AndAlso ConfigFile.Length > 0 Then
                COMB_HMapDrawMain_ConfigFile.Items.Add(ConfigFile)

                ' A remembered match is selected immediately and is not considered a Kataster
                ' candidate; the ElseIf keeps the running greatest name and its index.
                If ConfigFile.ToUpper = My.Settings.HMapDraw_LastConfig.ToUpper Then
                    COMB_HMapDrawMain_ConfigFile.SelectedIndex = COMB_HMapDrawMain_ConfigFile.Items.Count - 1
                ElseIf ConfigFile.ToUpper Like "HMAP_KATASTER*" AndAlso ConfigFile.ToUpper > LastKataster_FileInfo.ToUpper Then
                    LastKataster_FileInfo = ConfigFile
                    LastKataster_Index = COMB_HMapDrawMain_ConfigFile.Items.Count - 1
                End If
            End If
        Next

        ' Clear reset SelectedIndex to -1, so a value below zero here means the remembered file
        ' was not among the entries and the fallback applies.
        If COMB_HMapDrawMain_ConfigFile.Items.Count > 0 AndAlso COMB_HMapDrawMain_ConfigFile.SelectedIndex < 0 Then
            If LastKataster_Index < 0 Then
                COMB_HMapDrawMain_ConfigFile.SelectedIndex = 0
            Else
                COMB_HMapDrawMain_ConfigFile.SelectedIndex = LastKataster_Index
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the bare file name with extension, or an empty string when the path does not exist;
    ''' the combo stores these names and HMapDraw_LastConfig is compared against them.
    ''' </summary>
    Private Function getFileInfoForCOMBO(ByVal FullFileName As String) As String
        Dim FileInfoForCOMBO As String = ""
        If My.Computer.FileSystem.FileExists(FullFileName) Then
            FileInfoForCOMBO = My.Computer.FileSystem.GetFileInfo(FullFileName).Name
        End If
        Return FileInfoForCOMBO
    End Function
    ''' <summary>
    ''' Fires both on a user choice and on each SelectedIndex assignment in fillConfigFiles. The
    ''' flag and SuspendLayout bracket the import so the tree is rebuilt without scrolling or
    ''' relayout per node.
    ''' </summary>
    Private Sub COMB_HMapDrawMain_ConfigFile_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_HMapDrawMain_ConfigFile.SelectedIndexChanged
        Dim FullFileName As String = My.Computer.FileSystem.CombinePath(pConfigDirName, COMB_HMapDrawMain_ConfigFile.Text)
        If My.Computer.FileSystem.FileExists(FullFileName) Then
            pIsInitializing = True
            TREE_HMapDraw_Functions.SuspendLayout()

            importConfigFromFile(FullFileName)

            TREE_HMapDraw_Functions.ResumeLayout()
            pIsInitializing = False
        Else
            MsgBox("Datei '" & FullFileName & "' existiert nicht")
        End If
    End Sub
    ''' <summary>
    ''' Accepts a drop only when some data format name starts with "AutoCAD.", which is how objects
    ''' dragged out of the drawing are recognised; anything else shows the no-drop cursor.
    ''' </summary>
    Private Sub PG_HMapDrawFunc_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles PG_HMapDrawFunc.DragEnter
        e.Effect = DragDropEffects.None
        For Each p As String In e.Data.GetFormats
            If (p.StartsWith("AutoCAD.")) Then
                e.Effect = DragDropEffects.Copy
                Exit For
            End If
        Next p
    End Sub
    ''' <summary>
    ''' Builds a new function template from an object dragged in from the drawing. The dragged data
    ''' itself is not read: the object comes from the editor's previous selection, and only its
    ''' first object counts.
    ''' </summary>
    Private Sub PG_HMapDrawFunc_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles PG_HMapDrawFunc.DragDrop
        Dim d As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
        Dim Tr As Transaction = Nothing

        Try
            d = TORTERIOAcConn.AcadDocument_Current
            Tr = d.TransactionManager.StartTransaction
            ' A null result, a failed status or an empty previous selection leave the grid
            ' unchanged.
            Dim PSRes As PromptSelectionResult = d.Editor.SelectPrevious
            If Not (PSRes Is Nothing) AndAlso PSRes.Status = PromptStatus.OK AndAlso PSRes.Value.GetObjectIds.Length > 0 Then
                Dim Ent As Entity = TORTERIOAcTools.getObjectByObjectID(Tr, PSRes.Value(0).ObjectId, OpenMode.ForRead)
                Dim NewDrawFunc As New UC_HMapDrawUI.HMapDrawFunc
                ' The comparison is by type name: a block reference also fills the block name, the
                ' three polyline classes map to "Polylinie", and lines, arcs and circles map to
                ' their names. Any other type yields a template with only the layer set and an
                ' empty function name.
                Select Case Ent.GetType.Name
                    Case GetType(BlockReference).Name
                        NewDrawFunc.FunctionName = "Block einfügen"
                        NewDrawFunc.BlockName = TORTERIOAcTools.getBlockName(Tr, CType(Ent, BlockReference), True)
                    Case GetType(Autodesk.AutoCAD.DatabaseServices.Polyline).Name, _
                         GetType(Autodesk.AutoCAD.DatabaseServices.Polyline2d).Name, _
                         GetType(Autodesk.AutoCAD.DatabaseServices.Polyline3d).Name
                        NewDrawFunc.FunctionName = "Polylinie"
                    Case GetType(Line).Name
                        NewDrawFunc.FunctionName = "Linie"
                    Case GetType(Arc).Name
                        NewDrawFunc.FunctionName = "Bogen"
                    Case GetType(Circle).Name
                        NewDrawFunc.FunctionName = "Kreis"
                End Select
                ' The entity's layer becomes the function's fixed layer name, so the template
                ' draws on that same layer unless the user edits it.
                NewDrawFunc.LayerName = Ent.Layer
                PG_HMapDrawFunc.SelectedObject = NewDrawFunc
            End If
        Catch ex As Exception

        Finally
            ' The transaction is only read from and is disposed without Commit in every case;
            ' errors above are swallowed and leave the grid as it was.
            If Not (Tr Is Nothing) Then
                Tr.Dispose()
                Tr = Nothing
            End If
        End Try
    End Sub
    Private Sub PG_HMapDrawFunc_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PG_HMapDrawFunc.PropertyValueChanged
        ' The Save button follows each grid edit and is enabled only while the edited object
        ' passes isReadyForSave.
        CMD_DrawFunc_SaveToTree.Enabled = ((Not (PG_HMapDrawFunc.SelectedObject Is Nothing)) AndAlso (CType(PG_HMapDrawFunc.SelectedObject, HMapDrawFunc).isReadyForSave))
    End Sub

    Private Sub CMD_DrawFunc_NewForTree_Click(sender As Object, e As EventArgs) Handles CMD_DrawFunc_NewForTree.Click
        ' Starts a fresh, empty function in the grid; it joins the tree only through the Save
        ' button.
        PG_HMapDrawFunc.SelectedObject = New HMapDrawFunc
    End Sub
    Private Sub CMD_DrawFunc_SaveToTree_Click(sender As Object, e As EventArgs) Handles CMD_DrawFunc_SaveToTree.Click
        If (PG_HMapDrawFunc.SelectedObject Is Nothing) Then
            MsgBox("Fehler beim Speichern der HMap-Zeichnungsfunktion")
        Else
            ' The grid object itself, not a copy, is stored: addToTree puts it into the node's Tag
            ' and into pDrawFuncConfig.FunctionsList, replacing any function with the same tree
            ' position and name.
            Dim SelectedObj As HMapDrawFunc = CType(PG_HMapDrawFunc.SelectedObject, HMapDrawFunc)
            Dim SelectedNode As TreeNode = SelectedObj.addToTree(Me, TREE_HMapDraw_Functions, pDrawFuncConfig)

            If Not (SelectedNode Is Nothing) Then
                ' Only functions with a block name get a preview icon; the others keep the blank
                ' icon set by addToTree.
                If (CType(PG_HMapDrawFunc.SelectedObject, HMapDrawFunc).BlockName.Length > 0) Then
                    SelectedObj.setTreeNodeImage(SelectedNode, TreeImgLst)
                End If
            Else
                MsgBox("Fehler beim Speichern der HMap-Zeichnungsfunktion")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only function leaves carry a Tag, so group nodes cannot be deleted directly; they disappear
    ''' when their last child goes.
    ''' </summary>
    Private Sub CMD_DrawFunc_DeleteFromTree_Click(sender As Object, e As EventArgs) Handles CMD_DrawFunc_DeleteFromTree.Click
        If Not (TREE_HMapDraw_Functions.SelectedNode Is Nothing) Then
            Dim SelectedNode As TreeNode = TREE_HMapDraw_Functions.SelectedNode
            If Not (SelectedNode.Tag Is Nothing) Then
                ' Removal from FunctionsList is by reference, so it relies on the Tag being the
                ' same instance that addToTree stored in the list.
                pDrawFuncConfig.FunctionsList.Remove(SelectedNode.Tag)
                Dim ParentNode As TreeNode = SelectedNode.Parent
                SelectedNode.Remove()

                ' Walks upwards removing each ancestor that has become empty and stops at the
                ' first one that still has children. Example: deleting the only function under A\B
                ' removes B, and A as well if B was its only child.
                While Not (ParentNode Is Nothing)
                    SelectedNode = ParentNode
                    If (SelectedNode.Nodes.Count <= 0) Then
                        ParentNode = SelectedNode.Parent
                        SelectedNode.Remove()
                    Else
                        ParentNode = Nothing
                    End If
                End While
            Else
                MsgBox("Element kann nicht entfernt werden, solange darunter weitere Objekte enthalten sind")
            End If
        End If
    End Sub
    Private Sub CMD_DrawFunc_ConfigExport_Click(sender As Object, e As EventArgs) Handles CMD_DrawFunc_ConfigExport.Click
        ' exportConfigToFile returns the written path, or an empty string on cancel or error.
        Dim NewCfgFile As String = exportConfigToFile()
        If NewCfgFile.Length > 0 AndAlso My.Computer.FileSystem.FileExists(NewCfgFile) Then
            ' Remembering the new file's name and forcing a rescan makes Initialize list the new
            ' file and, when it lies in the configuration directory, select it and reload it from
            ' disk.
            My.Settings.HMapDraw_LastConfig = getFileInfoForCOMBO(NewCfgFile)
            pEnableEvaluated = False
            Initialize()
        End If
    End Sub
    Private Sub CMD_DrawFunc_ConfigImport_Click(sender As Object, e As EventArgs) Handles CMD_DrawFunc_ConfigImport.Click
        ' Any file can be picked; importConfigFromFile treats a name ending in .xml as a
        ' serialized configuration and anything else as semicolon-separated text.
        Dim d As New Windows.Forms.OpenFileDialog
        d.CheckFileExists = True
        d.CheckPathExists = True
        d.DefaultExt = "txt"
        d.InitialDirectory = "C:\"
        Dim ofdres As DialogResult = d.ShowDialog
        If ofdres = Windows.Forms.DialogResult.OK Then
            Dim FullFName As String = d.FileName
            ' The import changes only the tree and pDrawFuncConfig in memory; nothing reaches disk
            ' until the configuration is exported.
            importConfigFromFile(FullFName)
            MsgBox("Bitte importierte Daten mittels 'Einstellungen exportieren' speichern")
        End If

    End Sub

    Private Sub CMD_LayerState_Click(sender As Object, e As EventArgs) Handles CMD_LayerState.Click
        ' Runs the layer-filter setup as the internal HMap command "HMapDraw_SetLayerFilter".
        AppGlobal.HMapCommandStartFromInternal("HMapDraw_SetLayerFilter")
    End Sub

    ''' <summary>
    ''' Shows a save dialog in the configuration directory and serializes pDrawFuncConfig, with its
    ''' functions and layer filters, to XML. Returns the full path written, or an empty string when
    ''' the dialog is cancelled, the directory cannot be created or serialization fails; errors are
    ''' shown in a message box.
    ''' </summary>
    Private Function exportConfigToFile() As String
        Dim ExportFileName As String = ""
        Dim stream As System.IO.FileStream = Nothing

        Try
            Dim d As New Windows.Forms.SaveFileDialog
            d.CheckFileExists = False
            d.AddExtension = True
            d.CheckPathExists = True
            d.CreatePrompt = False
            d.DefaultExt = pCfgFileExtension
            d.Filter = "XML-files (*.xml)|*.xml"
            d.InitialDirectory = pConfigDirName
            d.OverwritePrompt = True

            Dim diares As DialogResult = d.ShowDialog
            If diares = DialogResult.OK Then
                Dim FullFileName As String = d.FileName
                ' The dialog has already asked before overwriting, so an existing file is deleted
                ' here; the stream below uses CreateNew, which fails while the file is still
                ' present.
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    My.Computer.FileSystem.DeleteFile(FullFileName)
                End If

                If Not (My.Computer.FileSystem.FileExists(FullFileName)) Then
                    Dim DirName As String = My.Computer.FileSystem.GetParentPath(d.FileName)
                    If Not (My.Computer.FileSystem.DirectoryExists(DirName)) Then
                        My.Computer.FileSystem.CreateDirectory(DirName)
                    End If

                    If My.Computer.FileSystem.DirectoryExists(DirName) Then
                        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(HMapDrawFuncConfig))
                        ' The stream is closed in Finally on every path, including a serialization
                        ' error.
                        stream = New System.IO.FileStream(FullFileName, IO.FileMode.CreateNew)
                        serializer.Serialize(stream, pDrawFuncConfig)
                        ExportFileName = FullFileName
                    Else
                        MsgBox("Verzeichnis '" & DirName & "' existiert nicht und kann nicht angelegt werden, Funktion wurde abgebrochen")
                    End If
                Else
                    MsgBox("Datei existiert bereits und kann nicht überschrieben werden, Funktion wurde abgebrochen")
                End If
            End If
        Catch ex As Exception
            MsgBox("Unbekannter Fehler bei Export der KonfigurationsDaten" & vbCrLf & ex.Message)
            ExportFileName = ""
        Finally
            If Not (stream Is Nothing) Then
                stream.Close()
            End If
        End Try

        Return ExportFileName
    End Function
    ''' <summary>
    ''' Loads a configuration into the tree and pDrawFuncConfig. The tree is cleared first, even
    ''' when the file turns out not to exist. For .xml files the layer-filter grid is rebuilt too;
    ''' text files replace only the functions.
    ''' </summary>
    Private Sub importConfigFromFile(ByVal FullFileName As String)

        TREE_HMapDraw_Functions.Nodes.Clear()

        Dim stream As System.IO.FileStream = Nothing

        Try
            If My.Computer.FileSystem.FileExists(FullFileName) Then
                ' The extension alone decides the format and is compared upper-case, so "A.Xml" is
                ' read as XML.
                If FullFileName.ToUpper.EndsWith(".XML") Then
                    DGV_LayerReplaces.Rows.Clear()

                    Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(HMapDrawFuncConfig))
                    stream = New System.IO.FileStream(FullFileName, IO.FileMode.Open, IO.FileAccess.Read)
                    Dim Cfg As New HMapDrawFuncConfig
                    Cfg = CType(serializer.Deserialize(stream), HMapDrawFuncConfig)

                    If Not (Cfg Is Nothing) Then
                        ' Only a file with at least one function replaces pDrawFuncConfig;
                        ' addToTree adds each function to both the tree and the new
                        ' configuration's list, so the two are built in one pass.
                        If Not (Cfg.FunctionsList Is Nothing) AndAlso Cfg.FunctionsList.Count > 0 Then
                            pDrawFuncConfig = New HMapDrawFuncConfig
                            For Each DrawFunc As UC_HMapDrawUI.HMapDrawFunc In Cfg.FunctionsList
                                Dim SelectedNode As TreeNode = DrawFunc.addToTree(Me, TREE_HMapDraw_Functions, pDrawFuncConfig)
                                If Not (SelectedNode Is Nothing) AndAlso DrawFunc.BlockName.Length > 0 Then
                                    DrawFunc.setTreeNodeImage(SelectedNode, TreeImgLst)
                                End If
                            Next
                        End If


                        ' Each filter becomes a grid row and an entry of
                        ' pDrawFuncConfig.LayerFilterList through addToDatagrid.
                        If Not (Cfg.LayerFilterList Is Nothing) AndAlso Cfg.LayerFilterList.Count > 0 Then
                            If (pDrawFuncConfig Is Nothing) Then
                                pDrawFuncConfig = New HMapDrawFuncConfig
                            End If

                            For Each LayerFilter As UC_HMapDrawUI.HMapLayerFilter In Cfg.LayerFilterList
                                LayerFilter.addToDatagrid(DGV_LayerReplaces, pDrawFuncConfig)
                            Next
                        End If
                    End If
                    ' The combo text is remembered as the last configuration, which
                    ' fillConfigFiles selects first on the next scan.
                    My.Settings.HMapDraw_LastConfig = COMB_HMapDrawMain_ConfigFile.Text
                Else
                    ' The text format replaces only the function list; existing layer filters in
                    ' the grid and in the configuration are kept.
                    pDrawFuncConfig.FunctionsList.Clear()

                    Dim GridItems As New ArrayList
                    ' Read with the system's ANSI code page (Encoding.Default), not as UTF-8.
                    Dim AllLines As String = My.Computer.FileSystem.ReadAllText(FullFileName, System.Text.Encoding.Default)
                    ' Lines are split on LF after removing CR, so CRLF and LF files both work;
                    ' blank lines and the header line beginning "Name;TreePosition" are skipped.
                    For Each Ln In AllLines.Replace(vbCr, "").Split(vbLf)
                        If Ln.Trim.Length > 0 AndAlso Not (Ln.StartsWith("Name;TreePosition")) Then
                            ' Quotes are removed everywhere before splitting, so a quoted field
                            ' cannot contain a semicolon. Columns: 0 name, 1 tree position, 2
                            ' ignored, 3 function name, 4 layer, 5 Lisp string, 6 block name.
                            ' Example: F1;Group\Sub;x;Polylinie;L1 gives name F1, position
                            ' Group\Sub, function Polylinie and layer L1.
                            Dim Prts() As String = Ln.Replace("""", "").Split(";")
                            Dim DrawFunc As New HMapDrawFunc

                            ' A line with fewer than four fields leaves name, position and
                            ' function empty, and the item is still added to the tree below.
                            If Prts.GetUpperBound(0) >= 3 Then
                                DrawFunc.Name = Prts(0).Trim
                                DrawFunc.TreePosition = Prts(1).Trim
                                DrawFunc.FunctionName = Prts(3).Trim
                            End If

                            If Prts.GetUpperBound(0) >= 4 AndAlso Prts(4).Trim.Length > 0 Then
                                DrawFunc.LayerName = Prts(4).Trim
                            End If

                            If Prts.GetUpperBound(0) >= 5 AndAlso Prts(5).Trim.Length > 0 Then
                                DrawFunc.LispString = Prts(5).Trim
                            End If

                            If Prts.GetUpperBound(0) >= 6 AndAlso Prts(6).Trim.Length > 0 Then
                                DrawFunc.BlockName = Prts(6).Trim
                            End If

                            GridItems.Add(DrawFunc)
                        End If
                    Next

                    ' Nodes are added only after all lines are parsed; an exception while adding
                    ' silently skips the remaining nodes, but the layout is resumed in every case.
                    TREE_HMapDraw_Functions.SuspendLayout()
                    Try
                        For Each DrawFunc As UC_HMapDrawUI.HMapDrawFunc In GridItems
                            Dim SelectedNode As TreeNode = DrawFunc.addToTree(Me, TREE_HMapDraw_Functions, pDrawFuncConfig)
                            If Not (SelectedNode Is Nothing) AndAlso DrawFunc.BlockName.Length > 0 Then
                                DrawFunc.setTreeNodeImage(SelectedNode, TreeImgLst)
                            End If
                        Next
                    Catch ex As Exception


                    Finally
                        TREE_HMapDraw_Functions.ResumeLayout()
                    End Try

                End If
            Else
                MsgBox("Datei '" & FullFileName & "' existiert nicht, Funktion wurde abgebrochen")
            End If
        Catch ex As Exception
            MsgBox("Unbekannter Fehler bei Import der KonfigurationsDaten" & vbCrLf & ex.Message)
        Finally
            If Not (stream Is Nothing) Then
                stream.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Gives the tree keyboard focus as soon as the pointer enters it, without a click.
    ''' </summary>
    Private Sub TREE_HMapDraw_Functions_MouseEnter(sender As Object, e As EventArgs) Handles TREE_HMapDraw_Functions.MouseEnter
        If Not (TREE_HMapDraw_Functions.Focused) Then
            TREE_HMapDraw_Functions.Focus()
        End If
    End Sub
    Private Sub TREE_HMapDraw_Functions_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles TREE_HMapDraw_Functions.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Try
                ' A left click on a function node puts a Clone into the grid, so grid edits leave
                ' the stored function untouched until Save replaces it; a group node or empty
                ' space clears the grid, which also stops dragging in MouseMove.
                Dim treeNode As TreeNode = TREE_HMapDraw_Functions.GetNodeAt(e.Location)
                If Not (treeNode Is Nothing) AndAlso Not (treeNode.Tag Is Nothing) AndAlso TypeOf (treeNode.Tag) Is HMapDrawFunc Then
                    PG_HMapDrawFunc.SelectedObject = CType(treeNode.Tag, HMapDrawFunc).Clone
                Else
                    PG_HMapDrawFunc.SelectedObject = Nothing
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub
    Private Sub TREE_HMapDraw_Functions_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles TREE_HMapDraw_Functions.MouseMove
        ' Dragging starts from whatever the grid holds, so an edited but unsaved copy is what gets
        ' dropped and executed.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso PG_HMapDrawFunc.SelectedObject IsNot Nothing Then
            Try
                ' The control is disabled while the drag runs and is re-enabled in Finally even
                ' when the drag throws.
                Me.Enabled = False
                Dim d As New DataObject
                d.SetData(GetType(HMapDrawFunc), PG_HMapDrawFunc.SelectedObject)
                ' The function is packed under its own type as data format;
                ' HMapDrawFunc_DropTarget.OnDrop reads it back by the same type when it lands in
                ' the drawing.
                Application.DoDragDrop(TREE_HMapDraw_Functions, d, DragDropEffects.Copy, New HMapDrawFunc_DropTarget)
            Catch ex As Exception

            Finally
                Me.Enabled = True
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Runs the function that was last dropped onto the drawing, inside the caller's transaction.
    ''' It returns True as soon as a target layer was resolved. Failures of the individual functions
    ''' are only reported through TORTERIOMessaging and do not change the result.
    ''' </summary>
    Public Shared Function HMapDrawExecute(ByRef AcadDoc As Document, ByRef TrAct As Transaction) As Boolean
        Dim DrawFuncExecuted As Boolean = False
        Try
            ' The shared method needs the control instance for the layer-filter grid and the layer
            ' helpers; it is taken from HMapLoad.HMapDrawUI.
            Dim Control As UC_HMapDrawUI = HMapLoad.HMapDrawUI
            If (Not (pLastDroppedDrawFunc Is Nothing)) Then
                Dim LaThere As LayerTableRecord = Nothing

                ' An empty layer name means the current layer: its name comes from the COM
                ' document's active layer and is looked up in this transaction.
                If (pLastDroppedDrawFunc.LayerName.Length = 0) Then
                    LaThere = TORTERIOAcTools.getLayerDef(TrAct, AcadDoc.Database, CType(TORTERIOAcConn.AcadDocCOM.ActiveLayer, Autodesk.AutoCAD.Interop.Common.IAcadLayer).Name)
                Else
                    ' A non-empty layer name is a pattern that needs a selected row in the
                    ' layer-filter grid; without one a message is added, no layer is set and no
                    ' function runs, so the result stays False.
                    If Control.DGV_LayerReplaces.SelectedRows.Count > 0 Then
                        ' Example: filter "AB??EF" in the selected row and function layer "*12*"
                        ' combine to "AB12EF", as traced in getCombinedLayerName.
                        Dim CombinedLayerName As String = Control.getCombinedLayerName
                        ' findLayer returns the first layer in table order that equals the name,
                        ' or matches it as a Like pattern when the name contains ? or *.
                        LaThere = Control.findLayer(AcadDoc, TrAct, CombinedLayerName)

                        If (Not (LaThere Is Nothing)) Then
                            ' A frozen layer cannot be made current and an off layer would hide
                            ' new objects, so the found layer is upgraded, thawed and switched on.
                            If (LaThere.IsFrozen) OrElse (LaThere.IsOff) Then
                                LaThere.UpgradeOpen()
                                If LaThere.IsFrozen Then LaThere.IsFrozen = False
                                If LaThere.IsOff Then LaThere.IsOff = False
                            End If
                        Else
                            ' When no layer matches, one trailing ? or * is dropped and the layer
                            ' is created only if no wildcard remains. Example: "AB12*" creates
                            ' "AB12", while "A?12*" becomes "A?12" and is reported as not
                            ' creatable.
                            Dim CombinedLayerName_forCreate As String = CombinedLayerName
                            If (CombinedLayerName.EndsWith("?") OrElse CombinedLayerName.EndsWith("*")) Then
                                CombinedLayerName_forCreate = Mid(CombinedLayerName_forCreate, 1, CombinedLayerName.Length - 1)
                            End If
                            If Not (CombinedLayerName_forCreate.Contains("?") OrElse CombinedLayerName_forCreate.Contains("*")) Then
                                Dim NewLayerID As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, CombinedLayerName_forCreate)
                                If NewLayerID.IsValid Then
                                    LaThere = TORTERIOAcTools.getObjectByObjectID(TrAct, NewLayerID)
                                End If
                            Else
                                TORTERIOMessaging.MessageAdd("Layername '" & CombinedLayerName & "' (aus LayerFilter und Zeichnungsfunktion) ist nicht erstellbar", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute")
                                LaThere = Nothing
                            End If
                        End If
                    Else
                        TORTERIOMessaging.MessageAdd("Bitte im Layerfilter die Gruppenzeile aktivieren, in welcher die Zeichnungsfunktion auszuführen ist", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute")
                        LaThere = Nothing
                    End If
                End If

                If Not (LaThere Is Nothing) Then
                    ' The resolved layer is made current before any function runs, so sent
                    ' commands and block inserts draw on it.
                    AcadDoc.Database.Clayer = LaThere.ObjectId
                    ' The sent AutoCAD commands run after HMapCommand has ended: the layer is kept current for them.
                    If {"LINIE", "LINE", "POLYLINIE", "KREIS", "CIRCLE", "BOGEN", "ARC"}.Contains(pLastDroppedDrawFunc.FunctionName.ToUpper) Then AppGlobal.pAcadSave_CurrentLayer = LaThere.Name
                    ' Dispatch uses the upper-cased name, so case in the configuration does not
                    ' matter here; besides the names in pDrawFuncNames, alternative spellings such
                    ' as LINE, CIRCLE, ARC and umlaut-free forms are accepted. A name that matches
                    ' no Case does nothing, yet the result is still True.
                    Select Case pLastDroppedDrawFunc.FunctionName.ToUpper
                        Case "LINIE", "LINE"
                            TORTERIOAcConn.AcSendCommand("_.line" & vbCr)
                        Case "POLYLINIE"
                            TORTERIOAcConn.AcSendCommand("_.pline" & vbCr)
                        Case "BLOCK EINFÜGEN", "BLOCK EINFUEGEN", "BLOCK"
                            ' Lookup order is the HMap symbol catalogue first (by "TORTERIOKey_"
                            ' plus the upper-cased name), then a block defined in the drawing,
                            ' then a .DWG file path that exists on disk.
                            Dim SymbKey As String = "TORTERIOKey_" & pLastDroppedDrawFunc.BlockName.ToUpper
                            If HMapSymbols.HMapBlockInfos.Contains(SymbKey) Then
                                Dim SymbInfo As Type2Block = CType(HMapSymbols.HMapBlockInfos(SymbKey), Type2Block)
                                AppGlobal.AcadInsertSimulate(SymbInfo.BlockFullName, True, Point3d.Origin)
                            ElseIf TORTERIOAcTools.BlockExistsInDocument(TrAct, AcadDoc, pLastDroppedDrawFunc.BlockName) Then
                                ' For a block already defined in the drawing, the upper-cased name
                                ' is passed with ".DWG" appended, e.g. "ABC" becomes "ABC.DWG".
                                Dim BlockName As String = pLastDroppedDrawFunc.BlockName.ToUpper
                                If (Not BlockName.EndsWith(".DWG")) Then BlockName = BlockName & ".DWG"
                                AppGlobal.AcadInsertSimulate(BlockName, True, Point3d.Origin)
                            ElseIf ((pLastDroppedDrawFunc.BlockName.ToUpper).EndsWith(".DWG") AndAlso My.Computer.FileSystem.FileExists(pLastDroppedDrawFunc.BlockName)) Then
                                AppGlobal.AcadInsertSimulate(pLastDroppedDrawFunc.BlockName, True, Point3d.Origin)
                            Else
                                TORTERIOMessaging.MessageAdd("Block für einfügen nicht gefunden '" & pLastDroppedDrawFunc.BlockName & "' aus HMapDrawFunctions", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute")
                            End If
                        Case "KREIS", "CIRCLE"
                            TORTERIOAcConn.AcSendCommand("_.circle" & vbCr)
                        Case "BOGEN", "ARC"
                            TORTERIOAcConn.AcSendCommand("_.arc" & vbCr)
                        Case "BAND"
                            ' The band's hatch goes on the selected curve's layer, not on the
                            ' layer made current above.
                            If Not (DrawFunc_Band(Control, AcadDoc, TrAct, pLastDroppedDrawFunc, "")) Then
                                TORTERIOMessaging.MessageAdd("Unbekannter Fehler beim Erstellen eines Band-Objekts", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute")
                            End If
                        Case "LISP-FUNKTION"
                            ' The trimmed Lisp string is sent as command input followed by a
                            ' carriage return.
                            TORTERIOAcConn.AcSendCommand(pLastDroppedDrawFunc.LispString.Trim & vbCr)
                        Case "DKM_TO_ÖCAD", "DKM_TO_OECAD"
                            ' The DKM conversions take their destination filter from the third
                            ' cell of the grid's CurrentRow, not from the selected rows used for
                            ' the layer resolution above.
                            If Not (DrawFunc_DKMtoOECAD(Control, AcadDoc, TrAct, pLastDroppedDrawFunc, Control.DGV_LayerReplaces.CurrentRow.Cells(2).Value.ToString)) Then
                                TORTERIOMessaging.MessageAdd("Unbekannter Fehler beim Konvertieren der DKM-Objekte zu ÖCAD-Layer aufgetreten", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute")
                            End If
                        Case "DKM_TO_PRILEVEX"
                            If Not (DrawFunc_DKMtoPRILEVEX(Control, AcadDoc, TrAct, pLastDroppedDrawFunc, Control.DGV_LayerReplaces.CurrentRow.Cells(2).Value.ToString)) Then
                                TORTERIOMessaging.MessageAdd("Unbekannter Fehler beim Konvertieren der DKM-Objekte zu PRILEVEX-Struktur aufgetreten", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute")
                            End If
                        Case "DKM-ELEMENT-LÖSCHEN", "DKM-ELEMENT-LOESCHEN"
                            If Not (DrawFunc_markErased(Control, AcadDoc, TrAct, pLastDroppedDrawFunc)) Then
                                TORTERIOMessaging.MessageAdd("Unbekannter Fehler beim Setzen von Löschmarkierungen", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute")
                            End If
                        Case "TRENNSTÜCK-RAHMEN", "TRENNSTUECK-RAHMEN"
                            If Not (DrawFunc_TrennstueckRahmen(Control, AcadDoc, TrAct, pLastDroppedDrawFunc)) Then
                                TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Trennstück-Rahmen zeichnen", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute")
                            End If
                        Case "TRENNSTÜCK-BLOCK", "TRENNSTUECK-BLOCK"
                            If Not (DrawFunc_TrennstueckBlock(Control, AcadDoc, TrAct, pLastDroppedDrawFunc)) Then

                            End If
                        Case "TRENNSTÜCK-EXPORT", "TRENNSTUECK-EXPORT"
                            If Not (DrawFunc_TrennstueckExport(Control, AcadDoc, TrAct, pLastDroppedDrawFunc)) Then

                            End If
                        Case "KREUZENDE L BRECHEN"
                            If Not (DrawFunc_breakLines(Control, AcadDoc, TrAct, pLastDroppedDrawFunc)) Then

                            End If
                        Case "FERNZIEL EINF DREH"
                            If Not (DrawFunc_FernzielInsRot(Control, AcadDoc, TrAct, pLastDroppedDrawFunc)) Then

                            End If
                        Case "BLOCK ERSETZEN"
                            If Not (DrawFunc_BlockReplace(Control, AcadDoc, TrAct, pLastDroppedDrawFunc)) Then

                            End If
                    End Select

                    DrawFuncExecuted = True
                End If

            End If
        Catch ex As Exception
            ' Any exception ends the dispatch with False; the message names the dropped function.
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Ausführung der Funktion '" & pLastDroppedDrawFunc.Name & "' aus HMapDrawFunctions", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute", ex)
        End Try
        Return DrawFuncExecuted
    End Function

    ''' <summary>
    ''' Combines the third cell (the filter string) of the first selected layer-filter row with the
    ''' last dropped function's layer pattern; it needs a selected row and a dropped function.
    ''' </summary>
    Private Function getCombinedLayerName() As String
        Dim StrInput1 As String = DGV_LayerReplaces.SelectedRows(0).Cells(2).Value.ToString
        Dim StrInput2 As String = pLastDroppedDrawFunc.LayerName
        Return getCombinedLayerName(StrInput1, StrInput2)
    End Function
    ''' <summary>
    ''' Merges a layer filter (Str1) and a function layer pattern (Str2) position by position: each
    ''' side fills the other's ? wildcards, and a trailing * is completed from the other string's
    ''' tail. Example: "AB??EF" and "*12*" give "AB12EF"; the steps below trace it.
    ''' </summary>
    Private Function getCombinedLayerName(ByRef Str1 As String, ByRef Str2 As String) As String
        Dim LayerFilterStr As String = Str1.Trim
        Dim DrawFuncLayerStr As String = Str2.Trim

        ' Leading runs of * collapse to one, e.g. "***12" becomes "*12".
        While (DrawFuncLayerStr.StartsWith("**"))
            DrawFuncLayerStr = Mid(DrawFuncLayerStr, 2)
        End While

        ' A leading * in the pattern stands for the filter's fixed prefix and is replaced by as
        ' many ? as characters precede the filter's first ?. Example: the first ? of "AB??EF" is
        ' at index 2, so "*12*" becomes "??12*".
        If (LayerFilterStr.Contains("?") AndAlso DrawFuncLayerStr.StartsWith("*")) Then
            Dim QuestionMarkPos As Integer = LayerFilterStr.IndexOf("?")
            DrawFuncLayerStr = StrDup(QuestionMarkPos, "?") & Mid(DrawFuncLayerStr, 2)
        End If

        ' Das Ende des Layerfilters kann nie länger als jenes des Strings der Zeichnungsfunktion sein
        If (DrawFuncLayerStr.EndsWith("*")) Then
            ' Continuing the example: "??12*" is shorter than "AB??EF", so the * is replaced by
            ' the filter from the same position, and "??12" plus "EF" gives "??12EF".
            If (LayerFilterStr.Length > DrawFuncLayerStr.Length) Then
                Dim AddLen As Integer = DrawFuncLayerStr.Length - 1
                DrawFuncLayerStr = Mid(DrawFuncLayerStr, 1, AddLen) & Mid(LayerFilterStr, AddLen + 1)
            End If
        End If

        ' The pattern is copied before the two passes, because the first pass writes back into
        ' LayerFilterStr and the second into ReturnStr.
        Dim ReturnStr = DrawFuncLayerStr

        ' First pass fills the filter's ? from the pattern through the ByRef argument: "AB??EF"
        ' becomes "AB12EF".
        replaceQuestionMarks(DrawFuncLayerStr, LayerFilterStr)
        ' Second pass fills the result's ? from the completed filter: "??12EF" becomes "AB12EF".
        replaceQuestionMarks(LayerFilterStr, ReturnStr)

        Return ReturnStr
    End Function
    ''' <summary>
    ''' Copies characters from FromStr into each ? of ToStr at the same index, as far as both
    ''' strings reach; positions beyond FromStr keep their ?. A trailing * in ToStr is replaced by
    ''' FromStr's tail from the star's position when FromStr is at least as long, e.g. From
    ''' "ABCDEF", To "AB*" gives "ABCDEF". Callers use only the ByRef ToStr.
    ''' </summary>
    Private Function replaceQuestionMarks(ByRef FromStr As String, ByRef ToStr As String) As Boolean

        Dim WorkStr As String = ToStr
        ' Scanning starts at the first ?, since no earlier position changes; a FromStr character
        ' that is itself ? is copied as it is.
        Dim QMPos As Integer = ToStr.IndexOf("?")
        If (QMPos >= 0) Then
            While (QMPos < WorkStr.Length) AndAlso (QMPos < FromStr.Length)
                If Mid(WorkStr, QMPos + 1, 1) = "?" Then
                    WorkStr = Mid(WorkStr, 1, QMPos) & Mid(FromStr, QMPos + 1, 1) & Mid(WorkStr, QMPos + 2)
                End If
                QMPos += 1
            End While
        End If

        If (WorkStr.EndsWith("*")) AndAlso Not (FromStr.Length < ToStr.Length) Then
            WorkStr = Mid(WorkStr, 1, WorkStr.Length - 1)
            WorkStr += Mid(FromStr, WorkStr.Length + 1)
        End If

        ToStr = WorkStr

    End Function
    ''' <summary>
    ''' Scans the layer table in its own order and returns the first non-erased layer whose
    ''' upper-cased name matches, or Nothing. Names with ? or * are matched with VB Like, where ? is
    ''' one character and * any run, and where # and [ ] also act as pattern characters.
    ''' </summary>
    Private Function findLayer(ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByVal LayerName As String) As LayerTableRecord
        Dim LayerItem As LayerTableRecord = Nothing

        Dim LayerTable1 As LayerTable = TORTERIOAcTools.getObjectByObjectID(TrAct, AcadDoc.Database.LayerTableId, OpenMode.ForRead)
        For Each LayerID As ObjectId In LayerTable1
            If LayerID.IsValid AndAlso Not (LayerID.IsErased) Then
                Dim Match As Boolean = False
                Dim LayerToTest As LayerTableRecord = TORTERIOAcTools.getObjectByObjectID(TrAct, LayerID, OpenMode.ForRead)
                If (LayerName.Contains("?") OrElse LayerName.Contains("*")) Then
                    Match = LayerToTest.Name.ToUpper Like LayerName.ToUpper
                Else
                    Match = LayerToTest.Name.ToUpper = LayerName.ToUpper
                End If

                If Match Then
                    LayerItem = LayerToTest
                    Exit For
                End If
            End If
        Next

        Return LayerItem
    End Function
    ''' <summary>
    ''' Prepares the drawing for PRILEVEX. Entities on layers with 2 or 3 character names get
    ''' ByLayer colour. Entities on the listed layers are also copied onto a "&lt;layer&gt;_B"
    ''' layer. Attributes of FIG020/FIG024 are hidden, and linetype generation is switched on for
    ''' polylines.
    ''' </summary>
    Private Shared Function DrawFunc_DKMtoPRILEVEX(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc, ByVal DestLayerFilter As String) As Boolean
        Dim ReturnVal As Boolean = True

        ' Names are wrapped in semicolons before the lookup so only whole names match: "RG" finds
        ' ";RG;", while "R" or "RGX" do not.
        Dim TRNeeded As String = ";RG;KG;PG;VG;LG;BG;"
        ' Model space is opened for read and upgraded only when a copy has to be appended.
        Dim ModelSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForRead)

        For Each EntID In ModelSpace
            Try
                If EntID.IsValid AndAlso Not EntID.IsErased Then
                    Dim Ent As Entity = TORTERIOAcTools.getObjectByObjectID(TrAct, EntID, OpenMode.ForRead)
                    Dim LayerName As String = Ent.Layer

                    ' Only entities on layers whose names are two or three characters long are
                    ' recoloured and, for the listed names, copied.
                    If LayerName.Length = 2 OrElse LayerName.Length = 3 Then
                        If Not (Ent.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)) Then
                            Ent.UpgradeOpen()
                            Ent.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
                        End If

                        If TRNeeded.Contains(";" & LayerName & ";") Then
                            Dim TROutlineLayer As String = LayerName & "_B"
                            Dim TROutlineLayerID As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, TROutlineLayer, 7, -1, 0, "", True, True, 0)
                            ' The clone is a new object outside the database; it gets the "_B"
                            ' layer and is appended, with AddNewlyCreatedDBObject handing it to
                            ' the transaction.
                            Dim TREnt As Entity = Ent.Clone
                            TREnt.LayerId = TROutlineLayerID

                            If Not (ModelSpace.IsWriteEnabled) Then
                                ModelSpace.UpgradeOpen()
                            End If

                            ModelSpace.AppendEntity(TREnt)
                            TrAct.AddNewlyCreatedDBObject(TREnt, True)
                        End If
                    End If

                    ' Trennstückbeschriftung
                    If ((Ent).GetType.Equals(GetType(BlockReference))) Then
                        Dim ItemBl As BlockReference = CType(Ent, BlockReference)
                        If (ItemBl.Name.ToUpper = "FIG020") OrElse (ItemBl.Name.ToUpper = "FIG024") Then
                            If Not (ItemBl.AttributeCollection Is Nothing) Then
                                For Each AttID As ObjectId In ItemBl.AttributeCollection
                                    Dim Att As AttributeReference = TrAct.GetObject(AttID, OpenMode.ForWrite)
                                    Att.Visible = False
                                Next
                            End If
                        End If
                    End If

                    ' Polylinien-Linientyp-Generation setzen
                    If ((Ent).GetType.Equals(GetType(Polyline))) Then
                        ' Plinegen here, and LinetypeGenerationOn on 2D polylines below, make the
                        ' linetype pattern run continuously across vertices.
                        Dim Pline As Polyline = CType(Ent, Polyline)
                        If Not (Pline.Plinegen) Then
                            If Not (Pline.IsWriteEnabled) Then
                                Pline.UpgradeOpen()
                            End If
                            Pline.Plinegen = True
                        End If
                    End If

                    ' Polylinien-Linientyp-Generation setzen
                    If ((Ent).GetType.Equals(GetType(Polyline2d))) Then
                        Dim Pline As Polyline2d = CType(Ent, Polyline2d)
                        If Not (Pline.LinetypeGenerationOn) Then
                            If Not (Pline.IsWriteEnabled) Then
                                Pline.UpgradeOpen()
                            End If
                            Pline.LinetypeGenerationOn = True
                        End If
                    End If


                End If
            Catch ex As Exception
                ' An error on one entity marks the whole run as failed, but the loop continues
                ' with the next entity.
                ReturnVal = False
            End Try

        Next

        If (ReturnVal) Then
            ' The final HMap step runs only when every entity was processed without error, and its
            ' result becomes the return value.
            ReturnVal = HMapLoad.HMapCommands.HMap_DkmSymbScaleable_internal(AcadDoc, TrAct)
        End If

        Return ReturnVal
    End Function
    ''' <summary>
    ''' Moves each model-space entity on a two- or three-character layer to a layer derived from the
    ''' destination filter, its own layer name and its type, and sets ByLayer colour. Afterwards the
    ''' entities of the FIG041 definition get ByBlock colour, and FIG031 references move from
    ''' K_AL_DK_SS___ layers to a K_AL_DK_SS1__ layer. Per-entity errors are skipped, so the
    ''' remaining entities are still processed.
    ''' </summary>
    Private Shared Function DrawFunc_DKMtoOECAD(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc, ByVal DestLayerFilter As String) As Boolean
        Dim ReturnVal As Boolean = True

        Dim ModelSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database)

        For Each EntID In ModelSpace
            Try
                If EntID.IsValid AndAlso Not EntID.IsErased Then
                    Dim Ent As Entity = TORTERIOAcTools.getObjectByObjectID(TrAct, EntID)
                    Dim LayerName As String = Ent.Layer.ToUpper.Trim

                    If LayerName.Length = 2 OrElse LayerName.Length = 3 Then
                        ' Type marker: L for any Curve, B for block references, T for DBText and
                        ' MText, X for everything else.
                        Dim EntTypeMarker As String = "X"
                        If TypeOf (Ent) Is Curve Then
                            EntTypeMarker = "L"
                        Else
                            Select Case ((Ent).GetType.Name)
                                Case GetType(BlockReference).Name
                                    EntTypeMarker = "B"
                                Case GetType(DBText).Name, GetType(MText).Name
                                    EntTypeMarker = "T"
                            End Select
                        End If
                        ' The layer name is padded with underscores and cut to four characters.
                        ' Example: a curve on "RG" gives "*RG___L*", and text on "ABC" gives
                        ' "*ABC__T*".
                        Dim SourceLayerFilter As String = "*" & Strings.Left(LayerName & "__", 4) & "_" & EntTypeMarker & "*"

                        ' The destination filter takes the filter role and the built pattern the
                        ' function role. Example: filter "P?????Q" with "*RG___L*" gives
                        ' "PRG___L*", which findLayer treats as a pattern; if no layer matches,
                        ' the trailing * is dropped and "PRG___L" is created.
                        Dim NewLayerFilter As String = UCControlObj.getCombinedLayerName(DestLayerFilter, SourceLayerFilter)

                        Dim NewODLayer As LayerTableRecord = UCControlObj.findLayer(AcadDoc, TrAct, NewLayerFilter)
                        If (NewODLayer Is Nothing) Then
                            If (NewLayerFilter.EndsWith("?") OrElse NewLayerFilter.EndsWith("*")) Then
                                NewLayerFilter = Mid(NewLayerFilter, 1, NewLayerFilter.Length - 1)
                            End If
                            If Not (NewLayerFilter.Contains("?") OrElse NewLayerFilter.Contains("*")) Then
                                Dim NewLayerID As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, NewLayerFilter)
                                If NewLayerID.IsValid Then
                                    NewODLayer = TORTERIOAcTools.getObjectByObjectID(TrAct, NewLayerID)
                                End If
                            Else
                                TORTERIOMessaging.MessageAdd("Layername '" & NewLayerFilter & "' (aus LayerFilter und Zeichnungsfunktion) ist nicht erstellbar", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute")
                                NewODLayer = Nothing
                            End If
                        End If

                        ' The entity is upgraded only when needed, and its colour is reset to
                        ' ByLayer so that it takes the new layer's colour.
                        If Not (NewODLayer Is Nothing) Then
                            If Not (Ent.IsWriteEnabled) Then
                                Ent.UpgradeOpen()
                            End If

                            Ent.LayerId = NewODLayer.ObjectId
                            If Not (Ent.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)) Then
                                Ent.Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
                            End If
                        End If
                    End If
                End If

            Catch ex As Exception

            End Try
        Next

        Try
            ' Trennstückbeschriftung korrigieren
            If (TORTERIOAcTools.BlockExistsInDocument(TrAct, AcadDoc, "FIG041")) Then
                Dim BlockDefinition As BlockTableRecord = TORTERIOAcTools.getBlockDef(TrAct, AcadDoc.Database, "FIG041")
                If Not (BlockDefinition Is Nothing) Then
                    ' With the definition's entities set to ByBlock, each FIG041 reference draws
                    ' in its own colour.
                    For Each EntID In BlockDefinition
                        If EntID.IsValid AndAlso Not EntID.IsErased Then
                            Dim Ent As Entity = TORTERIOAcTools.getObjectByObjectID(TrAct, EntID, OpenMode.ForWrite)
                            Ent.Color = Color.FromColorIndex(ColorMethod.ByBlock, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception

        End Try

        Try
            ' Trennstücknummer in Bestandselement auf Layer fürs Exportieren verschieben
            If (TORTERIOAcTools.BlockExistsInDocument(TrAct, AcadDoc, "FIG031")) Then
                Dim SSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDoc.Editor, "FIG031")
                If Not (SSet Is Nothing) AndAlso (SSet.GetObjectIds.Length > 0) Then
                    Dim KaLDKSsLayer1ID As ObjectId = ObjectId.Null

                    For Each EntID As ObjectId In SSet.GetObjectIds
                        Dim Ent As Entity = TORTERIOAcTools.getObjectByObjectID(TrAct, EntID, OpenMode.ForWrite)
                        ' References already on a K_AL_DK_SS1__ layer are left alone; in VB Like
                        ' "_" is an ordinary character, so the second pattern matches only names
                        ' with "SS___" at that place.
                        If (Ent.Layer.ToUpper Like "K_AL_DK_SS1__*") Then
                        ElseIf (Ent.Layer.ToUpper Like "K_AL_DK_SS___*") Then
                            ' The target layer is created once, from the first matching
                            ' reference's layer with "K_AL_DK_SS___" replaced by "K_AL_DK_SS1__",
                            ' and reused for every later reference; if it cannot be created, a
                            ' message is added and no reference is moved.
                            If Not (KaLDKSsLayer1ID.IsValid) Then
                                Dim KaLDKSsLayer1Name As String = Ent.Layer.Replace("K_AL_DK_SS___", "K_AL_DK_SS1__")
                                KaLDKSsLayer1ID = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, KaLDKSsLayer1Name, 253)
                                If Not (KaLDKSsLayer1ID.IsValid) Then
                                    TORTERIOMessaging.MessageAdd("Fehler beim Umstellen des Symbollayers für Symbol FIG031(runde Klammer) auf Layer '" & KaLDKSsLayer1Name & ".", "DrawFunc_DKMtoOECAD")
                                    Exit For
                                End If
                            End If
                            Ent.LayerId = KaLDKSsLayer1ID
                        End If
                    Next

                End If
            End If
        Catch ex As Exception

        End Try

        Return ReturnVal
    End Function
    ''' <summary>
    ''' Lets the user pick objects and marks each curve or block reference as deleted: marker
    ''' symbols are inserted by the DrawFuncSUB_markErased overloads, and the original moves to a
    ''' layer whose 23rd character becomes "L". Objects of other types are ignored. Any failure
    ''' makes the result False, while the remaining objects are still handled.
    ''' </summary>
    Private Shared Function DrawFunc_markErased(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc) As Boolean
        Dim ReturnVal As Boolean = True

        Dim EntSelected As SelectionSet = TORTERIOAcTools.getSelectionSet(AcadDoc.Editor, "*", True, True, "zu löschende Elemente wählen")
        If Not (EntSelected Is Nothing) AndAlso (EntSelected.GetObjectIds.Length > 0) Then
            For Each Item As SelectedObject In EntSelected
                Dim ItemID As ObjectId = Item.ObjectId
                If ItemID.IsValid AndAlso Not (ItemID.IsErased) Then
                    Dim Ent As Entity = TORTERIOAcTools.getObjectByObjectID(TrAct, ItemID, OpenMode.ForRead)
                    If (TypeOf (Ent) Is Curve) Then
                        Dim Curve As Curve = CType(Ent, Curve)
                        If DrawFuncSUB_markErased(Curve, UCControlObj, AcadDoc, TrAct, DrawFuncObj) Then
                            ' The original goes to the layer built by DrawFuncSUB_createLayer with
                            ' status character "L"; the markers use the same rule without it.
                            Dim TargetLayerID As ObjectId = DrawFuncSUB_createLayer(Ent, UCControlObj, AcadDoc, TrAct, DrawFuncObj, "L")
                            If Not (DrawFuncSUB_changeToErased(Ent, TargetLayerID)) Then
                                ReturnVal = False
                            End If
                        Else
                            ReturnVal = False
                        End If
                    ElseIf (TypeOf (Ent) Is BlockReference) Then

                        Dim BlRef As BlockReference = CType(Ent, BlockReference)
                        If DrawFuncSUB_markErased(BlRef, UCControlObj, AcadDoc, TrAct, DrawFuncObj) Then
                            Dim TargetLayerID As ObjectId = DrawFuncSUB_createLayer(Ent, UCControlObj, AcadDoc, TrAct, DrawFuncObj, "L")
                            If Not (DrawFuncSUB_changeToErased(Ent, TargetLayerID)) Then
                                ReturnVal = False
                            End If
                        Else
                            ReturnVal = False
                        End If

                    End If
                End If
            Next

        End If

        Return ReturnVal
    End Function

    ''' <summary>
    ''' Builds an outline curve from the objects that getBaseSelection finds with the pattern
    ''' "*Line*" within the active viewport's corners and from the point given by getInnerPoint,
    ''' then appends it to model space with database defaults. Failing stages only add messages;
    ''' only an exception makes the result False.
    ''' </summary>
    Private Shared Function DrawFunc_TrennstueckRahmen(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc) As Boolean
        Dim ReturnVal As Boolean = True

        Dim BPolyData As TORTERIOAcBPoly.BPolyData = Nothing

        Try
            Dim ViewportCorners As Point3dCollection = TORTERIOAcBPoly.getActiveViewPortCorners(AcadDoc, TrAct)
            Dim ModelSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
            Dim BPSelection As ObjectIdCollection = TORTERIOAcBPoly.getBaseSelection(AcadDoc, TrAct, ViewportCorners, "*Line*")

            If (Not (BPSelection Is Nothing)) AndAlso (BPSelection.Count > 0) Then
                BPolyData = TORTERIOAcBPoly.prepareBaseSelection(AcadDoc, TrAct, BPSelection)

                If Not (BPolyData Is Nothing) AndAlso (BPolyData.isReady) Then
                    Dim InnerPt As Point3d = TORTERIOAcBPoly.getInnerPoint(AcadDoc)

                    Dim Curve As Curve = TORTERIOAcBPoly.findOutline(AcadDoc, TrAct, InnerPt, BPolyData)
                    If Not (Curve Is Nothing) Then
                        Curve.SetDatabaseDefaults()
                        ModelSpace.AppendEntity(Curve)
                        TrAct.AddNewlyCreatedDBObject(Curve, True)
                    Else
                        TORTERIOMessaging.MessageAdd("Grenzpolylinie nicht erstellbar", "TORTERIO.TORTERIOAcadConn.TORTERIOAcBPoly.createBPoly")
                    End If
                Else
                    TORTERIOMessaging.MessageAdd("Fehler bei Auswertung der Grenzelementdaten", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckRahmen")
                End If
            Else
                TORTERIOMessaging.MessageAdd("Keine Grenzelemente wählbar", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckRahmen")
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei HMapBPoly", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckRahmen", ex)
            ReturnVal = False
        Finally
            ' BPolyData is released through myFinalize on every path, including errors.
            If Not (BPolyData Is Nothing) Then
                BPolyData.myFinalize()
                BPolyData = Nothing
            End If
        End Try

        Return ReturnVal
    End Function
    Private Shared Function DrawFunc_TrennstueckBlock(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc) As Boolean
        ' Delegates entirely to AppGlobal.DrawFunc_TrennstueckBlock.
        Return AppGlobal.DrawFunc_TrennstueckBlock(UCControlObj, AcadDoc, TrAct, DrawFuncObj)
    End Function
    ''' <summary>
    ''' Writes one text line per block whose name matches the function's BlockName into a file
    ''' beside the saved drawing, with the extension replaced by "trn". Each stage runs only while
    ''' ReturnVal is True, so the first failure skips the rest and adds a message.
    ''' </summary>
    Private Shared Function DrawFunc_TrennstueckExport(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc) As Boolean
        Dim ReturnVal As Boolean = True

        If (DrawFuncObj.BlockName.Trim.Length = 0) Then
            TORTERIOMessaging.MessageAdd("Kein Blockname (zur Filterung der Teilungsblöcke) in DrawFunc angegeben", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckExport", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
            ReturnVal = False
        End If

        Dim TSSet As SelectionSet = Nothing
        If (ReturnVal) Then
            TSSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDoc.Editor, DrawFuncObj.BlockName.Trim, "*", True, False, "")
            If (TSSet Is Nothing) OrElse (TSSet.GetObjectIds.Length = 0) Then
                TORTERIOMessaging.MessageAdd("Keine Trennstückblöcke selektierbar, Abbruch", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckExport", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                ReturnVal = False
            End If
        End If

        Dim OutputString As String = ""
        Dim OutputLinesFound As Integer = 0
        If (ReturnVal) Then
            For Each EntID As ObjectId In TSSet.GetObjectIds
                If EntID.IsValid AndAlso Not (EntID.IsErased) Then
                    Dim BlockRef As BlockReference = TORTERIOAcTools.getObjectByObjectID(TrAct, EntID, OpenMode.ForRead)

                    Dim OutputLine As String = ""
                    ' Line layout: TR=NR FL=FLAECHE BE=o GV=GNR_AUS BV=NUTZ_AUS GZ=GNR_ZU
                    ' BZ=NUTZ_ZU, with each value read from the attribute of that tag.
                    OutputLine &= "TR=" & TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlockRef.AttributeCollection, "NR") & " "
                    ' Val reads only a dot as decimal separator, so the comma is replaced first;
                    ' Math.Round then rounds halves to even. Example: "123,6" gives 124, and
                    ' "122,5" gives 122.
                    OutputLine &= "FL=" & Math.Round(Val(TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlockRef.AttributeCollection, "FLAECHE").Replace(",", ".")), 0).ToString & " "
                    OutputLine &= "BE=o "
                    OutputLine &= "GV=" & TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlockRef.AttributeCollection, "GNR_AUS") & " "
                    ' Spaces inside the use values become "/", e.g. "A B" becomes "A/B", so a
                    ' space in the line always separates two fields.
                    OutputLine &= "BV=" & TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlockRef.AttributeCollection, "NUTZ_AUS").Replace(" ", "/") & " "
                    OutputLine &= "GZ=" & TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlockRef.AttributeCollection, "GNR_ZU") & " "
                    OutputLine &= "BZ=" & TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlockRef.AttributeCollection, "NUTZ_ZU").Replace(" ", "/")

                    OutputString &= OutputLine & vbCrLf

                    OutputLinesFound += 1
                End If
            Next

            If Not (OutputString.Length > 0) Then
                TORTERIOMessaging.MessageAdd("Keine Ausgabezeilen für Trennstück-Exportdatei, Abbruch", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckExport", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                ReturnVal = False
            End If
        End If

        If (ReturnVal) Then
            ' The drawing counts as saved only when Database.Filename ends with the document's
            ' name.
            Dim ExportFileName As String = AcadDoc.Database.Filename
            If Not (ExportFileName.EndsWith(AcadDoc.Name)) Then
                TORTERIOMessaging.MessageAdd("Zeichnungsdatei wurde noch nicht gespeichert, Abbruch", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckExport", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                ReturnVal = False
            Else
                ' The last three characters are replaced, e.g. "plan.dwg" becomes "plan.trn"; an
                ' existing file is overwritten.
                ExportFileName = Mid(ExportFileName, 1, ExportFileName.Length - 3) & "trn"
                Try
                    My.Computer.FileSystem.WriteAllText(ExportFileName, OutputString, False, System.Text.Encoding.Default)
                    TORTERIOAcConn.AcSendMessage(vbCrLf & "Datei '" & ExportFileName & "' erzeugt, " & OutputLinesFound.ToString & " Trennstücke exportiert", True, False, True)
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd("Trennstück-Exportdatei konnte nicht erstellt werden, Abbruch", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckExport", ex, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
                    ReturnVal = False
                End Try
            End If
        End If

        Return ReturnVal
    End Function


    ''' <summary>
    ''' Builds a solid-filled band along a selected curve: the curve is the outer hatch loop and an
    ''' offset copy at the entered width is the inner loop. Choosing the keyword "Gefüllt" instead
    ''' of a width fills the whole area.
    ''' </summary>
    Private Shared Function DrawFunc_Band(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc, ByVal DestLayerFilter As String) As Boolean
        Dim ReturnVal As Boolean = True

        Dim Curve As Curve = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, "Geschlossene Polylinie für Band wählen: ")

        If (Not (Curve Is Nothing)) Then
            ' The prompt takes a non-zero width in plot millimetres, positive or negative, or the
            ' keyword; empty input is refused.
            Dim WidthOptions As New PromptDoubleOptions(vbCrLf & "Breite für Band (mm am Plot, negativer Wert versetzt nach aussen): ")
            WidthOptions.AllowArbitraryInput = False
            WidthOptions.AllowNegative = True
            WidthOptions.AllowNone = False
            WidthOptions.AllowZero = False
            WidthOptions.Keywords.Add("Gefüllt")
            WidthOptions.AppendKeywordsToMessage = True
            Dim WidthRes As PromptDoubleResult = AcadDoc.Editor.GetDouble(WidthOptions)

            ' Either a number or the keyword continues; cancelling the prompt leaves the drawing
            ' unchanged and still returns True.
            If Not (WidthRes Is Nothing) AndAlso (WidthRes.Status = PromptStatus.OK OrElse WidthRes.Status = PromptStatus.Keyword) Then
                Try
                    Dim ModelSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                    Dim Ht As New Hatch
                    Ht.SetHatchPattern(HatchPatternType.CustomDefined, "SOLID")
                    Ht.HatchStyle = HatchStyle.Normal
                    Ht.Associative = False
                    ' The hatch goes on the selected curve's layer, not on the layer
                    ' HMapDrawExecute made current.
                    Ht.LayerId = Curve.LayerId

                    'Hatches are the only object type that allow outer loops to be converted to inner loops
                    Dim CurveID As ObjectIdCollection = New ObjectIdCollection()
                    CurveID.Add(Curve.ObjectId)
                    Ht.AppendLoop(HatchLoopTypes.Default, CurveID)

                    Dim HtCurves As DBObjectCollection = Nothing
                    If Not (WidthRes.Status = PromptStatus.Keyword) Then
                        ' Plot millimetres to drawing units: width / 1000 × HMapDWGMassstab.
                        ' Example: 2 mm at 500 gives 1.0 unit.
                        Dim Width As Double = WidthRes.Value / 1000 * AppGlobal.HMapDWGMassstab
                        ' The sign is inverted before offsetting; per the prompt a negative input
                        ' places the band outside the curve. If the offset yields no curve, the
                        ' hatch is appended with only its outer loop and without EvaluateHatch.
                        Dim OffsetCurve As DBObjectCollection = TORTERIOAcPLine.PolyOffset(AcadDoc, Curve, -1 * Width)
                        If Not (OffsetCurve Is Nothing) AndAlso (OffsetCurve.Count > 0) Then
                            HtCurves = OffsetCurve
                            ' The offsets are appended to model space first, because a hatch loop
                            ' built from an ObjectIdCollection needs objects that are in the
                            ' database.
                            For Each Crv As Curve In HtCurves
                                ModelSpace.AppendEntity(Crv)
                                TrAct.AddNewlyCreatedDBObject(Crv, True)

                                Dim CID As New ObjectIdCollection
                                CID.Add(Crv.ObjectId)
                                Ht.AppendLoop(HatchLoopTypes.Default, CID)
                            Next

                            Ht.EvaluateHatch(False)

                            ' The hatch is not associative, so erasing the helper offsets after
                            ' EvaluateHatch leaves its boundary intact.
                            For Each Crv As Curve In HtCurves
                                Crv.Erase()
                            Next
                        End If
                    Else
                        ' With the keyword the hatch has only the outer loop, so the whole area is
                        ' filled.
                        Ht.EvaluateHatch(False)
                    End If

                    ModelSpace.AppendEntity(Ht)
                    TrAct.AddNewlyCreatedDBObject(Ht, True)

                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Schraffurerstellung eines Bandes", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_Band", ex)
                    ReturnVal = False
                End Try
            End If
        End If

        Return ReturnVal
    End Function
    ''' <summary>
    ''' Inserts a marker at the midpoint of each segment between consecutive stretch points, rotated
    ''' a quarter turn from the segment, and on closed curves also on the closing segment. Example:
    ''' an open polyline with four stretch points gets three markers, a closed one four. Returns
    ''' False when BlockName is empty, fewer than two stretch points exist or an insert fails.
    ''' </summary>
    Private Shared Function DrawFuncSUB_markErased(ByRef Curve As Curve, ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc) As Boolean
        Dim ReturnVal As Boolean = False

        If Not (DrawFuncObj.BlockName Is Nothing) AndAlso (DrawFuncObj.BlockName.Length > 0) Then
            Dim ItemStretchPoints As Point3dCollection = New Point3dCollection
            Curve.GetStretchPoints(ItemStretchPoints)
            If Not (ItemStretchPoints Is Nothing) AndAlso (ItemStretchPoints.Count > 1) Then
                Dim ModelSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                ReturnVal = True

                For i As Integer = 0 To ItemStretchPoints.Count - 1
                    Dim KeepDoing As Boolean = True
                    Dim StartPt As Point3d
                    Dim EndPt As Point3d

                    If (i < ItemStretchPoints.Count - 1) Then
                        StartPt = ItemStretchPoints(i)
                        EndPt = ItemStretchPoints(i + 1)
                    ElseIf (Curve.Closed) Then
                        StartPt = ItemStretchPoints(i)
                        EndPt = ItemStretchPoints(0)
                    Else
                        KeepDoing = False
                    End If

                    If (KeepDoing) Then
                        ' Example: the segment (0,0,0)-(10,4,0) gives the insertion point (5,2,0).
                        Dim InsPt As Point3d = New Point3d((StartPt.X + EndPt.X) / 2, (StartPt.Y + EndPt.Y) / 2, (StartPt.Z + EndPt.Z) / 2)
                        ' The marker must be in the HMap symbol catalogue under "TORTERIOKey_"
                        ' plus the upper-cased BlockName; without an entry no marker is placed,
                        ' yet the curve still counts as handled.
                        Dim Xx As Type2Block = CType(HMapSymbols.HMapBlockInfos("TORTERIOKey_" & DrawFuncObj.BlockName.ToUpper), Type2Block)
                        If (Not (Xx Is Nothing)) Then
                            Dim LayerID As ObjectId = DrawFuncSUB_createLayer(Curve, UCControlObj, AcadDoc, TrAct, DrawFuncObj)
                            ' Markers scale with the drawing scale: HMapDWGMassstab 500 gives 0.5
                            ' on every axis.
                            Dim BlockScale As Scale3d = New Scale3d(AppGlobal.HMapDWGMassstab / 1000, AppGlobal.HMapDWGMassstab / 1000, AppGlobal.HMapDWGMassstab / 1000)
                            ' getAngle gives the segment's direction; adding π/2 turns the marker
                            ' perpendicular to it.
                            Dim BlockAng As Double = TORTERIOAcTools.getAngle(StartPt, EndPt) + Math.PI / 2
                            Dim Res As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModelSpace, Xx.BlockFullName, InsPt, LayerID, BlockScale, BlockAng)


                            If Not (Res.IsValid) Then
                                ReturnVal = False
                                TORTERIOMessaging.MessageAdd("Fehler beim Setzen von Löschmarkierungen (Linienobjekt)", "TORTERIO.HMap.UC_HMapDrawUI.DrawFuncSUB_markErased")
                            Else
                                Try
                                    ' The new reference is read and written back through HMapBlock
                                    ' so it carries HMap properties; a failure here is reported
                                    ' but does not fail the mark.
                                    Dim HMapObj As HMapBlock = New HMapBlock(Res)
                                    If (Not (HMapObj Is Nothing)) Then
                                        HMapObj.getCacheData(TrAct)
                                        HMapObj.saveCacheData(TrAct)
                                    End If
                                Catch ex As Exception
                                    TORTERIOMessaging.MessageAdd("Fehler beim Setzen von Löschmarkierungen (Linienobjekt) - HMap-Eigenschaften den Löschungsblöcken zuweisen", "TORTERIO.HMap.UC_HMapDrawUI.DrawFuncSUB_markErased")
                                End Try
                            End If
                        End If

                        ' The first failed insert stops the loop.
                        If Not (ReturnVal) Then Exit For
                    End If
                Next
            End If
        Else
            TORTERIOMessaging.MessageAdd("Fehler beim Setzen von Löschmarkierungen (Blockreferenz), kein Blockname für Löschmarkierung", "TORTERIO.HMap.UC_HMapDrawUI.DrawFuncSUB_markErased")
        End If
        Return ReturnVal
    End Function


    ''' <summary>
    ''' Marks a block reference: one marker at its position, turned 45 degrees beyond the
    ''' reference's rotation, plus a line through each visible, non-empty attribute on a thawed
    ''' layer. Returns False without a message when the marker symbol is not in the catalogue.
    ''' </summary>
    Private Shared Function DrawFuncSUB_markErased(ByRef BlRef As BlockReference, ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc) As Boolean
        Dim ReturnVal As Boolean = False

        If Not (DrawFuncObj.BlockName Is Nothing) AndAlso (DrawFuncObj.BlockName.Length > 0) Then
            Dim ModelSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
            Dim CachedData As Type2Block = CType(HMapSymbols.HMapBlockInfos("TORTERIOKey_" & DrawFuncObj.BlockName.ToUpper), Type2Block)
            If Not (CachedData Is Nothing) Then
                Dim LayerID As ObjectId = DrawFuncSUB_createLayer(BlRef, UCControlObj, AcadDoc, TrAct, DrawFuncObj)
                Dim BlockScale As Scale3d = New Scale3d(AppGlobal.HMapDWGMassstab / 1000, AppGlobal.HMapDWGMassstab / 1000, AppGlobal.HMapDWGMassstab / 1000)
                Dim Res As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModelSpace, CachedData.BlockFullName, BlRef.Position, LayerID, BlockScale, BlRef.Rotation + Math.PI / 4)
                If Not (Res.IsValid) Then
                    ReturnVal = False
                    TORTERIOMessaging.MessageAdd("Fehler beim Setzen von Löschmarkierungen (Linienobjekt)", "TORTERIO.HMap.UC_HMapDrawUI.DrawFuncSUB_markErased")
                Else
                    If Not (BlRef.AttributeCollection Is Nothing) AndAlso BlRef.AttributeCollection.Count > 0 Then
                        For Each AttrItem As ObjectId In BlRef.AttributeCollection
                            If AttrItem.IsValid AndAlso Not (AttrItem.IsErased) Then
                                Dim Attr As AttributeReference = TORTERIOAcTools.getObjectByObjectID(TrAct, AttrItem)
                                If Not (Attr.Invisible) AndAlso Attr.Visible AndAlso Attr.TextString.Length > 0 Then
                                    Dim AttrLayer As LayerTableRecord = TORTERIOAcTools.getObjectByObjectID(TrAct, Attr.LayerId)
                                    If Not AttrLayer.IsFrozen Then
                                        Attr.UpgradeOpen()

                                        Dim oldRot As Double = Attr.Rotation
                                        ' With rotation 0 the geometric extents line up with the
                                        ' text, so they span its width. Example: extents
                                        ' (10,5)-(30,7) give the line (10,6,0)-(30,6,0).
                                        Attr.Rotation = 0
                                        Attr.Draw()

                                        Dim ExtVal As Extents3d = Attr.GeometricExtents
                                        Dim StartPt As Point3d = New Point3d(ExtVal.MinPoint.X, ExtVal.MinPoint.Y + (ExtVal.MaxPoint.Y - ExtVal.MinPoint.Y) / 2, 0)
                                        Dim EndPt As Point3d = New Point3d(ExtVal.MaxPoint.X, ExtVal.MinPoint.Y + (ExtVal.MaxPoint.Y - ExtVal.MinPoint.Y) / 2, 0)
                                        Dim DeleteFlagLine As Line = New Line(StartPt, EndPt)
                                        DeleteFlagLine.SetDatabaseDefaults()
                                        ' The line is turned back by the attribute's former
                                        ' rotation around the extents' minimum point, and the
                                        ' attribute's rotation is restored afterwards.
                                        DeleteFlagLine.TransformBy(Matrix3d.Rotation(oldRot, Vector3d.ZAxis, ExtVal.MinPoint))
                                        DeleteFlagLine.LayerId = LayerID

                                        ModelSpace.AppendEntity(DeleteFlagLine)
                                        TrAct.AddNewlyCreatedDBObject(DeleteFlagLine, True)
                                        Attr.Rotation = oldRot
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ReturnVal = True
                End If
            End If
        Else
            TORTERIOMessaging.MessageAdd("Fehler beim Setzen von Löschmarkierungen (Blockreferenz), kein Blockname für Löschmarkierung", "TORTERIO.HMap.UC_HMapDrawUI.DrawFuncSUB_markErased")
        End If

        Return ReturnVal
    End Function

    ''' <summary>
    ''' Upgrades the entity when needed and moves it to LayerID; an error is only reported through
    ''' TORTERIOMessaging.
    ''' </summary>
    Private Shared Function DrawFuncSUB_changeToErased(ByRef Ent As Entity, ByRef LayerID As ObjectId) As Boolean
        Dim ReturnVal As Boolean = True

        Try
            If Not (Ent.IsWriteEnabled) Then
                Ent.UpgradeOpen()
            End If

            Ent.LayerId = LayerID
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Layer-Änderung (Linienobjekt)", "TORTERIO.HMap.UC_HMapDrawUI.DrawFuncSUB_DKMchangeToErased", Nothing, TORTERIOMessaging.MsgTypes.Undefined, False, Nothing)
        End Try
        Return ReturnVal
    End Function
    ''' <summary>
    ''' Builds and creates the target layer for an entity. A function layer with wildcards is
    ''' combined with the entity's own layer, which takes the filter role; a plain name is used as
    ''' given. Example: entity layer "AB12EF" and pattern "??34*" give "AB34EF". Returns
    ''' ObjectId.Null when the name ends up empty.
    ''' </summary>
    Private Shared Function DrawFuncSUB_createLayer(ByRef BaseEnt As Entity, ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc, Optional ByVal ReplaceStatusChar As String = "") As ObjectId
        Dim LayerName_Return As ObjectId

        Dim InputLayerName As String = BaseEnt.Layer
        Dim FilterLayerName As String = DrawFuncObj.LayerName
        Dim OutputLayerName As String = ""
        If (FilterLayerName.Contains("*") OrElse FilterLayerName.Contains("?")) Then
            OutputLayerName = UCControlObj.getCombinedLayerName(InputLayerName, FilterLayerName)
        Else
            OutputLayerName = FilterLayerName
        End If
        If (ReplaceStatusChar.Trim.Length > 0) Then
            ' The 23rd character is replaced by the status character: "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
            ' with "L" gives "ABCDEFGHIJKLMNOPQRSTUVLXYZ". A name shorter than 23 characters gets
            ' it appended, so "ABC" becomes "ABCL".
            OutputLayerName = Mid(OutputLayerName, 1, 22) & ReplaceStatusChar & Mid(OutputLayerName, 24)
        End If

        If (OutputLayerName.Trim.Length > 0) Then
            LayerName_Return = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, OutputLayerName, 7, -1, 0, "", True, True, 0)
        End If

        Return LayerName_Return
    End Function

    ''' <summary>
    ''' Splits two user-picked curves at every point where they cross and replaces each original by
    ''' its pieces, which copy the original's properties. Picking the same object twice, curves that
    ''' do not cross, or splits yielding no pieces on either curve end with False.
    ''' </summary>
    Private Shared Function DrawFunc_breakLines(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc) As Boolean
        Dim ReturnVal As Boolean = True


        Dim Item1 As Curve = Nothing
        Dim Item2 As Curve = Nothing

        If (ReturnVal) Then
            ' Opened for write so the originals can be erased once their pieces are added.
            Item1 = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, "Element 1 wählen: ", OpenMode.ForWrite)
        End If
        ReturnVal = (ReturnVal AndAlso Not (Item1 Is Nothing))

        If (ReturnVal) Then
            Item2 = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, "Element 2 wählen: ", OpenMode.ForWrite)
        End If
        ReturnVal = (ReturnVal AndAlso Not (Item2 Is Nothing))

        If (ReturnVal) Then
            If (Item1.Handle.Value = Item2.Handle.Value) Then
                TORTERIOAcConn.AcSendMessage(vbCrLf & "Es wurde 2 mal das gleiche Element gewählt, Abbruch", True, False, True)
                ReturnVal = False
            End If
        End If

        Dim IntPtCol As New Point3dCollection
        If (ReturnVal) Then
            ' OnBothOperands accepts only points lying on both curves as drawn, not on their
            ' extensions.
            Dim IntType As Intersect = Intersect.OnBothOperands
            IntPtCol = TORTERIOAcTools.getIntersectPoints(Item1, Item2, IntType)
            If (IntPtCol Is Nothing) OrElse (IntPtCol.Count = 0) Then
                TORTERIOAcConn.AcSendMessage(vbCrLf & "Die gewählten Elemente schneiden sich nicht, Abbruch", True, False, True)
                ReturnVal = False
            End If
        End If

        Dim DBObjColl_Item1 As New DBObjectCollection
        Dim DBObjColl_Item2 As New DBObjectCollection
        If (ReturnVal) Then
            Dim AppEx As System.Exception = Nothing
            Dim SortVals As DoubleCollection = New DoubleCollection
            For Each IntPtObj In IntPtCol
                Dim IntersectPt As Point3d = CType(IntPtObj, Point3d)
                Dim PointDist As Double = Item1.GetDistAtPoint(Item1.GetClosestPointTo(IntersectPt, False))
                If PointDist > 0 Then SortVals.Add(PointDist)
            Next

            Try
                ' Both curves are split at the same full set of intersection points, with 0.0001
                ' as tolerance.
                DBObjColl_Item1 = TORTERIOAcTools.getSplitCurves(TrAct, AcadDoc, Item1, IntPtCol, 0.0001)
                DBObjColl_Item2 = TORTERIOAcTools.getSplitCurves(TrAct, AcadDoc, Item2, IntPtCol, 0.0001)

                If DBObjColl_Item1.Count = 0 AndAlso DBObjColl_Item2.Count = 0 Then
                    ReturnVal = False
                End If
            Catch ex As Exception
                AppEx = ex
                ReturnVal = False
            End Try

            ' The pieces were never added to the database, so on failure they are disposed here
            ' because no transaction owns them.
            If Not (ReturnVal) Then
                TORTERIOMessaging.MessageAdd("Error splitting curve", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_breakLines", AppEx)
                For Each DBItem As DBObject In DBObjColl_Item1
                    DBItem.Dispose()
                Next
                For Each DBItem As DBObject In DBObjColl_Item2
                    DBItem.Dispose()
                Next
            End If
        End If

        If (ReturnVal) Then
            Dim ModelSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)

            For Each DBItem As Entity In DBObjColl_Item1
                ' SetPropertiesFrom gives each piece the original's layer, colour, linetype and
                ' other common entity properties.
                DBItem.SetPropertiesFrom(Item1)
                ModelSpace.AppendEntity(DBItem)
                TrAct.AddNewlyCreatedDBObject(DBItem, True)
            Next

            ' An original is erased only when it was actually replaced; if only one curve could be
            ' split, the other stays as it was.
            If DBObjColl_Item1.Count > 0 Then
                Item1.Erase()
            End If


            For Each DBItem As Entity In DBObjColl_Item2
                DBItem.SetPropertiesFrom(Item2)
                ModelSpace.AppendEntity(DBItem)
                TrAct.AddNewlyCreatedDBObject(DBItem, True)
            Next

            If DBObjColl_Item2.Count > 0 Then
                Item2.Erase()
            End If
        End If

        Return ReturnVal
    End Function

    ''' <summary>
    ''' Inserts a catalogue symbol at a picked base block, rotated toward a picked target block, and
    ''' writes the target's point number into one attribute of the symbol. BlockName holds
    ''' "&lt;symbol&gt;;&lt;attribute&gt;", e.g. "ABC;XYZ" gives symbol ABC and attribute XYZ. Each
    ''' step runs only while ReturnVal is still True.
    ''' </summary>
    Private Shared Function DrawFunc_FernzielInsRot(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc) As Boolean
        Dim ReturnVal As Boolean = True

        Dim FernzielpkName As String = TORTERIOTools.TORTERIOString.TORTERIO_StringPart(DrawFuncObj.BlockName, 0, ";").Trim
        Dim FernzielAttrName As String = TORTERIOTools.TORTERIOString.TORTERIO_StringPart(DrawFuncObj.BlockName, 1, ";").Trim

        If (ReturnVal) Then
            If (FernzielpkName.Length = 0) Then
                TORTERIOAcConn.AcSendMessage(vbCrLf & "Fernzielblockname in DrawFunc-Einstellung nicht angegeben, Abbruch", True, False, True)
                ReturnVal = False
            End If
            If (FernzielAttrName.Length = 0) Then
                TORTERIOAcConn.AcSendMessage(vbCrLf & "Fernzielblock-Attributname in DrawFunc-Einstellung nicht angegeben (Syntax für Eintragung sollte sein: <Blockname>;<Attributname>  jeweils ohne spitze Klammern), Abbruch", True, False, True)
                ReturnVal = False
            End If
        End If

        Dim BasePtBlock As BlockReference = Nothing
        Dim FernZielBlock As BlockReference = Nothing

        If (ReturnVal) Then
            ' Any block may serve as base point; the target must be one of the point-number blocks
            ' in HMapSymbols.BlockNames_PNR.
            BasePtBlock = TORTERIOAcTools.selectSingle_byBlockNames(TrAct, AcadDoc, "*", "Block für Fernzielbasispunkt wählen: ")
        End If
        ReturnVal = (ReturnVal AndAlso Not (BasePtBlock Is Nothing))

        If (ReturnVal) Then
            FernZielBlock = TORTERIOAcTools.selectSingle_byBlockNames(TrAct, AcadDoc, HMapSymbols.BlockNames_PNR, "Zielblock wählen: ")
        End If
        ReturnVal = (ReturnVal AndAlso Not (FernZielBlock Is Nothing))

        Dim FernZielPNr As String = ""
        If (ReturnVal) Then
            If (ReturnVal) Then
                Dim BlockObj As New HMapBlock(FernZielBlock.Id)
                ' The point number is taken only when the cache could be read and its values are
                ' valid; otherwise the run stops with a message.
                If (BlockObj.getCacheData(TrAct) AndAlso BlockObj.CacheValuesOK) Then
                    FernZielPNr = BlockObj.PNrSingle
                End If
            End If
            If (FernZielPNr.Trim.Length = 0) Then
                TORTERIOAcConn.AcSendMessage(vbCrLf & "Fernziel-Punktnummer kann nicht ausgelesen werden, Abbruch", True, False, True)
                ReturnVal = False
            End If
        End If

        Dim NewBlockObj As HMapBlock = Nothing
        Dim NewBlRef As BlockReference = Nothing
        If (ReturnVal) Then
            Dim SymbKey As String = "TORTERIOKey_" & FernzielpkName.ToUpper

            If HMapSymbols.HMapBlockInfos.Contains(SymbKey) Then
                Dim SymbInfo As Type2Block = CType(HMapSymbols.HMapBlockInfos(SymbKey), Type2Block)

                Dim ModelSpace As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                ' The layer comes from the selected layer-filter row and the dropped function's
                ' layer pattern; if it cannot be created, the current layer is used.
                Dim NewLayerName As String = UCControlObj.getCombinedLayerName
                Dim NewLayerID As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, NewLayerName)
                If Not (NewLayerID.IsValid) Then
                    NewLayerID = AcadDoc.Database.Clayer
                End If

                Dim BlockScale As Scale3d = New Scale3d(AppGlobal.HMapDWGMassstab / 1000, AppGlobal.HMapDWGMassstab / 1000, AppGlobal.HMapDWGMassstab / 1000)
                ' The rotation is the angle from the base position to the target position, so the
                ' symbol points at the target.
                Dim BlockRot As Double = TORTERIOAcTools.getAngle(BasePtBlock.Position, FernZielBlock.Position)

                Dim NewBlockID As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModelSpace, SymbInfo.BlockFullName, BasePtBlock.Position, NewLayerID, BlockScale, BlockRot, True)
                If Not (NewBlockID.IsValid) Then
                    TORTERIOMessaging.MessageAdd("Fehler beim Setzen von Fernzielblocks", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_FernzielInsRot")
                    ReturnVal = False
                Else
                    NewBlockObj = New HMapObjects.HMapBlock(NewBlockID)
                    NewBlRef = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, NewBlockID), BlockReference)
                End If
            End If

            ' Also reached when the symbol key is missing from the catalogue, because no block was
            ' inserted then.
            If (NewBlockObj Is Nothing) OrElse (NewBlRef Is Nothing) Then
                TORTERIOAcConn.AcSendMessage(vbCrLf & "Fehler beim Positionieren des Fernzielblocks", True, False, True)
                ReturnVal = False
            End If
        End If

        If (ReturnVal) Then
            If Not (NewBlRef.IsWriteEnabled) Then
                NewBlRef.UpgradeOpen()
            End If
            TORTERIOAcTools.BlockRefSetAttValue(TrAct, NewBlRef.AttributeCollection, FernzielAttrName, FernZielPNr)
        End If

        Return ReturnVal
    End Function


    ''' <summary>
    ''' Sets the HMap block name of all references of a picked block type on the function's layers
    ''' to the function's BlockName, through HMapBlock.Name and saveCacheData. Cancelling the pick
    ''' leaves everything unchanged and returns True.
    ''' </summary>
    Private Shared Function DrawFunc_BlockReplace(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Document, ByRef TrAct As Transaction, ByRef DrawFuncObj As UC_HMapDrawUI.HMapDrawFunc) As Boolean
        Dim ReturnVal As Boolean = True

        Try
            Dim TargetBlockName As String = ""

            Dim PEO As PromptEntityOptions = New PromptEntityOptions(vbCrLf & "Blocktyp für Tausch wählen: ")
            PEO.SetRejectMessage(vbCrLf & "Gewähltes Objekt ist kein Block")
            ' The True flag requests an exact class match, so only plain block references can be
            ' picked.
            PEO.AddAllowedClass(GetType(BlockReference), True)
            PEO.AllowNone = False
            Dim PER As PromptEntityResult = AcadDoc.Editor.GetEntity(PEO)
            If (PER.Status = PromptStatus.OK) AndAlso (PER.ObjectId.IsValid) Then
                Dim BlRef As BlockReference = TORTERIOAcTools.getObjectByObjectID(TrAct, PER.ObjectId)
                TargetBlockName = TORTERIOAcTools.getBlockName(TrAct, BlRef)
            End If

            If TargetBlockName.Length > 0 Then
                ' The function's LayerName restricts the search to those layers.
                Dim BlockRefSSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDoc.Editor, TargetBlockName, DrawFuncObj.LayerName)
                If (Not BlockRefSSet Is Nothing) AndAlso (BlockRefSSet.GetObjectIds.Count > 0) Then
                    For Each BlockRefID As ObjectId In BlockRefSSet.GetObjectIds
                        Dim BlockRef As BlockReference = TORTERIOAcTools.getObjectByObjectID(TrAct, BlockRefID, OpenMode.ForWrite)
                        Dim TestBlockObj As HMapBlock = New HMapBlock(BlockRefID)
                        If Not (TestBlockObj Is Nothing) AndAlso TestBlockObj.getCacheData(TrAct) Then
                            ' The comparison is case-sensitive, so a name that differs only in
                            ' case is rewritten too; a failed save is reported and the loop
                            ' continues without failing the run.
                            If (TestBlockObj.Name <> DrawFuncObj.BlockName) Then
                                TestBlockObj.Name = DrawFuncObj.BlockName
                                If Not (TestBlockObj.saveCacheData(TrAct)) Then
                                    TORTERIOMessaging.MessageAdd("Fehler bei Blockersetzung, Handle: &h" & Hex(BlockRefID.Handle.Value) & ".", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_BlockReplace")
                                End If
                            End If
                        End If
                    Next
                Else
                    TORTERIOMessaging.MessageAdd("Fehler bei Blockersetzung, keine Blöcke '" & TargetBlockName & "' auf Layer(n) '" & DrawFuncObj.LayerName & "' gefunden.", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_BlockReplace")
                    ReturnVal = False
                End If
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Fehler bei Blockersetzung", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_BlockReplace")
            ReturnVal = False
        End Try

        Return ReturnVal
    End Function


    ''' <summary>
    ''' The drop side of the drag started in TREE_HMapDraw_Functions_MouseMove.
    ''' </summary>
    Public Class HMapDrawFunc_DropTarget
        Inherits DropTarget

        Public Sub New()
            'NOP
        End Sub
        ''' <summary>
        ''' No drawing work happens here: the dragged function is parked in the shared
        ''' pLastDroppedDrawFunc, which HMapDrawExecute reads, and the internal command
        ''' "HMapDrawFuncDropped" is started. Errors are ignored through On Error Resume Next.
        ''' </summary>
        Public Overrides Sub OnDrop(ByVal e As System.Windows.Forms.DragEventArgs)
            On Error Resume Next
            ' TryCast yields Nothing for data that is not an HMapDrawFunc, and the drop then does
            ' nothing.
            Dim p As HMapDrawFunc = TryCast(e.Data.GetData(GetType(HMapDrawFunc)), HMapDrawFunc)
            If Not (p Is Nothing) Then
                pLastDroppedDrawFunc = p
                AppGlobal.HMapCommandStartFromInternal("HMapDrawFuncDropped")
            End If
            On Error GoTo 0
        End Sub
    End Class
    ''' <summary>
    ''' The root object written to and read from the configuration XML.
    ''' </summary>
    <System.Serializable()> _
    Public Class HMapDrawFuncConfig
        ''' <summary>
        ''' The ArrayLists are untyped, so XmlArrayItem names the item type for the serializer and
        ''' fixes the element names HMapDrawFunctions/DrawFunction and HMapLayerFilters/LayerFilter;
        ''' renaming them stops existing files from loading.
        ''' </summary>
        <System.Xml.Serialization.XmlArray("HMapDrawFunctions"), System.Xml.Serialization.XmlArrayItem("DrawFunction", GetType(HMapDrawFunc))> _
        Public FunctionsList As New ArrayList

        <System.Xml.Serialization.XmlArray("HMapLayerFilters"), System.Xml.Serialization.XmlArrayItem("LayerFilter", GetType(HMapLayerFilter))> _
        Public LayerFilterList As New ArrayList

        ''' <summary>
        ''' Returns the index at which the item was appended; duplicates are not checked.
        ''' </summary>
        Public Function addDrawFunctionItem(ByRef Item As HMapDrawFunc) As Integer
            Return FunctionsList.Add(Item)
        End Function
        Public Function addLayerFilterItem(ByRef Item As HMapLayerFilter) As Integer
            Return LayerFilterList.Add(Item)
        End Function
    End Class
    ''' <summary>
    ''' One drawing function: what to run, on which layer, with which block or Lisp string, and
    ''' where it sits in the tree. XmlSerializer stores its public read/write properties, and every
    ''' string setter trims its value.
    ''' </summary>
    <System.Serializable()> _
    Public Class HMapDrawFunc
        Private pTreePosition As String = ""
        Private pName As String = ""
        Private pFunctionName As String = ""
        Private pTreeIconFileName As String = ""
        Private pLayerName As String = ""
        Private pBlockName As String = ""
        Private pLispStr As String = ""
        ''' <summary>
        ''' Block preview bitmap, serialized through TreeIconImageBytes; setTreeNodeImage fills it
        ''' with a generated preview while it is empty.
        ''' </summary>
        Private pTreeIconImage As Bitmap = Nothing

        ''' <summary>
        ''' The numeric prefixes in DisplayName order the properties within each grid category,
        ''' since the grid sorts them alphabetically.
        ''' </summary>
        <ComponentModel.DisplayName("01 Bezeichnung"), _
         ComponentModel.Description("Bezeichnung des Objekts"), _
         ComponentModel.Category("Basis")> _
        Public Property Name() As String
            Get
                Return pName
            End Get
            Set(ByVal value As String)
                pName = value.Trim
            End Set
        End Property
        <ComponentModel.DisplayName("02 Position in Tree"), _
         ComponentModel.Description("Position in Zeichnungsfunktions-Tree, jeder '\' steht für eine Untergruppoierung"), _
         ComponentModel.Category("Basis")> _
        Public Property TreePosition() As String
            Get
                Return pTreePosition
            End Get
            Set(ByVal value As String)
                pTreePosition = value.Trim
            End Set
        End Property
        ''' <summary>
        ''' XmlIgnore because XmlSerializer cannot write a Bitmap; TreeIconImageBytes carries it
        ''' instead.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute(), _
         ComponentModel.Browsable(True), _
         ComponentModel.DisplayName("03 BlockPreview"), _
         ComponentModel.Description("Bild Voransicht des Blocks (nur notwendig, wenn die Funktion einen Block verwendet/einfügt)"), _
         ComponentModel.Category("Basis")> _
        Public Property TreeIconImage() As Bitmap
            Get
                Return pTreeIconImage
            End Get
            Set(ByVal value As Bitmap)
                pTreeIconImage = value
            End Set
        End Property
        ''' <summary>
        ''' Hidden from the grid but public, so XmlSerializer stores the image as base64 bytes;
        ''' returns Nothing when there is no image.
        ''' </summary>
        <ComponentModel.Browsable(False)> _
         Public Property TreeIconImageBytes() As Byte()
            Get
                Dim ImgBytes() As Byte = New Byte() {}
                If Not (pTreeIconImage Is Nothing) Then
                    ' The type converter registered for the image type turns the bitmap into a
                    ' byte array.
                    Dim x As ComponentModel.TypeConverter = ComponentModel.TypeDescriptor.GetConverter(pTreeIconImage.GetType)
                    ImgBytes = CType(x.ConvertTo(pTreeIconImage, ImgBytes.GetType), Byte())
                Else
                    ImgBytes = Nothing
                End If

                Return ImgBytes
            End Get
            Set(ByVal value As Byte())
                If Not (value Is Nothing) Then
                    ' The MemoryStream is not disposed, since a Bitmap built from a stream needs
                    ' that stream for its lifetime.
                    pTreeIconImage = New Bitmap(New IO.MemoryStream(value))
                Else
                    pTreeIconImage = Nothing
                End If
            End Set
        End Property
        ''' <summary>
        ''' Hidden from the grid but still written to and read from the XML.
        ''' </summary>
        <ComponentModel.Browsable(False), _
         ComponentModel.DisplayName("04 Icon-Dateiname"), _
         ComponentModel.Description("Name der Datei für das Icon im Funktionstree, aktuell noch nicht genutzt"), _
         ComponentModel.Category("Basis")> _
        Public Property TreeIconFileName() As String
            Get
                Return pTreeIconFileName
            End Get
            Set(ByVal value As String)
                pTreeIconFileName = value.Trim
            End Set
        End Property
        ''' <summary>
        ''' The converter offers pDrawFuncNames as a dropdown in the grid.
        ''' </summary>
        <ComponentModel.DisplayName("01 Funktionsname"), _
         ComponentModel.Description("HMap-Zeichnungsfunktion, die gestartet werden soll"), _
         ComponentModel.Category("Details"), _
         ComponentModel.TypeConverter(GetType(TORTERIOTypeConv_DrawFuncNames))> _
        Public Property FunctionName() As String
            Get
                Return pFunctionName
            End Get
            Set(ByVal value As String)
                pFunctionName = value.Trim
            End Set
        End Property
        ''' <summary>
        ''' Empty means the current layer in HMapDrawExecute; otherwise it is a pattern combined
        ''' with the selected layer-filter row, and DrawFunc_BlockReplace uses it to restrict the
        ''' search by layer.
        ''' </summary>
        <ComponentModel.DisplayName("02 Layername"), _
         ComponentModel.Description("Name des Layers, auf welchem gezeichnet wird. Ist kein Layer angegeben, wird auf dem aktuellen Layer gearbeitet"), _
         ComponentModel.Category("Details")> _
        Public Property LayerName() As String
            Get
                Return pLayerName
            End Get
            Set(ByVal value As String)
                pLayerName = value.Trim
            End Set
        End Property
        <ComponentModel.DisplayName("03 Lisp-Funktion"), _
         ComponentModel.Description("auszuführende Lisp-Funktion"), _
         ComponentModel.Category("Details")> _
        Public Property LispString() As String
            Get
                Return pLispStr
            End Get
            Set(ByVal value As String)
                pLispStr = value.Trim
            End Set
        End Property
        ''' <summary>
        ''' Besides plain block names, DrawFunc_TrennstueckExport reads it as block filter and
        ''' DrawFunc_FernzielInsRot as "&lt;symbol&gt;;&lt;attribute&gt;".
        ''' </summary>
        <ComponentModel.DisplayName("04 Blockname"), _
         ComponentModel.Description("Name des Blocks (nur notwendig, wenn die Funktion einen Block verwendet/einfügt)"), _
         ComponentModel.Category("Details")> _
        Public Property BlockName() As String
            Get
                Return pBlockName
            End Get
            Set(ByVal value As String)
                pBlockName = value.Trim
            End Set
        End Property

        ''' <summary>
        ''' Same format as the leaf keys built by addToTree: TreePosition "A\B" and Name "C" give
        ''' "\A\B\C". Being Friend, it is not written by XmlSerializer.
        ''' </summary>
        Friend ReadOnly Property Key() As String
            Get
                Return "\" & pTreePosition & "\" & pName
            End Get
        End Property

        ''' <summary>
        ''' Saving needs a name, a tree position and a function name that is exactly one of
        ''' pDrawFuncNames. Names starting with "BLOCK" (Block einfügen, Block ersetzen) and
        ''' DKM-Element-Löschen also need a block name, and Lisp-Funktion needs a Lisp string.
        ''' </summary>
        Friend Function isReadyForSave() As Boolean
            Dim ReturnVal As Boolean = True
            If (ReturnVal) Then ReturnVal = (ReturnVal AndAlso (pName.Trim.Length > 0))
            If (ReturnVal) Then ReturnVal = (ReturnVal AndAlso pTreePosition.Trim.Length > 0)
            If (ReturnVal) Then ReturnVal = (ReturnVal AndAlso pFunctionName.Trim.Length > 0)
            ' Wrapping both sides in semicolons forces a whole-name, case-sensitive match: "Linie"
            ' passes, while "linie" or "Lin" do not.
            If (ReturnVal) Then ReturnVal = (ReturnVal AndAlso (";" & Join(pDrawFuncNames, ";") & ";").Contains(";" & pFunctionName & ";"))
            If (ReturnVal AndAlso pFunctionName.ToUpper.StartsWith("BLOCK")) Then ReturnVal = (pBlockName.Trim.Length > 0)
            If (ReturnVal AndAlso pFunctionName.ToUpper.StartsWith("DKM-ELEMENT-LÖSCHEN")) Then ReturnVal = (pBlockName.Trim.Length > 0)
            If (ReturnVal AndAlso pFunctionName.ToUpper.StartsWith("LISP")) Then ReturnVal = (pLispStr.Trim.Length > 0)

            Return ReturnVal
        End Function
        ''' <summary>
        ''' Places this function in the tree, creating missing group nodes along TreePosition, and
        ''' records it in Cfg. Keys are cumulative paths: position "A\B" and name "C" give group
        ''' keys "\A" and "\A\B" and leaf key "\A\B\C". An existing leaf is reused: its old function
        ''' leaves Cfg.FunctionsList and this one is added, so saving the same object again keeps
        ''' one entry. Returns Nothing only when TreeView is Nothing.
        ''' </summary>
        Friend Function addToTree(ByRef UcControl As UC_HMapDrawUI, ByRef TreeView As TreeView, ByRef Cfg As HMapDrawFuncConfig) As TreeNode
            Dim Return_Node As TreeNode = Nothing

            If Not (TreeView Is Nothing) Then
                Dim TargetNodeCollection As TreeNodeCollection
                TargetNodeCollection = TreeView.Nodes

                Dim TreePrts() As String = pTreePosition.Split("\")
                Dim TreeKeyBase As String = ""
                For Each TreePrt As String In TreePrts
                    TreeKeyBase &= "\" & TreePrt
                    ' ContainsKey looks only at the current level, which is enough because every
                    ' key holds the full path.
                    If Not (TargetNodeCollection.ContainsKey(TreeKeyBase)) Then
                        Dim NewNode As TreeNode = TargetNodeCollection.Add(TreeKeyBase, TreePrt)
                        NewNode.ImageKey = pTreeNodeIconImg_EmptyKey
                        NewNode.SelectedImageKey = pTreeNodeIconImg_EmptyKey
                        TargetNodeCollection = NewNode.Nodes
                    Else
                        TargetNodeCollection = TargetNodeCollection.Item(TreeKeyBase).Nodes
                    End If
                Next
                TreeKeyBase &= "\" & pName

                If (TargetNodeCollection.ContainsKey(TreeKeyBase)) Then

                    Return_Node = TargetNodeCollection.Item(TreeKeyBase)
                    Cfg.FunctionsList.Remove(Return_Node.Tag)
                    Cfg.addDrawFunctionItem(Me)
                Else
                    Return_Node = TargetNodeCollection.Add(TreeKeyBase, pName)

                    Cfg.addDrawFunctionItem(Me)
                End If

                If Not (Return_Node Is Nothing) Then
                    ' The whole tree is sorted after each insertion, so nodes appear by text and
                    ' not by their order in the file.
                    TreeView.Sort()

                    Return_Node.ImageKey = pTreeNodeIconImg_EmptyKey
                    Return_Node.SelectedImageKey = pTreeNodeIconImg_EmptyKey
                    ' The Tag is this very instance, the same one held in Cfg.FunctionsList;
                    ' CMD_DrawFunc_DeleteFromTree_Click relies on that identity.
                    Return_Node.Tag = Me

                    ' Skipped during bulk loads so the tree does not scroll to each new node.
                    If Not (UcControl.pIsInitializing) Then Return_Node.EnsureVisible()

                End If
            End If

            Return Return_Node
        End Function
        ''' <summary>
        ''' Gives the node a preview icon for BlockName, stored once in the image list under the
        ''' upper-cased name and shared by all functions using that block. A stored TreeIconImage is
        ''' used if present; otherwise a 16×16 preview is generated from the active drawing and kept
        ''' in TreeIconImage, so the next export saves it. Returns False, leaving the blank icon,
        ''' when no image is obtained.
        ''' </summary>
        Friend Function setTreeNodeImage(ByRef TreeNode As TreeNode, ByRef TreeImgLst As ImageList) As Boolean
            Dim ReturnVal As Boolean = False

            If Not (TreeImgLst.Images.ContainsKey(BlockName.ToUpper)) Then
                If (pTreeIconImage Is Nothing) Then
                    Dim ThisDocument As Document = Application.DocumentManager.MdiActiveDocument

                    Dim BlkImage As Bitmap = Nothing
                    BlkImage = TORTERIOAcBlockPreview.getImage(ThisDocument, pBlockName, New Drawing.Size(16, 16))
                    If Not (BlkImage Is Nothing) Then
                        pTreeIconImage = BlkImage
                        TreeImgLst.Images.Add(pBlockName.ToUpper, BlkImage)
                    End If
                Else
                    TreeImgLst.Images.Add(pBlockName.ToUpper, pTreeIconImage)
                End If
            End If

            If (TreeImgLst.Images.ContainsKey(pBlockName.ToUpper)) Then
                TreeNode.ImageKey = pBlockName.ToUpper
                TreeNode.SelectedImageKey = pBlockName.ToUpper
                ReturnVal = True
            End If

            Return ReturnVal
        End Function
        ''' <summary>
        ''' MemberwiseClone is shallow: strings are immutable, but the copy shares the same Bitmap
        ''' object.
        ''' </summary>
        Friend Function Clone() As HMapDrawFunc
            Return CType(Me.MemberwiseClone, HMapDrawFunc)
        End Function

        ''' <summary>
        ''' Supplies the grid dropdown for FunctionName from pDrawFuncNames.
        ''' </summary>
        Private Class TORTERIOTypeConv_DrawFuncNames
            Inherits ComponentModel.StringConverter

            Private pArr() As String

            Public Sub New()
                pArr = UC_HMapDrawUI.pDrawFuncNames
            End Sub

            ''' <summary>
            ''' Exclusive values are not enforced, as the base converter reports them as
            ''' non-exclusive, so any name can still be typed; isReadyForSave then rejects unknown
            ''' ones.
            ''' </summary>
            Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overloads Overrides Function GetStandardValues(ByVal context As ComponentModel.ITypeDescriptorContext) As ComponentModel.TypeConverter.StandardValuesCollection
                Return New ComponentModel.TypeConverter.StandardValuesCollection(pArr)
            End Function

        End Class
    End Class
    ''' <summary>
    ''' One named layer filter; its FilterString becomes the third cell of the grid row that
    ''' HMapDrawExecute and getCombinedLayerName read.
    ''' </summary>
    <System.Serializable()> _
    Public Class HMapLayerFilter
        Private pGridItem As DataGridViewRow = Nothing
        Private pFilterName As String = ""
        Private pFilterStr As String = ""

        Public Sub New()
            ' Das wird für die Xml-Serialisierung benötigt
        End Sub
        Public Sub New(ByVal Name As String, ByVal Filter As String)
            Me.FilterName = Name
            Me.FilterString = Filter
        End Sub
        Public Property FilterName() As String
            Get
                Return pFilterName
            End Get
            Set(ByVal value As String)
                pFilterName = value.Trim
            End Set
        End Property
        Public Property FilterString() As String
            Get
                Return pFilterStr
            End Get
            Set(ByVal value As String)
                pFilterStr = value.Trim
            End Set
        End Property
        ''' <summary>
        ''' Appends a row (check box, name, filter string) to the grid, remembers the row, and adds
        ''' this filter to Cfg.LayerFilterList; calling it twice adds two entries.
        ''' </summary>
        Friend Function addToDatagrid(ByRef DGV As DataGridView, ByRef Cfg As HMapDrawFuncConfig) As DataGridViewRow
            Dim NewDGVRow As DataGridViewRow = Nothing

            NewDGVRow = DGV.Rows(DGV.Rows.Add(New Object() {False, Me.FilterName, Me.FilterString}))
            CType(NewDGVRow.Cells(0), DataGridViewCheckBoxCell).Value = Nothing
            pGridItem = NewDGVRow
            Cfg.addLayerFilterItem(Me)

            Return NewDGVRow
        End Function
    End Class
End Class
