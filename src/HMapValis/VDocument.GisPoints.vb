' Places GIS point rows from a DataTable as block references in an AutoCAD drawing, working inside
' a transaction the caller supplies. prepareGisBasePointBlock makes sure the point block
' definition exists, with its non-constant attributes made visible, and registers two application
' names. It returns the definition's ObjectId, or Null on failure. createGisPointsFromTable takes
' such a definition id and a layer id, links source rows to already-present block rows by ID, and
' inserts a block for each unmatched row into model space or layout paper space according to its
' PLAN column. Both methods report problems through the messaging helper and do not rethrow.
Imports TORTERIO.TORTERIOAcadConn

Imports HMapDGM
Imports HMapDGM.DtmViewExtensions
Imports HMapVerkDB

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices ' acmgd.dll
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput


Namespace HMapValis

    Partial Public Class VDocument

        ''' <summary>
        ''' Returns True only when the loop finishes. It returns False on bad base parameters, on
        ''' any exception, or as soon as saveGisValuesToEntity fails. Blocks inserted before such a
        ''' failure stay in TrAct.
        ''' </summary>
        Private Function createGisPointsFromTable(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document,
                                                  ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                                  ByRef ModSp As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord,
                                                  ByRef VLayout As ValisLayout,
                                                  ByVal BlDefID As Autodesk.AutoCAD.DatabaseServices.ObjectId,
                                                  ByVal LayID As Autodesk.AutoCAD.DatabaseServices.ObjectId,
                                                  ByRef SourceTB As System.Data.DataTable,
                                                  ByRef BlocksExistTB As System.Data.DataTable) As Boolean

            ' Stays False unless the row loop runs to its end, so the parameter check, the early
            ' return and the Catch path all yield False.
            Dim ret As Boolean = False
            Dim dTime As DateTime = Now

            ' ModSp, VLayout and BlocksExistTB are not checked here. A missing ModSp only matters
            ' for PLAN 0 or 3, where the Nothing target leads to the error message instead of an
            ' insert.
            If (AcadDoc Is Nothing = False) AndAlso (TrAct Is Nothing = False) AndAlso (SourceTB Is Nothing = False) Then
                Try
                    'Source prüfen, ob relation (Blockbezug existiert)

                    ' 20181120
                    Dim existRelationsToBlocks As Boolean = False
                    ' An absent or empty BlocksExistTB means there are no existing blocks to
                    ' compare against, so every source row gets a block.
                    If BlocksExistTB Is Nothing = False Then
                        existRelationsToBlocks = BlocksExistTB.Rows.Count > 0
                    End If

                    If existRelationsToBlocks Then
                        ' Dataset wird auch später noch im Codeblock1 benötigt!
                        Dim BlockDS As New DataSet

                        ' A DataSet needs distinct table names, so a clash is resolved by
                        ' appending "_DWG" to the existing-blocks table. The rename stays on the
                        ' caller's table object; for example, two tables named "Schacht" leave the
                        ' second as "Schacht_DWG".
                        If BlocksExistTB.TableName = SourceTB.TableName Then
                            BlocksExistTB.TableName &= "_DWG"
                        End If

                        ' A DataTable can belong to only one DataSet, so Add throws if either
                        ' table already sits in another, and the Catch turns that into False. Both
                        ' tables need an ID column. The relation added next creates no
                        ' constraints, so duplicate or unmatched IDs are allowed.
                        BlockDS.Tables.Add(SourceTB)
                        BlockDS.Tables.Add(BlocksExistTB)

                        ' Relation erzeugen
                        BlockDS.Relations.Add("TempRelation", SourceTB.Columns("ID"), BlocksExistTB.Columns("ID"), False)
                    Else

                    End If

                    ' Restarting the clock here makes the time printed after the loop cover only
                    ' block insertion.
                    dTime = Now
                    '*** für jeden Datensatz in source table einen Block einfügen, wenn noch kein Block dazu existiert:
                    For Each AktRow As DataRow In SourceTB.Rows
                        ' Example: a source row with ID 7 and a row with ID 7 in BlocksExistTB
                        ' gives one child row, so no block is inserted. A row with ID 8 and no
                        ' match gets a new block.
                        Dim InsertAktElement As Boolean = True

                        If existRelationsToBlocks Then
                            Dim ChildRows As DataRow() = AktRow.GetChildRows("TempRelation")
                            If (ChildRows Is Nothing = False) AndAlso ChildRows.Count > 0 Then InsertAktElement = False
                        End If

                        If InsertAktElement Then
                            Dim ACoVLayout As Boolean = False
                            Dim InsertBlockInLayout As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = Nothing
                            ' A PLAN value that is DBNull or not convertible throws and ends the
                            ' whole run through the Catch.
                            Dim InsertIn As Integer = Convert.ToInt32(AktRow("PLAN"))
                            ' PLAN 0 and 3 target model space, and PLAN 2 targets the paper space
                            ' of VLayout. PLAN 1, any other value, and 2 without a layout leave
                            ' the target Nothing. The row is then reported and skipped while the
                            ' loop continues.
                            Select Case InsertIn
                                Case 0
                                    'Modellbereich
                                    InsertBlockInLayout = ModSp
                                Case 1
                                    InsertBlockInLayout = Nothing
                                Case 2
                                    If VLayout Is Nothing = False Then
                                        ' ACoVLayout marks that the row's point must be converted
                                        ' to layout coordinates before insertion.
                                        InsertBlockInLayout = VLayout.getPaperSpaceBlRef(TrAct, OpenMode.ForWrite)
                                        ACoVLayout = True
                                    End If
                                Case 3
                                    InsertBlockInLayout = ModSp
                                Case Else
                                    Debug.Print("xxxxxxxx")
                            End Select

                            If InsertBlockInLayout Is Nothing = False Then
                                Dim InsertPos As Autodesk.AutoCAD.DatabaseServices.BlockReference
                                'Geometrie
                                Dim ptGeom As VGeom.VGeomPoint = VDbDataRowWrapper.getPointFromRow3D(AktRow)
                                ' Only paper-space rows are converted, with the PLAN value passed
                                ' to getLayoutCoord. Model-space rows keep the 3D point read from
                                ' the row.
                                If ACoVLayout Then ptGeom = VLayout.getLayoutCoord(ptGeom, InsertIn)

                                ' The reference is built from the definition id and the possibly
                                ' converted point. It is then scaled by the X factor of the
                                ' drawing scale.
                                InsertPos = New Autodesk.AutoCAD.DatabaseServices.BlockReference(ptGeom.Pnt3D, BlDefID)
                                'Scalierung
                                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefScale(TrAct, InsertPos, ValisEnvironmentContent.getScaleFromScaleCode(AppGlobal.getDwgScale).X)

                                ' The layer is assigned after SetDatabaseDefaults, so LayID
                                ' overrides the default layer that call applies.
                                InsertPos.SetDatabaseDefaults()
                                InsertPos.LayerId = LayID
                                ' Appending to the space and registering with TrAct make the
                                ' reference owned by the drawing and committed or rolled back with
                                ' the transaction. The GIS values are written only after this,
                                ' once the reference is in the database.
                                InsertBlockInLayout.AppendEntity(InsertPos)
                                TrAct.AddNewlyCreatedDBObject(InsertPos, True)

                                ' A failed value write stops the remaining rows, and the function
                                ' returns False.
                                If saveGisValuesToEntity(TrAct, InsertPos, AktRow, VEntType.GIS_Punkt) = False Then Return False

                            Else
                                ' if InsertBlockInLayout is nothing:
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Element zeigt Eigenschaft PLAN=" & InsertIn.ToString & ", aktuell nicht möglich (0 und 1 nicht definiert, wenn 2, dann ist ein Fehler beim Layout erstellen aufgetreten.", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.fatal_error, False, Nothing)
                            End If ' if InsertBlockInLayout is nothing ... else ...

                        End If ' if InsertAktElement then (...block erzeugen...)

                    Next ' next AktRow

                    Debug.Print("TimeLap02: " & (Now - dTime).TotalSeconds.ToString & "s ... insert block incl XRecord (2).")
                    ' created
                    ret = True

                Catch ex As Exception
                    ' An exception from any row ends the loop; blocks already appended remain in
                    ' TrAct and ret stays False.
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler bei 'Punkte als Blöcke darstellen'.",
                                                          ex,
                                                          TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.fatal_error,
                                                          False,
                                                          Nothing)
                End Try
            Else
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Aufruf Punkte als Blöcke darstellen abgebrochen, Basisparameter bei Funktionsaufruf inkorrekt.", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.fatal_error, False, Nothing)
            End If

            Return ret
        End Function

        ''' <summary>
        ''' Returns the ObjectId of the GIS point block definition, or ObjectId.Null when the block
        ''' name is blank or an exception occurs. LayID is used only for the temporary insertion,
        ''' and TableName only for the second application name.
        ''' </summary>
        Private Function prepareGisBasePointBlock(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document,
                                                  ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                                  ByRef ModSp As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord,
                                                  ByRef LayID As Autodesk.AutoCAD.DatabaseServices.ObjectId,
                                                  ByVal TableName As String) As ObjectId

            Dim BlkDefID As ObjectId = ObjectId.Null

            Try

                ' Origin, unit scale and zero rotation for the temporary reference, which is
                ' erased again below.
                Dim InsertBasePoint As Point3d = New Point3d(0, 0, 0)
                Dim NewBlkScale As Scale3d = New Scale3d(1.0)
                Dim NewBlkRot As Double = 0.0 ' Radians

                'Prüfen, ob Block vorhanden...
                Dim PointBlkDef As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getBlockDef(TrAct, AcadDoc.Database, DwgTools.getValisGisBase_PointBlockFileName, OpenMode.ForRead)

                ' Lookup and insertion use the same name from DwgTools, so an existing definition
                ' is reused unchanged and nothing is inserted.
                If PointBlkDef Is Nothing Then
                    Dim PointBlkName As String = DwgTools.getValisGisBase_PointBlockFileName()
                    If String.IsNullOrWhiteSpace(PointBlkName) = False Then
                        ' When the definition is missing, a temporary reference is inserted into
                        ' model space and its BlockTableRecord is then taken as the definition.
                        Dim TmpBlHandle As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, ModSp, PointBlkName, InsertBasePoint, LayID, NewBlkScale, NewBlkRot, True, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.fatal_error)
                        Dim TmpBlRef As BlockReference = TrAct.GetObject(TmpBlHandle, OpenMode.ForWrite)

                        PointBlkDef = TrAct.GetObject(TmpBlRef.BlockTableRecord, OpenMode.ForRead)

                        Dim ValisBaseAttDict As New Dictionary(Of String, Autodesk.AutoCAD.DatabaseServices.AttributeDefinition)
                        Dim LabelAttDef As AttributeDefinition = Nothing
                        ' Enumerating a BlockTableRecord yields the ids of its entities; only
                        ' attribute definitions are changed.
                        For Each AttId As ObjectId In PointBlkDef

                            If AttId.ObjectClass.DxfName = "ATTDEF" Then
                                Dim TmpAttDef As AttributeDefinition = TrAct.GetObject(AttId, OpenMode.ForWrite)
                                ' Constant attributes are left alone, and every other attribute
                                ' definition is made visible and collected by tag. Two definitions
                                ' sharing a tag make Dictionary.Add throw, and the Catch then
                                ' returns ObjectId.Null.
                                If TmpAttDef.Constant = False Then
                                    TmpAttDef.Invisible = False
                                    ValisBaseAttDict.Add(TmpAttDef.Tag, TmpAttDef)
                                    If LabelAttDef Is Nothing Then LabelAttDef = TmpAttDef
                                End If
                            End If

                        Next
                        ' Erasing the temporary reference inside TrAct leaves only the definition,
                        ' with its edited attribute definitions, in the drawing.
                        TmpBlRef.Erase()
                        TmpBlRef.Dispose()
                        TmpBlRef = Nothing

                    Else
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Block nicht gefunden, Abbruch.", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.fatal_error, False, Nothing)
                        BlkDefID = ObjectId.Null
                        Return BlkDefID
                    End If

                End If

                ' Anlegen RegApp
                Dim AppName As String = "ValisGisBaseData"
                ' Xdata can be attached only under an application name registered in the
                ' RegAppTable, so each name is added when absent. The Has check keeps repeated
                ' calls from adding duplicates.
                Dim RegAppTbl As RegAppTable = TrAct.GetObject(AcadDoc.Database.RegAppTableId, OpenMode.ForWrite, False)
                If RegAppTbl.Has(AppName) = False Then
                    Dim RegAppTblRec As RegAppTableRecord = New RegAppTableRecord
                    RegAppTblRec.Name = AppName
                    RegAppTbl.Add(RegAppTblRec)
                    TrAct.TransactionManager.AddNewlyCreatedDBObject(RegAppTblRec, True)
                End If

                ' (2) IMPORTANT: Adding a 2nd regapp for table-name.....
                AppName = "ValisTable_" & TableName
                ' Example: TableName "Schacht" registers "ValisTable_Schacht", one name per source
                ' table, reused when already present.
                RegAppTbl = TrAct.GetObject(AcadDoc.Database.RegAppTableId, OpenMode.ForWrite, False)
                If RegAppTbl.Has(AppName) = False Then
                    Dim RegAppTblRec As RegAppTableRecord = New RegAppTableRecord
                    RegAppTblRec.Name = AppName
                    RegAppTbl.Add(RegAppTblRec)
                    TrAct.TransactionManager.AddNewlyCreatedDBObject(RegAppTblRec, True)
                End If

                ' Set Return Value....
                BlkDefID = PointBlkDef.ObjectId

            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unbekannter Fehler bei Vorbereitung zu 'Punkte als Blöcke darstellen'.",
                                                      Nothing,
                                                      TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.fatal_error,
                                                      False,
                                                      Nothing)
                ' Any failure during preparation yields ObjectId.Null, the same value as the
                ' blank-name branch.
                BlkDefID = Autodesk.AutoCAD.DatabaseServices.ObjectId.Null
            End Try

            Return BlkDefID
        End Function


    End Class

End Namespace
