' Post-processes a freshly inserted symbol block and keeps plan-scale-dependent sizes in the
' active AutoCAD drawing in step. AcadInsertSimulatePostProcess takes an inserted block reference
' through rotation, scaling, optional flattening to Z 0, writing the HOEHE attribute and assigning
' the next point number. Each step uses its own document lock and transaction, disposed in Finally
' blocks. rescalePointsAndDiv resizes auto-scaling symbols, HMAP dimension styles and dimensions
' to AppGlobal.HMapDWGMassstab. insertTemplate brings a template drawing's definitions into the
' drawing. Scales are derived as HMapDWGMassstab / 1000, with traffic-symbol exceptions chosen by
' My.Settings.HMapVerk_UseProgVersion.
Imports System.Data.OleDb

Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices



Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOGisConn
Imports TORTERIO.HMapGIS
Imports TORTERIO.HMapDGM
Imports TORTERIO.HMapDCAD

Imports TORTERIO.DataGrids
Imports System.Windows.Forms

Partial Public Class AppGlobal

#Region "globale Eigenschaften"

#End Region


#Region "Insert-Post-Process"
  ''' <summary>
  ''' BlRef is the COM reference of the inserted block and BlDef supplies its rotation and scale
  ''' settings. NewZ at its default Double.MinValue means "use the insertion Z". CodeStr reaches
  ''' LCODE only when a point-number preset is set. Exceptions inside each step are caught, so the
  ''' function returns True in every case.
  ''' </summary>
  Public Shared Function AcadInsertSimulatePostProcess(ByRef AcadDoc As Document, ByRef BlRef As AcadBlockReference, ByRef BlDef As Type2Block, _
                                                       Optional ByVal NewZ As Double = Double.MinValue, Optional ByVal CodeStr As String = "") As Boolean

    Dim pAcadIApp As IAcadApplication = AcadDocHandler.AcadApp
    ' The COM document is needed for GetVariable and Utility.AngleFromXAxis in the alignedDY case.
    Dim pACadIDoc As IAcadDocument = AcadVersionSpecific.getAcadDocCOM(AcadDoc, False)

    'insert pos
    Dim BlRefInsPos As Double() = BlRef.InsertionPoint
    'initialize rotation
    Dim NewRotation As Double = 0

    'rotieren
    Select Case BlDef.AutoRotate
      ' Leaves the rotation as inserted; NewRotation is only applied in the line-aligned cases.
      Case AutoRotateTypes.none
      Case AutoRotateTypes.autoMode
        Dim DocLock As DocumentLock = Nothing
        Dim ObjTrans As Transaction = Nothing
        Try
          DocLock = AcadDoc.LockDocument
          ObjTrans = AcadDoc.Database.TransactionManager.StartTransaction
          BlRef.Rotation = 0

          ObjTrans.Commit()
        Catch ex As Exception
        Finally
          If Not ObjTrans Is Nothing Then
            ObjTrans.Dispose()
            ObjTrans = Nothing
          End If
          If Not DocLock Is Nothing Then
            DocLock.Dispose()
            DocLock = Nothing
          End If
        End Try
      Case AutoRotateTypes.alignedDY
        'zu DY-Grad
        Dim DocLock As DocumentLock = Nothing
        Dim ObjTrans As Transaction = Nothing
        Try
          DocLock = AcadDoc.LockDocument
          ObjTrans = AcadDoc.Database.TransactionManager.StartTransaction

          ' Cancels the view twist and the UCS X direction so the block lies square to the screen;
          ' e.g. VIEWTWIST 0.5 rad with UCSXDIR along world X (angle 0) gives rotation -0.5 rad.
          BlRef.Rotation = -1 * CDbl(pACadIDoc.GetVariable("VIEWTWIST")) - pACadIDoc.Utility.AngleFromXAxis(New Double() {0, 0, 0}, pACadIDoc.GetVariable("UCSXDIR"))

          ObjTrans.Commit()
        Catch ex As Exception
        Finally
          If Not ObjTrans Is Nothing Then
            ObjTrans.Dispose()
            ObjTrans = Nothing
          End If
          If Not DocLock Is Nothing Then
            DocLock.Dispose()
            DocLock = Nothing
          End If
        End Try
      Case AutoRotateTypes.alignedLine, AutoRotateTypes.alignedLineOrthogonal
        'in die angrenzende Lesung
        Dim fpSearchPoint As Double() = BlRefInsPos
        ' The same 0.01 drawing units serve as the pick tolerance around the insertion point and
        ' as the sampling step along a found curve.
        Dim LineEps As Double = 0.01
        Dim fpSearchPoint3d As Point3d = New Point3d(fpSearchPoint(0), fpSearchPoint(1), fpSearchPoint(2))

        ' Collects every object touching a small area around the insertion point, which normally
        ' includes the inserted block itself.
        Dim CurrDocSelSet As ObjectIdCollection = TORTERIOAcTools.getSelectionSet_atPoint(AcadDoc.Editor, fpSearchPoint3d, LineEps)

        If Not CurrDocSelSet Is Nothing Then
          If CurrDocSelSet.Count > 0 Then

            Dim DocLock As DocumentLock = Nothing
            Dim ObjTrans As Transaction = Nothing
            Try
              DocLock = AcadDoc.LockDocument()
              ObjTrans = AcadDoc.Database.TransactionManager.StartTransaction()

              For i As Integer = 0 To CurrDocSelSet.Count - 1

                Dim pObj As DBObject = TORTERIOAcTools.getObjectByObjectID(ObjTrans, CurrDocSelSet.Item(i), OpenMode.ForRead)

                ' The COM Handle is a hex string, so the .NET handle value is converted with Hex
                ' before comparing; this skips the block being post-processed.
                If Hex(pObj.Handle.Value) <> BlRef.Handle Then

                  ' Matching is on the exact runtime type name, so curves of other types, such as
                  ' arcs or circles, fall through unmatched.
                  Select Case pObj.GetType.ToString
                    Case GetType(Line).ToString, _
                         GetType(Polyline).ToString(), _
                         GetType(Polyline2d).ToString(), _
                         GetType(Polyline3d).ToString(), _
                         GetType(Spline).ToString()
                      If BlDef.AutoRotate = AutoRotateTypes.alignedLine Then
                        Try
                          Dim crv As Curve = pObj
                          'closest
                          Dim closestOnCrv As Point3d = crv.GetClosestPointTo(fpSearchPoint3d, False)
                          'dist at parameter
                          Dim distAtCrv As Double = crv.GetDistAtPoint(closestOnCrv)
                          'p1 und p2 für die laterate
                          Dim p1 As Point3d
                          Dim p2 As Point3d
                          Try
                            ' Near a curve end the distance can leave the curve and GetPointAtDist
                            ' throws; the insertion point then stands in for the missing sample
                            ' point.
                            p1 = crv.GetPointAtDist(distAtCrv - LineEps)
                          Catch ex As Exception
                            p1 = fpSearchPoint3d
                          End Try
                          Try
                            p2 = crv.GetPointAtDist(distAtCrv + LineEps)
                          Catch ex As Exception
                            p2 = fpSearchPoint3d
                          End Try
                          ' Direction of the short chord p1→p2 measured in the world XY plane; a
                          ' chord along (1,1,0) yields π/4.
                          NewRotation = p1.GetVectorTo(p2).AngleOnPlane(New Plane())
                          ' The first qualifying object in selection order decides the rotation.
                          Exit For

                        Catch ex As Exception
                        End Try
                      End If

                    Case GetType(BlockReference).ToString
                      If BlDef.AutoRotate = AutoRotateTypes.alignedLineOrthogonal Then
                        'Darüberliegende Rotation beachten
                        NewRotation = CType(pObj, BlockReference).Rotation

                        Exit For
                      End If
                  End Select
                End If
              Next

              Dim BlRefin As BlockReference = TORTERIOAcTools.getObjectByHandle(ObjTrans, AcadDoc.Database, BlRef.Handle, OpenMode.ForWrite)
              ' Final angle = found direction + BlDef.AutoRotateAngleRad; a line at 30° with an
              ' offset of π/2 gives 120°. If nothing matched, only the offset is applied.
              TORTERIOAcTools.BlockRefRotation(ObjTrans, BlRefin, NewRotation + BlDef.AutoRotateAngleRad)

              ObjTrans.Commit()

            Catch ex As Exception
            Finally
              If Not ObjTrans Is Nothing Then
                ObjTrans.Dispose()
                ObjTrans = Nothing
              End If
              If Not DocLock Is Nothing Then
                DocLock.Dispose()
                DocLock = Nothing
              End If
            End Try
          End If
        End If
    End Select

    'Skalieren

    Dim NewScaling As Double = BlRef.XScaleFactor
    ' NewScaling starts at the current X scale, so with ScaleToPlanscale <= 0 the scale comparison
    ' further down finds no difference and the block is left unscaled.
    If BlDef.ScaleToPlanscale > 0 Then

      'NewScaling in Massstab des Planes
      NewScaling = AppGlobal.HMapDWGMassstab / 1000
      ' With annotative scaling active, the block is handed to updateSymbAnnoScalable_Single and
      ' the ScaleEntity step below is skipped.
      If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
        Dim DocLock As DocumentLock = Nothing
        Dim ObjTrans As Transaction = Nothing
        Try
          DocLock = AcadDoc.LockDocument()
          ObjTrans = AcadDoc.Database.TransactionManager.StartTransaction()

          Dim pObj As BlockReference = TORTERIOAcTools.getObjectByHandle(ObjTrans, AcadDoc.Database, CLng("&h" & BlRef.Handle), OpenMode.ForRead)

          F_HMapScaleListEdit.updateSymbAnnoScalable_Single(ObjTrans, pObj)

          ObjTrans.Commit()
        Catch ex As Exception
        Finally
          If Not ObjTrans Is Nothing Then
            ObjTrans.Dispose()
            ObjTrans = Nothing
          End If
          If Not DocLock Is Nothing Then
            DocLock.Dispose()
            DocLock = Nothing
          End If
        End Try
      End If

      If My.Settings.HMapVerk_UseProgVersion = 1 Then
        'wegen festgelegter Massstäbe in HMap_Verkehr
        If My.Settings.HMapVerk_VZScaleFromMassstab = False Then
          ' The Like pattern matches full names containing a CARLO folder segment delimited by
          ' slash or backslash.
          If BlDef.BlockFullName.ToUpper Like "*[\/]CARLO[\/]*" Then

            ' The order matters: VT_VZ_MASTSICHT must be tested before VT_VZ_*, which would also
            ' match it.
            If (BlDef.BlockName.ToUpper) Like ("AL_AL_MAST*") Then
              NewScaling = HMapVerkDB.HMapVerkConfig.ScaleBef * AppGlobal.HMapDWGMassstab / 1000

            ElseIf (BlDef.BlockName.ToUpper) Like ("VT_VZ_MASTSICHT") Then
              NewScaling = HMapVerkDB.HMapVerkConfig.ScaleBetr * AppGlobal.HMapDWGMassstab / 1000
            ElseIf (BlDef.BlockName.ToUpper) Like ("VT_VZ_*") Then
              NewScaling = HMapVerkDB.HMapVerkConfig.ScaleVZ * AppGlobal.HMapDWGMassstab / 1000
            End If

          End If
        End If
      ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
        If HMapVerkDB2.VerkehrObjFunctions.isVerkehrBlock(BlDef.BlockName) Then
          ' Version 2 uses ScaleVZ as the absolute factor, not multiplied by the plan scale.
          NewScaling = HMapVerkDB2.VerkehrConfig.ScaleVZ
        End If
      End If
    End If

    If Not F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
      If Not BlRef.XScaleFactor = NewScaling Then
        ' Scales about the insertion point by the ratio of new to current X scale; current 0.25
        ' and target 0.5 give a factor of 2.
        BlRef.ScaleEntity(BlRef.InsertionPoint, NewScaling / BlRef.XScaleFactor)
      End If
    End If

    'Höhe
    Dim BlrefZ As Double = BlRefInsPos(2)
    'alle Symbole in die Ebene der Südpunkte heben
    If My.Settings.AppForm_Point_Zto0 Then
      ' BlrefZ keeps the original height, so after flattening it can still be stored in HOEHE;
      ' e.g. inserted at Z 312.4, placed at 0, HOEHE becomes 312.4.
      If Not BlrefZ = 0 Then
        Try
          BlRefInsPos(2) = 0
          BlRef.InsertionPoint = BlRefInsPos
        Catch ex As Exception
        End Try
      End If
    End If

    Dim BlParamsSet As Boolean = True

    ' BlParamsSet is True just above, so this block runs on every call.
    If NewZ > Double.MinValue OrElse BlParamsSet Then


      ' Double.MinValue is the "no height given" marker; the insertion Z read before flattening is
      ' used instead.
      If NewZ <= Double.MinValue Then NewZ = BlrefZ
      Dim DocLock As DocumentLock = Nothing
      Dim ObjTrans As Transaction = Nothing
      Try
        DocLock = AcadDoc.LockDocument()
        ObjTrans = AcadDoc.Database.TransactionManager.StartTransaction
        Dim pId As ObjectId = TORTERIOAcTools.getObjectIDByHandle(AcadDoc.Database, BlRef.Handle)
        Dim pObj As New HMapObjects.HMapBlock(pId)
        ' Attribute values are only accessible after getCacheData succeeds for the block found by
        ' handle.
        If Not pObj Is Nothing AndAlso pObj.getCacheData(ObjTrans) Then

          If pObj.includes_HOEHE Then
            Try
              pObj.Item("HOEHE") = NewZ
            Catch ex As Exception
            Finally
              ' Saving sits in Finally so the cache is written back even when assigning HOEHE
              ' throws.
              pObj.saveCacheData(ObjTrans, False)
            End Try

          End If
        End If

        ObjTrans.Commit()
      Catch ex As Exception
      Finally
        If Not ObjTrans Is Nothing Then
          ObjTrans.Dispose()
          ObjTrans = Nothing
        End If
        If Not DocLock Is Nothing Then
          DocLock.Dispose()
          DocLock = Nothing
        End If
      End Try
    End If

    ' A non-empty preset means every inserted point gets a number and the preset advances to the
    ' next one.
    If My.Settings.AppForm_Point_VorgabePNR.Length > 0 Then
      Dim DocLock As DocumentLock = Nothing
      Dim ObjTrans As Transaction = Nothing
      Try
        DocLock = AcadDoc.LockDocument
        ObjTrans = AcadDoc.Database.TransactionManager.StartTransaction

        Dim pId As ObjectId = TORTERIOAcTools.getObjectIDByHandle(AcadDoc.Database, BlRef.Handle)
        Dim pObj As New HMapObjects.HMapBlock(pId)
        If Not pObj Is Nothing AndAlso pObj.getCacheData(ObjTrans) Then
          Dim pv As String = ""
          Dim pk As String = ""
          Dim pnr As String
          ' With "@" the preset splits into number and second part; "100@7" gives pv "100" and pk
          ' "7", and the next number is computed from pv.
          If My.Settings.AppForm_Point_VorgabePNR.IndexOf("@") >= 0 Then
            pv = TORTERIOString.TORTERIO_StringPart(My.Settings.AppForm_Point_VorgabePNR, 0, "@")
            pk = TORTERIOString.TORTERIO_StringPart(My.Settings.AppForm_Point_VorgabePNR, -1, "@")
            pnr = HMapSymbols.getNextPNr(pv)
          Else
            pv = My.Settings.AppForm_Point_VorgabePNR
            pnr = HMapSymbols.getNextPNr(pv)
          End If
          ' The "@pk" suffix survives only when AppForm_Point_KGNrUsed is on and a second part
          ' exists; otherwise the preset holds just the next number.
          If My.Settings.AppForm_Point_KGNrUsed AndAlso pk.Length > 0 Then
            My.Settings.AppForm_Point_VorgabePNR = pnr & "@" & pk
            pHMapMainUI.TXT_Point_VorgabePNr.Text = pnr & "@" & pk
          Else
            My.Settings.AppForm_Point_VorgabePNR = pnr
            pHMapMainUI.TXT_Point_VorgabePNr.Text = pnr
          End If
          Try
            ' The block receives the current preset pv, while pnr, the following number, is stored
            ' for the next insert.
            pObj("PNR") = pv
            pObj("KGNR") = pk
            If Not String.IsNullOrEmpty(CodeStr) Then
              pObj("LCODE") = CodeStr
            End If

          Catch ex As Exception
          Finally
            pObj.saveCacheData(ObjTrans, False)
          End Try


        End If

        ObjTrans.Commit()
      Catch ex As Exception
      Finally
        If Not ObjTrans Is Nothing Then
          ObjTrans.Dispose()
          ObjTrans = Nothing
        End If
        If Not DocLock Is Nothing Then
          DocLock.Dispose()
          DocLock = Nothing
        End If
      End Try
    End If

    ' Success is reported unconditionally; callers cannot detect a failed step.
    Return True
  End Function

