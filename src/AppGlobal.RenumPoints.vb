' Holds drawing commands that act on the current AutoCAD document. Most follow one pattern: select
' blocks by name list, lock the document, open one transaction, read or update each block through
' HMapObjects.HMapBlock, then commit and release the transaction and the lock in Finally. Height
' symbols (BlockNames_HOEHE) can become DBPoints or have their Z moved. Wipeout blocks are brought
' to the top of the draw order. Point-number blocks (BlockNames_PNR) are renumbered singly, by
' selection or along a polyline. All renumbering modes go through renumPointsDetail, which uses
' My.Settings.AppForm_Point_VorgabePNR as a running counter, so the order of calls decides the
' numbers.
Imports Autodesk
Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class AppGlobal
  ''' <summary>
  ''' Finds raster-related objects, turns them into an HMapSelection, and updates the geometries of
  ''' that selection inside one transaction. Document events are switched off during the work and
  ''' switched back on in Finally, even when an exception was logged.
  ''' </summary>
  Public Shared Sub rasterGeom()
    Dim AcDoc As Autodesk.AutoCAD.ApplicationServices.Document = Nothing
    Dim acDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
    Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
    Dim colRasterObjIDs As Microsoft.VisualBasic.Collection

    Try
      AcDoc = TORTERIO.HMap.AcadDocHandler.AcadDoc
      acDocLock = AcDoc.LockDocument
      acTrans = AcDoc.Database.TransactionManager.StartTransaction()
      TORTERIO.HMap.AcadDocHandler.EnableEvents = False

      ' The collection holds ObjectIds; the loop below opens each one read-only to add the
      ' matching HMap objects to selH.
      colRasterObjIDs = HMapFunctionsOLD.rasterGeom(acTrans, AcDoc, 0)
      If Not (colRasterObjIDs Is Nothing) AndAlso colRasterObjIDs.Count > 0 Then
        Dim selH As New HMapSelection
        For Each RasterObjID As ObjectId In colRasterObjIDs
          Dim tmpObj As Autodesk.AutoCAD.DatabaseServices.DBObject = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(acTrans, RasterObjID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
          HMapObjects.getHMapSelFromDBObj(acTrans, AcDoc, tmpObj, selH)
        Next
        ' updateSigGeoms runs only when the gathered selection is not empty.
        If selH.Count("") > 0 Then
          HMapSelection.updateSigGeoms(acTrans, AcDoc, selH)
        End If
      End If

      ' The transaction is committed only when no step threw. In the error path, Dispose in
      ' Finally runs without a commit, so the changes are discarded.
      acTrans.Commit()

    Catch ex As Exception
      TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error while updating raster geometry", "TORTERIO.HMap.AppGlobal.rasterGeom", ex,
                                           TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)

    Finally
      ' The transaction is disposed before the lock is released, so the document stays locked
      ' until the transaction is closed.
      If Not acTrans Is Nothing Then
        acTrans.Dispose()
        acTrans = Nothing
      End If
      If Not acDocLock Is Nothing Then
        acDocLock.Dispose()
        acDocLock = Nothing
      End If
      If Not AcDoc Is Nothing Then
        AcDoc = Nothing
      End If
      TORTERIO.HMap.AcadDocHandler.EnableEvents = True
    End Try
  End Sub

  ''' <summary>
  ''' Höhenkoten als Punkte generieren 
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub createPointsFromHMapSymbols()
    ' Skips when the height-block name list is two characters or shorter, which the code treats as
    ' having no names to select.
    If HMapSymbols.BlockNames_HOEHE.Length <= 2 Then Exit Sub
    Dim AcDoc As Autodesk.AutoCAD.ApplicationServices.Document = TORTERIO.HMap.AcadDocHandler.AcadDoc

    ' The selection runs before the document is locked. If nothing matches, the method returns
    ' without opening a transaction.
    Dim selSet As Autodesk.AutoCAD.EditorInput.SelectionSet = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(
      AcDoc.Editor, HMapSymbols.BlockNames_HOEHE, Nothing, True, False, Nothing)
    If selSet Is Nothing OrElse selSet.GetObjectIds.Length <= 0 Then Exit Sub

    Dim acDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
    Dim acTrans As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
    Dim commitOk As Boolean = False
    Try
      acDocLock = AcDoc.LockDocument
      acTrans = AcDoc.Database.TransactionManager.StartTransaction

      Dim modelSpace As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord
      ' Model space is opened for write once, so each new DBPoint below can be appended to it.
      modelSpace = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(acTrans, AcDoc.Database, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)

      For Each HMapSymbID As Autodesk.AutoCAD.DatabaseServices.ObjectId In selSet.GetObjectIds
        Dim hBlk As New HMapObjects.HMapBlock(HMapSymbID)
        ' Symbols whose cached block data cannot be read are skipped, not treated as errors.
        If hBlk Is Nothing OrElse Not hBlk.getCacheData(acTrans) Then Continue For

        Try
          Dim Hoehe_X As Double = hBlk.PntX
          Dim Hoehe_Y As Double = hBlk.PntY
          ' Val reads "." (or "," turned into ".") as decimal sign independent of the culture and
          ' returns 0 for text, which the zero check below turns into skipping this symbol.
          Dim Hoehe_Z As Double = Val(CStr(hBlk("HOEHE")).Replace(",", "."))

          ' A zero height, including unparsable text, creates no point. For example, HOEHE "12,5"
          ' gives a point at (PntX, PntY, 12.5).
          If Not Hoehe_Z = 0 Then
            Dim Punk As Autodesk.AutoCAD.DatabaseServices.DBPoint = New Autodesk.AutoCAD.DatabaseServices.DBPoint(New Autodesk.AutoCAD.Geometry.Point3d(Hoehe_X, Hoehe_Y, Hoehe_Z))
            modelSpace.AppendEntity(Punk)
            ' A new entity must be registered with the transaction after AppendEntity, or it is
            ' not owned by the transaction and is not committed with it.
            acTrans.AddNewlyCreatedDBObject(Punk, True)
            Punk = Nothing
          End If

        Catch ex As Exception
        End Try
      Next

      acTrans.Commit()
      ' commitOk keeps the screen refresh in Finally for runs that actually committed.
      commitOk = True
    Catch ex As Exception
      TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Error while creating height points", "TORTERIO.HMap.AppGlobal.createPointsFromHMapSymbols", ex,
                                           TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
    Finally
      If Not acTrans Is Nothing Then
        acTrans.Dispose()
        acTrans = Nothing
      End If
      If Not acDocLock Is Nothing Then
        acDocLock.Dispose()
        acDocLock = Nothing
      End If

      If commitOk Then AcDoc.Editor.UpdateScreen()
    End Try
  End Sub

  ''' <summary>
  ''' Set drawing order for Wipeouts to the drowtop to avoid AutoCAD crash
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub setHMapSymbDrawOrder()
    ' Skips when the wipeout name list is two characters or shorter, as in
    ' createPointsFromHMapSymbols.
    If HMapSymbols.BlockNames_WIPEOUT.Length <= 2 Then Exit Sub

    Const defWipeoutMaxStrLength As Integer = 1900
    Dim WipeoutNamesParts As String()

    Dim HMapAcad As Autodesk.AutoCAD.Interop.IAcadApplication = TORTERIO.HMap.AcadDocHandler.AcadAppCOM
    Dim WipeoutNamesAll As String = HMapSymbols.BlockNames_WIPEOUT
    Dim WipeoutNames() As String = {WipeoutNamesAll}
    ' Above 1900 characters, the comma-separated list is split into two filter strings, each
    ' selected separately. Example with 9 names: CInt(9 / 2) rounds 4.5 to 4 (banker's rounding),
    ' so part 0 holds names 0..4 and part 1 holds names 4..8. The name at tmpAnteil goes into both
    ' parts, and each part ends with a comma.
    If WipeoutNamesAll.Length > defWipeoutMaxStrLength Then
      WipeoutNamesParts = WipeoutNamesAll.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
      Dim tmpAnteil As Integer = CInt(WipeoutNamesParts.GetLength(0) / 2)
      WipeoutNames = New String(1) {}
      For i As Integer = 0 To tmpAnteil
        WipeoutNames(0) &= WipeoutNamesParts(i) & ","
      Next
      For i As Integer = tmpAnteil To WipeoutNamesParts.GetUpperBound(0)
        WipeoutNames(1) &= WipeoutNamesParts(i) & ","
      Next
    End If

    ' Each part has its own Try, so an error with one part is logged and the next part is still
    ' processed.
    For Each WipeoutNamesPart As String In WipeoutNames
      Try
        ' The filter matches block references in the Model layout whose block name is in the
        ' comma-separated list. It uses the list syntax of AutoCAD selection filters.
        Dim SelFilt As AutoCAD.EditorInput.SelectionFilter = New AutoCAD.EditorInput.SelectionFilter(New AutoCAD.DatabaseServices.TypedValue() _
        {
          New AutoCAD.DatabaseServices.TypedValue(CInt(DxfCode.LayoutName), "Model"),
          New AutoCAD.DatabaseServices.TypedValue(CInt(DxfCode.BlockName), WipeoutNamesPart)
        })

        ' SelectAll selects without prompting, using the document editor from AcadDocHandler.
        Dim pSelRes As AutoCAD.EditorInput.PromptSelectionResult = TORTERIO.HMap.AcadDocHandler.AcadDocED.SelectAll(SelFilt)
        If Not (pSelRes Is Nothing) AndAlso Not (pSelRes.Value Is Nothing) AndAlso pSelRes.Value.GetObjectIds.Length > 0 Then
          Dim objIDColl As ObjectIdCollection = New ObjectIdCollection(pSelRes.Value.GetObjectIds)

          ' The draw order change is applied to the selected IDs, relative to the model space
          ' record.
          TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setObjectDrawOrder(TORTERIO.HMap.AcadDocHandler.AcadDoc,
                                                        TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpaceID(TORTERIO.HMap.AcadDocHandler.AcadDocDB),
                                                        objIDColl, False, True)
        End If
      Catch ex As Exception
        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Unkown error while modifying draworder", "TORTERIO.HMap.AppGlobal.setHMapSymbDrawOrder", ex,
                                             TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
      End Try
    Next
  End Sub

  Public Shared Sub setTextLesbar()
    ' The last message ID before the call lets Finally show only the messages that TextLesbar
    ' added during this run.
    Dim lastMsgId As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
    Try
      ' The settings path may hold the placeholder <TORTERIOAcadAppsPath>, which is replaced by
      ' the configured apps path before use.
      Dim HMapConfigFile_TextLesbar As String = Replace(My.Settings.HMapConfigFile_Textlesbar, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
      TORTERIO.TORTERIOAcadTextLesbar.TextLesbar(HMapConfigFile_TextLesbar, False, False)
    Catch ex As Exception
    Finally
      ' Exceptions are swallowed, but new messages are still shown from Finally.
      If TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All) > lastMsgId Then
        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsgId, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Punk neunumerieren
  ''' </summary>
  ''' <remarks></remarks>
  Public Shared Sub renumPoints()
    Dim AcDoc As Autodesk.AutoCAD.ApplicationServices.Document = TORTERIO.HMap.AcadDocHandler.AcadDoc
    Try
      ' The start-number check reads the UI text box. renumPointsDetail takes the number from
      ' My.Settings.AppForm_Point_VorgabePNR instead.
      If Not (HMapMainUI.TXT_Point_VorgabePNr.Text Is Nothing) AndAlso HMapMainUI.TXT_Point_VorgabePNr.Text.Trim.Length > 0 Then
        Dim optParamProperty As AutoCAD.EditorInput.PromptKeywordOptions
        optParamProperty = New AutoCAD.EditorInput.PromptKeywordOptions("Selektion")
        optParamProperty.Keywords.Add("Einzel")
        optParamProperty.Keywords.Add("Mehrfach")
        optParamProperty.Keywords.Add("Polylinie entlang")
        ' Only the three keywords are accepted. Any non-OK status, such as a cancel, leaves the
        ' outer Try with no action.
        optParamProperty.AllowArbitraryInput = False
        optParamProperty.AppendKeywordsToMessage = True
        Dim resParamProperty As AutoCAD.EditorInput.PromptResult

        resParamProperty = AcDoc.Editor.GetKeywords(optParamProperty)
        If resParamProperty.Status <> AutoCAD.EditorInput.PromptStatus.OK Then
          Exit Try
        End If
        Select Case resParamProperty.StringResult
          Case "Einzel"
            Dim AcDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
            Dim TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
            Try
              AcDocLock = AcDoc.LockDocument
              Dim EntName As AutoCAD.EditorInput.PromptEntityResult
              ' The user is prompted again and again until a pick fails or is cancelled. Each pick
              ' uses its own transaction, committed on its own, so earlier renumberings stay when
              ' a later pick fails.
              Do
                EntName = AcDoc.Editor.GetEntity(vbCrLf & "Block wählen: ")
                If EntName.Status = AutoCAD.EditorInput.PromptStatus.OK Then
                  Try
                    TrAct = AcDoc.Database.TransactionManager.StartTransaction
                    Dim TrObj As Autodesk.AutoCAD.DatabaseServices.DBObject = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, EntName.ObjectId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                    ' The type is compared exactly, so only objects whose runtime type is
                    ' BlockReference itself are accepted.
                    If TrObj.GetType.Equals(GetType(Autodesk.AutoCAD.DatabaseServices.BlockReference)) Then
                      Dim BlockBlockRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = TrObj
                      Dim blkName As String = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getBlockName(TrAct, BlockBlockRef, True)
                      ' The name is matched with commas on both sides, so the list must have a
                      ' comma before and after each name, and an upper-case name must be stored
                      ' there to match.
                      If HMapSymbols.BlockNames_PNR.IndexOf("," & blkName.ToUpper & ",") >= 0 Then
                        If Not renumPointsDetail(TrAct, TrObj.ObjectId) Then
                          TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Punkt umnumerieren", "TORTERIO.HMap.AppGlobal.renumPoints", Nothing,
                                                               TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        End If
                      Else
                        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCr & "gezeigter Block ist kein HMap-Symbol ('" & blkName & "')", True, False, True)
                      End If
                    Else
                      TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCr & "gezeigtes Element war kein Block", True, False, True)
                    End If
                    ' Commit runs also after the messages about a wrong element. In that case
                    ' nothing was changed, so committing is harmless.
                    TrAct.Commit()
                  Catch ex As Exception
                  Finally
                    If Not (TrAct Is Nothing) Then
                      TrAct.Dispose() : TrAct = Nothing
                    End If
                  End Try
                Else
                  Exit Do
                End If
              Loop
            Catch ex As Exception
            Finally
              ' These checks close the last transaction and the lock if the loop is left through
              ' an exception.
              If Not TrAct Is Nothing Then
                TrAct.Dispose() : TrAct = Nothing
              End If
              If Not AcDocLock Is Nothing Then
                AcDocLock.Dispose() : AcDocLock = Nothing
              End If
            End Try
          Case "Mehrfach"
            Dim selSet As Autodesk.AutoCAD.EditorInput.SelectionSet
            ' Only blocks named in BlockNames_PNR can be picked, with the given prompt. The
            ' selection set's order decides the order of the new numbers.
            selSet = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(AcDoc.Editor, HMapSymbols.BlockNames_PNR,
                                                                             Nothing, True, True, vbCr & "Blöcke wählen: ")
            If Not (selSet Is Nothing) AndAlso selSet.GetObjectIds.Length > 0 Then
              Dim AcDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
              Dim TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
              Try
                AcDocLock = AcDoc.LockDocument
                TrAct = AcDoc.Database.TransactionManager.StartTransaction

                For Each selObj As Autodesk.AutoCAD.EditorInput.SelectedObject In selSet
                  ' A failure on one point is logged, and the loop goes on with the next point.
                  ' The shared start number is not advanced for a point that failed inside
                  ' renumPointsDetail.
                  If Not renumPointsDetail(TrAct, selObj.ObjectId) Then
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Punkt umnumerieren", "TORTERIO.HMap.AppGlobal.renumPoints", Nothing,
                                                         TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                  End If
                Next

                TrAct.Commit()
              Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Punkt-Neunumerierung", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
              Finally
                If Not TrAct Is Nothing Then
                  TrAct.Dispose() : TrAct = Nothing
                End If
                If Not AcDocLock Is Nothing Then
                  AcDocLock.Dispose() : AcDocLock = Nothing
                End If
              End Try
            End If
          ' Both keyword strings lead to the polyline mode.
          Case "Polylinie", "Polylinie entlang" 'Polylinie entlang

            Dim selSet As Autodesk.AutoCAD.EditorInput.SelectionSet
            ' Candidate point blocks are collected first. The curve and the distance are asked for
            ' afterwards.
            selSet = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(AcDoc.Editor, HMapSymbols.BlockNames_PNR, Nothing, True, False, "")
            If Not (selSet Is Nothing) AndAlso selSet.GetObjectIds.Length > 0 Then
              Dim AcDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
              Dim TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing

              Try
                AcDocLock = AcDoc.LockDocument
                TrAct = AcDoc.Database.TransactionManager.StartTransaction

                Dim curve As Autodesk.AutoCAD.DatabaseServices.Curve = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingleCurve(
                  TrAct, AcDoc, "Polylinie wählen: ", Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead, False)
                If Not (curve Is Nothing) Then
                  ' The curve is projected onto the XY plane along Z, so the distance test below
                  ' is horizontal and ignores heights.
                  Dim curvePlan As Autodesk.AutoCAD.DatabaseServices.Curve = curve.GetProjectedCurve(New Autodesk.AutoCAD.Geometry.Plane, New Autodesk.AutoCAD.Geometry.Vector3d(0, 0, 1))
                  Dim pdoMaxDist As New AutoCAD.EditorInput.PromptDistanceOptions("Max. Abstand zu Polylinie: ")
                  pdoMaxDist.AllowNegative = False
                  pdoMaxDist.AllowZero = True
                  ' The last distance used is offered as the default and is saved again below when
                  ' the user changes it.
                  pdoMaxDist.DefaultValue = My.Settings.HMapPnt_Renumber_MaxDistToPoly
                  Dim pdrMaxDist As AutoCAD.EditorInput.PromptDoubleResult = AcDoc.Editor.GetDistance(pdoMaxDist)
                  If Not (pdrMaxDist Is Nothing) AndAlso pdrMaxDist.Status = AutoCAD.EditorInput.PromptStatus.OK AndAlso pdrMaxDist.Value >= 0 Then
                    Dim MaxDist As Double = pdrMaxDist.Value

                    'Renumerieren anhand des Abstandes von der Startkurve
                    Dim curveParam As New SortedList(Of Double, Autodesk.AutoCAD.DatabaseServices.ObjectId)
                    For Each selObj As Autodesk.AutoCAD.EditorInput.SelectedObject In selSet
                      Dim pnt As Autodesk.AutoCAD.DatabaseServices.BlockReference = TryCast(TrAct.GetObject(selObj.ObjectId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead),
                        Autodesk.AutoCAD.DatabaseServices.BlockReference)
                      If Not (pnt Is Nothing) Then
                        Dim pntP3d As New Autodesk.AutoCAD.Geometry.Point3d(pnt.Position.X, pnt.Position.Y, 0)
                        ' Both the point and the curve are flattened to Z = 0. For example, with
                        ' MaxDist 5, a point 3 units beside the polyline is included whatever its
                        ' height.
                        Dim hoirzDistToCurve As Double = curvePlan.GetClosestPointTo(pntP3d, False).DistanceTo(pntP3d)
                        If hoirzDistToCurve <= MaxDist Then 'max. erlaubten Abstand berücksichten
                          ' Distanz der Projektion entlang der Curve ermitteln
                          Dim param As Double = curve.GetParameterAtPoint(curve.GetClosestPointTo(pntP3d, New Autodesk.AutoCAD.Geometry.Vector3d(0, 0, 1), False))
                          ' Keys must be unique in a SortedList. Two points at parameter 2.5 are
                          ' stored at 2.5 and 2.5001, so both keep their order.
                          Do While curveParam.ContainsKey(param)
                            param += 0.0001 'Eindeutig machen
                          Loop
                          curveParam.Add(param, pnt.ObjectId)
                        End If
                      End If
                    Next
                    ' Values come out in ascending parameter order, so numbers increase along the
                    ' polyline direction.
                    For Each OID As Autodesk.AutoCAD.DatabaseServices.ObjectId In curveParam.Values
                      If Not renumPointsDetail(TrAct, OID) Then
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Punkt umnumerieren", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                      End If
                    Next
                    ' The setting is written and saved only when the distance differs from the
                    ' stored one.
                    If My.Settings.HMapPnt_Renumber_MaxDistToPoly <> MaxDist Then
                      My.Settings.HMapPnt_Renumber_MaxDistToPoly = MaxDist
                      My.Settings.Save()
                    End If
                  End If
                End If

                ' The commit also runs when no curve was picked or the distance prompt was
                ' cancelled. In those cases nothing was modified.
                TrAct.Commit()
              Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Punkt-Neunumerierung", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
              Finally
                If Not (TrAct Is Nothing) Then
                  TrAct.Dispose() : TrAct = Nothing
                End If
                If Not (AcDocLock Is Nothing) Then
                  AcDocLock.Dispose() : AcDocLock = Nothing
                End If
              End Try
            Else
              TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Keine Vermessungpunkte gefunden", True, False, True)
            End If

        End Select
      Else
        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine (Start-)Punktnummer in HMap-Fenster angegeben", "TORTERIO.HMap.AppGlobal.renumPoints", Nothing,
                                             TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
      End If
    Catch ex As Exception
      TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Punkt-Neunumerierung", "TORTERIO.HMap.AppGlobal.renumPoints", ex,
                                           TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
    End Try
  End Sub

  Friend Shared Function renumPointsDetail(
      ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
      ByRef ObjID As Autodesk.AutoCAD.DatabaseServices.ObjectId
      ) As Boolean
    ' The result starts as True, so the early Exit Function paths below return True without
    ' advancing the number.
    renumPointsDetail = True
    Try
      Dim PNrInput As String = My.Settings.AppForm_Point_VorgabePNR
      ' The part before "@" is the point number. The KGNr is taken only when the input contains
      ' "@".
      Dim PNr As String = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(PNrInput, 0, "@")
      Dim KGNr As String = IIf(PNrInput.IndexOf("@") >= 0, TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(PNrInput, -1, "@"), "")
      ' With the checkbox off, KGNr is cleared. The setting written below then keeps only the
      ' point number.
      If Not (HMapMainUI.CHK_Point_KGNrUsed.Checked) Then KGNr = ""

      Dim blkHMapPNr As New HMapObjects.HMapBlock(ObjID)
      If Not blkHMapPNr.getCacheData(TrAct) Then Exit Function
      ' Attribute values are set in the cache first. They are written to the block only by
      ' saveCacheData.
      blkHMapPNr("PNR") = PNr 'alten wert eintragen, dann testen ob obj noch gültig ist
      If HMapMainUI.CHK_Point_KGNrUsed.Checked Then
        blkHMapPNr("KGNR") = KGNr
      End If
      ' When the save fails, the stored start number is left unchanged, so the same number is used
      ' for the next point.
      If Not blkHMapPNr.saveCacheData(TrAct, False) Then
        Exit Function
      End If
      ' The setting is advanced only after a successful save. This keeps the running counter in
      ' step with the blocks actually written.
      PNr = HMapSymbols.getNextPNr(PNr)
      If KGNr.Length > 0 Then
        My.Settings.AppForm_Point_VorgabePNR = PNr & "@" & KGNr
      Else
        My.Settings.AppForm_Point_VorgabePNR = PNr
      End If
      renumPointsDetail = True
    Catch ex As Exception
      TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Punkt umnumerieren", "TORTERIO.HMap.AppGlobal.renumPointsDetail", ex,
                                           TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
      renumPointsDetail = False
    End Try
  End Function

  ''' <summary>
  ''' With ZFromElev True, each height block moves to Z equal to its HOEHE value. Blocks with a zero
  ''' or unparsable value are left unchanged. With False, every block not already at Z = 0 is moved
  ''' to Z = 0. Both modes keep the X and Y from the cached block data and count each move for the
  ''' final message.
  ''' </summary>
  Public Shared Sub setPointsZtoHeight(Optional ZFromElev As Boolean = True)
    If HMapSymbols.BlockNames_HOEHE.Length <= 2 Then Exit Sub
    Dim AcDoc As Autodesk.AutoCAD.ApplicationServices.Document = TORTERIO.HMap.AcadDocHandler.AcadDoc
    Dim selSet As Autodesk.AutoCAD.EditorInput.SelectionSet
    selSet = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(AcDoc.Editor, HMapSymbols.BlockNames_HOEHE, Nothing, True, False, Nothing)
    If Not (selSet Is Nothing) AndAlso selSet.GetObjectIds.Length > 0 Then
      Dim AcDocLock As Autodesk.AutoCAD.ApplicationServices.DocumentLock = Nothing
      Dim TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
      Dim CommitOk As Boolean = False
      Dim changeCnt As Integer = 0
      Try
        AcDocLock = AcDoc.LockDocument
        TrAct = AcDoc.Database.TransactionManager.StartTransaction

        For Each HMapSymbID As Autodesk.AutoCAD.DatabaseServices.ObjectId In selSet.GetObjectIds
          Dim hBlk As New HMapObjects.HMapBlock(HMapSymbID)
          ' Blocks whose cache cannot be read are skipped and are not counted.
          If hBlk Is Nothing OrElse Not hBlk.getCacheData(TrAct) Then Continue For

          Try
            Dim Hoehe_X As Double = hBlk.PntX
            Dim Hoehe_Y As Double = hBlk.PntY

            If ZFromElev Then
              ' Unlike createPointsFromHMapSymbols, the value is not comma-replaced. Val stops at
              ' a comma, so "12,5" is read as 12.
              Dim Hoehe_Z As Double = Val(hBlk("HOEHE"))
              If Not (Hoehe_Z = 0) Then
                Dim blkBlockRef As Autodesk.AutoCAD.DatabaseServices.BlockReference
                blkBlockRef = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, HMapSymbID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                ' The block reference is opened for write and moved to its new position.
                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefMove(TrAct, blkBlockRef, New Autodesk.AutoCAD.Geometry.Point3d(Hoehe_X, Hoehe_Y, Hoehe_Z))
                changeCnt += 1
              End If
            Else
              Dim blkBlockRef As Autodesk.AutoCAD.DatabaseServices.BlockReference
              blkBlockRef = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, HMapSymbID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
              ' Blocks already at Z = 0 are not opened or moved again, so the count includes only
              ' the blocks that actually changed.
              If Not (blkBlockRef.Position.Z = 0) Then
                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefMove(TrAct, blkBlockRef, New Autodesk.AutoCAD.Geometry.Point3d(Hoehe_X, Hoehe_Y, 0))
                changeCnt += 1
              End If
            End If
          Catch ex As Exception
          End Try
        Next

        ' Errors on single blocks are swallowed inside the loop, so one bad symbol does not stop
        ' the others. All moves are committed together here.
        TrAct.Commit()
        CommitOk = True
      Catch ex As Exception
      Finally
        If Not TrAct Is Nothing Then
          TrAct.Dispose() : TrAct = Nothing
        End If
        If Not AcDocLock Is Nothing Then
          AcDocLock.Dispose() : AcDocLock = Nothing
        End If
        If CommitOk Then AcDoc.Editor.UpdateScreen()
        ' The count is reported from Finally, so the message is printed whether or not the commit
        ' ran.
        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Punkte auf Z=H verschoben: " & changeCnt.ToString, True, False, True)
      End Try
    End If
  End Sub

End Class
