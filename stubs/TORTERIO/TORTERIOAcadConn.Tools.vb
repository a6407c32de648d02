' Replaces the maker's library TORTERIO.TORTERIOAcadConn (not available): only what the plug-in calls.
' This file: TORTERIOAcTools (objects, tables, selections, block references, geometry helpers).
Imports System.Runtime.CompilerServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Namespace TORTERIO.TORTERIOAcadConn

    Public Module TORTERIOAcTools

        Private Const cSource As String = "TORTERIO.TORTERIOAcadConn.TORTERIOAcTools."

#Region "Objects and tables"

        ''' <summary>Opens an object through the transaction (Nothing for an invalid or erased id).</summary>
        Public Function getObjectByObjectID(ByVal tr As Transaction, ByVal id As ObjectId, Optional ByVal mode As OpenMode = OpenMode.ForRead) As DBObject
            If id.IsNull OrElse Not id.IsValid OrElse id.IsErased Then Return Nothing
            Return tr.GetObject(id, mode, False)
        End Function

        Public Function getEntityByObjectID(ByVal tr As Transaction, ByVal id As ObjectId, Optional ByVal mode As OpenMode = OpenMode.ForRead) As Entity
            Return TryCast(getObjectByObjectID(tr, id, mode), Entity)
        End Function

        ''' <summary>Id of a handle given as hex text (COM handles) or as number; Null if not in the drawing.</summary>
        Public Function getObjectIDByHandle(ByVal db As Database, ByVal handleHex As String) As ObjectId
            Return getObjectIDByHandle(db, Convert.ToInt64(handleHex.Trim, 16))
        End Function

        Public Function getObjectIDByHandle(ByVal db As Database, ByVal handleValue As Long) As ObjectId
            Dim id As ObjectId = ObjectId.Null
            If db.TryGetObjectId(New Handle(handleValue), id) Then Return id
            Return ObjectId.Null
        End Function

        Public Function getObjectByHandle(ByVal tr As Transaction, ByVal db As Database, ByVal handleHex As String, Optional ByVal mode As OpenMode = OpenMode.ForRead) As DBObject
            Return getObjectByObjectID(tr, getObjectIDByHandle(db, handleHex), mode)
        End Function

        Public Function getObjectByHandle(ByVal tr As Transaction, ByVal db As Database, ByVal handleValue As Long, Optional ByVal mode As OpenMode = OpenMode.ForRead) As DBObject
            Return getObjectByObjectID(tr, getObjectIDByHandle(db, handleValue), mode)
        End Function

        Public Function getModelSpaceID(ByVal db As Database) As ObjectId
            Return SymbolUtilityServices.GetBlockModelSpaceId(db)
        End Function

        Public Function getModelSpace(ByVal tr As Transaction, ByVal db As Database, Optional ByVal mode As OpenMode = OpenMode.ForRead) As BlockTableRecord
            Return CType(tr.GetObject(getModelSpaceID(db), mode), BlockTableRecord)
        End Function

        ''' <summary>Layer record by name, Nothing if the layer does not exist.</summary>
        Public Function getLayerDef(ByVal tr As Transaction, ByVal db As Database, ByVal layerName As String, Optional ByVal mode As OpenMode = OpenMode.ForRead) As LayerTableRecord
            Dim lt As LayerTable = CType(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)
            If String.IsNullOrEmpty(layerName) OrElse Not lt.Has(layerName) Then Return Nothing
            Return CType(tr.GetObject(lt(layerName), mode), LayerTableRecord)
        End Function

        ''' <summary>Creates a layer if missing (colour index, linetype id or -1 for the default, lineweight in mm
        ''' or LineWeight, description; transparency: every caller passes 0 = none). An existing layer keeps its properties;
        ''' turnOn/thaw switch it on and thaw it.</summary>
        Public Function createLayer(ByVal tr As Transaction, ByVal db As Database, ByVal layerName As String, Optional ByVal colorIndex As Object = 7,
                                    Optional ByVal linetype As Object = -1, Optional ByVal lineweight As Object = 0, Optional ByVal description As String = "",
                                    Optional ByVal turnOn As Boolean = True, Optional ByVal thaw As Boolean = True, Optional ByVal transparency As Object = 0) As ObjectId
            Dim lt As LayerTable = CType(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)
            If lt.Has(layerName) Then
                Dim ltrOld As LayerTableRecord = CType(tr.GetObject(lt(layerName), OpenMode.ForRead), LayerTableRecord)
                If (turnOn AndAlso ltrOld.IsOff) OrElse (thaw AndAlso ltrOld.IsFrozen AndAlso ltrOld.ObjectId <> db.Clayer) Then
                    If Not ltrOld.IsWriteEnabled Then ltrOld.UpgradeOpen()
                    If turnOn Then ltrOld.IsOff = False
                    If thaw AndAlso ltrOld.ObjectId <> db.Clayer Then ltrOld.IsFrozen = False
                End If
                Return ltrOld.ObjectId
            End If
            Dim ltr As New LayerTableRecord()
            ltr.Name = layerName
            Dim aci As Short = 7
            If colorIndex IsNot Nothing AndAlso IsNumeric(colorIndex) Then aci = CShort(colorIndex)
            ltr.Color = Color.FromColorIndex(ColorMethod.ByAci, aci)
            If TypeOf linetype Is ObjectId AndAlso CType(linetype, ObjectId).IsValid Then ltr.LinetypeObjectId = CType(linetype, ObjectId)
            If TypeOf lineweight Is LineWeight Then
                ltr.LineWeight = CType(lineweight, LineWeight)
            ElseIf lineweight IsNot Nothing AndAlso IsNumeric(lineweight) AndAlso CDbl(lineweight) > 0 Then
                ltr.LineWeight = CType(CInt(Math.Round(CDbl(lineweight) * 100)), LineWeight)
            End If
            If Not String.IsNullOrEmpty(description) Then ltr.Description = description
            If Not lt.IsWriteEnabled Then lt.UpgradeOpen()
            Dim id As ObjectId = lt.Add(ltr)
            tr.AddNewlyCreatedDBObject(ltr, True)
            Return id
        End Function

        ''' <summary>Makes a layer current; create: creates it if missing; thaw: switches it on and thaws it.</summary>
        Public Function setActiveLayer(ByVal tr As Transaction, ByVal db As Database, ByVal layerName As String, Optional ByVal create As Boolean = True, Optional ByVal thaw As Boolean = True) As Boolean
            Dim ltr As LayerTableRecord = getLayerDef(tr, db, layerName, OpenMode.ForWrite)
            If ltr Is Nothing Then
                If Not create Then Return False
                ltr = CType(tr.GetObject(createLayer(tr, db, layerName), OpenMode.ForWrite), LayerTableRecord)
            End If
            If thaw Then
                ltr.IsOff = False
                ltr.IsFrozen = False
            End If
            If ltr.IsFrozen Then Return False
            db.Clayer = ltr.ObjectId
            Return True
        End Function

        ''' <summary>Text style id of a text (its own style).</summary>
        Public Function getTextStyleID(ByVal txt As DBText) As ObjectId
            Return txt.TextStyleId
        End Function

        ''' <summary>Block name of a path or name ("C:\x\ABC.dwg" → "ABC").</summary>
        Private Function blockNameOf(ByVal nameOrPath As String) As String
            If nameOrPath Is Nothing Then Return ""
            If nameOrPath.Contains("\") OrElse nameOrPath.Contains("/") OrElse nameOrPath.ToLower.EndsWith(".dwg") OrElse nameOrPath.ToLower.EndsWith(".dxf") Then
                Return IO.Path.GetFileNameWithoutExtension(nameOrPath)
            End If
            Return nameOrPath
        End Function

        Public Function getBlockDef(ByVal tr As Transaction, ByVal db As Database, ByVal blockName As String, Optional ByVal mode As OpenMode = OpenMode.ForRead) As BlockTableRecord
            Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim name As String = blockNameOf(blockName)
            If name = "" OrElse Not bt.Has(name) Then Return Nothing
            Return CType(tr.GetObject(bt(name), mode), BlockTableRecord)
        End Function

        Public Function BlockExistsInDocument(ByVal tr As Transaction, ByVal doc As Document, ByVal blockName As String) As Boolean
            Return getBlockDef(tr, doc.Database, blockName) IsNot Nothing
        End Function

        ''' <summary>Name of the block of a reference. effectiveName asks for the name of the dynamic block a reference came
        ''' from; the host has no dynamic blocks, so it is the block's own name.</summary>
        Public Function getBlockName(ByVal tr As Transaction, ByVal br As BlockReference, Optional ByVal effectiveName As Boolean = False) As String
            If br Is Nothing Then Return ""
            Return CType(tr.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).Name
        End Function

        ''' <summary>Full file name of a block: the first "name.dwg" found in the folders (searchSubDirs: also in their
        ''' subfolders); otherwise the name itself if the block is defined in the drawing; otherwise "".</summary>
        Public Function BlockNameToFullName(ByVal tr As Transaction, ByVal doc As Document, ByVal blockName As String, ByVal folders As IEnumerable(Of String), Optional ByVal searchSubDirs As Boolean = True) As String
            Dim name As String = blockNameOf(blockName)
            If folders IsNot Nothing Then
                For Each folder As String In folders
                    If String.IsNullOrEmpty(folder) OrElse Not IO.Directory.Exists(folder) Then Continue For
                    Dim found() As String = IO.Directory.GetFiles(folder, name & ".dwg", If(searchSubDirs, IO.SearchOption.AllDirectories, IO.SearchOption.TopDirectoryOnly))
                    If found.Length > 0 Then Return found(0)
                Next
            End If
            If BlockExistsInDocument(tr, doc, name) Then Return name
            Return ""
        End Function

#End Region

#Region "Selections"

        ''' <summary>True if the text names all ("", Nothing, "*").</summary>
        Private Function isAll(ByVal filter As String) As Boolean
            Return String.IsNullOrEmpty(filter) OrElse filter.Trim = "*"
        End Function

        ''' <summary>Comma list without empty parts (the plug-in's lists start and end with ",").</summary>
        Private Function cleanList(ByVal names As String) As String
            Return String.Join(",", names.Split(","c).Select(Function(s) s.Trim).Where(Function(s) s <> "").ToArray)
        End Function

        ''' <summary>Selects through the Editor with a SelectionFilter: manual = the user picks (with the prompt),
        ''' otherwise everything that matches. Nothing if nothing was selected.</summary>
        Private Function selectFiltered(ByVal ed As Editor, ByVal values As List(Of TypedValue), ByVal manual As Boolean, ByVal prompt As String) As SelectionSet
            Dim flt As New SelectionFilter(values.ToArray)
            Dim res As PromptSelectionResult
            If manual Then
                Dim opts As New PromptSelectionOptions()
                If Not String.IsNullOrEmpty(prompt) Then opts.MessageForAdding = prompt
                res = ed.GetSelection(opts, flt)
            Else
                res = ed.SelectAll(flt)
            End If
            If res.Status <> PromptStatus.OK Then Return Nothing
            Return res.Value
        End Function

        ''' <summary>Filter values: object types (DXF names, wildcards, comma list), layer filter, model space only.</summary>
        Private Function baseFilter(ByVal objectTypes As String, ByVal layerFilter As String, ByVal modelSpaceOnly As Boolean) As List(Of TypedValue)
            Dim values As New List(Of TypedValue)
            If Not isAll(objectTypes) Then values.Add(New TypedValue(CInt(DxfCode.Start), cleanList(objectTypes)))
            If Not isAll(layerFilter) Then values.Add(New TypedValue(CInt(DxfCode.LayerName), layerFilter))
            If modelSpaceOnly Then values.Add(New TypedValue(CInt(DxfCode.LayoutName), "Model"))
            Return values
        End Function

        ''' <summary>Objects of any type on the layers of the filter. modelSpaceOnly: objects of the model space only.</summary>
        Public Function getSelectionSet(ByVal ed As Editor, Optional ByVal layerFilter As String = "*", Optional ByVal modelSpaceOnly As Boolean = True,
                                        Optional ByVal selectManual As Boolean = False, Optional ByVal prompt As String = "") As SelectionSet
            Return selectFiltered(ed, baseFilter("", layerFilter, modelSpaceOnly), selectManual, prompt)
        End Function

        Public Function getSelectionSet_ByObjectType(ByVal ed As Editor, ByVal objectTypes As String, Optional ByVal layerFilter As String = "*", Optional ByVal modelSpaceOnly As Boolean = True,
                                                     Optional ByVal selectManual As Boolean = False, Optional ByVal prompt As String = "") As SelectionSet
            Return selectFiltered(ed, baseFilter(objectTypes, layerFilter, modelSpaceOnly), selectManual, prompt)
        End Function

        ''' <summary>Block references whose block name matches the (comma) list.</summary>
        <Extension()>
        Public Function getSelectionSet_ByBlockNames(ByVal ed As Editor, ByVal blockNames As String, Optional ByVal layerFilter As String = "*", Optional ByVal modelSpaceOnly As Boolean = True,
                                                     Optional ByVal selectManual As Boolean = False, Optional ByVal prompt As String = "") As SelectionSet
            If blockNames Is Nothing OrElse cleanList(blockNames) = "" Then Return Nothing
            Dim values As List(Of TypedValue) = baseFilter("INSERT", layerFilter, modelSpaceOnly)
            If Not isAll(blockNames) Then values.Add(New TypedValue(CInt(DxfCode.BlockName), cleanList(blockNames)))
            Return selectFiltered(ed, values, selectManual, prompt)
        End Function

        ''' <summary>Objects carrying XData of the application. allSpaces: also objects of paper space.</summary>
        Public Function getSelectionSet_ByEEDAppName(ByVal ed As Editor, ByVal appName As String, Optional ByVal selectManual As Boolean = False,
                                                     Optional ByVal prompt As String = "", Optional ByVal allSpaces As Boolean = False) As SelectionSet
            Dim values As List(Of TypedValue) = baseFilter("", "", Not allSpaces)
            values.Add(New TypedValue(CInt(DxfCode.ExtendedDataRegAppName), appName))
            Return selectFiltered(ed, values, selectManual, prompt)
        End Function

        Public Function getSelectionObjIDs_ByEEDAppName(ByVal ed As Editor, ByVal appName As String) As ObjectIdCollection
            Dim ss As SelectionSet = getSelectionSet_ByEEDAppName(ed, appName, False, "", True)
            If ss Is Nothing Then Return New ObjectIdCollection()
            Return New ObjectIdCollection(ss.GetObjectIds)
        End Function

        ''' <summary>Objects crossing a square of ±eps around a point (WCS).</summary>
        Public Function getSelectionSet_atPoint(ByVal ed As Editor, ByVal pt As Point3d, ByVal eps As Double) As ObjectIdCollection
            Dim d As New Vector3d(eps, eps, 0)
            Dim toUcs As Matrix3d = ed.CurrentUserCoordinateSystem.Inverse
            Dim res As PromptSelectionResult = ed.SelectCrossingWindow((pt - d).TransformBy(toUcs), (pt + d).TransformBy(toUcs))
            If res.Status <> PromptStatus.OK Then Return New ObjectIdCollection()
            Return New ObjectIdCollection(res.Value.GetObjectIds)
        End Function

        ''' <summary>Asks for one curve (closedOnly: a closed one). Nothing on cancel.</summary>
        Public Function selectSingleCurve(ByVal tr As Transaction, ByVal doc As Document, ByVal prompt As String, Optional ByVal mode As OpenMode = OpenMode.ForRead, Optional ByVal closedOnly As Boolean = False) As Curve
            Dim id As ObjectId = selectSingleCurve_asID(tr, doc, prompt, closedOnly)
            If id.IsNull Then Return Nothing
            Return CType(tr.GetObject(id, mode), Curve)
        End Function

        Public Function selectSingleCurve_asID(ByVal tr As Transaction, ByVal doc As Document, ByVal prompt As String, Optional ByVal closedOnly As Boolean = False) As ObjectId
            Dim opts As New PromptEntityOptions(prompt)
            opts.SetRejectMessage(vbLf & "Kein Linienzug.")
            opts.AddAllowedClass(GetType(Curve), False)
            Do
                Dim res As PromptEntityResult = doc.Editor.GetEntity(opts)
                If res.Status <> PromptStatus.OK Then Return ObjectId.Null
                Dim crv As Curve = CType(tr.GetObject(res.ObjectId, OpenMode.ForRead), Curve)
                If Not closedOnly OrElse crv.Closed OrElse samePoint(crv.StartPoint, crv.EndPoint) Then Return res.ObjectId
                doc.Editor.WriteMessage(vbLf & "Linienzug ist nicht geschlossen.")
            Loop
        End Function

        ''' <summary>Curves (lines, arcs, polylines…) the user picks, open or closed: every caller asks for them (islands
        ''' and break lines pass flag7, road-marking lines flag8). The remaining flags are accepted as the callers pass them.</summary>
        Public Function selectMultipleCurves(ByVal tr As Transaction, ByVal doc As Document, ByVal prompt As String, ByVal layerFilter As String, ByVal modelSpaceOnly As Boolean,
                                             ByVal mode As OpenMode, ByVal flag7 As Boolean, ByVal flag8 As Boolean, ByVal flag9 As Boolean, ByVal flag10 As Boolean) As ObjectIdCollection
            Dim ret As New ObjectIdCollection()
            Dim ss As SelectionSet = getSelectionSet_ByObjectType(doc.Editor, "LINE,ARC,CIRCLE,ELLIPSE,SPLINE,LWPOLYLINE,POLYLINE", layerFilter, modelSpaceOnly, flag7 OrElse flag8, prompt)
            If ss Is Nothing Then Return ret
            For Each id As ObjectId In ss.GetObjectIds
                Dim crv As Curve = TryCast(tr.GetObject(id, mode), Curve)
                If crv Is Nothing Then Continue For
                ret.Add(id)
            Next
            Return ret
        End Function

        ''' <summary>Form without a transaction: the user picks curves (prompt), layer filter; closedOnly as above.</summary>
        Public Function selectMultipleCurves(ByVal doc As Document, ByVal prompt As String, ByVal layerFilter As String, ByVal modelSpaceOnly As Boolean, ByVal closedOnly As Boolean,
                                             ByVal flag6 As Boolean, ByVal selectManual As Boolean, ByVal flag8 As Boolean, ByVal flag9 As Boolean) As ObjectIdCollection
            Using tr As Transaction = doc.TransactionManager.StartTransaction()
                Dim ret As ObjectIdCollection = selectMultipleCurves(tr, doc, prompt, layerFilter, modelSpaceOnly, OpenMode.ForRead, selectManual, closedOnly, flag8, flag9)
                tr.Commit()
                Return ret
            End Using
        End Function

        ''' <summary>True if the DXF/.NET class name of the object matches one of the names (wildcards allowed).</summary>
        Private Function classMatches(ByVal obj As DBObject, ByVal typeNames As Object) As Boolean
            Dim names As IEnumerable(Of String)
            If TypeOf typeNames Is String Then names = CStr(typeNames).Split(","c) Else names = CType(typeNames, IEnumerable(Of String))
            Dim rx As String = obj.GetRXClass().Name.ToUpper
            Dim dxf As String = obj.GetRXClass().DxfName.ToUpper
            For Each n As String In names
                Dim p As String = n.Trim.ToUpper
                If p = "" Then Continue For
                If rx Like p OrElse dxf Like p OrElse obj.GetType.FullName.ToUpper Like p OrElse obj.GetType.Name.ToUpper Like p Then Return True
            Next
            Return False
        End Function

        ''' <summary>Asks for one object of the given class(es). askAgain: a wrong pick is reported and asked again
        ''' (else Nothing). pickedPoint gets the pick point.</summary>
        Public Function selectSingle_byGeomName(ByVal tr As Transaction, ByVal doc As Document, ByVal prompt As String, ByVal typeNames As Object, ByVal mode As OpenMode,
                                                Optional ByVal askAgain As Boolean = True, Optional ByRef pickedPoint As Point3d = Nothing) As DBObject
            Do
                Dim res As PromptEntityResult = doc.Editor.GetEntity(New PromptEntityOptions(prompt))
                If res.Status <> PromptStatus.OK Then Return Nothing
                pickedPoint = res.PickedPoint
                Dim obj As DBObject = tr.GetObject(res.ObjectId, mode)
                If classMatches(obj, typeNames) Then Return obj
                If Not askAgain Then Return Nothing
                doc.Editor.WriteMessage(vbLf & "Falscher Objekttyp.")
            Loop
        End Function

        ''' <summary>Asks for an object inside a block/xref (nested pick) of a class matching the filter.</summary>
        Public Function selectSingleNested_byGeomName(ByVal tr As Transaction, ByVal doc As Document, ByVal prompt As String, ByVal typeFilter As String, ByVal mode As OpenMode,
                                                      Optional ByVal keywords As String = "", Optional ByRef pickedPoint As Object = Nothing) As DBObject
            Do
                Dim res As PromptNestedEntityResult = doc.Editor.GetNestedEntity(New PromptNestedEntityOptions(prompt))
                If res.Status <> PromptStatus.OK Then Return Nothing
                pickedPoint = res.PickedPoint
                Dim obj As DBObject = tr.GetObject(res.ObjectId, mode)
                If classMatches(obj, typeFilter) Then Return obj
                doc.Editor.WriteMessage(vbLf & "Falscher Objekttyp.")
            Loop
        End Function

        ''' <summary>Asks for one block reference whose name is in the (comma) list; a wrong pick is asked again.</summary>
        Public Function selectSingle_byBlockNames(ByVal tr As Transaction, ByVal doc As Document, ByVal blockNames As String, ByVal prompt As String, Optional ByVal mode As OpenMode = OpenMode.ForRead) As BlockReference
            Dim opts As New PromptEntityOptions(prompt)
            opts.SetRejectMessage(vbLf & "Kein Block.")
            opts.AddAllowedClass(GetType(BlockReference), True)
            Dim patterns() As String = cleanList(If(blockNames, "*")).ToUpper.Split(","c)
            Do
                Dim res As PromptEntityResult = doc.Editor.GetEntity(opts)
                If res.Status <> PromptStatus.OK Then Return Nothing
                Dim br As BlockReference = CType(tr.GetObject(res.ObjectId, mode), BlockReference)
                Dim n As String = getBlockName(tr, br, True).ToUpper
                If patterns.Any(Function(p) n Like p) Then Return br
                doc.Editor.WriteMessage(vbLf & "Block '" & n & "' ist nicht zulässig.")
            Loop
        End Function

        ''' <summary>Block references in model space inside a boundary curve, with block name and layer matching the
        ''' patterns and all attribute conditions ("TAG;VALUE", value pattern) met.</summary>
        Public Function selectBlockRefsByArea(ByVal doc As Document, ByVal tr As Transaction, ByVal boundary As Curve, ByVal blockName As String, ByVal layerName As String, ByVal attValues() As String) As ObjectIdCollection
            Dim ret As New ObjectIdCollection()
            Dim ss As SelectionSet = getSelectionSet_ByObjectType(doc.Editor, "INSERT", If(String.IsNullOrEmpty(layerName), "*", layerName), True, False, "")
            If ss Is Nothing Then Return ret
            Dim poly As List(Of Point2d) = curveToPolygon(boundary)
            For Each id As ObjectId In ss.GetObjectIds
                Dim br As BlockReference = CType(tr.GetObject(id, OpenMode.ForRead), BlockReference)
                If Not isAll(blockName) AndAlso Not getBlockName(tr, br, True).ToUpper Like blockName.ToUpper Then Continue For
                If Not pointInPolygon(New Point2d(br.Position.X, br.Position.Y), poly) Then Continue For
                Dim ok As Boolean = True
                If attValues IsNot Nothing Then
                    For Each cond As String In attValues
                        Dim parts() As String = cond.Split(";"c)
                        If parts(0).Trim = "" Then Continue For
                        Dim v As String = BlockRefGetAttValue(tr, br.AttributeCollection, parts(0).Trim)
                        Dim want As String = If(parts.Length > 1, parts(1).Trim, "")
                        If Not v.ToUpper Like want.ToUpper Then ok = False : Exit For
                    Next
                End If
                If ok Then ret.Add(id)
            Next
            Return ret
        End Function

        ''' <summary>Polygon of a curve in XY (arcs in steps of at most 5°).</summary>
        Friend Function curveToPolygon(ByVal crv As Curve) As List(Of Point2d)
            Dim pts As New List(Of Point2d)
            For Each p As Point3d In TORTERIOCurveSegmented.CurveToPoints_SegArcsOnly(crv, 0, 0)
                pts.Add(New Point2d(p.X, p.Y))
            Next
            Return pts
        End Function

        Friend Function pointInPolygon(ByVal p As Point2d, ByVal poly As List(Of Point2d)) As Boolean
            Dim inside As Boolean = False
            Dim j As Integer = poly.Count - 1
            For i As Integer = 0 To poly.Count - 1
                If ((poly(i).Y > p.Y) <> (poly(j).Y > p.Y)) AndAlso
                   (p.X < (poly(j).X - poly(i).X) * (p.Y - poly(i).Y) / (poly(j).Y - poly(i).Y) + poly(i).X) Then inside = Not inside
                j = i
            Next
            Return inside
        End Function

        Public Sub setObjectHighlight(ByVal tr As Transaction, ByVal id As ObjectId, ByVal highlight As Boolean)
            setObjectHighlight(CType(tr.GetObject(id, OpenMode.ForRead), Entity), highlight)
        End Sub

        Public Sub setObjectHighlight(ByVal ent As Entity, ByVal highlight As Boolean)
            If ent Is Nothing Then Return
            If highlight Then ent.Highlight() Else ent.Unhighlight()
        End Sub

        ''' <summary>Moves objects to the bottom or the top of the draw order of their space (the plug-in's wipeout symbols:
        ''' False, True = to the top).</summary>
        Public Sub setObjectDrawOrder(ByVal doc As Document, ByVal spaceId As ObjectId, ByVal ids As ObjectIdCollection, ByVal toBottom As Boolean, ByVal toTop As Boolean)
            If ids Is Nothing OrElse ids.Count = 0 OrElse Not (toTop OrElse toBottom) Then Return
            Using lk As DocumentLock = doc.LockDocument()
                Using tr As Transaction = doc.TransactionManager.StartTransaction()
                    Dim space As BlockTableRecord = CType(tr.GetObject(spaceId, OpenMode.ForRead), BlockTableRecord)
                    Dim dot As DrawOrderTable = CType(tr.GetObject(space.DrawOrderTableId, OpenMode.ForWrite), DrawOrderTable)
                    If toTop Then dot.MoveToTop(ids) Else dot.MoveToBottom(ids)
                    tr.Commit()
                End Using
            End Using
        End Sub

        Public Sub setObjectDrawOrder(ByVal doc As Document, ByVal id As ObjectId)
            Dim ownerId As ObjectId
            Using tr As Transaction = doc.TransactionManager.StartTransaction()
                ownerId = tr.GetObject(id, OpenMode.ForRead).OwnerId
                tr.Commit()
            End Using
            setObjectDrawOrder(doc, ownerId, New ObjectIdCollection({id}), True, False)
        End Sub

#End Region

#Region "Block references and attributes"

        ''' <summary>Text of the first attribute with the tag (case-insensitive); "" if there is none.</summary>
        Public Function BlockRefGetAttValue(ByVal tr As Transaction, ByVal atts As AttributeCollection, ByVal tag As String) As String
            Dim ar As AttributeReference = BlockRefGetAttRefLike(tr, atts, tag, OpenMode.ForRead)
            If ar Is Nothing Then Return ""
            Return ar.TextString
        End Function

        ''' <summary>Writes the text into every attribute with the tag; True if one was found. The two trailing flags
        ''' are accepted as the callers pass them.</summary>
        Public Function BlockRefSetAttValue(ByVal tr As Transaction, ByVal atts As AttributeCollection, ByVal tag As String, ByVal value As String,
                                            Optional ByVal flag5 As Boolean = False, Optional ByVal flag6 As Boolean = False) As Boolean
            Dim found As Boolean = False
            For Each id As ObjectId In atts
                If id.IsErased Then Continue For
                Dim ar As AttributeReference = CType(tr.GetObject(id, OpenMode.ForRead), AttributeReference)
                If String.Compare(ar.Tag, tag, True) = 0 Then
                    If Not ar.IsWriteEnabled Then ar.UpgradeOpen()
                    ar.TextString = If(value, "")
                    found = True
                End If
            Next
            Return found
        End Function

        ''' <summary>First attribute whose tag matches the pattern (VB Like, case-insensitive).</summary>
        Public Function BlockRefGetAttRefLike(ByVal tr As Transaction, ByVal atts As AttributeCollection, ByVal tagPattern As String, Optional ByVal mode As OpenMode = OpenMode.ForRead) As AttributeReference
            For Each id As ObjectId In atts
                If id.IsErased Then Continue For
                Dim ar As AttributeReference = CType(tr.GetObject(id, OpenMode.ForRead), AttributeReference)
                If ar.Tag.ToUpper Like tagPattern.ToUpper Then
                    If mode = OpenMode.ForWrite AndAlso Not ar.IsWriteEnabled Then ar.UpgradeOpen()
                    Return ar
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Attribute definition with the tag in the block definition of a reference.</summary>
        Public Function BlockRefGetAttDef(ByVal tr As Transaction, ByVal blockRefId As ObjectId, ByVal tag As String) As AttributeDefinition
            Dim br As BlockReference = CType(tr.GetObject(blockRefId, OpenMode.ForRead), BlockReference)
            Dim btr As BlockTableRecord = CType(tr.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
            For Each id As ObjectId In btr
                Dim ad As AttributeDefinition = TryCast(tr.GetObject(id, OpenMode.ForRead), AttributeDefinition)
                If ad IsNot Nothing AndAlso String.Compare(ad.Tag, tag, True) = 0 Then Return ad
            Next
            Return Nothing
        End Function

        ''' <summary>Applies a transformation to a block reference and its attributes.</summary>
        Private Sub transformBlockRef(ByVal br As BlockReference, ByVal m As Matrix3d)
            If Not br.IsWriteEnabled Then br.UpgradeOpen()
            br.TransformBy(m)
        End Sub

        ''' <summary>Moves a block reference (with its attributes) to a new insertion point.</summary>
        Public Sub BlockRefMove(ByVal tr As Transaction, ByVal br As BlockReference, ByVal newPosition As Point3d)
            transformBlockRef(br, Matrix3d.Displacement(newPosition - br.Position))
        End Sub

        ''' <summary>Sets a uniform scale (X of the current factors) about the insertion point, attributes included.</summary>
        Public Sub BlockRefScale(ByVal tr As Transaction, ByVal br As BlockReference, ByVal scale As Double)
            If scale = 0 OrElse br.ScaleFactors.X = 0 Then Return
            transformBlockRef(br, Matrix3d.Scaling(scale / Math.Abs(br.ScaleFactors.X), br.Position))
        End Sub

        ''' <summary>Turns a block reference (with its attributes) about its insertion point to an absolute angle (radians).</summary>
        Public Sub BlockRefRotation(ByVal tr As Transaction, ByVal br As BlockReference, ByVal angle As Double)
            transformBlockRef(br, Matrix3d.Rotation(angle - br.Rotation, br.Normal, br.Position))
        End Sub

        ''' <summary>Inserts a block reference into a space: the block is taken from the drawing or, for a file name
        ''' (.dwg/.dxf), loaded from the file when the drawing lacks it. withAttributes: the attributes of the
        ''' definition are added with their default texts. scale: a number or a Scale3d. Layer Null = current layer.
        ''' Errors are reported with the given message type; the result is then ObjectId.Null.</summary>
        Public Function BlockRefInsert(ByVal tr As Transaction, ByVal space As BlockTableRecord, ByVal blockName As String, ByVal position As Point3d, ByVal layerId As ObjectId,
                                       ByVal scale As Object, ByVal rotation As Double, Optional ByVal withAttributes As Boolean = True,
                                       Optional ByVal msgType As MsgTypes = MsgTypes.Fehler) As ObjectId
            Try
                Dim db As Database = space.Database
                Dim name As String = blockNameOf(blockName)
                Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                If Not bt.Has(name) Then
                    If name = blockName OrElse Not IO.File.Exists(blockName) Then
                        MessageAdd("Block '" & blockName & "' nicht vorhanden", cSource & "BlockRefInsert", Nothing, msgType)
                        Return ObjectId.Null
                    End If
                    Using src As New Database(False, True)
                        If blockName.ToLower.EndsWith(".dxf") Then
                            src.DxfIn(blockName, Nothing)
                        Else
                            src.ReadDwgFile(blockName, FileOpenMode.OpenForReadAndAllShare, True, "")
                        End If
                        db.Insert(name, src, True)
                    End Using
                End If
                Dim btrId As ObjectId = bt(name)
                Dim sc As Scale3d
                If TypeOf scale Is Scale3d Then
                    sc = CType(scale, Scale3d)
                ElseIf scale Is Nothing OrElse CDbl(scale) = 0 Then
                    sc = New Scale3d(1)
                Else
                    sc = New Scale3d(CDbl(scale))
                End If
                Dim br As New BlockReference(position, btrId)
                br.SetDatabaseDefaults(db)
                br.ScaleFactors = sc
                br.Rotation = rotation
                If Not layerId.IsNull Then br.LayerId = layerId
                If Not space.IsWriteEnabled Then space.UpgradeOpen()
                Dim id As ObjectId = space.AppendEntity(br)
                tr.AddNewlyCreatedDBObject(br, True)
                Dim btr As BlockTableRecord = CType(tr.GetObject(btrId, OpenMode.ForRead), BlockTableRecord)
                If withAttributes AndAlso btr.HasAttributeDefinitions Then
                    For Each entId As ObjectId In btr
                        Dim ad As AttributeDefinition = TryCast(tr.GetObject(entId, OpenMode.ForRead), AttributeDefinition)
                        If ad Is Nothing OrElse ad.Constant Then Continue For
                        Dim ar As New AttributeReference()
                        ar.SetAttributeFromBlock(ad, br.BlockTransform)
                        ar.TextString = ad.TextString
                        If Not layerId.IsNull AndAlso ad.Layer = "0" Then ar.LayerId = layerId
                        br.AttributeCollection.AppendAttribute(ar)
                        tr.AddNewlyCreatedDBObject(ar, True)
                    Next
                End If
                Return id
            Catch ex As Exception
                MessageAdd("Fehler beim Einfügen von Block '" & blockName & "'", cSource & "BlockRefInsert", ex, msgType)
                Return ObjectId.Null
            End Try
        End Function

        ''' <summary>The same, with the document (the form the palette code uses).</summary>
        Public Function BlockRefInsert(ByVal tr As Transaction, ByVal doc As Document, ByVal space As BlockTableRecord, ByVal blockName As String, ByVal position As Point3d, ByVal layerId As ObjectId,
                                       ByVal scale As Object, ByVal rotation As Double, Optional ByVal withAttributes As Boolean = True,
                                       Optional ByVal msgType As MsgTypes = MsgTypes.Fehler) As ObjectId
            Return BlockRefInsert(tr, space, blockName, position, layerId, scale, rotation, withAttributes, msgType)
        End Function

#End Region

#Region "Geometry"

        ''' <summary>True if two points coincide (1e-9).</summary>
        Friend Function samePoint(ByVal a As Point3d, ByVal b As Point3d) As Boolean
            Return a.DistanceTo(b) <= 0.000000001
        End Function

        ''' <summary>Angle of the direction p1→p2 in the XY plane, 0…2π.</summary>
        Public Function getAngle(ByVal p1 As Point3d, ByVal p2 As Point3d) As Double
            Return getAngle(New Point2d(p1.X, p1.Y), New Point2d(p2.X, p2.Y))
        End Function

        Public Function getAngle(ByVal p1 As Point2d, ByVal p2 As Point2d) As Double
            Return (p2 - p1).Angle
        End Function

        ''' <summary>The same for COM points (x, y[, z] arrays).</summary>
        Public Function getAngle(ByVal p1 As Double(), ByVal p2 As Double()) As Double
            Return getAngle(New Point2d(p1(0), p1(1)), New Point2d(p2(0), p2(1)))
        End Function

        ''' <summary>Point at a distance and angle (radians, XY plane) from a point; Z kept.</summary>
        Public Function getPolarPoint(ByVal pt As Point3d, ByVal dist As Double, ByVal angle As Double) As Point3d
            Return New Point3d(pt.X + dist * Math.Cos(angle), pt.Y + dist * Math.Sin(angle), pt.Z)
        End Function

        Public Function getPolarPoint(ByVal pt As Point2d, ByVal dist As Double, ByVal angle As Double) As Point2d
            Return New Point2d(pt.X + dist * Math.Cos(angle), pt.Y + dist * Math.Sin(angle))
        End Function

        ''' <summary>Z of the plane through three points at the X/Y of the target.</summary>
        Public Function TORTERIOMath_ZfromPlane(ByVal p1 As Point3d, ByVal p2 As Point3d, ByVal p3 As Point3d, ByVal target As Point3d) As Double
            Dim n As Vector3d = (p2 - p1).CrossProduct(p3 - p1)
            If Math.Abs(n.Z) < 0.000000001 Then Return p1.Z
            Return p1.Z - (n.X * (target.X - p1.X) + n.Y * (target.Y - p1.Y)) / n.Z
        End Function

        Public Function getIntersectPoints(ByVal ent1 As Entity, ByVal ent2 As Entity, Optional ByVal mode As Intersect = Intersect.OnBothOperands, Optional ByVal projectionPlane As Plane = Nothing) As Point3dCollection
            Dim pts As New Point3dCollection()
            If projectionPlane Is Nothing Then
                ent1.IntersectWith(ent2, mode, pts, IntPtr.Zero, IntPtr.Zero)
            Else
                ent1.IntersectWith(ent2, mode, projectionPlane, pts, IntPtr.Zero, IntPtr.Zero)
            End If
            Return pts
        End Function

        Public Function getNearestPointInCollection(ByVal pt As Point3d, ByVal pts As Point3dCollection) As Point3d
            Dim best As Point3d = pt
            Dim bestDist As Double = Double.MaxValue
            For Each p As Point3d In pts
                If p.DistanceTo(pt) < bestDist Then bestDist = p.DistanceTo(pt) : best = p
            Next
            Return best
        End Function

        Public Function CurveLength(ByVal crv As Curve) As Double
            Return crv.GetDistanceAtParameter(crv.EndParam) - crv.GetDistanceAtParameter(crv.StartParam)
        End Function

        ''' <summary>Direction angle (radians, XY) of a curve at the point of the curve nearest to a point.</summary>
        Public Function CurvePointAngle(ByVal crv As Curve, ByVal pt As Point3d) As Double
            Dim onCurve As Point3d = crv.GetClosestPointTo(pt, False)
            Dim v As Vector3d = crv.GetFirstDerivative(onCurve)
            Return getAngle(Point3d.Origin, Point3d.Origin + v)
        End Function

        ''' <summary>Copy of a curve projected onto the XY plane.</summary>
        Public Function CurveProject(ByVal ent As Entity) As Curve
            Return CType(ent, Curve).GetOrthoProjectedCurve(New Plane(Point3d.Origin, Vector3d.ZAxis))
        End Function

        ''' <summary>Points along a curve every dist from its start; withEnd adds the end point. The last flag is
        ''' accepted as the callers pass it.</summary>
        Public Function CurveToPoints(ByVal tr As Transaction, ByVal curveId As ObjectId, ByVal dist As Double, Optional ByVal withEnd As Boolean = True, Optional ByVal flag5 As Boolean = False) As Point3dCollection
            Dim crv As Curve = CType(tr.GetObject(curveId, OpenMode.ForRead), Curve)
            Dim pts As New Point3dCollection()
            Dim len As Double = CurveLength(crv)
            If dist <= 0 Then dist = len
            Dim s As Double = 0
            Do While s < len - 0.000001
                pts.Add(crv.GetPointAtDist(s))
                s += dist
            Loop
            If withEnd OrElse pts.Count = 0 Then pts.Add(crv.EndPoint)
            Return pts
        End Function

        ''' <summary>Sets the length of a line, keeping start point and direction.</summary>
        Public Sub LineSetLength(ByVal ln As Line, ByVal length As Double)
            If Not ln.IsWriteEnabled Then ln.UpgradeOpen()
            ln.EndPoint = ln.StartPoint + (ln.EndPoint - ln.StartPoint).GetNormal * length
        End Sub

        ''' <summary>Pieces of a curve split at points (points within tol of start/end or of each other are skipped).
        ''' The pieces are not added to the drawing.</summary>
        Public Function getSplitCurves(ByVal tr As Transaction, ByVal doc As Document, ByVal crv As Curve, ByVal pts As Point3dCollection, ByVal tol As Double) As DBObjectCollection
            Dim dists As New List(Of Double)
            Dim len As Double = CurveLength(crv)
            For Each p As Point3d In pts
                Dim d As Double = crv.GetDistAtPoint(crv.GetClosestPointTo(p, False))
                If d > tol AndAlso d < len - tol AndAlso Not dists.Any(Function(x) Math.Abs(x - d) <= tol) Then dists.Add(d)
            Next
            dists.Sort()
            Dim splitPts As New Point3dCollection()
            For Each d As Double In dists
                splitPts.Add(crv.GetPointAtDist(d))
            Next
            If splitPts.Count = 0 Then
                Dim one As New DBObjectCollection()
                one.Add(CType(crv.Clone(), DBObject))
                Return one
            End If
            Return crv.GetSplitCurves(splitPts)
        End Function

        ''' <summary>Text position: the insertion point for left/base texts, otherwise the alignment point; MText: location.</summary>
        Public Function getTextPositionPoint(ByVal ent As Entity) As Point3d
            If TypeOf ent Is MText Then Return CType(ent, MText).Location
            Dim txt As DBText = CType(ent, DBText)
            If txt.HorizontalMode = TextHorizontalMode.TextLeft AndAlso txt.VerticalMode = TextVerticalMode.TextBase Then Return txt.Position
            Return txt.AlignmentPoint
        End Function

        Public Function getTextPositionPoint2(ByVal ent As Entity) As Point3d
            Return getTextPositionPoint(ent)
        End Function

        ''' <summary>Moves a text so that its position point (see getTextPositionPoint) is at pt.</summary>
        Public Sub setPositionPoint(ByVal ent As Entity, ByVal pt As Point3d)
            If Not ent.IsWriteEnabled Then ent.UpgradeOpen()
            If TypeOf ent Is MText Then
                CType(ent, MText).Location = pt
                Return
            End If
            Dim txt As DBText = CType(ent, DBText)
            If txt.HorizontalMode = TextHorizontalMode.TextLeft AndAlso txt.VerticalMode = TextVerticalMode.TextBase Then
                txt.Position = pt
            Else
                txt.AlignmentPoint = pt
                If txt.Database IsNot Nothing Then txt.AdjustAlignment(txt.Database)
            End If
        End Sub

        Public Sub getObjectExtents(ByVal ent As Entity, ByRef minPoint As Point3d, ByRef maxPoint As Point3d)
            Dim ext As Extents3d = ent.GeometricExtents
            minPoint = ext.MinPoint
            maxPoint = ext.MaxPoint
        End Sub

        ''' <summary>Offset copies of a COM entity (its Offset method); the new COM entities.</summary>
        Public Function OffsetCOM(ByVal acadEntity As Object, ByVal dist As Double) As Array
            Return CType(acadEntity.Offset(dist), Array)
        End Function

#End Region

#Region "Coordinates and prompts"

        Public Function getWcsPoint(ByVal doc As Document, ByVal ucsPoint As Point3d) As Point3d
            Return ucsPoint.TransformBy(doc.Editor.CurrentUserCoordinateSystem)
        End Function

        Public Function getUcsPoint(ByVal doc As Document, ByVal wcsPoint As Point3d) As Point3d
            Return wcsPoint.TransformBy(doc.Editor.CurrentUserCoordinateSystem.Inverse)
        End Function

        ''' <summary>Asks for a point (UCS, as the editor returns it). ok/return: True if a point was given.
        ''' allowNone: Enter is accepted (ok False). The numeric flag is accepted as the callers pass it.</summary>
        Public Function getPoint(ByVal ed As Editor, ByVal prompt As String, ByRef pt As Point3d, Optional ByRef ok As Boolean = False,
                                 Optional ByVal flag5 As Integer = -1, Optional ByVal allowNone As Boolean = False) As Boolean
            Dim opts As New PromptPointOptions(prompt)
            opts.AllowNone = allowNone
            Dim res As PromptPointResult = ed.GetPoint(opts)
            ok = res.Status = PromptStatus.OK
            If ok Then pt = res.Value
            Return ok
        End Function

        ''' <summary>Asks for a distance (default value used when ≥ 0); True if a value was given.</summary>
        Public Function getDistance(ByVal ed As Editor, ByVal prompt As String, ByVal defaultValue As Double, ByVal allowNegative As Boolean, ByVal allowZero As Boolean, ByRef result As Double) As Boolean
            Dim opts As New PromptDistanceOptions(prompt)
            opts.AllowNegative = allowNegative
            opts.AllowZero = allowZero
            If defaultValue >= 0 Then
                opts.DefaultValue = defaultValue
                opts.UseDefaultValue = True
            End If
            Dim res As PromptDoubleResult = ed.GetDistance(opts)
            If res.Status <> PromptStatus.OK Then Return False
            result = res.Value
            Return True
        End Function

        ''' <summary>Asks for an angle (radians), shown from the base point if useBasePoint; on cancel the default (≥ 0) or 0.</summary>
        Public Function getRotAngle(ByVal ed As Editor, ByVal prompt As String, ByVal basePoint As Point3d, ByVal useBasePoint As Boolean, ByVal defaultValue As Double) As Double
            Dim opts As New PromptAngleOptions(prompt)
            opts.UseBasePoint = useBasePoint
            opts.BasePoint = basePoint
            If defaultValue >= 0 Then
                opts.DefaultValue = defaultValue
                opts.UseDefaultValue = True
            End If
            Dim res As PromptDoubleResult = ed.GetAngle(opts)
            If res.Status = PromptStatus.OK Then Return res.Value
            Return Math.Max(0, defaultValue)
        End Function

#End Region

#Region "XData listing"

        ''' <summary>Lists the XData of picked objects on the command line (application name, group codes, values)
        ''' until the user presses Enter.</summary>
        Public Sub TORTERIO_XDList(ByVal doc As Document)
            If doc Is Nothing Then Return
            Dim ed As Editor = doc.Editor
            Do
                Dim opts As New PromptEntityOptions(vbLf & "Objekt für XData-Liste wählen: ")
                opts.AllowNone = True
                Dim res As PromptEntityResult = ed.GetEntity(opts)
                If res.Status <> PromptStatus.OK Then Exit Do
                Using tr As Transaction = doc.TransactionManager.StartTransaction()
                    Dim obj As DBObject = tr.GetObject(res.ObjectId, OpenMode.ForRead)
                    ed.WriteMessage(vbLf & obj.GetRXClass().DxfName & " &h" & obj.Handle.ToString)
                    Dim rb As ResultBuffer = obj.XData
                    If rb Is Nothing Then
                        ed.WriteMessage(vbLf & "  keine XData")
                    Else
                        For Each tv As TypedValue In rb.AsArray
                            If tv.TypeCode = CInt(DxfCode.ExtendedDataRegAppName) Then
                                ed.WriteMessage(vbLf & "  [" & CStr(tv.Value) & "]")
                            Else
                                ed.WriteMessage(vbLf & "    " & tv.TypeCode.ToString & ": " & Convert.ToString(tv.Value, Globalization.CultureInfo.InvariantCulture))
                            End If
                        Next
                        rb.Dispose()
                    End If
                    tr.Commit()
                End Using
            Loop
        End Sub

#End Region

    End Module

    ''' <summary>Result of an insert: the new block reference's id (IsValid when the insert worked).</summary>
    Public Structure RetCode
        Private ReadOnly pId As ObjectId
        Public Sub New(ByVal id As ObjectId)
            pId = id
        End Sub
        Public ReadOnly Property IsValid As Boolean
            Get
                Return pId.IsValid
            End Get
        End Property
        Public Shared Widening Operator CType(ByVal id As ObjectId) As RetCode
            Return New RetCode(id)
        End Operator
    End Structure

End Namespace
