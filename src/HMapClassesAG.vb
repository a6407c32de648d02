' Refreshes a drawing's block definitions from the DWG files in a symbols folder, then rewrites
' each affected reference's cached data from the XData it carries under the AUTOGRAPH or AUTOGRAF
' application name. It also uses reflection over the nested types of HMapClassesAG to map class
' names to command names and to route a property grid's selected object to that class's
' startCommand method. updateBlockDefs owns the document lock and the single transaction, and it
' passes that transaction to replaceBlockDef and updateBlockRefs, so nothing is written until the
' final commit. AGInitDwg is the property-grid object behind the AG_DWGINIT command, with
' ScaleNameConverter offering the fixed scale list.
Imports System.ComponentModel
Imports TORTERIO.HMap.HMapClassesCommon
Imports TORTERIO.HMap.HMapObjects
Imports System.Windows.Forms.PropertyGrid
Imports TORTERIO.HMap.HMapClassesAG.HMapClassBaseAG.FileSelectTypeEditor_XLSX_OPEN
Imports TORTERIO.HMap.HMapClassesAG.HMapClassBaseAG.FileSelectTypeEditor_XLSX_CREATE
Imports TORTERIO.TORTERIOTools.TORTERIOPropertyGrid
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn

Partial Public Class HMapClassesAG

    ''' <summary>
    ''' Placeholder command name set by the parameterless base constructor; getObjectCommandNames
    ''' skips a class whose own command name equals it.
    ''' </summary>
    Private Const CommandNameNull As String = "---"
    ''' <summary>
    ''' Method name that startCommandGlobal looks up by reflection, so renaming startCommand in a
    ''' command class stops it from being dispatched.
    ''' </summary>
    Private Const FunctionName_StartCommand As String = "startCommand"

