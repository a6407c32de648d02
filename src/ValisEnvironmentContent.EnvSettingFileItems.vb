' Reads an environment file of tab-separated name/value lines into a sorted list keyed by an
' uppercase name-and-value key. Values starting with "../" are resolved against the environment
' file's parent folder and turned into file items. To do this, createFileItem reflects over
' exported direct subclasses of EnvSettingFileItem and lets each one's shared matchesFiletype pick
' the files it handles. File items check their file's existence lazily, parse its content into
' sub-items on demand and place themselves in a TreeView under "Dateien", while plain settings go
' under "Einstellungen". Shared helpers convert rotation, RGB, line weight and scale codes into
' AutoCAD values and build block definitions from polylines. Problems are reported through
' TORTERIOMessaging instead of being thrown to the caller.
Option Explicit On

Imports System.Collections.ObjectModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Imports Acad = Autodesk.AutoCAD

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.HMap.HMapValis.AppConstants
Imports AcadColor = Autodesk.AutoCAD.Colors.Color

Partial Public Class ValisEnvironmentContent
    ''' <summary>
    ''' Stays empty when the constructor rejects the file, so callers can tell that no file was
    ''' loaded.
    ''' </summary>
    Private pContentFileName As String = ""

    ''' <summary>
    ''' Appends every id of SourceColl to DestColl without filtering duplicates. A null source is
    ''' ignored, but DestColl must already exist.
    ''' </summary>
    Friend Shared Sub addToColl(ByRef DestColl As ObjectIdCollection, ByRef SourceColl As ObjectIdCollection)
        If SourceColl IsNot Nothing Then
            For Each obj In SourceColl
                Dim o As ObjectId = CType(obj, ObjectId)
                DestColl.Add(o)
            Next
        End If
    End Sub

    ''' <summary>
    ''' When isValidEnvFile rejects the file, only an error is reported and pContent is not created
    ''' here. Otherwise each non-comment line becomes a plain setting, one or more file items, or an
    ''' unknown file item.
    ''' </summary>
    Friend Sub New(EnvFileName As String)
        If isValidEnvFile(EnvFileName) Then
            Me.pContentFileName = EnvFileName
            Me.pContent = New SortedList(Of String, EnvSettingItem)
            ' Relative values begin with "../", so the base is the folder above the environment
            ' file's folder. For example, C:\P\env\x.env gives C:\P\env\.. as the base.
            Dim BaseFolder As String = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.GetFileInfo(EnvFileName).DirectoryName, "..")
            Dim fileContent As String = My.Computer.FileSystem.ReadAllText(EnvFileName)
            ' CR characters are dropped so that CRLF and LF files split the same way; the
            ' resulting empty lines are skipped below.
            Dim lines() As String = fileContent.Replace(vbCr, "").Split(vbLf.ToCharArray)
            Dim lineNr As Integer = 0
            For Each line As String In lines
                lineNr += 1
                ' Each line has its own Try, so a bad line (for example a duplicate key rejected
                ' by SortedList.Add) is reported with its 1-based line number and reading
                ' continues with the next line.
                Try
                    ' Only a "#" in the first column marks a comment; a line with leading spaces
                    ' before "#" is parsed as a setting.
                    If String.IsNullOrWhiteSpace(line) OrElse line.StartsWith("#") Then
                    Else
                        ' RemoveEmptyEntries makes several tabs act as one separator, and columns
                        ' after the second are ignored. For example,
                        ' "LAYERTABELLE<tab><tab>../tab/layer" yields the name LAYERTABELLE and
                        ' the value ../tab/layer.
                        Dim parts() As String = line.Split(vbTab.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        Dim settingName As String = parts(0).Trim()
                        Dim settingValue As String = ""
                        ' A line holding only a name gets an empty value.
                        If Not parts.GetUpperBound(0) < 1 Then settingValue = parts(1).Trim()
                        ' Only values that start with "../" (case and slash direction exact) are
                        ' treated as file references.
                        If settingValue.StartsWith("../") Then
                            Dim pathOk As Boolean = True
                            ' A value containing ":/" is accepted only after the colon is removed
                            ' and the folder of the resulting path exists. For example,
                            ' "../tab:/layer" becomes "../tab/layer", which is accepted if the
                            ' folder envdir/../tab exists; otherwise the entry is kept as an
                            ' unknown item.
                            If settingValue.Contains(":/") Then
                                pathOk = False
                                Dim testPath As String = settingValue.Replace(":/", "/")
                                If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.GetFileInfo(My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.GetFileInfo(EnvFileName).DirectoryName, testPath)).DirectoryName) Then
                                    settingValue = settingValue.Replace(":/", "/")
                                    pathOk = True
                                End If
                            End If
                            If pathOk Then
                                ' Several items can come back for one line, one for each matching
                                ' file extension found.
                                Dim fileItems As List(Of EnvSettingFileItem) = EnvSettingFileItem.createFileItem(settingName, settingValue, BaseFolder)
                                If fileItems IsNot Nothing AndAlso fileItems.Count > 0 Then
                                    For Each fileItem As EnvSettingItem In fileItems
                                        ' Duplicate file keys only raise a warning and are
                                        ' skipped. Duplicate plain settings, by contrast, throw in
                                        ' Add and end up in the Catch.
                                        If Me.pContent.ContainsKey(fileItem.Key) Then
                                            TORTERIOMessaging.MessageAdd2("Doppelter Eintrag bei Dateiname: '" & fileItem.Key & "'", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                                        Else
                                            Me.pContent.Add(fileItem.Key, fileItem)
                                        End If
                                    Next
                                Else
                                    ' When no class claims the files, the line is still kept as an
                                    ' unknown item so it appears in the tree.
                                    Dim unknownItem As EnvSettingFileItem = New EnvSettingsFileItem_unknown(settingName, settingValue)
                                    Me.pContent.Add(unknownItem.Key, unknownItem)
                                End If
                            Else
                                Dim unknownItem As EnvSettingFileItem = New EnvSettingsFileItem_unknown(settingName, settingValue)
                                Me.pContent.Add(unknownItem.Key, unknownItem)
                            End If
                        Else
                            ' Two lines with the same name and value, ignoring case, produce the
                            ' same key, so the second Add throws and is reported as a line error.
                            Dim settingItem As New EnvSettingItem(settingName, settingValue)
                            Me.pContent.Add(settingItem.Key, settingItem)
                        End If
                    End If
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd2("Fehler in Zeile '" & lineNr.ToString() & "' beim Einlesen von '" & EnvFileName & "'", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                End Try
            Next
        Else
            TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen von '" & EnvFileName & "', Dateiname inkorrekt oder existiert nicht", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
        End If
    End Sub

    Friend ReadOnly Property ContentFileName As String
        Get
            Return Me.pContentFileName
        End Get
    End Property

    Friend ReadOnly Property Content As SortedList(Of String, EnvSettingItem)
        Get
            Return Me.pContent
        End Get
    End Property

    ''' <summary>
    ''' True only when at least one entry was read; a rejected file or a file with only comments
    ''' gives False.
    ''' </summary>
    Friend ReadOnly Property isValid As Boolean
        Get
            Return Me.Content IsNot Nothing AndAlso Me.Content.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Reads the whole file and requires both keywords somewhere in it, ignoring case; their
    ''' position does not matter. Each failure case reports its own error.
    ''' </summary>
    Friend Shared Function isValidEnvFile(EnvFileName As String) As Boolean
        Dim res As Boolean = False
        If My.Computer.FileSystem.FileExists(EnvFileName) Then
            Dim fileContent As String = My.Computer.FileSystem.ReadAllText(EnvFileName).ToUpper()
            If fileContent.Contains("LAYERTABELLE") AndAlso fileContent.Contains("PROJEKTION") Then
                res = True
            Else
                TORTERIOMessaging.MessageAdd2("Angegebene Datei ist keine gülte Environment-Datei '" & EnvFileName & "'.", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
            End If
        Else
            TORTERIOMessaging.MessageAdd2("Environment-Datei existiert nicht '" & EnvFileName & "'.", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
        End If
        Return res
    End Function

    ''' <summary>
    ''' Returns Nothing rather than an empty list when no usable file is found or any exception
    ''' occurs, so callers must test for Nothing.
    ''' </summary>
    Private Shared Function getFiles(BasePath As String, FileNameRelative As String) As List(Of String)
        Dim res As List(Of String) = Nothing
        Try
            Dim searchOpt As FileIO.SearchOption = FileIO.SearchOption.SearchTopLevelOnly
            Dim sep As Char = IO.Path.DirectorySeparatorChar ' "\" (Windows) or "/" (Linux)
            ' Both separators are normalised to the platform separator so that split and combine
            ' work on mixed input.
            Dim searchPath As String = BasePath.Replace("/"c, sep).Replace("\"c, sep)
            Dim relPath As String = FileNameRelative.Replace("/"c, sep).Replace("\"c, sep)
            Dim fileName As String = relPath.Split(New Char() {sep}).Last()
            ' relFolder keeps its trailing separator. For example, "..\tab\layer" gives fileName
            ' "layer" and relFolder "..\tab\".
            Dim relFolder As String = Left(relPath, relPath.Length - fileName.Length)
            ' Removes one leading "..\" because BasePath already points one level up. In the
            ' example, relFolder becomes "tab\", so the search folder is the base plus tab. Only
            ' one level is stripped.
            If relPath.StartsWith(".." & sep) Then relFolder = Mid(relFolder, 4)
            searchPath = My.Computer.FileSystem.CombinePath(searchPath, relFolder)
            ' The pattern requires an extension after the name, e.g. "layer.*" matches layer.tat
            ' and also layer.tat.old.
            Dim wildcards() As String = {fileName & ".*"}
            Dim foundFiles As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(searchPath, searchOpt, wildcards)
            If foundFiles IsNot Nothing AndAlso foundFiles.Count > 0 Then
                For Each foundFile As String In foundFiles
                    Dim ext As String = My.Computer.FileSystem.GetFileInfo(foundFile).Extension.ToUpper()
                    ' Files whose last extension contains OLD or ORIG (such as .old or .orig1) are
                    ' treated as backups and skipped.
                    If ext.Contains("OLD") OrElse ext.Contains("ORIG") Then
                    Else
                        If res Is Nothing Then res = New List(Of String)
                        res.Add(foundFile)
                    End If
                Next
            End If
        Catch ex As Exception
            res = Nothing
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Returns the value unchanged; no unit or direction conversion is applied.
    ''' </summary>
    Friend Shared Function ValisRot_to_CadRotRad(ValisRot As Double) As Double
        Return ValisRot
    End Function

    ''' <summary>
    ''' Each component is inverted, so (0,0,0) becomes white (255,255,255). Inputs outside 0..255
    ''' make CByte raise an OverflowException.
    ''' </summary>
    Friend Shared Function ValisRGB_to_CadColor(R As Integer, G As Integer, B As Integer) As AcadColor
        Return AcadColor.FromRgb(CByte(255 - R), CByte(255 - G), CByte(255 - B))
    End Function

    ''' <summary>
    ''' Scales the value by 1000 and picks the first LineWeight value that is at least that large,
    ''' then steps back one value if the previous one is strictly closer. For example, 0.010 gives
    ''' 10: the first candidate is 13 (difference 3), 9 is closer (difference 1), so 9 is chosen. If
    ''' no value is large enough, or anything throws, ByLineWeightDefault is returned.
    ''' </summary>
    Friend Shared Function ValisLW_to_CadLW(ValisLW As Double) As LineWeight
        Dim res As LineWeight = LineWeight.ByLineWeightDefault
        Try
            Dim lwValue As Double = ValisLW * 1000
            Dim lwNames() As String = [Enum].GetNames(GetType(LineWeight))
            Dim lwValues() As Integer = CType([Enum].GetValues(GetType(LineWeight)), Integer())
            For i As Integer = 0 To lwNames.GetUpperBound(0)
                If lwValues(i) >= lwValue Then
                    res = CType(lwValues(i), LineWeight)
                    If i > 0 Then
                        Dim diffPrev As Double = Math.Abs(lwValues(i - 1) - lwValue)
                        Dim diffAct As Double = Math.Abs(lwValues(i) - lwValue)
                        ' On a tie the larger weight wins: 11 lies between 9 and 13 with
                        ' difference 2 each, so 13 is kept.
                        If diffPrev < diffAct Then res = CType(lwValues(i - 1), LineWeight)
                    End If
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Must run inside an open transaction on AcadDocDB, and the caller commits it. An existing,
    ''' non-erased block with the derived name is reused as it is. Otherwise a new definition is
    ''' filled with one open polyline per line, using zero bulge and width.
    ''' </summary>
    Friend Shared Function getSymbAsBlockDef(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, Code As String, ScaleCode As String, KeyStr As String, ByRef Lines As List(Of ValisLine)) As ObjectId
        Dim res As ObjectId = ObjectId.Null
        Dim blockName As String = getBlockName(KeyStr)
        Dim bt As BlockTable = CType(TrAct.GetObject(AcadDocDB.BlockTableId, OpenMode.ForRead), BlockTable)
        If bt.Has(blockName) Then res = bt(blockName)
        ' A name that is missing, or that refers to an erased record, leads to a new definition.
        If res.IsValid AndAlso Not res.IsErased Then
        Else
            Dim btr As New BlockTableRecord
            btr.Name = blockName
            ' The table is reopened for write only when needed, because adding a record requires
            ' write access.
            If Not bt.IsWriteEnabled Then bt = CType(TrAct.GetObject(AcadDocDB.BlockTableId, OpenMode.ForWrite), BlockTable)
            res = bt.Add(btr)
            ' The record is added to the table and the transaction before any entity is appended,
            ' so the polylines go into a record that is already in the database.
            TrAct.AddNewlyCreatedDBObject(btr, True)
            For Each symbLine As ValisLine In Lines
                Dim pl As New Polyline(symbLine.VertexCount)
                For Each vertex As Double() In symbLine.Vertices
                    pl.AddVertexAt(pl.NumberOfVertices, New Point2d(vertex(0), vertex(1)), 0, 0, 0)
                Next
                ' Wipeout lines get no entity in the block. Their polyline was never added to the
                ' database, so it is disposed here.
                If Not symbLine.isWipeout Then
                    btr.AppendEntity(pl)
                    TrAct.AddNewlyCreatedDBObject(pl, True)
                Else
                    pl.Dispose()
                End If
            Next
        End If
        Return res
    End Function

    Friend Shared Function getBlockName(KeyStr As String) As String
        ' Tabs in the key become underscores before the name is made valid, so multi-column keys
        ' map to one block name.
        Return convertToValidName("Valis" & KeyStr.Replace(vbTab, "_"))
    End Function

    ''' <summary>
    ''' A comma is read as a decimal point, and Val stops at the first non-numeric character, so
    ''' "1,5" gives 1.5 and "2x" gives 2. Text that parses to 0 is reported and yields a uniform
    ''' scale of 1.
    ''' </summary>
    Friend Shared Function getScaleFromScaleCodeStr(ScaleCodeStr As String) As Scale3d
        Dim res As New Scale3d(1)
        Dim scaleCode As Double = Val(ScaleCodeStr.Replace(",", "."))
        If scaleCode = 0 Then
            TORTERIOMessaging.MessageAdd2("Invalid ScaleCodeStr '" & ScaleCodeStr & "'.", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
        Else
            res = getScaleFromScaleCode(scaleCode)
        End If
        Return res
    End Function

    ''' <summary>
    ''' The code is divided by 1000 to get a uniform factor, so 500 gives 0.5 and 1000 gives 1. A
    ''' zero code is reported and gives factor 1.
    ''' </summary>
    Friend Shared Function getScaleFromScaleCode(ScaleCode As Double) As Scale3d
        Dim res As Scale3d
        Dim factor As Double = 1
        Dim code As Double = ScaleCode
        If code = 0 Then
            TORTERIOMessaging.MessageAdd2("Invalid ScaleCode '" & ScaleCode.ToString() & "'.", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
        Else
            factor = code / 1000
        End If
        res = New Scale3d(factor)
        Return res
    End Function

    ''' <summary>
    ''' A plain name/value setting. Its key joins name and value with "|||" in upper case, so
    ''' entries that differ only in case collide in the sorted list.
    ''' </summary>
    Public Class EnvSettingItem
        Public Name As String
        Public Value As String
        ''' <summary>
        ''' Stays False for plain settings unless a caller sets it; file items compute it from the
        ''' file's existence.
        ''' </summary>
        Private pIsValid As Boolean = False

        Public Sub New(EnvSettingName As String, EnvSettingValue As String)
            Me.Name = EnvSettingName
            Me.Value = EnvSettingValue
        End Sub

        Friend Overridable ReadOnly Property Key As String
            Get
                Return (Me.Name & "|||" & Me.Value).ToUpper()
            End Get
        End Property

        Friend Overridable ReadOnly Property NodeText As String
            Get
                Return Me.Name & " = " & Me.Value
            End Get
        End Property

        <System.ComponentModel.ReadOnly(True)>
        Public Overridable Property isValid As Boolean
            Get
                Return Me.pIsValid
            End Get
            Set(value As Boolean)
                Me.pIsValid = value
            End Set
        End Property

        Public ReadOnly Property ClassName As String
            Get
                Return Me.GetType().FullName
            End Get
        End Property

        ''' <summary>
        ''' Tree nodes are keyed by Name, so a later setting with the same name but a different
        ''' value is not added to the tree.
        ''' </summary>
        Public Overridable Sub addNode(ByRef TreeView As TreeView)
            If Not TreeView.Nodes.ContainsKey("SETTINGS") Then TreeView.Nodes.Add("SETTINGS", "Einstellungen")
            Dim settingsNode As TreeNode = TreeView.Nodes("SETTINGS")
            If Not settingsNode.Nodes.ContainsKey(Me.Name) Then
                Dim newNode As TreeNode = settingsNode.Nodes.Add(Me.Name, Me.NodeText)
                newNode.Tag = Me
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Base of file-backed settings. For createFileItem to find them, derived classes must be
    ''' public, derive directly from this class, offer a public shared matchesFiletype(String) As
    ''' Boolean and a constructor taking (name, relative, absolute).
    ''' </summary>
    Public MustInherit Class EnvSettingFileItem
        Inherits EnvSettingItem

        Private pFileNameRelative As String
        Private pFileNameAbsolute As String
        Private pIsValidEvaluted As Boolean = False
        Friend pValisVersion As String = ""
        ''' <summary>
        ''' Stays Nothing until getContentFromFile has run; the derived class then fills it with the
        ''' parsed sub-items keyed by their key string.
        ''' </summary>
        Friend pContentItems As Dictionary(Of String, EnvSettingsFileItem_SubItem) = Nothing

        Public MustOverride ReadOnly Property FileType As String

        Public MustOverride Function getContentFromFile(refresh As Boolean) As Boolean

        ''' <summary>
        ''' The relative name is rebuilt with the real file name including its extension. For
        ''' example, "../tab/layer" with C:\P\tab\layer.tat becomes "..\tab\layer.tat". Value still
        ''' holds the original text.
        ''' </summary>
        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative)
            If Not String.IsNullOrWhiteSpace(EnvFileNameAbsolute) Then
                Dim fi As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(EnvFileNameAbsolute)
                Dim fileName As String = fi.Name
                Dim relPath As String = EnvFileNameRelative.Replace(":", "").Replace("/", "\")
                If relPath.Contains("\") Then relPath = Left(relPath, relPath.LastIndexOf("\"))
                Me.pFileNameRelative = relPath & "\" & fileName
            Else
                Me.pFileNameRelative = EnvFileNameRelative.Replace(":", "").Replace("/", "\")
            End If
            Me.pFileNameAbsolute = EnvFileNameAbsolute
        End Sub

        ''' <summary>
        ''' Uses the rebuilt relative name, so files found for one setting that differ only by
        ''' extension get different keys.
        ''' </summary>
        Friend Overrides ReadOnly Property Key As String
            Get
                Return (Me.Name & "|||" & Me.FileNameRelative).ToUpper()
            End Get
        End Property

        Friend Overrides ReadOnly Property NodeText As String
            Get
                Return Me.FileNameRelative
            End Get
        End Property

        <System.ComponentModel.ReadOnly(True)>
        Public Overrides Property isValid As Boolean
            Get
                ' File existence is checked only on the first read and cached. A file deleted
                ' later still counts as valid, and a value set through the setter replaces the
                ' check entirely.
                If Not Me.pIsValidEvaluted Then
                    If Not String.IsNullOrWhiteSpace(Me.pFileNameAbsolute) AndAlso My.Computer.FileSystem.FileExists(Me.pFileNameAbsolute) Then MyBase.isValid = True
                    Me.pIsValidEvaluted = True
                End If
                Return MyBase.isValid
            End Get
            Set(value As Boolean)
                MyBase.isValid = value
                Me.pIsValidEvaluted = True
            End Set
        End Property

        Public ReadOnly Property FileNameRelative As String
            Get
                Return Me.pFileNameRelative
            End Get
        End Property

        Public ReadOnly Property FileNameAbsolute As String
            Get
                Return Me.pFileNameAbsolute
            End Get
        End Property

        ''' <summary>
        ''' Groups file items under one node per setting name. Unlike the base class, there is no
        ''' duplicate check, because the node key is the unique Key.
        ''' </summary>
        Public Overrides Sub addNode(ByRef TreeView As TreeView)
            If Not TreeView.Nodes.ContainsKey("FILES") Then TreeView.Nodes.Add("FILES", "Dateien")
            Dim filesNode As TreeNode = TreeView.Nodes("FILES")
            Dim nameNode As TreeNode = Nothing
            If filesNode.Nodes.ContainsKey(Me.Name) Then
                nameNode = filesNode.Nodes(Me.Name)
            Else
                nameNode = filesNode.Nodes.Add(Me.Name, Me.Name)
            End If
            Dim fileNode As TreeNode = nameNode.Nodes.Add(Me.Key, Me.FileNameRelative)
            fileNode.Tag = Me
            Me.addSubNodes(fileNode)
        End Sub

        ''' <summary>
        ''' Requires BaseNode to have a parent, as set up by addNode. When content loads, the file
        ''' node is moved under a new node named after the sub-items' type, unless its parent
        ''' already has that text, and one child is added per sub-item.
        ''' </summary>
        Public Overridable Sub addSubNodes(ByRef BaseNode As TreeNode)
            If Me.isValid AndAlso Me.getContentFromFile(False) Then
                Dim isNewGroup As Boolean = False
                Dim newBaseNode As TreeNode = BaseNode
                ' The type text is taken from the first sub-item; in the shown subclass every
                ' sub-item receives the file type. The list is not empty here, because
                ' getContentFromFile returned True only if it read at least one item.
                Dim typeStr As String = Me.pContentItems.Values.First().pParentTypeStr
                If BaseNode.Parent.Text.ToUpper() <> typeStr.ToUpper() Then
                    Dim typeNode As New TreeNode(typeStr)
                    ' A node cannot be moved while it sits in another collection, so a clone
                    ' (carrying the text, Tag and children) is inserted and the original is
                    ' removed.
                    newBaseNode = CType(BaseNode.Clone(), TreeNode)
                    BaseNode.Parent.Nodes.Add(typeNode)
                    typeNode.Nodes.Add(newBaseNode)
                    BaseNode.Remove()
                    ' BaseNode is ByRef, so the caller's reference also points to the moved node.
                    BaseNode = newBaseNode
                    isNewGroup = True
                End If
                For Each kvp As KeyValuePair(Of String, EnvSettingsFileItem_SubItem) In Me.pContentItems
                    Dim subNode As TreeNode = BaseNode.Nodes.Add(kvp.Value.KeyAsStr, kvp.Value.NodeText)
                    subNode.Tag = kvp.Value
                Next
                BaseNode.ForeColor = System.Drawing.Color.Blue
                BaseNode.Parent.ForeColor = System.Drawing.Color.Blue
                ' After regrouping, the grandparent is the setting-name node, which is coloured as
                ' well.
                If isNewGroup Then BaseNode.Parent.Parent.ForeColor = System.Drawing.Color.Blue
            End If
        End Sub

        ''' <summary>
        ''' Each found file is offered to each exported direct subclass of this class, and one item
        ''' is created for every match whose FileType equals the setting name. Returns Nothing when
        ''' no files exist or nothing matched, and the constructor then falls back to an unknown
        ''' item.
        ''' </summary>
        Public Shared Function createFileItem(EnvSettingName As String, EnvFileNameRelative As String, EnvBaseFolderName As String) As List(Of EnvSettingFileItem)
            Dim res As List(Of EnvSettingFileItem) = Nothing
            Dim foundFiles As List(Of String) = ValisEnvironmentContent.getFiles(EnvBaseFolderName, EnvFileNameRelative)
            If foundFiles IsNot Nothing AndAlso foundFiles.Count > 0 Then
                Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
                For Each t As Type In asm.GetExportedTypes()
                    ' The Friend EnvSettingsFileItem_unknown is not exported and so never takes
                    ' part, and Item derives from the sub-item class, so it is excluded as well.
                    If t.IsClass AndAlso t.BaseType.Equals(GetType(EnvSettingFileItem)) Then
                        Dim mi As Reflection.MethodInfo = t.GetMethod("matchesFiletype")
                        For Each foundFile As String In foundFiles
                            ' Invoked with Nothing as target, so matchesFiletype must be Shared.
                            Dim matches As Boolean = CBool(mi.Invoke(Nothing, New String() {foundFile}))
                            If matches Then
                                Dim newItem As EnvSettingFileItem = TryCast(Activator.CreateInstance(t, New Object() {EnvSettingName, EnvFileNameRelative, foundFile}), EnvSettingFileItem)
                                ' The comparison is exact and case-sensitive. For example, the
                                ' setting name ATTRIBUTBESCHRIFTUNGSTABELLE accepts .tat files
                                ' read by the class with that file type.
                                If newItem IsNot Nothing AndAlso newItem.FileType = EnvSettingName Then
                                    If res Is Nothing Then res = New List(Of EnvSettingFileItem)
                                    res.Add(newItem)
                                End If
                            End If
                        Next
                    End If
                Next
            Else
                TORTERIOMessaging.MessageAdd2("Dateien nicht gefunden für '" & EnvFileNameRelative & "'.", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                res = Nothing
            End If
            Return res
        End Function
    End Class

    ''' <summary>
    ''' Base of one parsed record from a file. Derived classes set Key, DataStringLines, pIsValid
    ''' and pLinesRead, so the reading loop knows how far to advance.
    ''' </summary>
    Public MustInherit Class EnvSettingsFileItem_SubItem
        Private pValisVersion As String = ""
        Private pKey As Object
        Private pDataStringLines As New List(Of String)
        Friend pIsValid As Boolean = False
        Friend pParentTypeStr As String = ""
        ''' <summary>
        ''' Number of content lines this record consumed; the parent's loop adds it to its index.
        ''' </summary>
        Friend pLinesRead As Integer = 0
        Private pNode As TreeNode = Nothing

        Public Sub New(ValisVersionStr As String, CallingTypeStr As String)
            Me.pValisVersion = ValisVersionStr
            Me.pParentTypeStr = CallingTypeStr
        End Sub

        Friend Property Key As Object
            Get
                Return Me.pKey
            End Get
            Set(value As Object)
                Me.pKey = value
            End Set
        End Property

        Friend ReadOnly Property KeyAsStr As String
            Get
                Dim res As String = ""
                If Me.pKey IsNot Nothing Then res = Me.pKey.ToString()
                Return res
            End Get
        End Property

        ''' <summary>
        ''' Val reads leading digits, so "12a" gives 12, text without digits gives 0, and a missing
        ''' key gives -1.
        ''' </summary>
        Friend ReadOnly Property KeyAsInt As Integer
            Get
                Dim res As Integer = -1
                If Me.pKey IsNot Nothing Then res = CInt(Val(Me.pKey.ToString()))
                Return res
            End Get
        End Property

        Friend Property DataStringLines As List(Of String)
            Get
                Return Me.pDataStringLines
            End Get
            Set(value As List(Of String))
                Me.pDataStringLines = value
            End Set
        End Property

        <System.ComponentModel.Category("internal")>
        Public ReadOnly Property NodeText As String
            Get
                ' For example, key 100 with lines {"A<tab>B", "C"} shows as "100 (A · B | C)".
                Return Me.KeyAsStr & " (" & Join(Me.pDataStringLines.ToArray(), " | ").Replace(vbTab, " · ") & ")"
            End Get
        End Property

        <System.ComponentModel.Category("internal")>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return Me.pIsValid
            End Get
        End Property

        <System.ComponentModel.Category("internal")>
        Public ReadOnly Property ClassName As String
            Get
                Return Me.GetType().Name & " (" & Me.GetType().FullName & ")"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Placeholder for file references that matched no class or failed the path check. It has no
    ''' absolute path, so isValid is False, and it adds no sub-nodes and reads nothing.
    ''' </summary>
    Friend Class EnvSettingsFileItem_unknown
        Inherits EnvSettingFileItem

        Friend pFileType As String

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, "")

            Me.pFileType = "unknown"
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return Me.pFileType
            End Get
        End Property

        Public Overrides Sub addSubNodes(ByRef BaseNode As TreeNode)
        End Sub

        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            Return True
        End Function
    End Class

    Partial Public Class EnvSettingsFileItem_ATTRIBUTBESCHRIFTUNGSTAB
        Inherits EnvSettingFileItem

        Private pFileType As String

        Public Sub New(EnvSettingName As String, EnvFileNameRelative As String, EnvFileNameAbsolute As String)
            MyBase.New(EnvSettingName, EnvFileNameRelative, EnvFileNameAbsolute)

            ' Must equal the setting name for createFileItem to keep the item.
            Me.pFileType = "ATTRIBUTBESCHRIFTUNGSTABELLE"
        End Sub

        Public Overrides ReadOnly Property FileType As String
            Get
                Return Me.pFileType
            End Get
        End Property

        ''' <summary>
        ''' Parses once and caches the result; refresh forces a new read. Blank lines are dropped
        ''' before indexing, leading "#" lines are skipped, and the next line must start with VALIS
        ''' and is kept as the version. Returns True only if at least one item was stored.
        ''' </summary>
        Public Overrides Function getContentFromFile(refresh As Boolean) As Boolean
            Dim res As Boolean = False
            If Me.isValid Then
                If refresh OrElse Me.pContentItems Is Nothing Then
                    Me.pContentItems = New Dictionary(Of String, EnvSettingsFileItem_SubItem)
                    Dim content() As String = My.Computer.FileSystem.ReadAllText(Me.FileNameAbsolute).Replace(vbCr, "").Split(vbLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    Dim i As Integer = 0
                    Do While i < content.Count AndAlso content(i).StartsWith("#")
                        i += 1
                    Loop
                    If i < content.Count AndAlso content(i).StartsWith("VALIS") Then
                        Me.pValisVersion = content(i).Trim()
                        i += 1
                        Do While i < content.Count
                            Try
                                ' Each Item reads from content starting at index i and records in
                                ' pLinesRead how many lines it used.
                                Dim EnvSetItem_PUNKTCODE As New Item(content, i, Me.pValisVersion, Me.pFileType)
                                If EnvSetItem_PUNKTCODE IsNot Nothing AndAlso EnvSetItem_PUNKTCODE.IsValid Then
                                    ' A duplicate code is reported and not stored, but its lines
                                    ' are still skipped.
                                    If Me.pContentItems.ContainsKey(EnvSetItem_PUNKTCODE.KeyAsStr) Then
                                        TORTERIOMessaging.MessageAdd2("Doppelter Code '" & EnvSetItem_PUNKTCODE.KeyAsStr & "' in Typ: '" & Me.FileType & "' in Datei:  " & Me.FileNameRelative, Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                                    Else
                                        Me.pContentItems.Add(EnvSetItem_PUNKTCODE.KeyAsStr, EnvSetItem_PUNKTCODE)
                                    End If
                                    i += EnvSetItem_PUNKTCODE.pLinesRead
                                Else
                                    ' An invalid record advances by one line so the loop always
                                    ' moves forward.
                                    i += 1
                                End If
                            Catch ex As Exception
                                TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der '" & Me.FileType & "', Datei: " & Me.FileNameRelative & vbCrLf & Me.FileNameAbsolute & ".", ex, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                                ' An exception stops parsing, and the items read up to that point
                                ' stay in the cache.
                                Exit Do
                            End Try
                        Loop
                    Else
                        TORTERIOMessaging.MessageAdd2("Keine gültige Datei vom Typ '" & Me.FileType & "', beginnt nicht mit VALIS<Version>, Datei: " & Me.FileNameRelative & vbCrLf & Me.FileNameAbsolute, Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                        ' This also marks validity as evaluated, so later calls return False
                        ' without reading again. The empty dictionary remains, so the result is
                        ' False.
                        Me.isValid = False
                    End If
                End If
                res = Me.pContentItems IsNot Nothing AndAlso Me.pContentItems.Count > 0
            End If
            Return res
        End Function

        Public Shared Function matchesFiletype(FullFileName As String) As Boolean
            Dim res As Boolean = False
            ' The extension match ignores case, and the file must also exist.
            If FullFileName.ToUpper.EndsWith(".TAT") Then
                If My.Computer.FileSystem.FileExists(FullFileName) Then
                    res = True
                End If
            End If
            Return res
        End Function

        Partial Public Class Item
            Inherits EnvSettingsFileItem_SubItem

        End Class
    End Class
End Class
