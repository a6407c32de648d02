Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools

Namespace HMapVerkDB2

    ''' <summary>Funktionen der Verkehrsobjekte: Symbolpfade, Objekte der Zeichnung, Verweislinien, Zeichnen aus der Datenbank.</summary>
    Public Class VerkehrObjFunctions

        ''' <summary>XData-App der Verweislinien: 1000 = Handle des Blocks, 1000 = Tag des Verweislinien-Attributs</summary>
        Public Const XDataApp_VerweisLinie As String = "HMapVerweisLinie"

#Region "Init / Symbole"

        ''' <summary>
        ''' Registriert die Verkehrssymbole (*.dwg) der Ordner SymbolPaths (CO = Farbe, SW = Graustufen); der Ordner BM neben
        ''' dem ersten Symbolordner wird VerkehrConfig.DirectoryUserBM. False, wenn kein Symbol gefunden wurde.
        ''' </summary>
        Public Shared Function init(ByVal SymbolPaths As Collection, ByVal SearchOption As FileIO.SearchOption) As Boolean
            ' Both lists are cleared first, so calling init again replaces the earlier
            ' registration instead of adding to it.
            VerkehrConfig.SymbolPaths.Clear()
            VerkehrConfig.SymbolFiles.Clear()
            For Each p As Object In SymbolPaths
                ' Normalizes backslashes to the platform's separator before checking that the
                ' folder exists.
                Dim folder As String = CStr(p).Replace("\"c, IO.Path.DirectorySeparatorChar)
                If Not IO.Directory.Exists(folder) Then Continue For
                VerkehrConfig.SymbolPaths.Add(folder)
                ' Searches subfolders only when SearchAllSubDirectories is requested.
                For Each f As String In IO.Directory.GetFiles(folder, "*", If(SearchOption = FileIO.SearchOption.SearchAllSubDirectories, IO.SearchOption.AllDirectories, IO.SearchOption.TopDirectoryOnly))
                    ' The first file found for a block name wins; later files with the same name
                    ' in other folders or subfolders are ignored.
                    If IO.Path.GetExtension(f).ToUpper = ".DWG" AndAlso Not VerkehrConfig.SymbolFiles.ContainsKey(IO.Path.GetFileNameWithoutExtension(f)) Then
                        VerkehrConfig.SymbolFiles.Add(IO.Path.GetFileNameWithoutExtension(f), f)
                    End If
                Next
            Next
            If VerkehrConfig.SymbolPaths.Count > 0 Then
                ' The BM folder sits next to the first existing symbol folder: "…\Sym\CO\" becomes
                ' "…\Sym\BM". TrimEnd keeps a trailing separator from making GetDirectoryName
                ' return the folder itself.
                Dim bm As String = IO.Path.Combine(IO.Path.GetDirectoryName(VerkehrConfig.SymbolPaths(0).TrimEnd(IO.Path.DirectorySeparatorChar)), "BM")
                ' When no symbol folder exists, DirectoryUserBM keeps its previous value.
                VerkehrConfig.DirectoryUserBM = If(IO.Directory.Exists(bm), bm, "")
            End If
            Return VerkehrConfig.SymbolFiles.Count > 0
        End Function

        ''' <summary>True für Verkehrssymbole: registrierte Symbole der Verkehrsordner, Masten (AL_AL_MAST*) und Zeichen (VT_VZ_*)</summary>
        Public Shared Function isVerkehrBlock(ByVal BlockName As String) As Boolean
            If String.IsNullOrEmpty(BlockName) Then Return False
            ' Registered symbols match by key. Masts and signs match by uppercase prefix even when
            ' they are not registered.
            Return VerkehrConfig.SymbolFiles.ContainsKey(BlockName) OrElse BlockName.ToUpper Like "AL_AL_MAST*" OrElse BlockName.ToUpper Like "VT_VZ_*"
        End Function

        ''' <summary>Symbolordner für BlockNameToFullName: Verkehrsordner, dann die Symbolordner der Einstellungen</summary>
        Friend Shared Function getSymbolPaths(ByVal SymbolDir As String, ByVal AppsPath As String) As String()
            Dim l As New List(Of String)(VerkehrConfig.SymbolPaths)
            ' Expands the placeholder "<TORTERIOAcadAppsPath>" with AppsPath. The settings folder
            ' is searched after the traffic folders.
            If Not String.IsNullOrEmpty(SymbolDir) Then l.Add(Replace(SymbolDir, "<TORTERIOAcadAppsPath>", AppsPath).Replace("\"c, IO.Path.DirectorySeparatorChar))
            Return l.ToArray
        End Function

#End Region

#Region "Objekte der Zeichnung"

        ''' <summary>
        ''' Alle Verkehrsobjekte der Zeichnung: Masten, Betrachtungen, Verkehrszeichen (Blöcke, erkannt an Namen/Attributen)
        ''' und Bodenmarkierungen (eine je Schlüssel). ModelSpaceOnly = False: auch die Layouts. ListObjects: Liste in die
        ''' Befehlszeile.
        ''' </summary>
        Public Shared Function getObjectsFromDWG(ByVal AcadDoc As Document, ByVal TrAct As Transaction, ByVal ModelSpaceOnly As Boolean, ByVal ListObjects As Boolean) As VerkehrObjects
            Dim objs As New VerkehrObjects
            Dim db As Database = AcadDoc.Database
            Dim spaces As New List(Of ObjectId)
            Dim bt As BlockTable = TrAct.GetObject(db.BlockTableId, OpenMode.ForRead)
            ' Only layout blocks count. With ModelSpaceOnly, that leaves just model space;
            ' otherwise the paper space layouts are included too.
            For Each btrID As ObjectId In bt
                Dim btr As BlockTableRecord = TrAct.GetObject(btrID, OpenMode.ForRead)
                If btr.IsLayout AndAlso (Not ModelSpaceOnly OrElse btrID = TORTERIOAcTools.getModelSpaceID(db)) Then spaces.Add(btrID)
            Next
            ' A marking consists of several entities that share one key. The set makes the first
            ' entity found create the single object for that key.
            Dim bmGroups As New HashSet(Of String)
            For Each spaceID As ObjectId In spaces
                Dim space As BlockTableRecord = TrAct.GetObject(spaceID, OpenMode.ForRead)
                For Each id As ObjectId In space
                    ' Erased entities are still listed in the block table record and are skipped.
                    If id.IsErased Then Continue For
                    Dim ent As Entity = TryCast(TrAct.GetObject(id, OpenMode.ForRead), Entity)
                    If ent Is Nothing Then Continue For
                    Dim br As BlockReference = TryCast(ent, BlockReference)
                    If br IsNot Nothing Then
                        ' Blocks that classifyBlock does not recognise return Nothing and are not
                        ' added.
                        Dim o As VerkehrObj_Base = classifyBlock(TrAct, br)
                        If o IsNot Nothing Then objs.Add(o)
                    Else
                        ' Bodenmarkierung: Grundelement mit XData "HMapSig" (Schlüssel, Klasse, Typ-ID) oder Element mit Rolle 8448
                        Dim key As String = "", cls As String = "", typ As String = ""
                        ' Only the classes HMapVerkehrLinie and HMapVerkehrFlaeche count as
                        ' markings; other signatures are ignored.
                        If getSigXData(ent, key, cls, typ) AndAlso (cls = "HMapVerkehrLinie" OrElse cls = "HMapVerkehrFlaeche") AndAlso Not bmGroups.Contains(key) Then
                            bmGroups.Add(key)
                            ' The layer comes from the entity found first, which is not
                            ' necessarily the base element returned by findBaseEntity.
                            objs.Add(New VerkehrObj_BMBase(findBaseEntity(AcadDoc, TrAct, key, id), key, typ, ent.Layer))
                        End If
                    End If
                Next
            Next
            ' Optional listing of every object in the command line, using each object's ToString.
            If ListObjects Then
                TORTERIOAcConn.AcSendMessage(vbLf & objs.Count.ToString & " Verkehrsobjekte in der Zeichnung:", True, False, True)
                For Each o As VerkehrObj_Base In objs.VerkehrObjArr
                    TORTERIOAcConn.AcSendMessage("  " & o.ToString, True, False, True)
                Next
            End If
            Return objs
        End Function

        ''' <summary>Art eines Blocks: wie HMapVerkPunkt.getVerkehrBlockType, dazu Masten nach Namen und Bodenmarkierungstexte (TEXTSPLIT).</summary>
        Private Shared Function classifyBlock(ByVal TrAct As Transaction, ByVal br As BlockReference) As VerkehrObj_Base
            ' The type from HMapVerkPunkt takes precedence; a block it recognises never reaches
            ' the name and attribute checks below.
            Select Case HMapObjects.HMapVerkPunkt.getVerkehrBlockType(TrAct, br)
                Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.VerkehrsZeichen
                    Return New VerkehrObj_VZ(TrAct, br)
                Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
                    Return New VerkehrObj_Betrachtung(TrAct, br)
                Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Befestigung
                    Return New VerkehrObj_Mast(TrAct, br)
            End Select
            Dim name As String = TORTERIOAcTools.getBlockName(TrAct, br, True).ToUpper
            ' Masts that getVerkehrBlockType does not recognise are still found by their block
            ' name.
            If name Like "AL_AL_MAST*" Then Return New VerkehrObj_Mast(TrAct, br)
            ' Count is checked before searching for an attribute like "TEXTSPLIT"; a block with
            ' such an attribute becomes a marking point.
            If br.AttributeCollection IsNot Nothing AndAlso br.AttributeCollection.Count > 0 AndAlso TORTERIOAcTools.BlockRefGetAttRefLike(TrAct, br.AttributeCollection, "TEXTSPLIT", OpenMode.ForRead) IsNot Nothing Then
                Return New VerkehrObj_BMPoint(TrAct, br)
            End If
            Return Nothing
        End Function

        ''' <summary>Liest den XData-Satz "HMapSig" (Schlüssel, Klassenname, Typ-ID) eines Darstellungselements.</summary>
        Private Shared Function getSigXData(ByVal ent As Entity, ByRef Key As String, ByRef ClassName As String, ByRef TypeID As String) As Boolean
            If ent.XData Is Nothing Then Return False
            Dim a As TypedValue() = ent.XData.AsArray
            ' The loop stops at Length - 4 so that i + 3 stays in range. A 4-element array only
            ' checks i = 0.
            For i As Integer = 0 To a.Length - 4
                If a(i).TypeCode = 1001 AndAlso CStr(a(i).Value) = "HMapSig" Then
                    ' The three values after the 1001 marker are read as key, class and type ID,
                    ' converted with CStr whatever their type code.
                    Key = CStr(a(i + 1).Value) : ClassName = CStr(a(i + 2).Value) : TypeID = CStr(a(i + 3).Value)
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>Grundelement (Rolle 8448 unter der App Key) einer Markierung; sonst das gefundene Element</summary>
        Private Shared Function findBaseEntity(ByVal AcadDoc As Document, ByVal TrAct As Transaction, ByVal Key As String, ByVal Fallback As ObjectId) As ObjectId
            ' The marking key doubles as an XData app name; every entity carrying that app is a
            ' candidate.
            For Each id As ObjectId In TORTERIOAcTools.getSelectionObjIDs_ByEEDAppName(AcadDoc.Editor, Key)
                Dim o As DBObject = TrAct.GetObject(id, OpenMode.ForRead)
                If o.XData Is Nothing Then Continue For
                Dim a As TypedValue() = o.XData.AsArray
                ' The loop stops at Length - 2 so that i + 1 stays in range. The value after the
                ' app name must equal LineObj.
                For i As Integer = 0 To a.Length - 2
                    If a(i).TypeCode = 1001 AndAlso CStr(a(i).Value) = Key AndAlso CInt(a(i + 1).Value) = HMapObjects.HMapVerkBase.VerkEntityType.LineObj Then Return id
                Next
            Next
            ' Without a base element, the entity found in getObjectsFromDWG stands for the
            ' marking.
            Return Fallback
        End Function

#End Region

#Region "Verweislinien"

        ''' <summary>
        ''' Zeichnet die Verweislinie des Blocks BlRef zum Elternobjekt neu: eine Linie von der Einfügung des Blocks zur Lage des
        ''' Attributs AttRef ($BLINSLINE_MAST;n / $BLINSLINE_MASTSICHT;n) auf dem Layer des Blocks; die bisherige Linie desselben
        ''' Blocks und Attributs wird gelöscht. Liegt das Attribut auf der Einfügung, entsteht keine Linie. UpdateDrawOrder:
        ''' die Linie kommt in der Zeichenreihenfolge nach hinten.
        ''' </summary>
        Public Shared Function updateVerweisLinie(ByVal AcadDoc As Document, ByVal TrAct As Transaction, ByVal ModSp As BlockTableRecord, ByVal BlRef As BlockReference, ByVal AttRef As AttributeReference, ByVal UpdateDrawOrder As Boolean) As Boolean
            Try
                ' Uses the same hex handle format that deleteVerweisLinien compares against.
                Dim handleStr As String = Hex(BlRef.Handle.Value)
                Dim tag As String = AttRef.Tag.ToUpper
                ' The old line of this block and tag is removed first, so redrawing never
                ' duplicates lines. This also happens when no new line is drawn.
                deleteVerweisLinien(TrAct, ModSp, BlRef.Handle, tag)
                Dim p2 As Point3d = AttRef.Position
                ' If the attribute lies within 1e-6 of the insertion point, no line is drawn and
                ' the result is still True. setLineAtt relies on this to remove lines to unknown
                ' parents.
                If p2.DistanceTo(BlRef.Position) < 0.000001 Then Return True
                ' The app name is registered before the XData is set on the line.
                HMapValis.VDocument.registerEEDAppNames_ValisDataIndividuell(AcadDoc.Database, TrAct, XDataApp_VerweisLinie)
                ' ModSp may be open for read when the caller passes it in.
                If Not ModSp.IsWriteEnabled Then ModSp.UpgradeOpen()
                Dim ln As New Line(BlRef.Position, p2)
                ln.SetDatabaseDefaults()
                ln.LayerId = BlRef.LayerId
                Dim lnID As ObjectId = ModSp.AppendEntity(ln)
                TrAct.AddNewlyCreatedDBObject(ln, True)
                ' XData layout: app name, block handle in hex, uppercase tag. deleteVerweisLinien
                ' reads values at i + 1 and i + 2 in this order.
                ln.XData = New ResultBuffer(New TypedValue(1001, XDataApp_VerweisLinie), New TypedValue(1000, handleStr), New TypedValue(1000, tag))
                If UpdateDrawOrder Then
                    ' Moving the line to the bottom keeps it drawn behind the blocks.
                    Dim dot As DrawOrderTable = TrAct.GetObject(ModSp.DrawOrderTableId, OpenMode.ForWrite)
                    dot.MoveToBottom(New ObjectIdCollection({lnID}))
                End If
                Return True
            Catch ex As System.Exception
                ' Errors are reported with the block's handle and answered with False.
                TORTERIOMessaging.MessageAdd("Verweislinie konnte nicht gezeichnet werden (Handle &h" & Hex(BlRef.Handle.Value) & ")", "TORTERIO.HMap.HMapVerkDB2.VerkehrObjFunctions.updateVerweisLinie", ex, TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                Return False
            End Try
        End Function

        ''' <summary>Löscht die Verweislinien des Blocks (nur die zum Attribut Tag, wenn angegeben) im Bereich Space.</summary>
        Friend Shared Sub deleteVerweisLinien(ByVal TrAct As Transaction, ByVal Space As BlockTableRecord, ByVal BlHandle As Handle, Optional ByVal Tag As String = "")
            Dim handleStr As String = Hex(BlHandle.Value)
            For Each id As ObjectId In Space
                ' The DXF name is checked on the ObjectId, so only lines are opened.
                If id.IsErased OrElse id.ObjectClass.DxfName <> "LINE" Then Continue For
                Dim ln As Line = TrAct.GetObject(id, OpenMode.ForRead)
                If ln.XData Is Nothing Then Continue For
                Dim a As TypedValue() = ln.XData.AsArray
                For i As Integer = 0 To a.Length - 3
                    ' An empty Tag removes every reference line of the block. The stored tag is
                    ' uppercase, so Tag must be passed uppercase too.
                    If a(i).TypeCode = 1001 AndAlso CStr(a(i).Value) = XDataApp_VerweisLinie AndAlso CStr(a(i + 1).Value) = handleStr AndAlso (Tag = "" OrElse CStr(a(i + 2).Value) = Tag) Then
                        ' Opened for read while scanning; upgraded only for the line that is
                        ' erased.
                        ln.UpgradeOpen()
                        ln.Erase(True)
                        ' One match is enough per line; the scan moves on to the next entity.
                        Exit For
                    End If
                Next
            Next
        End Sub

#End Region

#Region "Aus der Datenbank zeichnen"

        ''' <summary>
        ''' Liest Masten, Betrachtungen und Verkehrszeichen aus der Verkehrsdatenbank und zeichnet sie in den Modellbereich
        ''' (Masten als AL_AL_Mast_allgemein, Betrachtungen als VT_VZ_MASTSICHT, Zeichen mit ihrem Blocknamen; IDs als Attribute,
        ''' Verweislinien zum Elternobjekt). SkipExisting: Objekte, deren ID schon in der Zeichnung ist, werden übergangen.
        ''' SelectResult: die neuen Blöcke werden ausgewählt. Nur Zeichen ab dem Datum Since (wenn angegeben). Rückgabe: Anzahl.
        ''' </summary>
        Public Shared Function getVzFromDB(ByVal SkipExisting As Boolean, ByVal SelectResult As Boolean, ByVal SymbolDir As String, ByVal AppsPath As String, Optional ByVal Since As Date? = Nothing) As Integer
            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim lastMsg As Long = TORTERIOMessaging.MessagesLastID
            Dim count As Integer = 0
            Dim newIDs As New List(Of ObjectId)
            ' All three tables are loaded before the document is locked. If any query fails, the
            ' function returns 0 without drawing anything.
            Dim masts As DataTable = DBConn.getFromDB_MAST(Nothing, False)
            Dim views As DataTable = DBConn.getFromDB("SELECT MS_ID, VS_ID, MS_GEOM2D_X, MS_GEOM2D_Y, MS_ROTATION FROM VERK_MASTSICHT ORDER BY MS_ID")
            Dim signs As DataTable
            If Since.HasValue Then
                ' Only the day of Since is passed, as "yyyy-MM-dd" text bound by position to
                ' :since, so any time of day is dropped.
                signs = DBConn.getFromDB("SELECT * FROM VERK_VZ WHERE VZ_DATUM >= CAST(:since AS DATE) ORDER BY VZ_ID", Since.Value.ToString("yyyy-MM-dd"))
            Else
                signs = DBConn.getFromDB("SELECT * FROM VERK_VZ ORDER BY VZ_ID")
            End If
            If masts Is Nothing OrElse views Is Nothing OrElse signs Is Nothing Then Return 0

            Using docLock As DocumentLock = doc.LockDocument
                Using tr As Transaction = doc.TransactionManager.StartTransaction
                    Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite)
                    ' Existing traffic objects are read once and used for the SkipExisting checks.
                    Dim objs As VerkehrObjects = getObjectsFromDWG(doc, tr, True, False)
                    Dim paths As String() = getSymbolPaths(SymbolDir, AppsPath)
                    ' Positions are stored for every mast and view, even skipped ones, so children
                    ' of parents already in the drawing still get their reference lines.
                    Dim mastPos As New Dictionary(Of String, Point3d)
                    Dim viewPos As New Dictionary(Of String, Point3d)
                    ' Default scale for masts, views and signs without a positive VZ_SCALE.
                    Dim scl As New Scale3d(VerkehrConfig.ScaleVZ)

                    For Each r As DataRow In masts.Rows
                        Dim id As String = r("VS_ID").ToString
                        Dim p As New Point3d(CDbl(r("VS_GEOM2D_X")), CDbl(r("VS_GEOM2D_Y")), 0)
                        mastPos(id) = p
                        ' A mast whose ID is already in the drawing is skipped when SkipExisting
                        ' is set. Its position is still recorded above.
                        If SkipExisting AndAlso objs.getVerkehrObject_ByID(GetType(VerkehrObj_Mast), id, False).Length > 0 Then Continue For
                        ' Masts are always inserted with rotation 0, on the VS_LAYER layer or the
                        ' current layer.
                        Dim br As BlockReference = insertBlock(tr, doc, ms, VerkehrConfig.BlockName_Mast, paths, p, 0, scl, dbLayer(r, "VS_LAYER"))
                        ' If the symbol is not found, insertBlock has already issued a warning;
                        ' the row is skipped and not counted.
                        If br Is Nothing Then Continue For
                        TORTERIOAcTools.BlockRefSetAttValue(tr, br.AttributeCollection, "MAST_ID", id, False, False)
                        newIDs.Add(br.ObjectId) : count += 1
                    Next
                    For Each r As DataRow In views.Rows
                        Dim id As String = r("MS_ID").ToString, mastID As String = r("VS_ID").ToString
                        Dim p As New Point3d(CDbl(r("MS_GEOM2D_X")), CDbl(r("MS_GEOM2D_Y")), 0)
                        viewPos(id) = p
                        If SkipExisting AndAlso objs.getVerkehrObject_ByID(GetType(VerkehrObj_Betrachtung), id, False).Length > 0 Then Continue For
                        ' Views use MS_ROTATION (0 when NULL) and always go on the current layer.
                        Dim br As BlockReference = insertBlock(tr, doc, ms, VerkehrConfig.BlockName_Betrachtung, paths, p, dbDouble(r, "MS_ROTATION"), scl, "")
                        If br Is Nothing Then Continue For
                        TORTERIOAcTools.BlockRefSetAttValue(tr, br.AttributeCollection, "MAST_ID", mastID, False, False)
                        TORTERIOAcTools.BlockRefSetAttValue(tr, br.AttributeCollection, "MASTSICHT_ID", id, False, False)
                        setLineAtt(doc, tr, ms, br, "$BLINSLINE_MAST;*", mastPos, mastID)
                        newIDs.Add(br.ObjectId) : count += 1
                    Next
                    ' Signs are processed last because they need both position dictionaries filled
                    ' by the two loops before.
                    For Each r As DataRow In signs.Rows
                        Dim id As String = r("VZ_ID").ToString
                        If SkipExisting AndAlso objs.getVerkehrObject_ByID(GetType(VerkehrObj_VZ), id, False).Length > 0 Then Continue For
                        Dim p As New Point3d(CDbl(r("VZ_GEOM2D_X")), CDbl(r("VZ_GEOM2D_Y")), 0)
                        ' A VZ_SCALE of 0, NULL or a missing column gives 0 and falls back to the
                        ' default scale; 1.5 gives a uniform scale of 1.5.
                        Dim s As Double = dbDouble(r, "VZ_SCALE")
                        Dim br As BlockReference = insertBlock(tr, doc, ms, r("VZ_BLOCKNAME").ToString, paths, p, dbDouble(r, "VZ_ROTATION"), If(s > 0, New Scale3d(s), scl), dbLayer(r, "VZ_LAYER"))
                        If br Is Nothing Then Continue For
                        Dim mastID As String = r("VS_ID").ToString, sichtID As String = r("MS_ID").ToString
                        TORTERIOAcTools.BlockRefSetAttValue(tr, br.AttributeCollection, "MAST_ID", mastID, False, False)
                        TORTERIOAcTools.BlockRefSetAttValue(tr, br.AttributeCollection, "MASTSICHT_ID", sichtID, False, False)
                        TORTERIOAcTools.BlockRefSetAttValue(tr, br.AttributeCollection, "DB_ID", id, False, False)
                        ' DB_IDSTR carries VZ_IDSTR back, the same value saveToDB writes out.
                        TORTERIOAcTools.BlockRefSetAttValue(tr, br.AttributeCollection, "DB_IDSTR", r("VZ_IDSTR").ToString, False, False)
                        ' Each sign gets two lines, one to its mast and one to its view.
                        setLineAtt(doc, tr, ms, br, "$BLINSLINE_MAST;*", mastPos, mastID)
                        setLineAtt(doc, tr, ms, br, "$BLINSLINE_MASTSICHT;*", viewPos, sichtID)
                        newIDs.Add(br.ObjectId) : count += 1
                    Next
                    tr.Commit()
                End Using
            End Using
            ' Selects only the blocks inserted in this run, and only if there are any.
            If SelectResult AndAlso newIDs.Count > 0 Then doc.Editor.SetImpliedSelection(newIDs.ToArray)
            TORTERIOAcConn.AcSendMessage(vbLf & count.ToString & " Verkehrsobjekte aus der Datenbank gezeichnet", True, False, True)
            If lastMsg < TORTERIOMessaging.MessagesLastID Then TORTERIOMessaging.MessagesShow(lastMsg)
            Return count
        End Function

        Private Shared Function dbDouble(ByVal r As DataRow, ByVal col As String) As Double
            ' A missing column or NULL gives 0, i.e. no rotation or the default scale.
            If Not r.Table.Columns.Contains(col) OrElse IsDBNull(r(col)) Then Return 0
            Return CDbl(r(col))
        End Function
        Private Shared Function dbLayer(ByVal r As DataRow, ByVal col As String) As String
            ' An empty layer name makes insertBlock use the current layer.
            If Not r.Table.Columns.Contains(col) OrElse IsDBNull(r(col)) Then Return ""
            Return r(col).ToString
        End Function

        ''' <summary>Fügt das Symbol BlockName ein (Layer LayerName oder der aktuelle); Nothing, wenn es nicht gefunden wird.</summary>
        Private Shared Function insertBlock(ByVal tr As Transaction, ByVal doc As Document, ByVal ms As BlockTableRecord, ByVal BlockName As String, ByVal Paths As String(),
                                            ByVal Pos As Point3d, ByVal Rot As Double, ByVal Scl As Scale3d, ByVal LayerName As String) As BlockReference
            ' Resolves the block name against the symbol paths in order; an empty result means the
            ' symbol was not found.
            Dim fullName As String = TORTERIOAcTools.BlockNameToFullName(tr, doc, BlockName, Paths, True)
            If String.IsNullOrEmpty(fullName) Then
                ' The warning is attributed to getVzFromDB, the only caller.
                TORTERIOMessaging.MessageAdd("Symbol '" & BlockName & "' nicht gefunden", "TORTERIO.HMap.HMapVerkDB2.VerkehrObjFunctions.getVzFromDB", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                Return Nothing
            End If
            Dim layerID As ObjectId = doc.Database.Clayer
            ' A named layer is resolved through createLayer; otherwise the current layer of the
            ' database is used.
            If LayerName <> "" Then layerID = TORTERIOAcTools.createLayer(tr, doc.Database, LayerName)
            Dim id As ObjectId = TORTERIOAcTools.BlockRefInsert(tr, doc, ms, fullName, Pos, layerID, Scl, Rot, True)
            ' An invalid ObjectId means the insert failed; the caller skips the row.
            If Not id.IsValid Then Return Nothing
            ' Opened for write because the callers set attributes right after.
            Return tr.GetObject(id, OpenMode.ForWrite)
        End Function

        ''' <summary>Setzt das Verweislinien-Attribut auf die Lage des Elternobjekts (ID in Positions) und zeichnet die Linie.</summary>
        Private Shared Sub setLineAtt(ByVal doc As Document, ByVal tr As Transaction, ByVal ms As BlockTableRecord, ByVal br As BlockReference, ByVal TagPattern As String, ByVal Positions As Dictionary(Of String, Point3d), ByVal ParentID As String)
            ' Takes the first attribute whose tag matches the pattern, e.g. "$BLINSLINE_MAST;*".
            Dim att As AttributeReference = TORTERIOAcTools.BlockRefGetAttRefLike(tr, br.AttributeCollection, TagPattern, OpenMode.ForRead)
            ' Blocks without such an attribute get no reference line.
            If att Is Nothing Then Return
            If Not att.IsWriteEnabled Then att.UpgradeOpen()
            Dim p As Point3d
            ' An unknown or empty parent ID places the attribute on the block's insertion point.
            ' updateVerweisLinie then removes any old line and draws none.
            If ParentID <> "" AndAlso Positions.TryGetValue(ParentID, p) Then TORTERIOAcTools.setPositionPoint(att, p) Else TORTERIOAcTools.setPositionPoint(att, br.Position)
            ' Marks the attribute with "X".
            att.TextString = "X"
            ' The draw order is not changed here, unlike calls with UpdateDrawOrder = True.
            updateVerweisLinie(doc, tr, ms, br, att, False)
        End Sub

#End Region

    End Class

End Namespace