#End Region

#Region "m50 Daten"
  ''' <summary>
  ''' Massstab für Punkte als Propertie auslesen
  ''' lesen von Punktparametern, HMapDWGMassstab muss beim Start von AutoCAD gesetzt sein.
  ''' es werden alle Symbole deren Bl-Name in HMAPSYMBOLS.BLOCKNAMES gelistet ist auf den neuen Massstab skaliert
  ''' </summary>
  Public Shared Sub rescalePointsAndDiv()
    Dim DocLock As DocumentLock
    DocLock = Nothing
    
    Dim ObjTrans As Transaction
    ObjTrans = Nothing

    Try

      ' Event handling is suspended so the mass rescale does not trigger per-object handlers; the
      ' Finally block sets it back to True whatever its previous state.
      AcadDocHandler.EnableEvents = False

      With AcadDocHandler.AcadDoc
        DocLock = .LockDocument
        ' Only blocks whose names are listed in HMapSymbols.BlockNames_AUTOSCALE are selected.
        Dim currPtSelSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(.Editor, HMapSymbols.BlockNames_AUTOSCALE, Nothing, True, False, Nothing)

        If Not currPtSelSet Is Nothing Then
          If currPtSelSet.GetObjectIds.Length > 0 Then
            ObjTrans = .Database.TransactionManager.StartTransaction()

            For Each pSElObj As SelectedObject In currPtSelSet
              Dim pEnt As BlockReference = TORTERIOAcTools.getObjectByObjectID(ObjTrans, pSElObj.ObjectId, OpenMode.ForWrite)
              Dim blCanScale As Boolean = True
              'Ausnahmen?
              If My.Settings.HMapVerk_VZScaleFromMassstab = False Then
                Dim pBlName As String = TORTERIOAcTools.getBlockName(ObjTrans, pEnt, False).ToUpper
                If My.Settings.HMapVerk_UseProgVersion = 1 Then
                  ' In version 1 the checks use the block name alone, without the CARLO path
                  ' condition applied at insert time.
                  If (pBlName Like ("AL_AL_MAST*")) OrElse (pBlName Like ("VT_VZ_MASTSICHT")) OrElse (pBlName Like ("VT_VZ_*")) Then
                    blCanScale = False
                  End If
                ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
                  If HMapVerkDB2.VerkehrObjFunctions.isVerkehrBlock(pBlName) Then
                    blCanScale = False
                  End If
                End If
              End If

              If blCanScale Then
                Dim bObj As New HMapObjects.HMapBlock(pEnt.ObjectId())
                Dim PtSymbScale As Double = 1
                ' The per-block symbol scale defaults to 1 when no cache data can be read;
                ' PntSymbScale 2 at HMapDWGMassstab 250 gives 2 × 0.25 = 0.5.
                If Not bObj Is Nothing AndAlso bObj.getCacheData(ObjTrans) Then PtSymbScale = bObj.PntSymbScale
                TORTERIOAcTools.BlockRefScale(ObjTrans, pEnt, PtSymbScale * AppGlobal.HMapDWGMassstab / 1000)
              End If
            Next
            ObjTrans.Commit()
            ObjTrans.Dispose()
            ObjTrans = Nothing
          End If
        End If

        ' Dimension styles are updated whether or not any point symbols were found.
        ObjTrans = .Database.TransactionManager.StartTransaction()

        Dim pDimStilTable As DimStyleTable = TORTERIOAcTools.getObjectByObjectID(ObjTrans, .Database.DimStyleTableId, OpenMode.ForRead)

        For Each pDimStilId As ObjectId In pDimStilTable
          If pDimStilId.IsValid AndAlso Not pDimStilId.IsErased Then
            ' Open the dimension style for write
            Dim pDimStilEl As DimStyleTableRecord = TORTERIOAcTools.getObjectByObjectID(ObjTrans, pDimStilId, OpenMode.ForWrite)
            ' Only styles whose upper-cased name starts with HMAP receive the plan-scale dimscale.
            If Not pDimStilEl Is Nothing AndAlso pDimStilEl.Name.ToUpper Like "HMAP*" Then pDimStilEl.Dimscale = AppGlobal.HMapDWGMassstab / 1000
          End If
        Next

        ObjTrans.Commit()
        ObjTrans.Dispose()
        ObjTrans = Nothing

        ' Existing dimensions carry their own Dimscale, so each one is also updated directly.
        Dim currDimSelSet As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(.Editor, "*Dim*", Nothing, True, False, "")

        If Not currDimSelSet Is Nothing Then
          If currDimSelSet.Count > 0 Then
            ObjTrans = .Database.TransactionManager.StartTransaction()

            For Each pSElObj As SelectedObject In currDimSelSet
              ' TryCast skips selected objects that are not Dimension entities.
              Dim pDimEl As Dimension = TryCast(TORTERIOAcTools.getObjectByObjectID(ObjTrans, pSElObj.ObjectId, OpenMode.ForWrite), Dimension)
              If Not pDimEl Is Nothing Then
                pDimEl.Dimscale = AppGlobal.HMapDWGMassstab / 1000
              End If

            Next

            ObjTrans.Commit()
            ObjTrans.Dispose()

          End If
        End If

      End With
    Catch ex As Exception
      TORTERIOMessaging.MessageAdd("Neuskalierung der Punkte wegen Fehler abgebrochen", "TORTERIO.HMap.AppGlobal.rescalePoints", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)

    Finally
      If Not ObjTrans Is Nothing Then
        ObjTrans.Dispose()
        ObjTrans = Nothing
      End If
      If Not DocLock Is Nothing Then
        DocLock.Dispose()
        DocLock = Nothing
      End If
      AcadDocHandler.EnableEvents = True
    End Try
  End Sub

#End Region

#Region "Vorlage einlesen"
  ''' <summary>
  ''' Loads the configured template drawing into the active document and shows messages on a missing
  ''' file or a failed insert.
  ''' </summary>
  Public Shared Sub insertTemplate()
    Dim AcadDoc As Document
    AcadDoc = Nothing
    Dim DocLock As DocumentLock = Nothing
    Dim ObjTrans As Transaction = Nothing
    Dim ModelSpaceRec As BlockTableRecord = Nothing
    ' The previous event state is kept so the Finally block can restore it rather than forcing it
    ' on.
    Dim OldEnabled As Boolean = AcadDocHandler.EnableEvents
    Try

      ' The placeholder <TORTERIOAcadAppsPath> in the configured path is replaced by the
      ' application path setting.
      Dim pTemplatePath As String = Replace(My.Settings.HMapTemplateFile, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)
      If Not pTemplatePath Is Nothing AndAlso pTemplatePath.Length > 0 AndAlso My.Computer.FileSystem.FileExists(pTemplatePath) Then
        If AcadDocHandler.EnableEvents Then AcadDocHandler.EnableEvents = False
        'ActApp auslesen
        AcadDoc = AcadDocHandler.AcadDoc
        DocLock = AcadDoc.LockDocument
        ObjTrans = AcadDoc.Database.TransactionManager.StartTransaction()

        ModelSpaceRec = TORTERIOAcTools.getModelSpace(ObjTrans, AcadDoc.Database, OpenMode.ForWrite)
        ' The template is inserted into model space as a block reference at the origin, scale 1,
        ' rotation 0, which brings its definitions into the database.
        Dim TemplateRefID As ObjectId = TORTERIOAcTools.BlockRefInsert(ObjTrans, AcadDoc, _
                                              ModelSpaceRec, _
                                              pTemplatePath, New Point3d(0, 0, 0), Nothing, 1, 0, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgError)
        If TemplateRefID.IsValid Then
          'Lösche Block wieder
          TORTERIOAcTools.getObjectByObjectID(ObjTrans, TemplateRefID, OpenMode.ForWrite).Erase(True)

          ' Annotation settings are refreshed inside the same transaction, before commit.
          F_HMapScaleListEdit.updateAnnoSettings()

          ' Without this commit, for example when the insert fails, disposing the transaction
          ' discards the whole insert.
          ObjTrans.Commit()
        Else
          TORTERIOMessaging.MessageAdd("Fehler beim Einlesen der Vorlagendefinitionen ('" & pTemplatePath & "')", "TORTERIO.HMap.AppGlobal.insertTemplate", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
        End If
      Else
        TORTERIOMessaging.MessageAdd("Vorlagendatei in HMap-Einstellungen nicht angegeben oder ungültig ('" & pTemplatePath & "')", "TORTERIO.HMap.AppGlobal.insertTemplate", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
      End If
    Catch ex As Exception
      TORTERIOMessaging.MessageAdd("Fehler beim Einlesen der Vorlagendefinitionen", "TORTERIO.HMap.AppGlobal.insertTemplate", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.MsgError, False, Nothing)
    Finally
      If Not ObjTrans Is Nothing Then
        ObjTrans.Dispose()
        ObjTrans = Nothing
      End If
      If Not DocLock Is Nothing Then
        DocLock.Dispose()
        DocLock = Nothing
      End If
      If Not AcadDoc Is Nothing Then
        AcadDoc = Nothing
      End If
      ' Restores the event state recorded at entry, including when an exception occurred.
      If Not AcadDocHandler.EnableEvents = OldEnabled Then AcadDocHandler.EnableEvents = OldEnabled

    End Try

  End Sub

#End Region

End Class
