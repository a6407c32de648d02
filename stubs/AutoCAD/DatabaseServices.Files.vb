' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices: reading, writing and cloning between drawings): only what the plug-in calls, working in memory.
' Drawing files (.dwg as well as .dxf) are the stand-in's plain ASCII DXF (see DxfFile.vb).
Imports System.IO
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Partial Public Class Database

        Friend Sub ReserveHandles(ByVal maxUsed As Long)
            If maxUsed >= m_nextHandle Then m_nextHandle = maxUsed + 1
        End Sub

        ''' <summary>Slots made for handles that no object of the file has (dangling references).</summary>
        Friend Sub DropEmptySlots()
            For Each k In m_slots.Where(Function(p) p.Value.Obj Is Nothing).Select(Function(p) p.Key).ToList()
                m_slots.Remove(k)
            Next
        End Sub

        ''' <summary>Empties the database before a file is read into it.</summary>
        Private Sub Clear()
            For Each t In Transactions.ToArray()
                t.Abort()
            Next
            For Each s In m_slots.Values
                If s.Obj IsNot Nothing Then s.Obj.m_slot = Nothing
                s.Obj = Nothing
            Next
            m_slots.Clear()
            m_nextHandle = 1
            m_blockTableId = ObjectId.Null : m_layerTableId = ObjectId.Null : m_textStyleTableId = ObjectId.Null
            m_dimStyleTableId = ObjectId.Null : m_linetypeTableId = ObjectId.Null : m_regAppTableId = ObjectId.Null
            m_ucsTableId = ObjectId.Null : m_viewTableId = ObjectId.Null : m_viewportTableId = ObjectId.Null
            m_namedObjectsId = ObjectId.Null
            m_clayer = ObjectId.Null : m_celtype = ObjectId.Null : m_textstyle = ObjectId.Null
            m_cannoscale = "1:1" : m_insunits = UnitsValue.Millimeters : m_dimscale = 1 : m_angbase = 0
            m_currentLayout = "Model"
        End Sub

        Private Sub ReadFile(ByVal fileName As String, ByVal log As List(Of String))
            Dim full = Path.GetFullPath(fileName)
            Using r = DxfFile.OpenText(full)
                Clear()
                DxfFile.Read(Me, r, log)
            End Using
            m_filename = full
        End Sub

        ''' <summary>Reads a drawing file (the stand-in's DXF text) into this database, replacing its content.</summary>
        Public Sub ReadDwgFile(ByVal fileName As String, ByVal mode As FileOpenMode, ByVal allowCPConversion As Boolean, ByVal password As String)
            ReadFile(fileName, New List(Of String))
        End Sub

        Public Sub ReadDwgFile(ByVal fileName As String, ByVal shareMode As FileShare, ByVal allowCPConversion As Boolean, ByVal password As String)
            ReadFile(fileName, New List(Of String))
        End Sub

        ''' <summary>The whole file is read by ReadDwgFile; nothing stays open.</summary>
        Public Sub CloseInput(ByVal closeFile As Boolean)
        End Sub

        ''' <summary>Reads a DXF file into this database; problems found go to the log file.</summary>
        Public Sub DxfIn(ByVal fileName As String, ByVal logFilename As String)
            Dim log As New List(Of String)
            ReadFile(fileName, log)
            If Not String.IsNullOrEmpty(logFilename) Then
                log.Insert(0, "DXFIN " & m_filename & ": " & AllObjects().Count.ToString(Globalization.CultureInfo.InvariantCulture) & " objects read")
                File.WriteAllLines(logFilename, log)
            End If
        End Sub

        ''' <summary>Writes the drawing as DXF; precision = decimal places of numbers (0..16).</summary>
        Public Sub DxfOut(ByVal fileName As String, ByVal precision As Integer, ByVal dwgVer As DwgVersion)
            If precision < 0 OrElse precision > 16 Then Throw New Exception(ErrorStatus.InvalidInput)
            WriteFile(fileName, If(precision >= 16, -1, precision))
        End Sub

        ''' <summary>Saves the drawing (the stand-in's DXF text, whatever the extension); Filename becomes the new name.</summary>
        Public Sub SaveAs(ByVal fileName As String, ByVal version As DwgVersion)
            WriteFile(fileName, -1)
            m_filename = Path.GetFullPath(fileName)
        End Sub

        Private Sub WriteFile(ByVal fileName As String, ByVal precision As Integer)
            Dim full = Path.GetFullPath(fileName)
            Dim tmp = full & ".tmp"
            Using w As New StreamWriter(tmp, False, New Text.UTF8Encoding(False))
                DxfFile.Write(Me, w, precision)
            End Using
            If File.Exists(full) Then File.Delete(full)
            File.Move(tmp, full)
        End Sub

        ' ---- cloning between databases ----

        ''' <summary>Makes (or redefines) block blockName from the model space of sourceDb, with the layers, linetypes,
        ''' styles and blocks its entities use (existing ones of this drawing are kept). Origin: 0,0,0 (the stand-in keeps no INSBASE).</summary>
        Public Function Insert(ByVal blockName As String, ByVal sourceDb As Database, ByVal preserveSourceDatabase As Boolean) As ObjectId
            If sourceDb Is Nothing Then Throw New Exception(ErrorStatus.NullObjectId)
            SymbolUtilityServices.ValidateSymbolName(blockName, False)
            Dim bt = BlockTableInternal
            Dim id = bt.Find(blockName, False)
            Dim btr As BlockTableRecord
            bt.AssertWriteEnabled()
            If id.IsNull Then
                btr = New BlockTableRecord()
                btr.Name = blockName
                id = AddObject(btr, bt.ObjectId, 0)
                bt.RecordIds.Add(id)
            Else
                btr = DirectCast(id.Target, BlockTableRecord)
                btr.AssertWriteEnabled()
                For Each e In btr.EntityIds.ToList()
                    If e.Target IsNot Nothing AndAlso Not e.IsErased Then e.Target.Erase()
                Next
            End If
            btr.Origin = Geometry.Point3d.Origin
            Dim cloner As New Cloner(sourceDb, Me, New IdMapping())
            Dim srcMs = SymbolUtilityServices.GetBlockModelSpaceId(sourceDb)
            cloner.Mapping.Map(srcMs) = id
            For Each e In DirectCast(srcMs.Target, BlockTableRecord).EntityIds
                If Not e.IsErased Then btr.EntityIds.Add(cloner.CloneInto(e.Target, id))
            Next
            ' As AutoCAD's INSERT of a drawing: its named definitions come along too, used or not (records of the same
            ' name already in this drawing are kept).
            For Each tid In {sourceDb.LayerTableId, sourceDb.LinetypeTableId, sourceDb.TextStyleTableId, sourceDb.DimStyleTableId, sourceDb.BlockTableId}
                For Each rid In DirectCast(tid.Target, SymbolTable).RecordIds.ToList()
                    Dim rec = TryCast(rid.Target, SymbolTableRecord)
                    If rec IsNot Nothing AndAlso Not rid.IsErased AndAlso Not rec.Name.StartsWith("*") Then cloner.MapRecord(rec, DuplicateRecordCloning.Ignore)
                Next
            Next
            cloner.Finish()
            Return id
        End Function

        ''' <summary>Copies the objects (of their own database) into owner (of its database) with what they refer to;
        ''' symbol table records already there by name are kept (Ignore) or overwritten (Replace).</summary>
        Public Sub WblockCloneObjects(ByVal identifiers As ObjectIdCollection, ByVal id As ObjectId, ByVal mapping As IdMapping, ByVal cloning As DuplicateRecordCloning, ByVal deferTranslation As Boolean)
            If identifiers Is Nothing OrElse identifiers.Count = 0 Then Return
            Dim dest = id.Database
            If dest Is Nothing Then Throw New Exception(ErrorStatus.NullObjectId)
            Dim src = identifiers(0).Database
            Dim cloner As New Cloner(src, dest, If(mapping, New IdMapping()))
            Dim owner = id.Target
            For Each sid As ObjectId In identifiers
                Dim o = sid.Target
                If o Is Nothing Then Continue For
                If TypeOf owner Is SymbolTable AndAlso TypeOf o Is SymbolTableRecord Then
                    cloner.MapRecord(o, cloning)
                ElseIf TypeOf owner Is BlockTableRecord AndAlso TypeOf o Is Entity Then
                    owner.AssertWriteEnabled()
                    DirectCast(owner, BlockTableRecord).EntityIds.Add(cloner.CloneInto(o, id))
                ElseIf TypeOf owner Is DBDictionary Then
                    Dim srcDict = TryCast(o.OwnerId.Target, DBDictionary)
                    Dim key = If(srcDict Is Nothing, "*", srcDict.NameAt(sid))
                    Dim d = DirectCast(owner, DBDictionary)
                    If d.Contains(key) AndAlso cloning = DuplicateRecordCloning.Ignore Then
                        cloner.Mapping.Map(sid) = d.GetAt(key)
                    Else
                        Dim c = cloner.CloneInto(o, id)
                        d.AssertWriteEnabled()
                        If d.Contains(key) Then d.Remove(key)
                        d.AddRead(key, c)
                    End If
                Else
                    Throw New Exception(ErrorStatus.InvalidInput)
                End If
            Next
            cloner.Finish()
        End Sub

        ' ---- linetypes ----

        ''' <summary>Loads linetype name ("*" = all) from a .lin file found beside the drawing, on the support path or in the working folder.</summary>
        Public Sub LoadLineTypeFile(ByVal ltName As String, ByVal filename As String)
            Dim full = FindSupportFile(filename)
            If full Is Nothing Then Throw New Exception(ErrorStatus.FileNotFound, "eFileNotFound: " & filename)
            Dim lt = LinetypeTableInternal
            Dim found = False
            Dim lines = File.ReadAllLines(full, Text.Encoding.Default)
            For i = 0 To lines.Length - 1
                Dim l = lines(i).Trim()
                If Not l.StartsWith("*") Then Continue For
                Dim comma = l.IndexOf(","c)
                Dim name = If(comma < 0, l.Substring(1), l.Substring(1, comma - 1)).Trim()
                If ltName <> "*" AndAlso Not String.Equals(name, ltName, StringComparison.OrdinalIgnoreCase) Then Continue For
                found = True
                If lt.Has(name) Then
                    If ltName <> "*" Then Throw New Exception(ErrorStatus.DuplicateRecordName)
                    Continue For
                End If
                Dim r As New LinetypeTableRecord()
                r.Name = name
                r.Comments = If(comma < 0, "", l.Substring(comma + 1).Trim())
                Dim pattern = If(i + 1 < lines.Length, lines(i + 1).Trim(), "")
                Dim dashes = PatternDashes(pattern)
                r.NumDashes = dashes.Count
                For k = 0 To dashes.Count - 1
                    r.SetDashLengthAt(k, dashes(k))
                Next
                r.PatternLength = dashes.Sum(Function(d) Math.Abs(d))
                lt.Add(r)
            Next
            If Not found Then Throw New Exception(ErrorStatus.UndefinedLineType)
        End Sub

        ''' <summary>Dash lengths of a pattern line "A,.5,-.25,[text or shape],0": numbers only.</summary>
        Private Shared Function PatternDashes(ByVal pattern As String) As List(Of Double)
            Dim r As New List(Of Double)
            Dim depth = 0
            Dim part As New Text.StringBuilder()
            For Each c In pattern & ","
                If c = "["c Then depth += 1
                If c = "]"c Then depth -= 1
                If c = ","c AndAlso depth = 0 Then
                    Dim s = part.ToString().Trim()
                    Dim d As Double
                    If s <> "" AndAlso Not s.StartsWith("[") AndAlso Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then r.Add(d)
                    part.Clear()
                Else
                    part.Append(c)
                End If
            Next
            Return r
        End Function

        ''' <summary>A support file as AutoCAD looks for it: as given, beside the drawing, in the support path folders, in the working folder.</summary>
        Friend Function FindSupportFile(ByVal name As String) As String
            If String.IsNullOrEmpty(name) Then Return Nothing
            Dim n = name.Replace("/"c, Path.DirectorySeparatorChar).Replace("\"c, Path.DirectorySeparatorChar)
            If Path.IsPathRooted(n) Then Return If(File.Exists(n), n, Nothing)
            Dim dirs As New List(Of String)
            If m_filename <> "" Then dirs.Add(Path.GetDirectoryName(m_filename))
            Try
                Dim app As Object = Interop.AcadApplication.Instance
                Dim sp As String = CStr(app.Preferences.Files.SupportPath)
                If Not String.IsNullOrEmpty(sp) Then dirs.AddRange(sp.Split(";"c).Select(Function(d) d.Trim()).Where(Function(d) d <> ""))
            Catch ex As System.Exception
            End Try
            dirs.Add(Environment.CurrentDirectory)
            For Each d In dirs
                Dim f = Path.Combine(d.Replace("\"c, Path.DirectorySeparatorChar), n)
                If File.Exists(f) Then Return f
            Next
            Return Nothing
        End Function

    End Class

    ''' <summary>Deep copy of objects from one database into another: owned objects come along, referenced symbol
    ''' table records are matched by name (or copied), other references to the source are dropped.</summary>
    Friend NotInheritable Class Cloner
        Private ReadOnly m_src As Database
        Private ReadOnly m_dest As Database
        Friend ReadOnly Mapping As IdMapping
        Private ReadOnly m_clones As New List(Of DBObject)

        Friend Sub New(ByVal src As Database, ByVal dest As Database, ByVal mapping As IdMapping)
            m_src = src
            m_dest = dest
            Me.Mapping = mapping
        End Sub

        ''' <summary>Clone of o (not yet linked into its owner's list) owned by ownerId of the destination.</summary>
        Friend Function CloneInto(ByVal o As DBObject, ByVal ownerId As ObjectId) As ObjectId
            Dim existing As ObjectId
            If Mapping.Map.TryGetValue(o.ObjectId, existing) Then Return existing
            If TypeOf o Is BlockReference Then
                Dim unused = DirectCast(o, BlockReference).BlockTableRecord ' a name read from a file resolves to its id
            End If
            Dim c = ObjectCopier.Copy(o)
            c.m_slot = Nothing
            c.m_openMode = -1
            Dim id = m_dest.AddObject(c, ownerId, 0)
            Mapping.Map(o.ObjectId) = id
            m_clones.Add(c)
            TranslateFields(c, o)
            If TypeOf o Is Entity Then BringNamedRecords(DirectCast(o, Entity))
            Return id
        End Function

        ''' <summary>Records an entity names rather than points at (layer, linetype, text or dimension style) are
        ''' brought over by name when the destination lacks them.</summary>
        Private Sub BringNamedRecords(ByVal e As Entity)
            MapByName(m_src.LayerTableId, e.Layer)
            MapByName(m_src.LinetypeTableId, e.Linetype)
            If TypeOf e Is DBText Then MapRecordId(DirectCast(e, DBText).TextStyleId)
            If TypeOf e Is MText Then MapRecordId(DirectCast(e, MText).TextStyleId)
            If TypeOf e Is Dimension Then MapRecordId(DirectCast(e, Dimension).DimensionStyle)
        End Sub

        Private Sub MapByName(ByVal tableId As ObjectId, ByVal name As String)
            Dim t = TryCast(tableId.Target, SymbolTable)
            If t Is Nothing OrElse String.IsNullOrEmpty(name) Then Return
            MapRecordId(t.Find(name, False))
        End Sub

        Private Sub MapRecordId(ByVal id As ObjectId)
            If Not id.IsNull AndAlso id.Database Is m_src AndAlso TypeOf id.Target Is SymbolTableRecord Then MapRecord(id.Target, DuplicateRecordCloning.Ignore)
        End Sub

        ''' <summary>The clone of an object held directly (e.g. the attributes of a block reference).</summary>
        Private Function MapObject(ByVal o As DBObject, ByVal cloneOwner As DBObject) As DBObject
            If o Is Nothing OrElse o.Database IsNot m_src Then Return o
            Return MapId(o.ObjectId, cloneOwner).Target
        End Function

        ''' <summary>The destination's record of the same name (kept, or overwritten with Replace), else a copy.</summary>
        Friend Function MapRecord(ByVal o As DBObject, ByVal cloning As DuplicateRecordCloning) As ObjectId
            Dim existing As ObjectId
            If Mapping.Map.TryGetValue(o.ObjectId, existing) Then Return existing
            Dim rec = DirectCast(o, SymbolTableRecord)
            Dim tableId = DestTableFor(rec.OwnerId.Target)
            If tableId.IsNull Then Throw New Exception(ErrorStatus.WrongObjectType)
            Dim destTable = DirectCast(tableId.Target, SymbolTable)
            Dim found = destTable.Find(rec.Name, False)
            If Not found.IsNull AndAlso cloning <> DuplicateRecordCloning.Replace Then
                Mapping.Map(o.ObjectId) = found
                Return found
            End If
            destTable.AssertWriteEnabled()
            If Not found.IsNull Then
                ' Replace: the old record goes, the copy takes its name
                Dim old = found.Target
                old.AssertWriteEnabled()
                If TypeOf old Is BlockTableRecord Then
                    For Each e In DirectCast(old, BlockTableRecord).EntityIds
                        If e.Target IsNot Nothing AndAlso Not e.IsErased Then e.Target.Erase()
                    Next
                    DirectCast(old, BlockTableRecord).EntityIds.Clear()
                    Mapping.Map(o.ObjectId) = found
                    For Each e In DirectCast(o, BlockTableRecord).EntityIds
                        If Not e.IsErased Then DirectCast(old, BlockTableRecord).EntityIds.Add(CloneInto(e.Target, found))
                    Next
                    Return found
                End If
                old.Erase()
            End If
            Dim id = CloneInto(o, destTable.ObjectId)
            destTable.RecordIds.Add(id)
            Return id
        End Function

        Private Function MapId(ByVal id As ObjectId, ByVal cloneOwner As DBObject) As ObjectId
            If id.IsNull OrElse id.Database IsNot m_src Then Return id
            Dim mapped As ObjectId
            If Mapping.Map.TryGetValue(id, mapped) Then Return mapped
            Dim t = id.Target
            If t Is Nothing Then Return ObjectId.Null
            If TypeOf t Is SymbolTableRecord Then Return MapRecord(t, DuplicateRecordCloning.Ignore)
            If TypeOf t Is SymbolTable Then Return DestTableFor(t)
            If t.ObjectId = m_src.NamedObjectsDictionaryId Then Return m_dest.NamedObjectsDictionaryId
            ' owned by the object being copied (attributes, extension dictionary, dictionary entries): copied along
            If t.OwnerId = cloneOwner.ObjectId OrElse Mapping.Map.ContainsKey(t.OwnerId) Then
                Dim newOwner As ObjectId = Nothing
                Mapping.Map.TryGetValue(t.OwnerId, newOwner)
                Return CloneInto(t, newOwner)
            End If
            Return ObjectId.Null
        End Function

        ''' <summary>The destination's table of the same kind as table (Null when there is none).</summary>
        Private Function DestTableFor(ByVal table As DBObject) As ObjectId
            For Each tid In {m_dest.BlockTableId, m_dest.LayerTableId, m_dest.TextStyleTableId, m_dest.DimStyleTableId, m_dest.LinetypeTableId,
                             m_dest.RegAppTableId, m_dest.UcsTableId, m_dest.ViewTableId, m_dest.ViewportTableId}
                If table IsNot Nothing AndAlso tid.Target IsNot Nothing AndAlso tid.Target.GetType() Is table.GetType() Then Return tid
            Next
            Return ObjectId.Null
        End Function

        ''' <summary>Every ObjectId field (also in lists/arrays) of the copy gets its destination id.</summary>
        Private Sub TranslateFields(ByVal c As DBObject, ByVal original As DBObject)
            For Each f In ObjectCopier.FieldsOf(c.GetType())
                If f.Name = "m_ownerId" Then Continue For
                Dim v = f.GetValue(c)
                If TypeOf v Is ObjectId Then
                    f.SetValue(c, MapId(DirectCast(v, ObjectId), original))
                ElseIf TypeOf v Is List(Of ObjectId) Then
                    Dim l = DirectCast(v, List(Of ObjectId))
                    For i = 0 To l.Count - 1
                        l(i) = MapId(l(i), original)
                    Next
                ElseIf TypeOf v Is ObjectId() Then
                    Dim a = DirectCast(v, ObjectId())
                    For i = 0 To a.Length - 1
                        a(i) = MapId(a(i), original)
                    Next
                ElseIf TypeOf v Is DBObject Then
                    f.SetValue(c, MapObject(DirectCast(v, DBObject), original))
                ElseIf TypeOf v Is IList AndAlso v.GetType().IsGenericType AndAlso GetType(DBObject).IsAssignableFrom(v.GetType().GetGenericArguments()(0)) Then
                    Dim l = DirectCast(v, IList)
                    For i = 0 To l.Count - 1
                        l(i) = MapObject(DirectCast(l(i), DBObject), original)
                    Next
                ElseIf TypeOf v Is List(Of TypedValue) Then
                    Dim l = DirectCast(v, List(Of TypedValue))
                    For i = 0 To l.Count - 1
                        If TypeOf l(i).Value Is ObjectId Then l(i) = New TypedValue(l(i).TypeCode, MapId(DirectCast(l(i).Value, ObjectId), original))
                    Next
                End If
            Next
            ' XData needs the reg apps in the destination
            If c.XDataList IsNot Nothing Then
                For Each tv In c.XDataList
                    If tv.TypeCode = DxfCode.ExtendedDataRegAppName Then
                        Dim srcApp = m_src.RegAppTableInternal.Find(CStr(tv.Value), False)
                        If Not srcApp.IsNull Then MapRecord(srcApp.Target, DuplicateRecordCloning.Ignore)
                    End If
                Next
            End If
        End Sub

        ''' <summary>Attributes or other owned objects that were not referenced by id end up owned by their clone owner.</summary>
        Friend Sub Finish()
            For Each c In m_clones
                If c.OwnerId.Database Is m_src Then
                    Dim mapped As ObjectId
                    c.SetOwner(If(Mapping.Map.TryGetValue(c.OwnerId, mapped), mapped, ObjectId.Null))
                End If
            Next
        End Sub
    End Class

End Namespace
