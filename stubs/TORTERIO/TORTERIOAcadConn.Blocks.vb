' Replaces the maker's library TORTERIO.TORTERIOAcadConn (not available): only what the plug-in calls.
' This file: previews (drawing thumbnail, block icon), block definition update, layouts.
Imports System.Drawing
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Namespace TORTERIO.TORTERIOAcadConn

    ''' <summary>Draws the entities of a block table record into a bitmap (lines, curves, texts, points, nested blocks).</summary>
    Friend NotInheritable Class AcPreviewRenderer
        Private Sub New()
        End Sub

        Private Class Shape
            Public Pts As New List(Of Point3d)
            Public Text As String
            Public TextHeight As Double
        End Class

        Private Shared Sub collect(ByVal tr As Transaction, ByVal btr As BlockTableRecord, ByVal m As Matrix3d, ByVal depth As Integer, ByVal shapes As List(Of Shape))
            If depth > 8 Then Return
            For Each id As ObjectId In btr
                Dim ent As Entity = TryCast(tr.GetObject(id, OpenMode.ForRead), Entity)
                If ent Is Nothing OrElse Not ent.Visible OrElse TypeOf ent Is AttributeDefinition Then Continue For
                If TypeOf ent Is BlockReference Then
                    Dim br As BlockReference = CType(ent, BlockReference)
                    collect(tr, CType(tr.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord), m * br.BlockTransform, depth + 1, shapes)
                    For Each attId As ObjectId In br.AttributeCollection
                        Dim ar As AttributeReference = CType(tr.GetObject(attId, OpenMode.ForRead), AttributeReference)
                        If Not ar.Invisible Then shapes.Add(New Shape With {.Text = ar.TextString, .TextHeight = ar.Height, .Pts = New List(Of Point3d) From {ar.Position.TransformBy(m)}})
                    Next
                ElseIf TypeOf ent Is DBText Then
                    Dim t As DBText = CType(ent, DBText)
                    shapes.Add(New Shape With {.Text = t.TextString, .TextHeight = t.Height, .Pts = New List(Of Point3d) From {t.Position.TransformBy(m)}})
                ElseIf TypeOf ent Is MText Then
                    Dim t As MText = CType(ent, MText)
                    shapes.Add(New Shape With {.Text = t.Text, .TextHeight = t.TextHeight, .Pts = New List(Of Point3d) From {t.Location.TransformBy(m)}})
                ElseIf TypeOf ent Is DBPoint Then
                    Dim p As Point3d = CType(ent, DBPoint).Position.TransformBy(m)
                    shapes.Add(New Shape With {.Pts = New List(Of Point3d) From {p}})
                ElseIf TypeOf ent Is Curve Then
                    Dim s As New Shape()
                    For Each p As Point3d In TORTERIOCurveSegmented.CurveToPoints_SegArcsOnly(CType(ent, Curve), 0, 0)
                        s.Pts.Add(p.TransformBy(m))
                    Next
                    If CType(ent, Curve).Closed AndAlso s.Pts.Count > 0 Then s.Pts.Add(s.Pts(0))
                    shapes.Add(s)
                End If
            Next
        End Sub

        ''' <summary>Bitmap of the entities, fitted into the size with a small margin; Nothing if there is nothing to draw.</summary>
        Friend Shared Function render(ByVal tr As Transaction, ByVal btr As BlockTableRecord, ByVal size As Size, ByVal background As Color) As Bitmap
            Dim shapes As New List(Of Shape)
            collect(tr, btr, Matrix3d.Identity, 0, shapes)
            Dim all As List(Of Point3d) = shapes.SelectMany(Function(s) s.Pts).ToList
            If all.Count = 0 Then Return Nothing
            Dim minX As Double = all.Min(Function(p) p.X), maxX As Double = all.Max(Function(p) p.X)
            Dim minY As Double = all.Min(Function(p) p.Y), maxY As Double = all.Max(Function(p) p.Y)
            Dim w As Double = Math.Max(maxX - minX, 0.000001), h As Double = Math.Max(maxY - minY, 0.000001)
            Dim margin As Integer = Math.Max(1, CInt(Math.Min(size.Width, size.Height) * 0.05))
            Dim f As Double = Math.Min((size.Width - 2 * margin) / w, (size.Height - 2 * margin) / h)
            Dim ox As Double = (size.Width - w * f) / 2, oy As Double = (size.Height - h * f) / 2
            Dim toPx = Function(p As Point3d) New PointF(CSng(ox + (p.X - minX) * f), CSng(size.Height - oy - (p.Y - minY) * f))
            Dim bmp As New Bitmap(size.Width, size.Height)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(background)
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Dim fore As Color = If(background.GetBrightness > 0.5, Color.Black, Color.White)
                Using pen As New Pen(fore, 1), br As New SolidBrush(fore)
                    For Each s As Shape In shapes
                        If s.Text IsNot Nothing Then
                            Dim px As Single = CSng(Math.Max(1, s.TextHeight * f))
                            If px >= 3 Then
                                Using font As New Font(FontFamily.GenericSansSerif, px, GraphicsUnit.Pixel)
                                    Dim pt As PointF = toPx(s.Pts(0))
                                    g.DrawString(s.Text, font, br, pt.X, pt.Y - px)
                                End Using
                            End If
                        ElseIf s.Pts.Count = 1 Then
                            Dim pt As PointF = toPx(s.Pts(0))
                            g.DrawLine(pen, pt.X - 2, pt.Y, pt.X + 2, pt.Y)
                            g.DrawLine(pen, pt.X, pt.Y - 2, pt.X, pt.Y + 2)
                        ElseIf s.Pts.Count > 1 Then
                            g.DrawLines(pen, s.Pts.Select(toPx).ToArray)
                        End If
                    Next
                End Using
            End Using
            Return bmp
        End Function
    End Class

    ''' <summary>Preview image of a drawing file.</summary>
    Public NotInheritable Class TORTERIOAcadDwgThumbNail
        Private Sub New()
        End Sub

        ''' <summary>The model space of a drawing file (.dwg/.dxf) drawn into a bitmap of the size of the control
        ''' with the handle (128×128 without one). background: ARGB colour, 0 = white. Nothing if unreadable.</summary>
        Public Shared Function getThumbNail(ByVal fileName As String, ByVal controlHandle As IntPtr, ByVal background As Integer) As Image
            If String.IsNullOrEmpty(fileName) OrElse Not IO.File.Exists(fileName) Then Return Nothing
            Dim size As New Size(128, 128)
            Dim ctl As System.Windows.Forms.Control = If(controlHandle = IntPtr.Zero, Nothing, System.Windows.Forms.Control.FromHandle(controlHandle))
            If ctl IsNot Nothing AndAlso ctl.ClientSize.Width > 0 AndAlso ctl.ClientSize.Height > 0 Then size = ctl.ClientSize
            Try
                Using db As New Database(False, True)
                    If fileName.ToLower.EndsWith(".dxf") Then
                        db.DxfIn(fileName, Nothing)
                    Else
                        db.ReadDwgFile(fileName, FileOpenMode.OpenForReadAndAllShare, True, "")
                    End If
                    Using tr As Transaction = db.TransactionManager.StartTransaction()
                        Dim bmp As Bitmap = AcPreviewRenderer.render(tr, TORTERIOAcTools.getModelSpace(tr, db), size, If(background = 0, Color.White, Color.FromArgb(background)))
                        tr.Commit()
                        Return bmp
                    End Using
                End Using
            Catch ex As Exception
                MessageAdd("Vorschau nicht erstellbar: " & fileName, "TORTERIO.TORTERIOAcadConn.TORTERIOAcadDwgThumbNail.getThumbNail", ex, MsgTypes.Undefined)
                Return Nothing
            End Try
        End Function
    End Class

    ''' <summary>Icon of a block definition of a drawing.</summary>
    Public NotInheritable Class TORTERIOAcBlockPreview
        Private Sub New()
        End Sub

        ''' <summary>The block definition drawn into a bitmap of the size (white background); Nothing if the block is missing or empty.</summary>
        Public Shared Function getImage(ByVal doc As Document, ByVal blockName As String, ByVal size As Size) As Bitmap
            If doc Is Nothing Then Return Nothing
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                Dim btr As BlockTableRecord = TORTERIOAcTools.getBlockDef(tr, doc.Database, blockName)
                Dim bmp As Bitmap = If(btr Is Nothing, Nothing, AcPreviewRenderer.render(tr, btr, size, Color.White))
                tr.Commit()
                Return bmp
            End Using
        End Function
    End Class

    Public NotInheritable Class TORTERIOAcadTools_BlockTools
        Private Sub New()
        End Sub

        ''' <summary>Redefines the blocks of the drawing from the drawing files of a folder (file name = block name);
        ''' only blocks the drawing already has are redefined. withSubFolders: also files in subfolders.
        ''' syncAttributes: references get the attributes their new definition adds (default text) and lose those it no longer has.</summary>
        Public Shared Sub BlockDefUpdate(ByVal db As Database, ByVal folder As String, ByVal withSubFolders As Boolean, ByVal syncAttributes As Boolean)
            If Not IO.Directory.Exists(folder) Then
                MessageAdd("Verzeichnis '" & folder & "' nicht vorhanden", "TORTERIO.TORTERIOAcadConn.TORTERIOAcadTools_BlockTools.BlockDefUpdate", Nothing, MsgTypes.WarningCAD)
                Return
            End If
            Dim count As Integer = 0
            For Each file As String In IO.Directory.GetFiles(folder, "*", If(withSubFolders, IO.SearchOption.AllDirectories, IO.SearchOption.TopDirectoryOnly))
                If Not file.EndsWith(".dwg", StringComparison.OrdinalIgnoreCase) Then Continue For ' .dwg and .DWG
                Dim name As String = IO.Path.GetFileNameWithoutExtension(file)
                Dim exists As Boolean
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    exists = TORTERIOAcTools.getBlockDef(tr, db, name) IsNot Nothing
                    tr.Commit()
                End Using
                If Not exists Then Continue For
                Try
                    Using src As New Database(False, True)
                        src.ReadDwgFile(file, FileOpenMode.OpenForReadAndAllShare, True, "")
                        db.Insert(name, src, True)
                    End Using
                    count += 1
                    If syncAttributes Then syncAtts(db, name)
                Catch ex As Exception
                    MessageAdd("Block '" & name & "' nicht aktualisiert", "TORTERIO.TORTERIOAcadConn.TORTERIOAcadTools_BlockTools.BlockDefUpdate", ex, MsgTypes.WarningCAD)
                End Try
            Next
            MessageAdd(count & " Blockdefinitionen aktualisiert", "TORTERIO.TORTERIOAcadConn.TORTERIOAcadTools_BlockTools.BlockDefUpdate", Nothing, MsgTypes.WarningCAD)
        End Sub

        Private Shared Sub syncAtts(ByVal db As Database, ByVal name As String)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim btr As BlockTableRecord = TORTERIOAcTools.getBlockDef(tr, db, name)
                Dim defs As New List(Of AttributeDefinition)
                For Each id As ObjectId In btr
                    Dim ad As AttributeDefinition = TryCast(tr.GetObject(id, OpenMode.ForRead), AttributeDefinition)
                    If ad IsNot Nothing AndAlso Not ad.Constant Then defs.Add(ad)
                Next
                For Each refId As ObjectId In btr.GetBlockReferenceIds(True, False)
                    Dim br As BlockReference = CType(tr.GetObject(refId, OpenMode.ForWrite), BlockReference)
                    Dim have As New List(Of String)
                    For Each attId As ObjectId In br.AttributeCollection
                        Dim ar As AttributeReference = CType(tr.GetObject(attId, OpenMode.ForWrite), AttributeReference)
                        If defs.Any(Function(d) String.Compare(d.Tag, ar.Tag, True) = 0) Then have.Add(ar.Tag.ToUpper) Else ar.Erase()
                    Next
                    For Each ad As AttributeDefinition In defs.Where(Function(d) Not have.Contains(d.Tag.ToUpper))
                        Dim ar As New AttributeReference()
                        ar.SetAttributeFromBlock(ad, br.BlockTransform)
                        ar.TextString = ad.TextString
                        br.AttributeCollection.AppendAttribute(ar)
                        tr.AddNewlyCreatedDBObject(ar, True)
                    Next
                Next
                tr.Commit()
            End Using
        End Sub
    End Class

    Public NotInheritable Class TORTERIOAcLayout
        Private Sub New()
        End Sub

        ''' <summary>Layout of the name (created if missing) with the plot device and paper size (when given).
        ''' The two flags are accepted as the callers pass them.</summary>
        Public Shared Function createLayout(ByVal db As Database, ByVal layoutName As String, ByVal plotDevice As String, ByVal paperSize As String,
                                            Optional ByVal flag5 As Boolean = False, Optional ByVal flag6 As Boolean = True) As ObjectId
            Dim oldDb As Database = HostApplicationServices.WorkingDatabase
            Try
                HostApplicationServices.WorkingDatabase = db
                Dim lm As LayoutManager = LayoutManager.Current
                Dim id As ObjectId = lm.GetLayoutId(layoutName)
                If id.IsNull Then id = lm.CreateLayout(layoutName)
                If Not String.IsNullOrEmpty(plotDevice) Then
                    Using tr As Transaction = db.TransactionManager.StartTransaction()
                        Dim lay As Layout = CType(tr.GetObject(id, OpenMode.ForWrite), Layout)
                        Dim ps As New PlotSettings(lay.ModelType)
                        ps.CopyFrom(lay)
                        PlotSettingsValidator.Current.SetPlotConfigurationName(ps, plotDevice, If(String.IsNullOrEmpty(paperSize), Nothing, paperSize))
                        lay.CopyFrom(ps)
                        tr.Commit()
                    End Using
                End If
                Return id
            Finally
                HostApplicationServices.WorkingDatabase = oldDb
            End Try
        End Function
    End Class

End Namespace