#Region "Blockdefinitionen auf Stand bringen (Block-Update)"

    ''' <summary>
    ''' Returns False when no source DWG is found or an exception escapes; a single failed block
    ''' replacement or reference update only reports its own message. All changes go through one
    ''' transaction, so an escaping exception discards every block replaced so far.
    ''' </summary>
    Public Shared Function updateBlockDefs(ByRef AcadDoc As Document) As Boolean
        Dim ret As Boolean = True
        Dim myAcadDoc As Document = AcadDoc
        Dim myAcadDocLock As DocumentLock = Nothing
        Dim myTrAct As Transaction = Nothing
        ' Document events are switched off for the whole run and restored in Finally, even when an
        ' exception occurs.
        Dim orgEnableEvents As Boolean = AcadDocHandler.EnableEvents
        AcadDocHandler.EnableEvents = False
        Dim contOK As Boolean = True

        Try
            ' Keyed by the uppercase file name without extension, so a file named Pt01.dwg becomes
            ' key PT01. SortedList.Add throws on a repeated key, so two files with the same name
            ' in different subfolders end the run in the Catch before any transaction starts.
            Dim BDefsToProcess As New SortedList(Of String, String)     'Einträge: Blockname (gross), Dateipfad

            'das Prüfverzeichnis ermitteln, pseudo-relativ zum "Hauptpfad"
            Dim BDefsPath As String = My.Computer.FileSystem.CombinePath(My.Settings.TORTERIOAcadAppsPath, "Symbols/HMap/Autograf")
            'this collection contains the found full-path-files of all BDefs in the above-named path
            Dim foundBDefFiles As ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(BDefsPath, FileIO.SearchOption.SearchAllSubDirectories, "*.dwg")
            ' The whole folder tree is searched, so block files may sit in subfolders.
            If foundBDefFiles IsNot Nothing AndAlso foundBDefFiles.Count > 0 Then
                For Each dwgFile As String In foundBDefFiles
                    Dim bName As String = My.Computer.FileSystem.GetFileInfo(dwgFile).Name
                    ' The extension is stripped and the name uppercased only when it ends in .DWG;
                    ' otherwise the name is added unchanged.
                    If bName.ToUpper.EndsWith(".DWG") Then bName = Microsoft.VisualBasic.Left(bName, bName.Length - 4).ToUpper
                    BDefsToProcess.Add(bName, dwgFile)
                Next
            End If
            ' With no source files the lock and the transaction are never created, so Finally has
            ' nothing to dispose apart from restoring events.
            If BDefsToProcess.Count <= 0 Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Pfad zu Quellblöcken nicht gültig, keine Autograf DWG-Dateien gefunden. Pfad: " & BDefsPath & ")")
                ret = False
                contOK = False
            End If

            If contOK Then
                ' The lock is taken before the transaction and released after it in Finally,
                ' because the document is changed from outside a command context.
                myAcadDocLock = myAcadDoc.LockDocument
                myTrAct = myAcadDoc.Database.TransactionManager.StartTransaction
                Dim BlTab As BlockTable = myTrAct.GetObject(myAcadDoc.Database.BlockTableId, OpenMode.ForRead)
                ' Only block table records whose uppercased name matches a file key are touched;
                ' every other block in the drawing stays unchanged.
                For Each BlTabRecId As ObjectId In BlTab
                    If BlTabRecId.IsValid AndAlso Not BlTabRecId.IsErased Then  'no error when trying to access the object
                        Dim BlTabRecObj As BlockTableRecord = myTrAct.GetObject(BlTabRecId, OpenMode.ForRead)
                        'process all BDefs in the file list, prepare for the BTR
                        If BDefsToProcess.ContainsKey(BlTabRecObj.Name.ToUpper) Then
                            ' References are refreshed only after their definition was replaced
                            ' successfully, and neither result changes the return value.
                            If replaceBlockDef(myAcadDoc.Database, myTrAct, BlTabRecObj, BDefsToProcess.Item(BlTabRecObj.Name.ToUpper)) Then
                                'now update the BRefs
                                If updateBlockRefs(myTrAct, BlTabRecObj) Then
                                    'nothing more to do.
                                Else
                                    'nothing more to do.
                                End If
                            Else
                                'nothing more to do.
                            End If
                        End If
                    End If
                Next
            End If
            'do transaction close here to (in case of success) write everything out to DB
            If contOK AndAlso myTrAct IsNot Nothing Then myTrAct.Commit()
        Catch ex As Exception
            ' Because Commit comes last in the Try block, any exception here leaves the
            ' transaction uncommitted, and the Dispose in Finally rolls it back.
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Blockaktualisierungen", ex)
            ret = False
        Finally
            If myTrAct IsNot Nothing Then
                myTrAct.Dispose() : myTrAct = Nothing
            End If
            If myAcadDocLock IsNot Nothing Then
                myAcadDocLock.Dispose() : myAcadDocLock = Nothing
            End If
            If AcadDocHandler.EnableEvents <> orgEnableEvents Then AcadDocHandler.EnableEvents = orgEnableEvents
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Works inside the caller's transaction and does not commit. An exception, such as a date that
    ''' does not parse, stops processing of the remaining references of this block and returns
    ''' False.
    ''' </summary>
    Private Shared Function updateBlockRefs(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                        ByRef BlTabRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord) As Boolean
        Dim ret As Boolean = True
        Try
            ' The first argument False also gathers references nested inside other block
            ' definitions, not only those placed directly in a space.
            Dim blRefs As ObjectIdCollection = BlTabRec.GetBlockReferenceIds(False, True)
            If blRefs IsNot Nothing AndAlso blRefs.Count > 0 Then
                For Each BLRefObj As ObjectId In blRefs
                    If BLRefObj.IsValid AndAlso Not BLRefObj.IsErased Then
                        Dim AcBlRef As BlockReference = TrAct.GetObject(BLRefObj, OpenMode.ForRead)
                        ' Each reference is wrapped so its cached values can be read, changed by
                        ' name and written back in the same transaction.
                        Dim ACHMBL As New HMapObjects.HMapBlock(BLRefObj)
                        If ACHMBL IsNot Nothing Then
                            ACHMBL.getCacheData(TrAct)
                            'get GDD or AG-data and update the block
                            Dim BLCODE As String = ""
                            Dim BLPNR As String = ""
                            Dim BLHOE As Double = 0
                            Dim BLDATUM As String = ""
                            ' References without a complete AUTOGRAPH/AUTOGRAF XData record are
                            ' left as they are.
                            If HMapClassesAG.getAgXData(AcBlRef, BLCODE, BLPNR, BLHOE, BLDATUM) Then
                                ACHMBL("LCODE") = BLCODE
                                ACHMBL("PNR") = BLPNR
                                ACHMBL("HOEHE") = BLHOE
                                ' Assumes the stored date string starts with four year digits,
                                ' then two month and two day digits; they are joined with hyphens
                                ' into an ISO-style string before parsing.
                                ACHMBL("DATUM") = Date.Parse(Mid(BLDATUM, 1, 4) & "-" & Mid(BLDATUM, 5, 2) & "-" & Mid(BLDATUM, 7, 2))
                                If AcBlRef.AttributeCollection IsNot Nothing Then
                                    For Each AttID As ObjectId In AcBlRef.AttributeCollection
                                        If AttID.IsValid AndAlso Not AttID.IsErased Then
                                            Dim AcBlAtt As AttributeReference = TrAct.GetObject(AttID, OpenMode.ForRead)
                                            If AcBlAtt.Tag = "H" Then
                                                ' Visibility flags are only ever cleared, never set
                                                ' to True, so a visible attribute leaves the cached
                                                ' flag as it already was.
                                                If AcBlAtt.Invisible Then ACHMBL("HOEHE_Visible") = False
                                            ElseIf AcBlAtt.Tag = "ANSCHRIEB" Then
                                                If AcBlAtt.Invisible Then ACHMBL("PNR_Visible") = False
                                            End If
                                        End If
                                    Next
                                End If
                                ' Writes the changed values back through the caller's transaction;
                                ' they reach the drawing only when updateBlockDefs commits.
                                ACHMBL.saveCacheData(TrAct, False)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Blockreferenzen aktualisieren", ex)
            ret = False
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Returns True only when the matching application name is followed by at least four further
    ''' XData items. With fewer items it returns False, but the ByRef values already read stay
    ''' filled.
    ''' </summary>
    Private Shared Function getAgXData(ByRef BlRef As BlockReference,
                                            ByRef RetCODE As String,
                                            ByRef RetPNR As String,
                                            ByRef RetHOEHE As Double,
                                            ByRef RetDATUM As String) As Boolean
        Dim ret As Boolean = False
        ' Get XData of the particular block
        Dim resXData As ResultBuffer = BlRef.XData
        If resXData IsNot Nothing Then
            Dim hdrs() As TypedValue = resXData.AsArray()
            Dim idx As Integer = -1
            For Each rbItem As TypedValue In hdrs
                ' A matching application name, in any letter case, resets the counter to 0. A
                ' later matching name starts the sequence over, while any other item is counted as
                ' a value.
                If rbItem.TypeCode = DxfCode.ExtendedDataRegAppName Then
                    If rbItem.Value.ToString.ToUpper = "AUTOGRAPH" OrElse rbItem.Value.ToString.ToUpper = "AUTOGRAF" Then idx = 0
                End If
                ' The Select runs before the increment, so the name item itself (idx 0) is
                ' skipped. The next four items land in cases 1 to 4: code, point number, height
                ' and date.
                Select Case idx
                    Case 1 : RetCODE = rbItem.Value.ToString
                    Case 2 : RetPNR = rbItem.Value.ToString
                    ' The height item must hold a value convertible to Double; otherwise the cast
                    ' throws to the caller's Catch.
                    Case 3 : RetHOEHE = CType(rbItem.Value, Double)
                    Case 4 : RetDATUM = rbItem.Value.ToString
                End Select
                If idx >= 0 Then idx += 1
                ' After the fourth value idx reaches 5, which marks success and stops reading.
                If idx >= 5 Then ret = True : Exit For
            Next
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Replaces the entities of DestBlTabRec with the model-space entities of SourceDwgName. The
    ''' erasing and copying happen in the caller's transaction TrAct; the source file is opened as a
    ''' separate side database that is always disposed.
    ''' </summary>
    Private Shared Function replaceBlockDef(ByRef AcadDocDB As Database,
                                            ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                            ByRef DestBlTabRec As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord,
                                            ByVal SourceDwgName As String) As Boolean
        Dim ret As Boolean = True

        Dim SaveClickBDefDB As Database = Nothing
        Dim SaveClickBDefTrAct As Transaction = Nothing

        Try
            'open the BDef dwg and get the ModelspaceTr to get the dwg-contents
            SaveClickBDefDB = New Database(False, True)
            SaveClickBDefDB.ReadDwgFile(SourceDwgName, FileOpenMode.OpenForReadAndReadShare, False, "")
            ' CloseInput(True) reads the whole file into memory and releases the file handle, so
            ' the source DWG is not kept open.
            SaveClickBDefDB.CloseInput(True)
            'load modelspace of the BDef
            SaveClickBDefTrAct = SaveClickBDefDB.TransactionManager.StartTransaction
            Dim SourceBlockIds As New Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection
            Dim SaveClickBDefModelSpace As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(SaveClickBDefTrAct, SaveClickBDefDB, OpenMode.ForRead)
            For Each elemModl As ObjectId In SaveClickBDefModelSpace
                ' Model-space entities become the new block contents, so the source file's model
                ' space must be drawn relative to the intended base point.
                If elemModl.IsValid Then SourceBlockIds.Add(elemModl)
            Next

            'and remove the contents of the select BlockTableRecord
            If Not DestBlTabRec.IsWriteEnabled Then DestBlTabRec.UpgradeOpen()
            ' Existing entities are erased in TrAct before the clone, so the definition ends up
            ' holding only the cloned entities.
            For Each BlElemId As ObjectId In DestBlTabRec
                If BlElemId.IsValid AndAlso Not BlElemId.IsErased Then
                    TrAct.GetObject(BlElemId, OpenMode.ForWrite).Erase()
                End If
            Next
            Dim IdMap As New IdMapping
            'copy new contents into the now empty BlockTableRecord
            AcadDocDB.WblockCloneObjects(SourceBlockIds, DestBlTabRec.ObjectId, IdMap, DuplicateRecordCloning.Ignore, False) 'Ignore, Replace, Replace (overwrite) or Retain existing definition in the source objects or drawing.
            ret = True
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Blockdefinition ersetzen", ex)
            ret = False
        Finally
            'at the end, close the click-dwg
            If SaveClickBDefTrAct IsNot Nothing Then
                SaveClickBDefTrAct.Dispose() : SaveClickBDefTrAct = Nothing
            End If
            If SaveClickBDefDB IsNot Nothing Then
                SaveClickBDefDB.Dispose() : SaveClickBDefDB = Nothing
            End If
        End Try

        Return ret
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' Maps each command class's full type name, and certain types nested in it, to that class's
    ''' command name. Returns Nothing rather than an empty dictionary when nothing was found. When
    ''' two classes produce the same key, the first one found wins.
    ''' </summary>
    Public Shared Function getObjectCommandNames() As Dictionary(Of String, String)
        Dim ret As New Dictionary(Of String, String)
        Dim AsmClasses As Reflection.Assembly = System.Reflection.Assembly.GetAssembly(GetType(HMapClassesAG.HMapClassBaseAG))
        Dim GeneralClasses As Type() = GetType(TORTERIO.HMap.HMapClassesAG).GetNestedTypes
        For Each GeneralClass As Type In GeneralClasses
            'abstract classes cannot be instantiated, so they will not have a CommandName set
            If Not GeneralClass.IsAbstract Then
                Dim GClassDefs As System.Reflection.PropertyInfo() = GeneralClass.GetProperties
                For Each GClassDef As System.Reflection.PropertyInfo In GClassDefs
                    If GClassDef.Name.ToUpper = "COMMANDNAME" Then
                        'must be it, create object-instance and get the value
                        Dim xParent As Object = AsmClasses.CreateInstance(GeneralClass.FullName)
                        Dim xParentCommandName As String = xParent.GetType.GetProperty("CommandName").GetValue(xParent).ToString
                        If Not String.IsNullOrEmpty(xParentCommandName) Then
                            ' Only the class's own entry is suppressed for the placeholder name;
                            ' its nested types below are still mapped, possibly to the
                            ' placeholder.
                            If xParentCommandName <> CommandNameNull Then
                                If Not ret.ContainsKey(GeneralClass.FullName) Then ret.Add(GeneralClass.FullName, xParentCommandName)
                            End If
                            Dim GCNestedTypes As Type() = GeneralClass.GetNestedTypes
                            For Each GCNestedType As Type In GCNestedTypes
                                Dim GCNestedTypeBase As Type = GCNestedType.BaseType
                                ' A nested type whose base type has no base of its own derives
                                ' directly from Object, and it is mapped to the parent's command
                                ' name.
                                If GCNestedTypeBase.BaseType Is Nothing Then
                                    If Not ret.ContainsKey(GCNestedType.FullName) Then ret.Add(GCNestedType.FullName, xParentCommandName)
                                ElseIf GCNestedTypeBase Is GetType(HMapObjects.HMapObjectBase) Then
                                    If Not ret.ContainsKey(GCNestedType.FullName) Then ret.Add(GCNestedType.FullName, xParentCommandName)
                                    If Not ret.ContainsKey(GCNestedTypeBase.FullName) Then ret.Add(GCNestedTypeBase.FullName, xParentCommandName)
                                Else
                                    'do nothing
                                End If
                            Next
                            ' Stops after the first property named CommandName, compared without
                            ' regard to letter case, so a class is processed only once.
                            Exit For    'only once processing
                        End If
                    End If
                Next
            End If
        Next
        If ret.Count <= 0 Then ret = Nothing
        Return ret
    End Function

#End Region

#Region "Classes, Types, Enums"

    ''' <summary>
    ''' Common base for the property-grid command objects. It holds the grid and text box that show
    ''' the object, the command name and flags telling where the call came from.
    ''' </summary>
    Public MustInherit Class HMapClassBaseAG

        Friend pCalledFromMenu As Boolean = False
        Friend pCalledFromSelectedObject As Boolean = False

        Friend pCommandName As String = ""
        Friend pPG As PropertyGrid = Nothing
        ''' <summary>
        ''' Its Tag must hold a value, since setCommandName prefixes the command name with Tag's
        ''' text.
        ''' </summary>
        Friend pTXT As TextBox

        Public MustOverride Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
        ''' <summary>
        ''' Sets the caption to the text box Tag, a space and the command name. It does nothing when
        ''' no text box was given.
        ''' </summary>
        Public Sub setCommandName()
            If pTXT IsNot Nothing Then pTXT.Text = pTXT.Tag.ToString & " " & pCommandName
        End Sub

        Public Sub New()
            pCommandName = CommandNameNull
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal CommandName As String)
            pPG = PG
            pTXT = TxtBox
            pCommandName = CommandName
            setCommandName()
        End Sub

        ''' <summary>
        ''' At most one of the two flags becomes True; any other ValueSource leaves both False.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal CommandName As String, ByVal calledFrom As HMapClassesAG.ValueSource)
            pPG = PG
            pTXT = TxtBox
            pCommandName = CommandName
            setCommandName()
            pCalledFromMenu = calledFrom = ValueSource.FromMenu
            pCalledFromSelectedObject = calledFrom = ValueSource.FromSelectedObject
        End Sub

        ''' <summary>
        ''' Only the first selected object is dispatched. A top-level class with its own
        ''' startCommand is invoked without arguments when the object is exactly that type; nested
        ''' types receive the object as their single argument.
        ''' </summary>
        Public Shared Sub startCommandGlobal(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            If PG.SelectedObject IsNot Nothing Then
                Dim SelObj As Object = PG.SelectedObjects(0)
                Dim AsmClasses As Reflection.Assembly = System.Reflection.Assembly.GetAssembly(GetType(HMapClassesAG.HMapClassBaseAG))
                Dim GeneralClasses As Type() = GetType(TORTERIO.HMap.HMapClassesAG).GetNestedTypes
                For Each GeneralClass As Type In GeneralClasses
                    ' Enums, abstract classes and the base class itself are never dispatch
                    ' targets.
                    If Not GeneralClass.IsAbstract AndAlso Not GeneralClass.IsEnum AndAlso Not GeneralClass.Equals(GetType(HMapClassBaseAG)) Then
                        'only classes/types with own-defined function, global ones are allowed to have more than one of the specific functions
                        If GeneralClass.GetMethod(FunctionName_StartCommand) IsNot Nothing Then
                            'general type, deal with this type and then leave
                            If SelObj.GetType.Equals(GeneralClass) Then GeneralClass.GetMethod(FunctionName_StartCommand).Invoke(SelObj, Nothing) : Exit For
                        ElseIf GeneralClass.GetNestedTypes.Length > 0 Then
                            ' Nested types are checked only when the enclosing class has no
                            ' startCommand of its own.
                            For Each ssClass As Type In GeneralClass.GetNestedTypes
                                If ssClass.GetMethod(FunctionName_StartCommand) IsNot Nothing Then
                                    ' These Exit For statements leave only the nested-type loop,
                                    ' so later top-level classes are still checked.
                                    If SelObj.GetType.Equals(ssClass) Then ssClass.GetMethod(FunctionName_StartCommand).Invoke(SelObj, New Object() {SelObj}) : Exit For
                                    ' A match on the nested type's direct base type also
                                    ' dispatches, which lets an object of a base type reach the
                                    ' command of a derived nested class.
                                    If SelObj.GetType.Equals(ssClass.BaseType) Then ssClass.GetMethod(FunctionName_StartCommand).Invoke(SelObj, New Object() {SelObj}) : Exit For
                                End If
                            Next
                        End If
                    End If
                Next
                ' The command prompt is sent whenever something is selected, whether or not any
                ' startCommand was found.
                AcSendCommandPrompt()
            End If
        End Sub

        ''' <summary>
        ''' Property-grid file picker limited to .xlsx files that already exist, with a single
        ''' selection.
        ''' </summary>
        Public Class FileSelectTypeEditor_XLSX_OPEN : Inherits System.Windows.Forms.Design.FileNameEditor
            Protected Overrides Sub InitializeDialog(ByVal openFileDialog As OpenFileDialog)
                MyBase.InitializeDialog(openFileDialog)
                openFileDialog.Filter = "Excel Datei|*.xlsx"
                openFileDialog.CheckFileExists = True
                openFileDialog.Multiselect = False
            End Sub
        End Class

        ''' <summary>
        ''' Same picker for a file that may not exist yet; only its folder must exist.
        ''' </summary>
        Public Class FileSelectTypeEditor_XLSX_CREATE : Inherits System.Windows.Forms.Design.FileNameEditor
            Protected Overrides Sub InitializeDialog(ByVal openFileDialog As OpenFileDialog)
                MyBase.InitializeDialog(openFileDialog)
                openFileDialog.Filter = "Excel Datei|*.xlsx"
                openFileDialog.CheckPathExists = True
                openFileDialog.CheckFileExists = False
                openFileDialog.Multiselect = False
            End Sub
        End Class

    End Class

    Partial Public Class AGInitDwg : Inherits HMapClassBaseAG

        ''' <summary>
        ''' Command name shown in the caption and read by getObjectCommandNames.
        ''' </summary>
        Private Const thisCommandName As String = "AG_DWGINIT"
        Private pDwgDrawingScale As Double
        Private pDwgDrawingOrientation As Double
        Private pDwgDrawingGDDFile As String
        Private pDwgDrawingBDDFile As String

        ''' <summary>
        ''' The scale comes from the current drawing through getDwgScale, and the other values come
        ''' from the saved defaults.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)

            'set some DwgProps from Global:
            pDwgDrawingScale = getDwgScale()

            pDwgDrawingOrientation = My.Settings.HMapAG_DEFAULTS_DwgDrawingOrientation
            pDwgDrawingGDDFile = My.Settings.HMapAG_DEFAULTS_DwgDrawingGDDFile
            pDwgDrawingBDDFile = My.Settings.HMapAG_DEFAULTS_DwgDrawingBDDFile
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As HMapClassesAG.ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)

            'set some DwgProps from Global:
            pDwgDrawingScale = getDwgScale()

            pDwgDrawingOrientation = My.Settings.HMapAG_DEFAULTS_DwgDrawingOrientation
            pDwgDrawingGDDFile = My.Settings.HMapAG_DEFAULTS_DwgDrawingGDDFile
            pDwgDrawingBDDFile = My.Settings.HMapAG_DEFAULTS_DwgDrawingBDDFile
        End Sub

        ''' <summary>
        ''' ScaleNameConverter limits the grid entry to the fixed list of scales.
        ''' </summary>
        <DisplayName("Maßstab")>
        <Description("Maßstab für die aktuelle DWG festlegen")>
        <Category("DWG-Einstellungen")>
        <TypeConverter(GetType(ScaleNameConverter))>
        Public Property DwgDrawingScale() As Double
            Get
                Return pDwgDrawingScale
            End Get
            Set(ByVal value As Double)
                ' A value of zero or less is rejected with a message and the previous scale stays
                ' in place.
                If value <= 0 Then
                    MsgBox("Wert für 'Maßstab' muss > 0 sein")
                ElseIf Not pDwgDrawingScale = value Then
                    pDwgDrawingScale = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the grid, but still saved by saveAsDefaults.
        ''' </summary>
        <Browsable(False)>
        <DisplayName("Orientierung")>
        <Description("Systemorientierung (not used)")>
        <Category("Zeichnungseinstellungen")>
        Public Property DwgDrawingRotation() As Double
            Get
                Return pDwgDrawingOrientation
            End Get
            Set(ByVal value As Double)
                pDwgDrawingOrientation = value
            End Set
        End Property

        <Browsable(False)>
        <DisplayName("GDD-Datei")>
        <Description("GDD-Datei (not used)")>
        <Category("Zeichnungseinstellungen")>
        Public Property DwgDrawingGDDFile() As String
            Get
                Return pDwgDrawingGDDFile
            End Get
            Set(ByVal value As String)
                ' Only a path to an existing file is accepted; otherwise the old value is kept.
                If My.Computer.FileSystem.FileExists(value) Then
                    pDwgDrawingGDDFile = value
                Else
                    MsgBox("Wert für 'GDD-Datei' ungültig, Datei existiert nicht")
                End If
            End Set
        End Property

        <Browsable(False)>
        <DisplayName("BDD-Datei")>
        <Description("BDD-Datei (not used)")>
        <Category("Zeichnungseinstellungen")>
        Public Property DwgDrawingBDDFile() As String
            Get
                Return pDwgDrawingBDDFile
            End Get
            Set(ByVal value As String)
                ' Same existence check as the GDD file; a rejected path leaves the old value.
                If My.Computer.FileSystem.FileExists(value) Then
                    pDwgDrawingBDDFile = value
                Else
                    MsgBox("Wert für 'BDD-Datei' ungültig, Datei existiert nicht")
                End If
            End Set
        End Property

        'general settings and defaults 
        <DisplayName("Blöcke auf Z=0 einsetzen")>
        <Description("Vermessungpunktblöcke sollten in CAD auf Z=0 gesetzt werden (und nicht den definierten Höhenwert als Einfügepunkt-Z annehmen)")>
        <Category("Grundeinstellungen")>
        Public Property Point_Zto0() As Boolean
            Get
                Return My.Settings.AppForm_Point_Zto0
            End Get
            Set(ByVal value As Boolean)
                ' Written and saved directly on every change, separately from saveAsDefaults.
                My.Settings.AppForm_Point_Zto0 = value
                My.Settings.Save()
            End Set
        End Property

        <DisplayName("Blöcke Winkel ausgerichtet an Display")>
        <Description("Blockeinfügedrehung an Display ausrichten (nicht an BKS)")>
        <Category("Grundeinstellungen")>
        Public Property Point_RotateToView() As Boolean
            Get
                Return My.Settings.AppForm_Point_RotateToView
            End Get
            Set(ByVal value As Boolean)
                ' Saved on every change in the same way as Point_Zto0.
                My.Settings.AppForm_Point_RotateToView = value
                My.Settings.Save()
            End Set
        End Property

        ''' <summary>
        ''' Runs only when a document is open and no AutoCAD command is active. Order matters: the
        ''' scale combo is set first, so the later rescaling and updateSig2 work against the new
        ''' scale. Returning Nothing yields False in either case.
        ''' </summary>
        Public Function startCommand() As Boolean

            If AcadDocHandler.AcadDoc IsNot Nothing AndAlso AcadDocHandler.AcadDocED.IsQuiescent Then

                'activate the new scale within the drawing
                HMapLoad.HMapMainUI.setScaleComboActiveItem(pDwgDrawingScale.ToString.Replace(",", ";"), False)
                'rescale the symbols/linetypes
                rescalePointsAndDiv()
                'update the SigStandarts if Scale has changed
                updateSig2()
                'save defaults
                saveAsDefaults()
            Else
                MsgBox("AutoCAD-Befehl ist aktiv, Funktion abgebrochen.")
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Saves only orientation and the GDD and BDD paths; the scale is not part of the saved
        ''' defaults. Failures are reported, and the function returns False either way.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean
            Dim updateThisSettings As Boolean = False
            Try
                My.Settings.HMapAG_DEFAULTS_DwgDrawingOrientation = pDwgDrawingOrientation
                My.Settings.HMapAG_DEFAULTS_DwgDrawingGDDFile = pDwgDrawingGDDFile
                My.Settings.HMapAG_DEFAULTS_DwgDrawingBDDFile = pDwgDrawingBDDFile

                My.Settings.Save()
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' With updateCommandNameOnly set to True, only the caption is refreshed and the grid keeps
        ''' its current object.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean

            If Not updateCommandNameOnly Then pPG.SelectedObject = Me
            setCommandName()
            Return Nothing
        End Function

        Partial Public Class ScaleNameConverter : Inherits StringConverter

            ''' <summary>
            ''' pValuesToUse and pValuesToShow are parallel arrays; the same index links a number to
            ''' its label, so both must stay the same length and in the same order.
            ''' </summary>
            Private pValuesToUse() As Double = New Double() {10, 20, 25, 50, 100, 200, 250, 500, 1000, 2000, 2500, 5000, 10000, 20000, 25000, 50000, 100000}
            Private pValuesToShow() As String = New String() {"1:10", "1:20", "1:25", "1:50", "1:100", "1:200", "1:250", "1:500", "1:1000", "1:2000", "1:2500", "1:5000", "1:10000", "1:20000", "1:25000", "1:50000", "1:100000"}
            Private pColl As Collection

            Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            ''' <summary>
            ''' Exclusive values restrict the grid to a drop-down of the listed scales, with no free
            ''' typing.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
                Return True
            End Function

            Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
                Return New StandardValuesCollection(pValuesToUse)
            End Function

            ''' <summary>
            ''' Looks up the label text in pValuesToShow and returns the number at the same index,
            ''' so "1:500" yields 500. Any text not in the list falls back to 1000.
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
                Dim ret As Double = 1000
                Dim foundValue As Boolean = False
                For idx As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToShow(idx) = CStr(value) Then
                        ret = pValuesToUse(idx)
                        foundValue = True
                        Exit For
                    End If
                Next
                Return ret
            End Function

        End Class

    End Class

#End Region

End Class
'EOF
