' Converts surface geometry inside AutoCAD in four ways: GML quadrilaterals become 3DFACE entities
' in a DXF, GML vertices become a deduplicated point text file, DWG 3DFACE vertices become the
' same kind of point file, and DWGs in a configured folder are rendered off-screen to TIF images.
' Each public entry point picks a folder or file and loops over its files, handing each one to a
' private per-file worker together with shared state: a dictionary of points, or one database,
' transaction and model space. Point files are written only after all files are read, into the
' source folder under the fixed name PntsFromFaces01.txt. Messages are checked against an ID
' recorded at the start, so only problems from the current run are shown.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.HMap.HMapVerkDB2
Imports TORTERIO.TORTERIOAcadConn
''' <summary>
''' Holds only shared members and the nested PntItem class, so no state survives between calls
''' except what the callers pass in.
''' </summary>
Public Class TORTERIOGeomConvert

    ''' <summary>
    ''' Collects every distinct vertex of every top-level *.GML file in a chosen folder into one
    ''' dictionary and writes it as one "x;y;z" line per point. Because the dictionary is shared by
    ''' all files, a point found in several files is written once, and the per-file count in the
    ''' message counts only points that were new to the whole run.
    ''' </summary>
    Public Shared Sub TORTERIOGeomToPoints_importGML()


        ' The last message ID is taken before any work, so the check at the end reacts only to
        ' messages added by this run.
        Dim ErrMsgLast As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        Dim PntFileName As String = "PntsFromFaces01.txt"

        Dim FBD As New System.Windows.Forms.FolderBrowserDialog
        Dim result As DialogResult = FBD.ShowDialog()
        If result = DialogResult.OK AndAlso My.Computer.FileSystem.DirectoryExists(FBD.SelectedPath) Then
            Dim SourceDir As String = FBD.SelectedPath
            Dim GmlFilesList As Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(SourceDir, FileIO.SearchOption.SearchTopLevelOnly, "*.GML")
            If GmlFilesList IsNot Nothing AndAlso GmlFilesList.Count > 0 Then
                ' Key and value are the same "x;y;z" text, so the dictionary serves as a set of
                ' points whose text differs.
                Dim CumDestList As New Dictionary(Of String, String)
                For Each f As String In GmlFilesList
                    Dim f1Count As Integer = TORTERIOGeomToPoints_importGML(f, CumDestList)
                    TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("File: " & f & " / points: " & f1Count.ToString & " (cum: " & CumDestList.Count.ToString & ")", True, False, True)
                Next f
                If CumDestList IsNot Nothing AndAlso CumDestList.Count > 0 Then
                    ' The point file always goes into the folder that was searched, not the
                    ' current directory.
                    PntFileName = My.Computer.FileSystem.CombinePath(SourceDir, PntFileName)
                    ' If the user answers No, or the delete fails, the file still exists at the
                    ' next check, so nothing is written and the collected points are dropped.
                    If My.Computer.FileSystem.FileExists(PntFileName) Then
                        If MsgBox("File '" & PntFileName & "' exists, delete?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            Try
                                My.Computer.FileSystem.DeleteFile(PntFileName)
                            Catch ex As Exception
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error saving pointfile '" & PntFileName & "', file exists and can't be deleted.", "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToPoints_importGML", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            End Try
                        End If
                    End If
                    If Not My.Computer.FileSystem.FileExists(PntFileName) Then
                        Dim sw As IO.StreamWriter = Nothing
                        Try
                            ' A new StreamWriter overwrites, but the file is known not to exist
                            ' here; write errors only reach the debug output, not the message list
                            ' checked at the end.
                            sw = New IO.StreamWriter(PntFileName)
                            For Each Fline As String In CumDestList.Values
                                sw.WriteLine(Fline)
                            Next Fline
                            sw.Close()
                            sw.Dispose()
                            sw = Nothing
                        Catch ex As Exception
                            Debug.Print(ex.Message)
                        End Try

                    End If


                End If
            End If
        End If

        ' Messages are shown only if an error was added after the ID recorded at the start.
        If TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(ErrMsgLast) Then _
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(ErrMsgLast, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)

    End Sub

    ''' <summary>
    ''' Form-driven GML import: the source folder and DXF name come from the form, each GML file's
    ''' quadrilaterals become 3DFACEs, and the result is written as DXF. CheckOK gates each stage,
    ''' so the first failed check records a message and skips everything after it. All files are
    ''' imported inside one transaction that is committed only after the last file, so an exception
    ''' escaping a file ends the whole run without writing the DXF.
    ''' </summary>
    Public Shared Sub TORTERIOGeomToTriangles_importFromGML(ByRef AppFormObj As F_GmlToDXF)

        Dim ErrMsgLast As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        Dim FaceCounter As Integer = 0


        ' Both progress bars are set to an empty 0..0 range first, so they show nothing if
        ' validation stops the run.
        AppFormObj.Cursor = Cursors.WaitCursor
        AppFormObj.PROG_EraseExistingTriangles.Maximum = 0
        AppFormObj.PROG_EraseExistingTriangles.Minimum = 0
        AppFormObj.PROG_ImportNewTriangles.Maximum = 0
        AppFormObj.PROG_ImportNewTriangles.Minimum = 0


        Dim CheckOK As Boolean = True

        ' Open/Create Destination-DXF
        Dim SourceDir As String = AppFormObj.TXT_SourceFilesFolder.Text.Trim
        ' The folder text is trimmed first; an empty text fails the existence check like a missing
        ' folder.
        If Not My.Computer.FileSystem.DirectoryExists(SourceDir) Then
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein GML-Quellverzeichnis angegeben oder Verzeichnis ungültig.", "TORTERIO.HMap.F_GmlToDXF.TORTERIOGeomToTriangles_importFromGML", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            CheckOK = False
        End If

        Dim GmlFilesList As Collections.ObjectModel.ReadOnlyCollection(Of String) = Nothing
        If CheckOK Then
            GmlFilesList = My.Computer.FileSystem.GetFiles( _
                SourceDir, _
                Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, _
                "*.gml")
            If GmlFilesList Is Nothing OrElse GmlFilesList.Count = 0 Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine GML-Dateien in GML-Quellverzeichnis vorhanden.", "TORTERIO.HMap.F_GmlToDXF.TORTERIOGeomToTriangles_importFromGML", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                CheckOK = False
            Else
                ' The bar runs from 1 to the number of files and is advanced once per file in the
                ' import loop.
                AppFormObj.PROG_ImportNewTriangles.Maximum = GmlFilesList.Count
                AppFormObj.PROG_ImportNewTriangles.Minimum = 1
            End If
        End If

        Dim dbo As Autodesk.AutoCAD.DatabaseServices.Database = Nothing

        Dim DestDxfFilename As String = AppFormObj.TXT_DestDxfFilename.Text
        Dim DxfFileExists As Boolean = False
        If CheckOK Then
            If DestDxfFilename.Trim.Length = 0 Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein DXF-Zieldateiname angegeben.", "TORTERIO.HMap.F_GmlToDXF.TORTERIOGeomToTriangles_importFromGML", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                CheckOK = False
            Else
                ' The extension test ignores case: "out.DXF" is kept as it is, while "C:\out\tin"
                ' becomes "C:\out\tin.dxf".
                If Not DestDxfFilename.ToUpper.EndsWith(".DXF") Then DestDxfFilename = DestDxfFilename & ".dxf"
                DxfFileExists = My.Computer.FileSystem.FileExists(DestDxfFilename)
            End If
        End If
        If CheckOK Then

            Dim trAct As Transaction = Nothing

            Try
                ' For a new file a default drawing is built; for an existing one the database
                ' starts empty and is filled from the DXF, with a log file beside it named like
                ' the DXF plus ".log". CloseInput(True) loads everything, so the source file is
                ' not held open when DxfOut later writes to the same name.
                dbo = New Database(Not DxfFileExists, True)
                If DxfFileExists Then
                    dbo.DxfIn(DestDxfFilename, DestDxfFilename & ".log")
                    dbo.CloseInput(True)
                End If

                trAct = dbo.TransactionManager.StartTransaction

                ' Model space is opened for write because entities are both erased from it and
                ' appended to it.
                Dim ModSp As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(trAct, dbo, OpenMode.ForWrite)
                ' The progress maximum comes from the COM model space object's Count.
                AppFormObj.PROG_EraseExistingTriangles.Maximum = CType(ModSp.AcadObject, Autodesk.AutoCAD.Interop.Common.AcadModelSpace).Count
                AppFormObj.PROG_EraseExistingTriangles.Minimum = 1

                Dim iObjectCount As Integer = 0

                If DxfFileExists Then
                    ' The layer list is built as ";A;B;" so the Contains test below matches whole
                    ' layer names only: layer "TIN" is not found in ";TIN_2;". Both sides are
                    ' upper-cased, so case does not matter.
                    Dim SearchLayers As String = ";"
                    For Each fname As String In GmlFilesList
                        SearchLayers &= getLayernameFromFilename(fname).ToUpper & ";"
                    Next fname
                    Dim iEraseCount As Integer = 0
                    ' Runs only for an existing DXF: every entity, of any type, on a layer named
                    ' after one of the GML files is erased, so re-importing the same files
                    ' replaces their earlier faces instead of doubling them.
                    For Each OneId As ObjectId In ModSp
                        iObjectCount += 1
                        ' The bar is repainted only every 100 objects to keep repaint cost small.
                        If (iObjectCount Mod 100) = 0 Then
                            AppFormObj.PROG_EraseExistingTriangles.Value = iObjectCount
                            AppFormObj.PROG_EraseExistingTriangles.Refresh()
                        End If
                        If OneId.IsValid AndAlso Not OneId.IsErased Then
                            Dim ent As Entity = CType(trAct.GetObject(OneId, OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.Entity)
                            If SearchLayers.Contains(";" & ent.Layer.ToUpper & ";") Then
                                ' The entity was opened for read; UpgradeOpen switches it to
                                ' write, which Erase needs.
                                ent.UpgradeOpen()
                                ent.Erase()
                                iEraseCount += 1
                            End If
                        End If
                    Next OneId
                    AppFormObj.PROG_EraseExistingTriangles.Value = AppFormObj.PROG_EraseExistingTriangles.Maximum
                    AppFormObj.PROG_EraseExistingTriangles.Refresh()
                    TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Objects deleted: " & iEraseCount.ToString, True, False, True)
                End If

                Dim IfCounter As Integer = 0
                For Each fname As String In GmlFilesList

                    AppFormObj.L_CurrentFileName.Text = fname
                    AppFormObj.L_CurrentFileName.Refresh()
                    IfCounter += 1
                    AppFormObj.PROG_ImportNewTriangles.Value = IfCounter
                    AppFormObj.PROG_ImportNewTriangles.Refresh()
                    ' All files share the same database, transaction and model space, so their
                    ' faces end up in one drawing and are committed together below.
                    Dim FaceCnt As Integer = TORTERIOGeomToTriangles_importGML(fname, dbo, trAct, ModSp)
                    FaceCounter += FaceCnt
                    TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("File: " & fname & " / Faces: " & FaceCnt.ToString & " (" & FaceCounter.ToString & ")", True, False, True)

                Next fname
                AppFormObj.PROG_ImportNewTriangles.Value = AppFormObj.PROG_ImportNewTriangles.Maximum
                AppFormObj.PROG_ImportNewTriangles.Refresh()
                ' The commit must come before DxfOut, otherwise the written file would not contain
                ' the erasures and new faces.
                trAct.Commit()
                trAct.Dispose()
                trAct = Nothing

                ' Writes with 6 decimal places of precision in the newest format, replacing the
                ' destination file.
                dbo.DxfOut(DestDxfFilename, 6, DwgVersion.Newest)

                ' The paths are remembered only after the DXF was written without an exception.
                My.Settings.GMLImport_DestDxfFile = DestDxfFilename
                My.Settings.GMLImport_SourceFolder = SourceDir
                My.Settings.Save()


            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Import von GML.", "TORTERIO.HMap.F_GmlToDXF.TORTERIOGeomToTriangles_importFromGML", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Finally
                ' A transaction still set here was not committed; disposing it discards its
                ' changes.
                If trAct IsNot Nothing Then
                    trAct.Dispose()
                    trAct = Nothing
                End If
            End Try

        End If
        ' Runs whether or not validation passed, so the form never stays in the wait cursor.
        AppFormObj.Cursor = Cursors.Default
        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Faces imported: " & FaceCounter.ToString, True, False, True)

        If TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(ErrMsgLast) Then
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(ErrMsgLast, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
        End If

    End Sub
    ''' <summary>
    ''' Turns a GML path into a layer name: upper-case, every ".GML" removed, folder part dropped,
    ''' and each listed character replaced with "_". Example: "tile=3.gml" gives "TILE_3". The
    ''' import and the erase step both use it, which is why erased layers match the imported ones.
    ''' </summary>
    Private Shared Function getLayernameFromFilename(ByVal Filename As String) As String
        Dim strLayername As String = Filename.Trim.ToUpper.Replace(".GML", "")
        If strLayername.Contains(IO.Path.DirectorySeparatorChar) Then strLayername = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(strLayername, -1, IO.Path.DirectorySeparatorChar)
        For Each ch As Char In {CType("<", Char), CType(">", Char), CType("/", Char), _
                CType("\", Char), CType("""", Char), CType(":", Char), _
                CType(";", Char), CType("?", Char), CType("*", Char), _
                CType("|", Char), CType("=", Char), CType("‘", Char)}
            ' Replace changes every occurrence of the character, so "A|B|C" becomes "A_B_C".
            If strLayername.Contains(ch) Then strLayername = strLayername.Replace(ch, "_")
        Next ch
        Return strLayername
    End Function

    ''' <summary>
    ''' Reads one GML file with DataSet.ReadXml and turns each position-list row that has exactly
    ''' four lines into one 3DFACE on a layer named after the file. Rows with any other line count
    ''' are skipped without a message. Returns the number of faces added, which the caller adds to
    ''' its running total.
    ''' </summary>
    Private Shared Function TORTERIOGeomToTriangles_importGML( _
        ByVal GmlFileName As String,
        ByRef DB As Autodesk.AutoCAD.DatabaseServices.Database,
        ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
        ByRef ModSp As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord) As Integer

        Dim FaceCount As Integer = 0
        Dim DsGml As New DataSet
        DsGml.ReadXml(GmlFileName)
        Dim LayerAvailable As Boolean = False

        Dim strLayername As String = getLayernameFromFilename(GmlFileName)
        Dim LayerId As ObjectId = ObjectId.Null
        ' The file must yield a POSLIST table with a POSLIST_TEXT column from ReadXml's inferred
        ' schema; otherwise only a message is added and zero is returned.
        If DsGml.Tables.Contains("POSLIST") AndAlso DsGml.Tables("POSLIST").Columns.Contains("POSLIST_TEXT") Then
            Try
                Dim strPosList As String
                For Each dr As DataRow In DsGml.Tables("POSLIST").Rows
                    strPosList = dr("POSLIST_TEXT").ToString

                    ' strPosList replace vl/hnl
                    Dim tmpListABC() As String = strPosList.Replace(vbTab, "").Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                    ' Tabs are removed and the text is split only on CR LF, so four lines are
                    ' required. Example: "0 0 5\r\n10 0 6\r\n0 10 7\r\n0 0 5" gives four entries,
                    ' a closed triangle ring whose last point repeats the first. A list on one
                    ' line, or with LF-only breaks, gives fewer entries and is skipped.
                    If tmpListABC.GetUpperBound(0) <> 3 Then
                    Else
                        If Not LayerAvailable Then
                            ' The layer is created lazily on the first usable row, so a file
                            ' without any four-line list adds no layer; the ID is reused for every
                            ' face of the file.
                            LayerId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, DB, strLayername, 7, -1, 0, "", True, True, 0)

                            LayerAvailable = True
                        End If

                        Dim Pkts(3) As Point3d
                        Dim ptCNT As Integer = 0
                        While ptCNT <= 3

                            ' Only the first three tokens are used as X, Y, Z; extra tokens are
                            ' ignored, while fewer than three throw, which the Catch below turns
                            ' into a message and ends this file's loop.
                            Dim cords() As String = tmpListABC(ptCNT).Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                            ' Val reads only a dot as decimal separator, independent of the
                            ' culture, so commas are turned into dots first: "12,5" gives 12.5.
                            ' Val stops at the first character it cannot read, and text without a
                            ' leading number gives 0.
                            Dim dblX As Double = Val(cords(0).Replace(",", "."))
                            Dim dblY As Double = Val(cords(1).Replace(",", "."))
                            Dim dblZ As Double = Val(cords(2).Replace(",", "."))
                            Pkts(ptCNT) = New Point3d(dblX, dblY, dblZ)

                            ptCNT += 1
                        End While


                        ' All four edges are made visible; for a closed triangle ring the fourth
                        ' vertex equals the first, so the face is drawn as a triangle.
                        Dim FcNew As New Face(Pkts(0), Pkts(1), Pkts(2), Pkts(3), True, True, True, True)
                        FcNew.LayerId = LayerId

                        ' The face is appended to model space and then registered with the
                        ' transaction, so it is saved when the caller commits.
                        ModSp.AppendEntity(FcNew)                      ' add entity
                        TrAct.AddNewlyCreatedDBObject(FcNew, True)     ' add transaction

                        FaceCount += 1
                    End If

                Next
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating DWG from GML", "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToTriangles_importGML", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        Else
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown GML Format (Table 'PosList' missing or column 'POSLIST_TEXT' is missing), please contact hotline@support-desk.example", "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToTriangles_importGML", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End If


        Return FaceCount

    End Function
    ''' <summary>
    ''' Same row selection as the triangle import, but the coordinate text is kept instead of
    ''' parsed, and each vertex becomes an "x;y;z" key in the caller's dictionary. Duplicates are
    ''' detected by text, so "1.0" and "1" count as different points. Returns how many keys this
    ''' file added.
    ''' </summary>
    Private Shared Function TORTERIOGeomToPoints_importGML(ByVal GmlFileName As String, ByRef DestList As Dictionary(Of String, String)) As Integer

        Dim FaceCount As Integer = 0
        Dim DsGml As New DataSet
        DsGml.ReadXml(GmlFileName)

        If DsGml.Tables.Contains("POSLIST") AndAlso DsGml.Tables("POSLIST").Columns.Contains("POSLIST_TEXT") Then

            Try
                Dim strPosList As String
                For Each dr As DataRow In DsGml.Tables("POSLIST").Rows
                    strPosList = dr("POSLIST_TEXT").ToString

                    ' strPosList replace vl/hnl
                    Dim tmpListABC() As String = strPosList.Replace(vbTab, "").Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)

                    If tmpListABC.GetUpperBound(0) <> 3 Then
                    Else
                        Dim Pkts(3) As Point3d
                        Dim ptCNT As Integer = 0
                        While ptCNT <= 3

                            Dim cords() As String = tmpListABC(ptCNT).Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                            Dim dblX As String = cords(0).Replace(",", ".")
                            Dim dblY As String = cords(1).Replace(",", ".")
                            Dim dblZ As String = cords(2).Replace(",", ".")

                            ' Example: the line "2500000,5 1200000 450" becomes
                            ' "2500000.5;1200000;450".
                            Dim Pktstr As String = dblX & ";" & dblY & ";" & dblZ
                            ' Repeated vertices within a list and across files are skipped; a
                            ' closed triangle ring therefore adds at most three points.
                            If Not DestList.ContainsKey(Pktstr) Then
                                DestList.Add(Pktstr, Pktstr)
                                FaceCount += 1
                            End If
                            ptCNT += 1
                        End While

                    End If

                Next
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error creating points from GML", "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToPoints_importGML", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        Else
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Unknown GML Format (Table 'PosList' missing or column 'POSLIST_TEXT' is missing), please contact hotline@support-desk.example", "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToPoints_importGML", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End If

        Return FaceCount

    End Function

    ''' <summary>
    ''' Reads every top-level DWG in the folder of a chosen file, collects the four vertices of each
    ''' 3DFACE in model space, drops duplicates by PntItem.Key and writes the remaining points as
    ''' "x;y;z" lines into that folder.
    ''' </summary>
    Public Shared Sub TORTERIOGeomToPoints_createPointsFromTriangles()

        Dim PntFileName As String = "PntsFromFaces01.txt"

        Dim PntColl As New Dictionary(Of String, PntItem)
        Dim dbo As Autodesk.AutoCAD.DatabaseServices.Database = Nothing
        Dim trAct As Transaction = Nothing
        Dim ed As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor

        ' The chosen file only identifies the folder; all *.DWG files there are read, including
        ' the chosen one.
        Dim PromptOpt As New PromptOpenFileOptions("Select a DWG file in the folder of all files to be converted: ")
        PromptOpt.DialogCaption = "HMap - createPointsFromTriangles"
        Dim bRes As PromptFileNameResult = ed.GetFileNameForOpen(PromptOpt)

        If bRes IsNot Nothing AndAlso bRes.Status = PromptStatus.OK AndAlso _
                My.Computer.FileSystem.FileExists(bRes.StringResult) Then
            Dim DirName As String = My.Computer.FileSystem.GetFileInfo(bRes.StringResult).Directory.FullName
            Dim ColFiles As Collections.ObjectModel.ReadOnlyCollection(Of String) =
                My.Computer.FileSystem.GetFiles(DirName, FileIO.SearchOption.SearchTopLevelOnly, "*.DWG")

            For Each DwgFilename As String In ColFiles


                Try

                    ' Each drawing is read into its own side database without a document, opened
                    ' for read with sharing allowed.
                    dbo = New Database(False, True)
                    dbo.ReadDwgFile(DwgFilename, FileOpenMode.OpenForReadAndAllShare, False, Nothing)

                    trAct = dbo.TransactionManager.StartTransaction

                    Dim ModSp As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(trAct, dbo, OpenMode.ForRead)

                    For Each olId As ObjectId In ModSp
                        ' Faces are recognised by the DXF class name of the ID, so other entities
                        ' are never opened.
                        If olId.ObjectClass.DxfName = "3DFACE" Then
                            Dim Fc As Face = trAct.GetObject(olId, OpenMode.ForRead)
                            ' A 3DFACE always has four vertices, 0 to 3; a triangle repeats one,
                            ' and the key check drops the repeat.
                            For i As Int16 = 0 To 3
                                Dim newPnt As New PntItem(Fc.GetVertexAt(i))
                                If Not PntColl.ContainsKey(newPnt.Key) Then
                                    PntColl.Add(newPnt.Key, newPnt)
                                    ' A debug line every 50000 distinct points shows progress on
                                    ' large data sets.
                                    If (PntColl.Count Mod 50000) = 0 Then
                                        Debug.Print("Pnts: " & PntColl.Count.ToString)
                                    End If
                                End If
                            Next i
                        End If
                    Next

                Catch ex As Exception
                    ' A failing drawing is only reported to the debug output and skipped; points
                    ' read from it before the error stay collected.
                    Debug.Print(ex.Message)
                Finally
                    ' The transaction is disposed without commit since nothing was changed, and
                    ' the database is disposed for every file so drawings are not kept open.
                    If trAct IsNot Nothing Then
                        trAct.Dispose()
                        trAct = Nothing
                    End If

                    If dbo IsNot Nothing Then
                        If Not dbo.IsDisposed Then dbo.Dispose()
                        dbo = Nothing
                    End If
                End Try
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("File: " & DwgFilename & " / Points cumulated: " & PntColl.Count.ToString, True, False, True)

            Next DwgFilename

            If PntColl IsNot Nothing AndAlso PntColl.Count > 0 Then

                PntFileName = My.Computer.FileSystem.CombinePath(DirName, PntFileName)

                ' Same overwrite prompt as the GML point export: declining or a failed delete
                ' leaves the file in place and nothing is written.
                If My.Computer.FileSystem.FileExists(PntFileName) Then
                    If MsgBox("File '" & PntFileName & "' exists, delete?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        Try
                            My.Computer.FileSystem.DeleteFile(PntFileName)
                        Catch ex As Exception
                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error saving pointfile '" & PntFileName & "', file exists and can't be deleted.", "TORTERIO.HMap.TORTERIOGeomConvert.TORTERIOGeomToTriangles_importGML", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        End Try
                    End If
                End If

                If Not My.Computer.FileSystem.FileExists(PntFileName) Then
                    Dim sw As IO.StreamWriter = Nothing
                    Try
                        sw = New IO.StreamWriter(PntFileName)
                        For Each Pnt As PntItem In PntColl.Values
                            ' Each line uses the full-precision text of getFileContent, not the
                            ' rounded key used for deduplication.
                            sw.WriteLine(Pnt.getFileContent)
                        Next Pnt
                        sw.Close()
                        sw.Dispose()
                        sw = Nothing
                    Catch ex As Exception
                        Debug.Print(ex.Message)
                    End Try

                End If


            End If

        End If

    End Sub

    ''' <summary>
    ''' Renders every top-level DWG in the configured user folder to a TIF beside it; an exception
    ''' from one file is printed to debug output and the loop continues with the next.
    ''' </summary>
    Public Shared Sub TORTERIOGeomToRaster_createImageFromObj()

        Dim BmDir As String = TORTERIO.HMap.HMapVerkDB2.VerkehrConfig.DirectoryUserBM
        Dim ColFiles As Collections.ObjectModel.ReadOnlyCollection(Of String) =
            My.Computer.FileSystem.GetFiles(BmDir, FileIO.SearchOption.SearchTopLevelOnly, "*.DWG")

        For Each fs As String In ColFiles
            Try
                TORTERIOGeomToRaster_createImageFromObj(fs)
            Catch ex As Exception
                Debug.Print("Error with file '" & fs & "'" & vbNewLine & ex.Message)
            End Try
        Next fs

    End Sub

    ''' <summary>
    ''' Reads one DWG into a side database, gathers the drawable entities and their extents, renders
    ''' them off-screen at 100 pixels per drawing unit into a bitmap of at most 10000 pixels per
    ''' side, and saves the snapshot as TIF. Errors end the method quietly; the Finally block
    ''' releases transaction, device, view and database in every case.
    ''' </summary>
    Private Shared Sub TORTERIOGeomToRaster_createImageFromObj(ByVal FullFileName As String)

        Debug.Print(FullFileName)

        Dim bmp As System.Drawing.Bitmap = Nothing
        Dim acDoc As Document = Nothing
        Dim acGrMgr As GraphicsSystem.Manager = Nothing
        Dim dbo As Autodesk.AutoCAD.DatabaseServices.Database = Nothing
        Dim trAct As Transaction = Nothing
        Dim mgr As GraphicsSystem.Manager = Nothing
        Dim dev As GraphicsSystem.Device = Nothing
        Dim view As GraphicsSystem.View = Nothing
        Dim model As GraphicsSystem.Model = Nothing

        Try

            acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            acGrMgr = acDoc.GraphicsManager

            dbo = New Database(False, True)
            dbo.ReadDwgFile(FullFileName, FileOpenMode.OpenForReadAndAllShare, False, Nothing)

            trAct = dbo.TransactionManager.StartTransaction

            Dim ModSp As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(trAct, dbo, OpenMode.ForRead)


            Dim Extents As Autodesk.AutoCAD.DatabaseServices.Extents3d = New Autodesk.AutoCAD.DatabaseServices.Extents3d
            Dim ExtentsOfBlocks As Boolean = False
            Dim BAList As New DBObjectCollection
            Dim block3dCoord As New Point3d(0, 0, 0)

            For Each OneId As ObjectId In ModSp
                Dim dbObj As Entity = TryCast(trAct.GetObject(OneId, OpenMode.ForRead), Entity)
                If dbObj IsNot Nothing Then
                    ' Entities on layers that are not plottable are neither drawn nor counted in
                    ' the extents.
                    Dim oOrigLayerRec As LayerTableRecord = trAct.GetObject(dbObj.LayerId, OpenMode.ForWrite)
                    If Not oOrigLayerRec.IsPlottable Then
                        Continue For
                    End If
                    If dbObj.GetType.Equals(GetType(Autodesk.AutoCAD.DatabaseServices.AttributeDefinition)) Then
                        ' Attributes itself must be ignored - do not use this
                        Continue For
                    ElseIf Not dbObj.ExtensionDictionary.IsValid Then

                        BAList.Add(dbObj)
                        Extents.AddExtents(dbObj.GeometricExtents)
                        ExtentsOfBlocks = True

                    Else
                        If dbObj.GetType.Equals(GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference)) Then
                            Dim blRef As BlockReference = dbObj
                            block3dCoord = blRef.Position
                        End If
                    End If
                End If
            Next
            ' The whole file is loaded into memory once its entities have been read.
            dbo.CloseInput(True)

            ' When nothing drawable was found but a block reference position away from the origin
            ' exists, a 100 by 100 window centred on it is used: position (1000, 2000) gives (950,
            ' 1950) to (1050, 2050).
            If Not ExtentsOfBlocks AndAlso block3dCoord.DistanceTo(Point3d.Origin) > 0 Then
                Extents.AddPoint(New Point3d(block3dCoord.X - 50, block3dCoord.Y - 50, 0))
                Extents.AddPoint(New Point3d(block3dCoord.X + 50, block3dCoord.Y + 50, 0))
            ElseIf ExtentsOfBlocks Then

            Else
                Debug.Print("das sollte es eigentlich nie geben")
            End If


            ' A margin of 1.01 units is added on each side and Z is set to 0, since only the XY
            ' area is captured.
            Dim MinPoint As Point3d = New Point3d(Extents.MinPoint.X - 1.01, Extents.MinPoint.Y - 1.01, 0)
            Dim MaxPoint As Point3d = New Point3d(Extents.MaxPoint.X + 1.01, Extents.MaxPoint.Y + 1.01, 0)

            Dim fltWidth As Double = MaxPoint.X - MinPoint.X
            Dim fltHeight As Double = MaxPoint.Y - MinPoint.Y
            ' Example: extents of 20 by 5 units become 22.02 by 7.02 with the margins, giving 2202
            ' by 702 pixels.
            Dim iWidth As Integer = CInt(fltWidth * 100)
            Dim iHeight As Integer = CInt(fltHeight * 100)

            ' Caps the width at 10000 and scales the height by the same factor: 15000 by 3000
            ' becomes 10000 by 2000. The height check runs afterwards, so a tall image is capped
            ' the same way.
            If iWidth > 10000 Then
                iHeight = CInt((iHeight * 10000.0) / iWidth)
                iWidth = 10000
            End If
            If iHeight > 10000 Then
                iWidth = CInt((iWidth * 10000.0) / iHeight)
                iHeight = 10000
            End If

            bmp = New System.Drawing.Bitmap(iWidth, iHeight)

            ' Create a kernel descriptor, and associate the the descriptor
            ' with "3D Drawing" services.
            Dim kd As New GraphicsSystem.KernelDescriptor
            ' The kernel must support "3D Drawing" so the device and model created from it can
            ' draw database entities.
            kd.addRequirement(UniqueString.Intern("3D Drawing"))

            ' Use the kernel descriptor to find the graphics kernel to be used
            ' with your Device.
            Dim gk As GraphicsSystem.GraphicsKernel =
                GraphicsSystem.Manager.AcquireGraphicsKernel(kd)
            ' Using the required graphics kernel, create a new View object.
            view = New GraphicsSystem.View
            view.VisualStyle =
               New Autodesk.AutoCAD.GraphicsInterface.VisualStyle
            '
            ' Using the same graphics kernel, create a new Device object.
            dev = acGrMgr.CreateAutoCADOffScreenDevice(gk)
            ' The device is sized to the bitmap so the snapshot rectangle covers exactly the
            ' rendered area.
            dev.OnSize(bmp.Size)
            dev.DeviceRenderType =
                Autodesk.AutoCAD.GraphicsSystem.RendererType.Software
            '
            ' Set the background color, and add the View object to the Device.
            dev.BackgroundColor = System.Drawing.Color.White
            ' The view must be on the device before Update and before entities are drawn into it.
            dev.Add(view)
            '
            ' Adjust the target resolution of the Device object based
            ' on the size of its display area:
            dev.Update()
            '
            '
            ' Create a new Model object using the same Graphics Kernel
            ' in order to draw objects to the screen.
            model = acGrMgr.CreateAutoCADModel(gk)
            '
            '
            ' Draw the objects in the BlockTableRecord to print.
            ' Add each object to the View object to include it in the Device,
            ' and use the Model to draw it to the screen.

            Dim iRect As New Rectangle(0, 0, bmp.Width - 1, bmp.Height - 1)
            ' get the to be printed objects
            For Each ent As DBObject In BAList
                ' Each entity is drawn through the model while the transaction that opened it is
                ' still open; the commit comes only afterwards.
                view.Add(ent, model)
            Next

            ' Set the area to display, and then refresh the screen.
            Dim min2d As Point2d = MinPoint.Convert2d(New Plane)
            ' Converting onto a default plane drops Z, so the zoom window is the padded XY
            ' extents.
            Dim max2d As Point2d = MaxPoint.Convert2d(New Plane)
            view.ZoomWindow(min2d, max2d)
            view.Update()
            '
            ' Flush the graphics system caches and then capture the
            ' the new frame.
            trAct.Commit()  ' no changes made, needed for saving

            ' The rectangle runs from 0 to width-1 and height-1, matching the device size set
            ' above.
            Dim bmpSnap As Bitmap = view.GetSnapshot(iRect)
            If (Not bmpSnap Is Nothing) Then
                ' The TIF goes next to the drawing: "C:\bm\a.dwg" gives "C:\bm\a.TIF" (only the extension is
                ' replaced, so the folder keeps its case on case-sensitive file systems).
                bmpSnap.Save(IO.Path.ChangeExtension(FullFileName, ".TIF"),
                             Imaging.ImageFormat.Tiff)
            End If

        Catch ex As Exception

        Finally

            ' The Catch above swallows every exception, so the outer loop never sees errors from
            ' this method, and this cleanup runs for each file.
            If trAct IsNot Nothing Then
                trAct.Dispose()
                trAct = Nothing
            End If
            ' EraseAll removes what was added to device and view before they go out of scope.
            If dev IsNot Nothing Then
                dev.EraseAll()
            End If
            If view IsNot Nothing Then
                view.EraseAll()
            End If
            ' A failing Dispose is only printed, and the variable is cleared in either case.
            Try
                If dbo IsNot Nothing Then
                    If Not dbo.IsDisposed Then dbo.Dispose()
                End If


            Catch ex1 As Exception
                Debug.Print(ex1.Message)
            Finally
                dbo = Nothing
            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Wraps one vertex and provides a cached, fixed-format text key used to detect duplicate
    ''' points.
    ''' </summary>
    Private Class PntItem

        Private pPnt As Point3d
        Private pKey As String = ""

        ''' <summary>
        ''' Point3d is a structure, so the assignment stores a copy and later changes to the
        ''' caller's point do not affect this item.
        ''' </summary>
        Friend Sub New(ByRef Pnt As Point3d)
            pPnt = Pnt
        End Sub

        Friend ReadOnly Property Key() As String
            Get
                ' The key is built once and cached, with "" meaning not yet built. Each coordinate
                ' gets ten zero-padded integer digits and five decimals in the current culture,
                ' rounded, so points equal to five decimals share a key: X 2500000.123456 gives
                ' "0002500000.12346".
                If pKey = "" Then
                    pKey &= Format(pPnt.X, "0000000000.00000") & "|"
                    pKey &= Format(pPnt.Y, "0000000000.00000") & "|"
                    pKey &= Format(pPnt.Z, "0000000000.00000")
                End If
                Return pKey
            End Get
        End Property

        ''' <summary>
        ''' Returns "x;y;z" with full ToString precision; commas from a culture with comma decimals
        ''' are turned into dots, so (1,5 | 2 | 3) gives "1.5;2;3", the same shape as the GML point
        ''' file.
        ''' </summary>
        Friend Function getFileContent() As String
            Return pPnt.X.ToString.Replace(",", ".") & ";" & _
                pPnt.Y.ToString.Replace(",", ".") & ";" & _
                pPnt.Z.ToString.Replace(",", ".")
        End Function

    End Class

End Class
