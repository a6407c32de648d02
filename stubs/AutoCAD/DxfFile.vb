' Stand-in for the AutoCAD .NET API (drawing files of Autodesk.AutoCAD.DatabaseServices as plain ASCII DXF): only what the plug-in calls, working in memory.
Imports System.Globalization
Imports System.IO
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>Writes group code / value pairs. Doubles invariant ("R"), ids as hex handles, points as code, code+10, code+20.</summary>
    Public NotInheritable Class DxfWriter

        Private ReadOnly m_out As TextWriter
        ''' <summary>Decimal places of numbers (DXFOUT precision); -1: round-trip ("R").</summary>
        Friend Precision As Integer = -1

        Friend Sub New(ByVal output As TextWriter)
            m_out = output
        End Sub

        Public Sub Write(ByVal code As Integer, ByVal value As Object)
            If TypeOf value Is Geometry.Point3d OrElse TypeOf value Is Geometry.Vector3d Then
                Dim p As Object = value
                WritePair(code, Num(CDbl(p.X), Precision))
                WritePair(code + 10, Num(CDbl(p.Y), Precision))
                WritePair(code + 20, Num(CDbl(p.Z), Precision))
                Return
            ElseIf TypeOf value Is Geometry.Point2d Then
                Dim p As Object = value
                WritePair(code, Num(CDbl(p.X), Precision))
                WritePair(code + 10, Num(CDbl(p.Y), Precision))
                Return
            End If
            If Precision >= 0 AndAlso (TypeOf value Is Double OrElse TypeOf value Is Single) Then
                WritePair(code, Num(CDbl(value), Precision))
            Else
                WritePair(code, Format(value))
            End If
        End Sub

        Friend Shared Function Num(ByVal d As Double, Optional ByVal precision As Integer = -1) As String
            If precision < 0 Then Return d.ToString("R", CultureInfo.InvariantCulture)
            Return Math.Round(d, Math.Min(precision, 15)).ToString("0." & New String("#"c, Math.Max(1, precision)), CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function Format(ByVal value As Object) As String
            If value Is Nothing Then Return ""
            If TypeOf value Is Double OrElse TypeOf value Is Single Then Return Num(CDbl(value))
            If TypeOf value Is Boolean Then Return If(CBool(value), "1", "0")
            If TypeOf value Is ObjectId Then Return DirectCast(value, ObjectId).Handle.ToString()
            If TypeOf value Is Handle Then Return DirectCast(value, Handle).ToString()
            If TypeOf value Is [Enum] Then Return Convert.ToInt64(value, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        Private Sub WritePair(ByVal code As Integer, ByVal text As String)
            m_out.WriteLine(code.ToString(CultureInfo.InvariantCulture).PadLeft(3))
            ' a value never spans lines
            m_out.WriteLine(text.Replace(vbCrLf, "\P").Replace(vbLf, "\P").Replace(vbCr, "\P"))
        End Sub

        ''' <summary>Invariant number of a DXF value (for DxfIn).</summary>
        Public Shared Function ToDouble(ByVal value As String) As Double
            Dim d As Double
            Double.TryParse(value.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, d)
            Return d
        End Function

        Public Shared Function ToInt(ByVal value As String) As Integer
            Dim d As Double
            If Double.TryParse(value.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return CInt(Math.Round(d))
            Return 0
        End Function

    End Class

    ''' <summary>One record of a DXF file: its type (code 0) and the pairs up to the next 0.</summary>
    Friend NotInheritable Class DxfRecord
        Friend Type As String
        Friend ReadOnly Pairs As New List(Of KeyValuePair(Of Integer, String))
        Friend Obj As DBObject
        Friend Section As String

        Friend Function First(ByVal code As Integer) As String
            For Each p In Pairs
                If p.Key = code Then Return p.Value
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>Writes and reads the stand-in's drawing files: one ASCII DXF subset (HEADER, TABLES, BLOCKS, ENTITIES, OBJECTS).</summary>
    Friend Module DxfFile

        Private ReadOnly s_tableOrder As String() = {"VPORT", "LTYPE", "LAYER", "STYLE", "VIEW", "UCS", "APPID", "DIMSTYLE", "BLOCK_RECORD"}
        Private s_classes As Dictionary(Of String, List(Of Type))
        Private s_assemblyCount As Integer

        ''' <summary>Persistent classes by DXF name (several classes may share one, told apart by the 100 class name): of this
        ''' assembly and of the loaded ones that build on it (e.g. Civil 3D's objects).</summary>
        Private Function Classes() As Dictionary(Of String, List(Of Type))
            Dim loaded = AppDomain.CurrentDomain.GetAssemblies()
            If s_classes Is Nothing OrElse loaded.Length <> s_assemblyCount Then
                Dim own = GetType(DBObject).Assembly
                Dim d As New Dictionary(Of String, List(Of Type))(StringComparer.OrdinalIgnoreCase)
                For Each t In loaded.Where(Function(a) a Is own OrElse a.GetReferencedAssemblies().Any(Function(r) r.Name = own.GetName().Name)).SelectMany(AddressOf TypesOf)
                    If t.IsAbstract OrElse Not GetType(DBObject).IsAssignableFrom(t) Then Continue For
                    Dim a = CType(Attribute.GetCustomAttribute(t, GetType(DxfClassAttribute), False), DxfClassAttribute)
                    If a Is Nothing OrElse a.DxfName = "TABLE" Then Continue For
                    If Not d.ContainsKey(a.DxfName) Then d(a.DxfName) = New List(Of Type)
                    d(a.DxfName).Add(t)
                Next
                s_classes = d
                s_assemblyCount = loaded.Length
            End If
            Return s_classes
        End Function

        Private Function TypesOf(ByVal a As Reflection.Assembly) As IEnumerable(Of Type)
            Try
                Return a.GetTypes()
            Catch ex As Reflection.ReflectionTypeLoadException
                Return ex.Types.Where(Function(t) t IsNot Nothing)
            End Try
        End Function

        Private Function CreateObject(ByVal rec As DxfRecord) As DBObject
            Dim types As List(Of Type) = Nothing
            If Not Classes().TryGetValue(rec.Type, types) Then Return Nothing
            Dim t = types(0)
            Dim marker = rec.Pairs.Where(Function(p) p.Key = 100).Select(Function(p) p.Value).ToList()
            For Each c In types
                If marker.Contains(RXClass.GetClass(c).Name) Then t = c
            Next
            Return DirectCast(Activator.CreateInstance(t, True), DBObject)
        End Function

        Private Function TableType(ByVal name As String) As Type
            Select Case name.ToUpperInvariant()
                Case "VPORT" : Return GetType(ViewportTable)
                Case "LTYPE" : Return GetType(LinetypeTable)
                Case "LAYER" : Return GetType(LayerTable)
                Case "STYLE" : Return GetType(TextStyleTable)
                Case "VIEW" : Return GetType(ViewTable)
                Case "UCS" : Return GetType(UcsTable)
                Case "APPID" : Return GetType(RegAppTable)
                Case "DIMSTYLE" : Return GetType(DimStyleTable)
                Case "BLOCK_RECORD" : Return GetType(BlockTable)
            End Select
            Return Nothing
        End Function

        Private Function TableIdOf(ByVal db As Database, ByVal name As String) As ObjectId
            Select Case name.ToUpperInvariant()
                Case "VPORT" : Return db.ViewportTableId
                Case "LTYPE" : Return db.LinetypeTableId
                Case "LAYER" : Return db.LayerTableId
                Case "STYLE" : Return db.TextStyleTableId
                Case "VIEW" : Return db.ViewTableId
                Case "UCS" : Return db.UcsTableId
                Case "APPID" : Return db.RegAppTableId
                Case "DIMSTYLE" : Return db.DimStyleTableId
                Case "BLOCK_RECORD" : Return db.BlockTableId
            End Select
            Return ObjectId.Null
        End Function

        Private Sub SetTableId(ByVal db As Database, ByVal name As String, ByVal id As ObjectId)
            Select Case name.ToUpperInvariant()
                Case "VPORT" : db.m_viewportTableId = id
                Case "LTYPE" : db.m_linetypeTableId = id
                Case "LAYER" : db.m_layerTableId = id
                Case "STYLE" : db.m_textStyleTableId = id
                Case "VIEW" : db.m_viewTableId = id
                Case "UCS" : db.m_ucsTableId = id
                Case "APPID" : db.m_regAppTableId = id
                Case "DIMSTYLE" : db.m_dimStyleTableId = id
                Case "BLOCK_RECORD" : db.m_blockTableId = id
            End Select
        End Sub

        ' ================= writing =================

        Friend Sub Write(ByVal db As Database, ByVal output As TextWriter, ByVal precision As Integer)
            Dim w As New DxfWriter(output) With {.Precision = precision}
            w.Write(0, "SECTION") : w.Write(2, "HEADER")
            db.DxfOutHeader(w)
            w.Write(0, "ENDSEC")

            ' The stub goes straight from HEADER to TABLES and writes no CLASSES section, which
            ' AutoCAD's DXFOUT puts between these two sections.
            w.Write(0, "SECTION") : w.Write(2, "TABLES")
            For Each name In s_tableOrder
                Dim table = DirectCast(TableIdOf(db, name).Target, SymbolTable)
                If table Is Nothing Then Continue For
                w.Write(0, "TABLE") : w.Write(2, name)
                w.Write(5, table.Handle)
                w.Write(330, "0")
                w.Write(100, "AcDbSymbolTable")
                table.DxfOut(w)
                For Each rid In table.RecordIds
                    If Not rid.IsErased Then WriteObject(w, rid.Target)
                Next
                w.Write(0, "ENDTAB")
            Next
            w.Write(0, "ENDSEC")

            Dim ms = SymbolUtilityServices.GetBlockModelSpaceId(db)
            w.Write(0, "SECTION") : w.Write(2, "BLOCKS")
            For Each bid In db.BlockTableInternal.RecordIds
                Dim btr = TryCast(bid.Target, BlockTableRecord)
                If btr Is Nothing OrElse btr.IsErased Then Continue For
                ' In this stub, BLOCK and ENDBLK records get no group 5 handle of their own, only
                ' the 330 pointer to the block table record. In AutoCAD's DXF output, each of
                ' these records has its own handle.
                w.Write(0, "BLOCK")
                w.Write(330, btr.Handle)
                w.Write(100, "AcDbEntity")
                w.Write(8, "0")
                w.Write(100, "AcDbBlockBegin")
                btr.DxfOutBlockHeader(w)
                ' In this stub, paper space entities are written inside their *Paper_Space block
                ' here. AutoCAD instead writes the entities of the active paper space layout to
                ' the ENTITIES section with group 67 set to 1, and leaves that block empty.
                If bid <> ms Then WriteEntities(w, btr)
                w.Write(0, "ENDBLK")
                w.Write(330, btr.Handle)
                w.Write(100, "AcDbEntity")
                w.Write(8, "0")
                w.Write(100, "AcDbBlockEnd")
            Next
            w.Write(0, "ENDSEC")

            w.Write(0, "SECTION") : w.Write(2, "ENTITIES")
            WriteEntities(w, DirectCast(ms.Target, BlockTableRecord))
            w.Write(0, "ENDSEC")

            ' OBJECTS: the named objects dictionary first, then every other non-entity, non-table object
            w.Write(0, "SECTION") : w.Write(2, "OBJECTS")
            Dim nod = db.NamedObjects
            WriteObject(w, nod)
            For Each o In db.AllObjects()
                If o Is nod OrElse o.ObjectId.IsEffectivelyErased OrElse TypeOf o Is Entity OrElse TypeOf o Is SymbolTable OrElse TypeOf o Is SymbolTableRecord Then Continue For
                WriteObject(w, o)
            Next
            w.Write(0, "ENDSEC")
            w.Write(0, "EOF")
        End Sub

        Private Sub WriteEntities(ByVal w As DxfWriter, ByVal btr As BlockTableRecord)
            If btr Is Nothing Then Return
            For Each eid In btr.EntityIds
                Dim e = eid.Target
                If e Is Nothing OrElse e.IsErased Then Continue For
                WriteObject(w, e)
            Next
        End Sub

        Friend Sub WriteObject(ByVal w As DxfWriter, ByVal o As DBObject)
            Dim cls = o.GetRXClass()
            Dim subs = o.DxfSubObjects()
            Dim subList = If(subs Is Nothing, New List(Of DBObject), subs.Where(Function(s) s IsNot Nothing AndAlso Not s.IsErased).ToList())
            w.Write(0, cls.DxfName)
            w.Write(5, o.Handle)
            If Not o.ExtensionDictionary.IsNull AndAlso Not o.ExtensionDictionary.IsErased Then
                w.Write(102, "{ACAD_XDICTIONARY")
                w.Write(360, o.ExtensionDictionary)
                w.Write(102, "}")
            End If
            w.Write(330, If(o.OwnerId.IsNull, CObj("0"), o.OwnerId))
            w.Write(100, cls.Name)
            If subList.Count > 0 Then w.Write(66, 1)
            If o.AnnotativeRaw >= 0 OrElse (o.ContextNames IsNot Nothing AndAlso o.ContextNames.Count > 0) Then
                w.Write(102, "{ANNOTATIVE")
                w.Write(70, o.AnnotativeRaw)
                If o.ContextNames IsNot Nothing Then
                    For Each n In o.ContextNames
                        w.Write(300, n)
                    Next
                End If
                w.Write(102, "}")
            End If
            o.DxfOut(w)
            If o.XDataList IsNot Nothing Then
                For Each tv In o.XDataList
                    w.Write(tv.TypeCode, tv.Value)
                Next
            End If
            If subList.Count > 0 Then
                For Each s In subList
                    WriteObject(w, s)
                Next
                ' The SEQEND written here gets no group 5 handle. AutoCAD gives SEQEND its own
                ' handle, as it does any other entity.
                w.Write(0, "SEQEND")
                w.Write(330, o.Handle)
                w.Write(100, "AcDbEntity")
                w.Write(8, "0")
            End If
        End Sub

        ' ================= reading =================

        ''' <summary>Pairs of the file: code line, value line (values keep their text; codes trimmed).</summary>
        Private Function ReadPairs(ByVal input As TextReader) As List(Of KeyValuePair(Of Integer, String))
            Dim r As New List(Of KeyValuePair(Of Integer, String))
            Dim lineNo = 0
            Do
                Dim c = input.ReadLine()
                If c Is Nothing Then Exit Do
                lineNo += 1
                If c.Trim() = "" Then Continue Do
                Dim v = input.ReadLine()
                lineNo += 1
                Dim code As Integer
                If Not Integer.TryParse(c.Trim(), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, code) OrElse v Is Nothing Then
                    Throw New Exception(ErrorStatus.BadDxfFile, "Bad DXF group code in line " & lineNo.ToString(Globalization.CultureInfo.InvariantCulture) & ": " & c)
                End If
                v = v.TrimEnd(ChrW(13))
                If code < 10 AndAlso code <> 1 AndAlso code <> 3 Then v = v.Trim() ' names, types and handles: no padding
                r.Add(New KeyValuePair(Of Integer, String)(code, v))
                If code = 0 AndAlso v.Trim().ToUpperInvariant() = "EOF" Then Exit Do
            Loop
            Return r
        End Function

        Friend Sub Read(ByVal db As Database, ByVal input As TextReader, ByVal log As List(Of String))
            Dim pairs = ReadPairs(input)
            ' split into records per section
            Dim records As New List(Of DxfRecord)
            Dim header As New List(Of KeyValuePair(Of Integer, String))
            Dim section As String = Nothing
            Dim cur As DxfRecord = Nothing
            Dim i = 0
            While i < pairs.Count
                Dim p = pairs(i)
                If p.Key = 0 Then
                    Dim t = p.Value.Trim().ToUpperInvariant()
                    If t = "SECTION" Then
                        section = If(i + 1 < pairs.Count AndAlso pairs(i + 1).Key = 2, pairs(i + 1).Value.Trim().ToUpperInvariant(), "")
                        i += 2
                        cur = Nothing
                        Continue While
                    ElseIf t = "ENDSEC" OrElse t = "EOF" Then
                        section = Nothing
                        cur = Nothing
                    ElseIf section IsNot Nothing AndAlso section <> "HEADER" Then
                        cur = New DxfRecord With {.Type = t, .Section = section}
                        records.Add(cur)
                    End If
                ElseIf section = "HEADER" Then
                    header.Add(p)
                ElseIf cur IsNot Nothing Then
                    cur.Pairs.Add(p)
                ElseIf section IsNot Nothing Then
                    log.Add("Ignored group " & p.Key.ToString(Globalization.CultureInfo.InvariantCulture) & " outside an object in section " & section)
                End If
                i += 1
            End While

            ' handles: explicit ones are kept; fresh ones come after the highest
            Dim maxHandle As Long = 0
            For Each rec In records
                Dim h = Handle.Parse(If(rec.First(5), rec.First(105)))
                If h > maxHandle Then maxHandle = h
            Next
            For Each hp In header
                If hp.Key = 5 Then maxHandle = Math.Max(maxHandle, Handle.Parse(hp.Value) - 1)
            Next
            db.ReserveHandles(maxHandle)

            Dim created As New List(Of DxfRecord)
            Dim pending As New List(Of DBObject)
            Dim tableName As String = Nothing
            Dim table As SymbolTable = Nothing
            Dim block As BlockTableRecord = Nothing
            Dim nodSeen = False
            Dim seqOwner As DBObject = Nothing
            Dim lastEntity As DBObject = Nothing

            For Each rec In records
                Select Case rec.Type
                    Case "TABLE"
                        tableName = If(rec.First(2), "").Trim().ToUpperInvariant()
                        Dim tt = TableType(tableName)
                        table = Nothing
                        If tt Is Nothing Then
                            log.Add("Unknown table " & tableName)
                            Continue For
                        End If
                        Dim existing = TableIdOf(db, tableName)
                        If existing.IsNull Then
                            Dim tobj = DirectCast(Activator.CreateInstance(tt, True), SymbolTable)
                            existing = db.AddObject(tobj, ObjectId.Null, Handle.Parse(rec.First(5)))
                            SetTableId(db, tableName, existing)
                        End If
                        table = DirectCast(existing.Target, SymbolTable)
                        Continue For
                    Case "ENDTAB"
                        table = Nothing
                        Continue For
                    Case "BLOCK"
                        block = BlockFor(db, rec, log)
                        If block IsNot Nothing Then
                            For Each p In rec.Pairs
                                block.DxfInBlockHeader(p.Key, p.Value)
                            Next
                        End If
                        Continue For
                    Case "ENDBLK"
                        block = Nothing
                        Continue For
                    Case "SEQEND"
                        seqOwner = Nothing
                        Continue For
                End Select

                If rec.Section = "TABLES" AndAlso table Is Nothing Then
                    log.Add("Record " & rec.Type & " outside a table ignored")
                    Continue For
                End If

                Dim o = CreateObject(rec)
                If o Is Nothing Then
                    log.Add("Unknown object type " & rec.Type & " ignored")
                    seqOwner = Nothing
                    Continue For
                End If
                rec.Obj = o

                ' owner
                Dim ownerH = Handle.Parse(OwnerHandle(rec))
                Dim owner As ObjectId = ObjectId.Null
                Dim isSub = seqOwner IsNot Nothing AndAlso (rec.Type = "ATTRIB" OrElse rec.Type = "VERTEX") AndAlso TypeOf o Is Entity
                If Not isSub AndAlso lastEntity IsNot Nothing AndAlso (rec.Type = "ATTRIB" OrElse rec.Type = "VERTEX") Then
                    seqOwner = lastEntity
                    isSub = True
                End If
                If isSub Then
                    owner = seqOwner.ObjectId
                ElseIf rec.Section = "TABLES" Then
                    owner = table.ObjectId
                ElseIf TypeOf o Is Entity Then
                    If block IsNot Nothing Then
                        owner = block.ObjectId
                    ElseIf ownerH <> 0 Then
                        owner = db.GetObjectId(True, New Handle(ownerH), 0)
                    Else
                        owner = SymbolUtilityServices.GetBlockModelSpaceIdOrNull(db)
                    End If
                ElseIf ownerH <> 0 Then
                    owner = db.GetObjectId(True, New Handle(ownerH), 0)
                End If

                Dim h = Handle.Parse(If(rec.First(5), rec.First(105)))
                If h <> 0 Then
                    Dim existingSlot As ObjectId = Nothing
                    If db.TryGetObjectId(New Handle(h), existingSlot) Then
                        log.Add("Duplicate handle " & Hex(h) & " (" & rec.Type & "): a new handle is given")
                        h = 0
                    End If
                End If
                Dim id = db.AddObject(o, owner, h)

                ' link into owner
                If isSub Then
                    seqOwner.DxfAddSubObject(o)
                ElseIf rec.Section = "TABLES" Then
                    If TypeOf o Is SymbolTableRecord Then table.AddRead(id)
                ElseIf TypeOf o Is Entity Then
                    If block IsNot Nothing Then
                        block.AddRead(id)
                    Else
                        Dim ob = TryCast(owner.Target, BlockTableRecord)
                        If ob IsNot Nothing Then ob.AddRead(id) Else pending.Add(o)
                    End If
                ElseIf rec.Section = "OBJECTS" AndAlso TypeOf o Is DBDictionary AndAlso Not nodSeen AndAlso ownerH = 0 Then
                    db.m_namedObjectsId = id
                    nodSeen = True
                End If

                FeedPairs(o, rec)
                created.Add(rec)

                If Not isSub Then
                    lastEntity = If(TypeOf o Is Entity, o, Nothing)
                    seqOwner = If(rec.First(66) IsNot Nothing AndAlso DxfWriter.ToInt(rec.First(66)) = 1, o, Nothing)
                End If
            Next

            ' entities whose owner block came later in the file
            For Each o In pending
                Dim ob = TryCast(o.OwnerId.Target, BlockTableRecord)
                If ob Is Nothing Then
                    Dim ms = SymbolUtilityServices.GetBlockModelSpaceIdOrNull(db)
                    o.SetOwner(ms)
                    ob = TryCast(ms.Target, BlockTableRecord)
                End If
                If ob IsNot Nothing Then ob.AddRead(o.ObjectId)
            Next

            db.EnsureStructure()
            db.EnsureDefaultRecords()
            ' entities read before model space existed (a file without BLOCK_RECORD/BLOCKS)
            For Each rec In created
                If TypeOf rec.Obj Is Entity AndAlso rec.Obj.OwnerId.IsNull Then
                    Dim ms = SymbolUtilityServices.GetBlockModelSpaceId(db)
                    rec.Obj.SetOwner(ms)
                    DirectCast(ms.Target, BlockTableRecord).AddRead(rec.Obj.ObjectId)
                End If
            Next
            For Each rec In created
                rec.Obj.DxfInDone()
            Next
            ' a layer named by an entity but missing in the LAYER table is made, as AutoCAD does
            For Each rec In created
                Dim e = TryCast(rec.Obj, Entity)
                If e IsNot Nothing AndAlso Not String.IsNullOrEmpty(e.Layer) Then db.AddRecord(db.LayerTableId, New LayerTableRecord(), e.Layer)
                ' so are the reg apps of XData (a hand-written file may leave out the APPID table)
                If rec.Obj.XDataList IsNot Nothing Then
                    For Each tv In rec.Obj.XDataList
                        If tv.TypeCode = DxfCode.ExtendedDataRegAppName AndAlso CStr(tv.Value) <> "" Then db.AddRecord(db.RegAppTableId, New RegAppTableRecord(), CStr(tv.Value))
                    Next
                End If
            Next
            ' references to handles that no object in the file has
            db.DropEmptySlots()

            ' header variables last: their names refer to table records
            Dim varName As String = Nothing
            For Each hp In header
                If hp.Key = 9 Then
                    varName = hp.Value.Trim()
                ElseIf varName IsNot Nothing Then
                    db.DxfInHeader(varName, hp.Key, hp.Value)
                End If
            Next
        End Sub

        Private Function OwnerHandle(ByVal rec As DxfRecord) As String
            Dim inGroup = False
            For Each p In rec.Pairs
                If p.Key = 102 Then
                    inGroup = p.Value.StartsWith("{")
                ElseIf p.Key = 330 AndAlso Not inGroup Then
                    Return p.Value
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>BLOCK of the BLOCKS section: the block table record named by it (by 330 or by name), made when the TABLES had none.</summary>
        Private Function BlockFor(ByVal db As Database, ByVal rec As DxfRecord, ByVal log As List(Of String)) As BlockTableRecord
            Dim name = If(rec.First(2), rec.First(3))
            Dim h = Handle.Parse(rec.First(330))
            Dim id As ObjectId
            If h <> 0 AndAlso db.TryGetObjectId(New Handle(h), id) AndAlso TypeOf id.Target Is BlockTableRecord Then Return DirectCast(id.Target, BlockTableRecord)
            If String.IsNullOrEmpty(name) Then
                log.Add("BLOCK without a name ignored")
                Return Nothing
            End If
            db.EnsureStructure()
            Dim bt = db.BlockTableInternal
            id = bt.Find(name, True)
            If Not id.IsNull Then Return DirectCast(id.Target, BlockTableRecord)
            Dim btr As New BlockTableRecord()
            btr.DxfIn(2, name)
            id = db.AddObject(btr, bt.ObjectId, 0)
            bt.AddRead(id)
            Return btr
        End Function

        ''' <summary>Hands the record's own codes to the object; 5/330/100/66, 102 groups and XData are the core's.</summary>
        Private Sub FeedPairs(ByVal o As DBObject, ByVal rec As DxfRecord)
            Dim group As String = Nothing
            Dim xdata As New TypedValueReader(o)
            Dim inXData = False
            Dim handleSeen = False
            Dim ownerSeen = False
            Dim annoNames As List(Of String) = Nothing
            For Each p In rec.Pairs
                Dim code = p.Key
                If inXData OrElse code = 1001 Then
                    inXData = True
                    If code >= 1000 Then xdata.Add(code, p.Value)
                    Continue For
                End If
                If group IsNot Nothing Then
                    If code = 102 Then
                        group = Nothing
                    ElseIf group = "{ACAD_XDICTIONARY" AndAlso code = 360 Then
                        o.SetExtensionDictionary(o.DxfId(p.Value))
                    ElseIf group = "{ANNOTATIVE" AndAlso code = 70 Then
                        o.AnnotativeRaw = DxfWriter.ToInt(p.Value)
                    ElseIf group = "{ANNOTATIVE" AndAlso code = 300 Then
                        If annoNames Is Nothing Then annoNames = New List(Of String)
                        annoNames.Add(p.Value)
                    End If
                    Continue For
                End If
                Select Case code
                    Case 102
                        If p.Value.StartsWith("{") Then group = p.Value.Trim()
                        Continue For
                    Case 5, 105
                        If Not handleSeen Then handleSeen = True : Continue For
                    Case 330
                        If Not ownerSeen Then ownerSeen = True : Continue For
                    Case 100
                        Continue For
                    Case 66
                        If TypeOf o Is Entity Then Continue For
                End Select
                o.DxfIn(code, p.Value)
            Next
            If annoNames IsNot Nothing Then o.ContextNames = annoNames
            Dim xd = xdata.Values()
            If xd.Count > 0 Then o.XDataList = xd
        End Sub

        ''' <summary>Runs a file operation, turning I/O errors into AutoCAD's exceptions.</summary>
        Friend Function OpenText(ByVal fileName As String) As TextReader
            If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then Throw New Exception(ErrorStatus.FileNotFound, "eFileNotFound: " & fileName)
            ' This stub reads only ASCII DXF: it decodes the whole file as text. AutoCAD also
            ' opens binary DXF files. A binary file passed here would fail in ReadPairs instead.
            Dim bytes = File.ReadAllBytes(fileName)
            Dim content As String
            Try
                ' UTF-8 (as AutoCAD writes DXF since 2007); a hand-written ANSI file falls back to Latin-1
                content = New System.Text.UTF8Encoding(False, True).GetString(bytes)
            Catch ex As System.Text.DecoderFallbackException
                ' The fallback code page is fixed to Latin-1 in this stub. AutoCAD takes the code
                ' page of a pre-UTF-8 DXF file from its $DWGCODEPAGE header variable.
                content = System.Text.Encoding.GetEncoding(28591).GetString(bytes)
            End Try
            If content.Length > 0 AndAlso content(0) = ChrW(&HFEFF) Then content = content.Substring(1)
            Return New StringReader(content)
        End Function

    End Module

    ''' <summary>Builds typed values from pairs: points from their X/Y/Z codes, ids from pointer codes, numbers invariant.</summary>
    Friend NotInheritable Class TypedValueReader
        Private ReadOnly m_owner As DBObject
        Private ReadOnly m_values As New List(Of TypedValue)
        Private m_pointCode As Integer = -1
        Private m_x, m_y, m_z As Double

        Friend Sub New(ByVal owner As DBObject)
            m_owner = owner
        End Sub

        Private Shared Function IsPointStart(ByVal code As Integer) As Boolean
            Return (code >= 10 AndAlso code <= 18) OrElse (code >= 110 AndAlso code <= 112) OrElse (code >= 1010 AndAlso code <= 1013)
        End Function

        Private Sub FlushPoint()
            If m_pointCode < 0 Then Return
            m_values.Add(New TypedValue(m_pointCode, New Geometry.Point3d(m_x, m_y, m_z)))
            m_pointCode = -1
        End Sub

        Friend Sub Add(ByVal code As Integer, ByVal value As String)
            If m_pointCode >= 0 AndAlso code = m_pointCode + 10 Then
                m_y = DxfWriter.ToDouble(value)
                Return
            ElseIf m_pointCode >= 0 AndAlso code = m_pointCode + 20 Then
                m_z = DxfWriter.ToDouble(value)
                FlushPoint()
                Return
            End If
            FlushPoint()
            If IsPointStart(code) Then
                m_pointCode = code
                m_x = DxfWriter.ToDouble(value) : m_y = 0 : m_z = 0
                Return
            End If
            If code >= 330 AndAlso code <= 369 Then
                m_values.Add(New TypedValue(code, m_owner.DxfId(value)))
            Else
                m_values.Add(Xrecord.ReadTypedValue(code, value))
            End If
        End Sub

        Friend Function Values() As List(Of TypedValue)
            FlushPoint()
            Return m_values
        End Function
    End Class

End Namespace
