' Host side of the AutoCAD stand-in (not AutoCAD API): AutoCAD's own commands that the plug-in sends through
' AcadDocument.SendCommand or the command line (-INSERT, -LAYER, ATTSYNC), in their command-line form.
Imports System.Globalization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.Internal

    Partial Public NotInheritable Class CommandLine

        Shared Sub New()
            Register("-INSERT", AddressOf InsertCommand)
            Register("-LAYER", AddressOf LayerCommand)
            Register("LINE", AddressOf AcLine)
            Register("PLINE", AddressOf AcPline)
            Register("3DPOLY", AddressOf Ac3DPoly)
            Register("CIRCLE", AddressOf AcCircle)
            Register("ARC", AddressOf AcArc)
            Register("ZOOM", AddressOf AcZoom)
            Register("MOVE", AddressOf AcMove)
            Register("ATTSYNC", AddressOf AttSyncCommand)
        End Sub

        Private Shared Function Num(ByVal s As String) As Double
            Return Double.Parse(s.Trim(), CultureInfo.InvariantCulture)
        End Function

        ''' <summary>-INSERT: block name or drawing file, then [_S scale] [_R rotation] [_NONE] and the insertion point
        ''' "x,y[,z]"; the block of a file is loaded when the drawing lacks it; attributes get their default texts
        ''' (ATTREQ 0). The rotation is read in the angle unit of AUNITS (3 = radians, else degrees).</summary>
        Private Shared Sub InsertCommand()
            Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
            Dim name As String = ReadLine("Enter block name or [?]: ")
            If String.IsNullOrWhiteSpace(name) Then Return
            name = name.Trim().Trim(""""c)
            Dim scale As Double = 1, rot As Double = 0
            Do
                Dim a As String = ReadLine(vbLf & "Specify insertion point or [Scale/Rotate]: ", False)
                If a Is Nothing OrElse a.Trim() = "" Then Return
                Select Case a.Trim().TrimStart("_"c).ToUpperInvariant()
                    Case "S" : scale = Num(ReadLine("Specify scale factor for XYZ axes: ", False))
                    Case "R"
                        rot = Num(ReadLine("Specify rotation angle: ", False))
                        If CInt(Core.Application.GetSystemVariable("AUNITS")) <> 3 Then rot = rot * Math.PI / 180
                    Case "NONE"
                    Case Else
                        Dim c As Double() = a.Split(","c).Select(Function(s) Num(s)).ToArray()
                        OutsideTransactions(doc.Database, Sub() InsertBlock(doc, name, New Point3d(c(0), c(1), If(c.Length > 2, c(2), 0)), scale, rot))
                        Return
                End Select
            Loop
        End Sub

        ''' <summary>AutoCAD's own commands write outside the plug-in's transactions: an open one that is aborted
        ''' later keeps what they made.</summary>
        Private Shared Sub OutsideTransactions(ByVal db As Database, ByVal action As Action)
            Dim open As List(Of Transaction) = db.Transactions.ToList()
            db.Transactions.Clear()
            Try
                action()
            Finally
                db.Transactions.InsertRange(0, open)
            End Try
        End Sub

        Private Shared Sub InsertBlock(ByVal doc As Document, ByVal file As String, ByVal pos As Point3d, ByVal scale As Double, ByVal rot As Double)
            Dim db As Database = doc.Database
            Dim name As String = IO.Path.GetFileNameWithoutExtension(file)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                If Not bt.Has(name) Then
                    If Not IO.File.Exists(file) Then
                        Write(vbLf & "Block """ & name & """ not found." & vbLf)
                        Return
                    End If
                    Using src As New Database(False, True)
                        src.ReadDwgFile(file, FileOpenMode.OpenForReadAndAllShare, True, "")
                        db.Insert(name, src, True)
                    End Using
                End If
                Dim btr As BlockTableRecord = CType(tr.GetObject(bt(name), OpenMode.ForRead), BlockTableRecord)
                Dim br As New BlockReference(pos, btr.ObjectId)
                br.SetDatabaseDefaults(db)
                br.ScaleFactors = New Scale3d(scale)
                br.Rotation = rot
                Dim space As BlockTableRecord = CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                space.AppendEntity(br)
                tr.AddNewlyCreatedDBObject(br, True)
                AddAttributes(tr, br, btr, New Dictionary(Of String, String))
                tr.Commit()
            End Using
        End Sub

        ''' <summary>Gives the reference the attributes of its definition, each with the text that values holds under its
        ''' tag, else the definition's default text.</summary>
        Private Shared Sub AddAttributes(ByVal tr As Transaction, ByVal br As BlockReference, ByVal btr As BlockTableRecord, ByVal values As Dictionary(Of String, String))
            For Each id As ObjectId In btr
                Dim ad As AttributeDefinition = TryCast(tr.GetObject(id, OpenMode.ForRead), AttributeDefinition)
                If ad Is Nothing OrElse ad.Constant Then Continue For
                Dim ar As New AttributeReference()
                ar.SetAttributeFromBlock(ad, br.BlockTransform)
                ar.TextString = If(values.ContainsKey(ad.Tag), values(ad.Tag), ad.TextString)
                br.AttributeCollection.AppendAttribute(ar)
                tr.AddNewlyCreatedDBObject(ar, True)
            Next
        End Sub

        ''' <summary>ATTSYNC: _Name and the block name: each reference of the block gets the attributes of the definition
        ''' anew (place, height and the other properties from it); an attribute whose tag the definition still has keeps
        ''' its value.</summary>
        Private Shared Sub AttSyncCommand()
            Dim db As Database = Core.Application.DocumentManager.MdiActiveDocument.Database
            Dim a As String = ReadLine(vbLf & "Enter an option [?/Name/Select] <Select>: ", False)
            If a Is Nothing OrElse Not a.Trim().TrimStart("_"c).ToUpperInvariant().StartsWith("N") Then Return
            Dim name As String = ReadLine("Enter name of block to synchronize or [?]: ")
            If Not String.IsNullOrWhiteSpace(name) Then OutsideTransactions(db, Sub() SyncAttributes(db, name.Trim()))
        End Sub

        Private Shared Sub SyncAttributes(ByVal db As Database, ByVal name As String)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                If Not bt.Has(name) Then
                    Write(vbLf & "Block """ & name & """ not found." & vbLf)
                    Return
                End If
                Dim btr As BlockTableRecord = CType(tr.GetObject(bt(name), OpenMode.ForRead), BlockTableRecord)
                For Each refId As ObjectId In btr.GetBlockReferenceIds(True, False)
                    Dim br As BlockReference = CType(tr.GetObject(refId, OpenMode.ForWrite), BlockReference)
                    Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For Each id As ObjectId In br.AttributeCollection
                        Dim ar As AttributeReference = CType(tr.GetObject(id, OpenMode.ForWrite), AttributeReference)
                        values(ar.Tag) = ar.TextString
                        ar.Erase()
                    Next
                    AddAttributes(tr, br, btr, values)
                Next
                tr.Commit()
            End Using
        End Sub

        ''' <summary>-LAYER: _MAKE name creates the layer if needed and makes it current; an empty answer ends the command.</summary>
        Private Shared Sub LayerCommand()
            Dim db As Database = Core.Application.DocumentManager.MdiActiveDocument.Database
            Do
                Dim a As String = ReadLine(vbLf & "Enter an option [Make]: ", False)
                If a Is Nothing OrElse a.Trim() = "" Then Return
                If a.Trim().TrimStart("_"c).ToUpperInvariant() <> "MAKE" Then Continue Do
                Dim name As String = ReadLine("Enter name for new layer: ")
                If Not String.IsNullOrWhiteSpace(name) Then OutsideTransactions(db, Sub() MakeLayer(db, name.Trim()))
            Loop
        End Sub

        Private Shared Sub MakeLayer(ByVal db As Database, ByVal name As String)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim lt As LayerTable = CType(tr.GetObject(db.LayerTableId, OpenMode.ForRead), LayerTable)
                If Not lt.Has(name) Then
                    lt.UpgradeOpen()
                    Dim ltr As New LayerTableRecord With {.Name = name}
                    lt.Add(ltr)
                    tr.AddNewlyCreatedDBObject(ltr, True)
                End If
                db.Clayer = lt(name)
                tr.Commit()
            End Using
        End Sub

    End Class

End Namespace
