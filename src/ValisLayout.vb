' Builds an A0 PDF-plot layout from a project's PLA settings and places drawing content into it.
' The ValisLayout constructor creates the layout and makes it current. It then trims the layout to
' a single viewport and draws a title-block border and a data-border viewport from the two PLA
' view items. isValid reports whether all of that succeeded. addEntity and addBlockRef route
' content by a PLAN value: 2 goes into layout paper space, shifted by the title block origin, and
' 3 goes into the caller's block table record. freezeGisBaseLayers uses the data view's layer bit
' masks to freeze layers in the layout's viewports, and every method works inside the caller's
' open transaction.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.HMap.HMapValis

Public Class DwgConnect

    Private Shared pGeomRegenPassGLOBAL As Integer = 0

    ''' <summary>
    ''' Holds the ids and PLA view items that later calls use. Members stay Nothing or null ids when
    ''' construction stops partway, so callers should check isValid before adding content.
    ''' </summary>
    Public Class ValisLayout

        '-----------
        '-- set by constructor
        '-----------
        Friend pPlaInfo As ValisEnvironmentContent.EnvSettings_PLA = Nothing
        ''' <summary>
        ''' Id of the layout's block table record, that is its paper space. addEntity and
        ''' addBlockRef write PLAN=2 content here, and freezeGisBaseLayers reads its database and
        ''' viewports.
        ''' </summary>
        Friend pLayoutBlDefID As ObjectId = ObjectId.Null
        ''' <summary>
        ''' First PLA view item. Its pX and pY are subtracted from PLAN=2 coordinates so that
        ''' content lands relative to the title block placed at the origin.
        ''' </summary>
        Friend pPlaInfoView_TitleblockBorder As ValisEnvironmentContent.EnvSettings_PLA.ViewItem = Nothing
        ''' <summary>
        ''' Second PLA view item. Its pMaßstabsZahl drives PLAN=3 block scaling, and its
        ''' pLayerSettings drive the layer freezing.
        ''' </summary>
        Friend pPlaInfoView_DataBorder As ValisEnvironmentContent.EnvSettings_PLA.ViewItem = Nothing
        '--
        Friend pTitleBlockBorderObjID As ObjectId
        ''' <summary>
        ''' Result of creating the data view with True as the last argument; isValid requires it.
        ''' </summary>
        Friend pDataBorderVPOObjID As ObjectId
        '-----------

        Public Sub New(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByVal ProjectName As String)


            ' The local shadows the field. It is copied to Me.pPlaInfo only after the two-view
            ' check passes, so a failed check leaves the field Nothing.
            Dim pPlaInfo As New ValisEnvironmentContent.EnvSettings_PLA(ProjectName)
            ' Exactly two views are required: index 0 for the title block and index 1 for the data
            ' area. Any other count only logs a message.
            If Not pPlaInfo Is Nothing AndAlso pPlaInfo.pViewItems.Count = 2 Then
                Me.pPlaInfo = pPlaInfo

                Dim pLayoutName As String = ProjectName
                Dim pPlotterName As String = ""
                Dim pPaperSizeName As String = ""
                pPlotterName = "DWG to PDF.pc3"
                pPaperSizeName = "ISO full bleed A0 (841.00 x 1189.00 mm)"
                ' The layout is named after the project. An invalid returned id leads to the "(2)"
                ' message and no further setup.
                Dim pLayoutID As ObjectId = TORTERIOAcLayout.createLayout(AcadDocDB, pLayoutName, pPlotterName, pPaperSizeName, False, True)
                If pLayoutID.IsValid Then
                    ' The layout is opened only to read its name and block table record id; the
                    ' current layout is then switched to it by name.
                    Dim pLayout As Layout = TrAct.GetObject(pLayoutID, OpenMode.ForRead)
                    '--
                    LayoutManager.Current.CurrentLayout = pLayout.LayoutName
                    '--
                    Dim pLayoutBTR As BlockTableRecord = TrAct _
                        .GetObject(pLayout.BlockTableRecordId, OpenMode.ForWrite)
                    Me.pLayoutBlDefID = pLayout.BlockTableRecordId
                    '-- Loesche allfaellig vorhandene VPORTS AUSSER dem ersten
                    Dim pCounter As Integer = 0
                    ' Counts viewport entities in iteration order and erases every one after the
                    ' first, so only the first remains. In AutoCAD the first viewport of a layout
                    ' is its own paper-space view. Invalid or erased ids are skipped and not
                    ' counted.
                    For Each pBTRelement As ObjectId In pLayoutBTR
                        If pBTRelement.IsValid AndAlso Not pBTRelement.IsErased Then
                            If pBTRelement.ObjectClass.DxfName = "VIEWPORT" Then
                                pCounter = pCounter + 1
                                If pCounter > 1 Then
                                    TrAct.GetObject(pBTRelement, OpenMode.ForWrite).Erase()
                                End If
                            End If
                        End If
                    Next
                    '--
                    Me.pPlaInfoView_TitleblockBorder = pPlaInfo.pViewItems(0) 'Kopf' --> Titelblock
                    ' The title block border is created at the origin only when the first view is
                    ' named "Kopf". Otherwise pTitleBlockBorderObjID stays null and isValid
                    ' returns False.
                    If Me.pPlaInfoView_TitleblockBorder.pAusschnittName = "Kopf" Then
                        Dim pPoint As New VGeom.VGeomPoint(0, 0, 0)
                        Me.pTitleBlockBorderObjID = Me.pPlaInfoView_TitleblockBorder.createCadEntity(TrAct, pLayoutBTR, pPoint, False)
                    End If
                    Me.pPlaInfoView_DataBorder = pPlaInfo.pViewItems(1) 'Daten' --> Datenrahmen
                    Dim pVPortObjID As New ObjectId
                    ' Likewise, the data view must be named "Daten". It is also created at the
                    ' origin, with True as the last argument, and its id is kept as the data
                    ' border viewport.
                    If Me.pPlaInfoView_DataBorder.pAusschnittName = "Daten" Then
                        Dim pPoint As New VGeom.VGeomPoint(0, 0, 0)
                        Me.pDataBorderVPOObjID = Me.pPlaInfoView_DataBorder.createCadEntity(TrAct, pLayoutBTR, pPoint, True)
                    End If
                Else
                    '-------------------------
                    TORTERIOMessaging.MessageAdd2("Unknwon error creating layout based on PLA-file (2)")
                    '-------------------------
                End If
            Else
                '-------------------------
                TORTERIOMessaging.MessageAdd2("Unknwon error creating layout based on PLA-file (PLA file not found, not evaluated or does not hold 2 views (titleblock and data)")
                '-------------------------
            End If

        End Sub

        Friend ReadOnly Property isValid() As Boolean
            Get
                ' True only when the constructor got through every step: PLA data loaded, layout
                ' created, both named views found and both entities created.
                Return Not Me.pPlaInfo Is Nothing AndAlso Me.pLayoutBlDefID.IsValid AndAlso Me.pTitleBlockBorderObjID.IsValid _
                       AndAlso Me.pDataBorderVPOObjID.IsValid AndAlso Not Me.pPlaInfoView_TitleblockBorder Is Nothing _
                       AndAlso Not Me.pPlaInfoView_DataBorder Is Nothing

            End Get
        End Property
        ''' <summary>
        ''' Adds an already built entity according to the PLAN value and returns its new id, or a
        ''' null id when nothing was added. For values other than 2 and 3 the entity is not added to
        ''' the database and stays with the caller.
        ''' </summary>
        Public Function addEntity(ByRef TrAct As Transaction, ByRef Ent As Autodesk.AutoCAD.DatabaseServices.Entity,
                                  ByRef ModSP As BlockTableRecord,
                                  ByVal ValisValue_PLAN As Integer) As ObjectId

            Dim pObjId As New ObjectId
            ' Starts as the caller's record. PLAN=2 replaces it with the layout record, so the
            ' draw-order step below uses the record the entity was actually appended to.
            Dim pCurentEntsModSpc As BlockTableRecord = ModSP

            Select Case ValisValue_PLAN
                Case 0
                    'noop
                    TORTERIOMessaging.MessageAdd2("Valis value for PLAN value = '" & ValisValue_PLAN.ToString & "' not supported (yet)", Nothing, TORTERIOMessaging.MsgTypes.Default, False, Nothing)
                Case 1
                    'noop
                    TORTERIOMessaging.MessageAdd2("Valis value for PLAN value = '" & ValisValue_PLAN.ToString & "' not supported (yet)", Nothing, TORTERIOMessaging.MsgTypes.Default, False, Nothing)
                Case 2
                    '---------------------------------------------
                    'PLAN=2 Eintrag im Titelblock Layout
                    '---------------------------------------------
                    Dim pVector As New Geometry.Vector3d( _
                         -Me.pPlaInfoView_TitleblockBorder.pX, _
                         -Me.pPlaInfoView_TitleblockBorder.pY, _
                         0)
                    ' Moves the entity itself by the negated title block origin before appending
                    ' it. For example, with pX=100 and pY=50 a point at (120, 60) ends at (20,
                    ' 10).
                    Ent.TransformBy(Geometry.Matrix3d.Displacement(pVector))
                    pCurentEntsModSpc = TrAct.GetObject(Me.pLayoutBlDefID, OpenMode.ForWrite)
                    pObjId = pCurentEntsModSpc.AppendEntity(Ent)
                    TrAct.AddNewlyCreatedDBObject(Ent, True)
                ' For PLAN=3 the entity goes into ModSP unchanged, with no shift or scaling.
                Case 3
                    '---------------------------------------------
                    'PLAN=3 Eintrag im Daten Layout
                    '---------------------------------------------
                    pObjId = pCurentEntsModSpc.AppendEntity(Ent)
                    TrAct.AddNewlyCreatedDBObject(Ent, True)
                Case Else
                    'noop
                    TORTERIOMessaging.MessageAdd2("Valis value for PLAN has invalid value '" & ValisValue_PLAN.ToString & "'", Nothing, TORTERIOMessaging.MsgTypes.Default, False, Nothing)
            End Select
            '---check, if a Solid pattern hatch is added --> if so, move to the bottom of the DrawOrder-List        **NEW** 03.02.2021

            If pObjId.IsValid AndAlso Ent.[GetType]().Equals(GetType(Autodesk.AutoCAD.DatabaseServices.Hatch)) Then

                ' Only reached for exact Hatch instances that were appended. The type check uses
                ' Equals, so derived types do not match.
                Dim pHatchEnt As Autodesk.AutoCAD.DatabaseServices.Hatch = DirectCast( _
                    Ent, Autodesk.AutoCAD.DatabaseServices.Hatch)

                ' Normalizes the pattern name before comparing, so "Solid", "_SOLID" and "*solid"
                ' all match "SOLID".
                If pHatchEnt.PatternName.ToUpper().Replace("*", "").Replace("_", "") = "SOLID" Then
                    ' Sending the solid fill to the bottom of the owning record's draw order keeps
                    ' it from covering other entities in that record.
                    Dim pDrOrTbl As DrawOrderTable = TrAct.GetObject(pCurentEntsModSpc.DrawOrderTableId, OpenMode.ForWrite)
                    Dim pObjIdCol As New ObjectIdCollection(New ObjectId() {pHatchEnt.ObjectId})
                    pDrOrTbl.MoveToBottom(pObjIdCol)
                End If
            End If

            Return pObjId

        End Function
        ''' <summary>
        ''' Inserts a named block through BlockRefInsert, routed by PLAN like addEntity. Returns the
        ''' new reference id, or a null id on an unsupported value or a failed insert.
        ''' </summary>
        Public Function addBlockRef(ByRef TrAct As Transaction, ByRef ModSP As BlockTableRecord,
                                    ByVal ValisValue_PLAN As Integer,
                                    ByVal Pnt As Geometry.Point3d, ByVal BlockName As String,
                                    ByVal Scale As Double, ByVal Rot As Double,
                                    ByVal LayID As ObjectId) As ObjectId


            Dim ReturnObjID As New ObjectId

            Select Case ValisValue_PLAN
                Case 0
                    'noop
                    TORTERIOMessaging.MessageAdd2("Valis value for PLAN value = '" & ValisValue_PLAN.ToString & "' not supported (yet)")
                Case 1
                    'noop
                    TORTERIOMessaging.MessageAdd2("Valis value for PLAN value = '" & ValisValue_PLAN.ToString & "' not supported (yet)")
                Case 2
                    '---------------------------------------------
                    'PLAN=2 Eintrag im Titelblock Layout
                    '---------------------------------------------

                    '--
                    Dim pLayBTR As BlockTableRecord = TrAct.GetObject(Me.pLayoutBlDefID, OpenMode.ForWrite)
                    ' The insert point is shifted by the title block origin and its Z is forced to
                    ' 0. For example, (250, 80, 5) with pX=100 and pY=50 gives (150, 30, 0).
                    Dim pModifiedPoint As New Geometry.Point3d(Pnt.X - Me.pPlaInfoView_TitleblockBorder.pX,
                                                               Pnt.Y - Me.pPlaInfoView_TitleblockBorder.pY,
                                                               0)
                    ' In the title block the caller's scale is used as given, uniformly on all
                    ' three axes.
                    Dim pModifiedScale As New Geometry.Scale3d(Scale)
                    '--
                    Dim pTmpResult As ObjectId = TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert( _
                                                                     TrAct, _
                                                                     pLayBTR, _
                                                                     BlockName, _
                                                                     pModifiedPoint, _
                                                                     LayID, _
                                                                     pModifiedScale, _
                                                                     Rot, _
                                                                     True, Nothing)
                    If pTmpResult.IsValid Then
                        ReturnObjID = pTmpResult
                    End If
                Case 3
                    '---------------------------------------------
                    'PLAN=3 Eintrag im Daten Layout
                    '---------------------------------------------
                    Dim pModifiedScale As New Geometry.Scale3d(Scale * (1000.0R / Me.pPlaInfoView_DataBorder.pMaßstabsZahl))
                    Dim pTmpResult As ObjectId = TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert( _
                                                                     TrAct, _
                                                                     ModSP, _
                                                                     BlockName, _
                                                                     Pnt, _
                                                                     LayID, _
                                                                     pModifiedScale, _
                                                                     Rot, _
                                                                     True, Nothing)

                    If pTmpResult.IsValid Then
                        ReturnObjID = pTmpResult
                    End If
                Case Else
                    'noop
                    TORTERIOMessaging.MessageAdd2("Valis value for PLAN has invalid value '" & ValisValue_PLAN.ToString & "'")
            End Select

            Return ReturnObjID

        End Function

        ''' <summary>
        ''' Freezes layers in the layout's viewports. Layers whose names start with ValisGisBaseGeom
        ''' are frozen in every viewport. Layers whose numbers have a 0 bit in the data view's layer
        ''' settings are frozen in every viewport after the first.
        ''' </summary>
        Public Function freezeGisBaseLayers(ByRef TrAct As Transaction) As Boolean

            Dim pReturn As Boolean = True

            '*********************************************************************
            '* look up freezed layers: geben die gis base layer frei?
            '*********************************************************************
            Dim pLayerNamesList As New ObjectIdCollection
            ' The layer table comes from the database that owns the layout record, so the
            ' constructor must have set pLayoutBlDefID.
            Dim pLayTBL As LayerTable = TrAct.GetObject( _
                                Me.pLayoutBlDefID.Database.LayerTableId, _
                                OpenMode.ForRead)
            ' Maps a layer number, taken from the layer's description, to that layer. Prefixed GIS
            ' layers are never entered here.
            Dim pValisLayerNumbers As New System.Collections.Generic.Dictionary(Of Long, LayerTableRecord)
            '--- gather all practical information on ValisGisBaseGeom and HMap standard layers
            For Each pTblRecObjId As ObjectId In pLayTBL
                If pTblRecObjId.IsValid AndAlso Not pTblRecObjId.IsErased Then
                    Dim pTblRecObj As LayerTableRecord = TrAct.GetObject(pTblRecObjId, OpenMode.ForRead)
                    If pTblRecObj.Name.StartsWith("ValisGisBaseGeom") Then
                        pLayerNamesList.Add(pTblRecObjId)
                    Else
                        ' Only descriptions that parse as numbers count. CInt rounds, so "12.6"
                        ' maps to 13, and numbers of 0 or below are ignored.
                        If Not String.IsNullOrWhiteSpace(pTblRecObj.Description) AndAlso IsNumeric(pTblRecObj.Description) Then
                            Dim pValisLayerNumber As Integer = CInt(pTblRecObj.Description)
                            If pValisLayerNumber > 0 Then
                                ' If several layers carry the same number, the first one met in
                                ' the layer table wins.
                                If Not pValisLayerNumbers.ContainsKey(pValisLayerNumber) Then
                                    pValisLayerNumbers.Add(pValisLayerNumber, pTblRecObj)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            Dim pLayersToFreeze As New ObjectIdCollection
            Dim pIxLast As Integer = 0
            ' Each Long in pLayerSettings covers 32 consecutive layer numbers: the first covers 0
            ' to 31, the second 32 to 63, and so on.
            For Each pBitArrayValue As Long In Me.pPlaInfoView_DataBorder.pLayerSettings
                ' Reversing the padded binary string puts the least significant bit first, so
                ' character position p is bit p. For example, 5 is "101", which padded and
                ' reversed becomes "1010…0", so positions 1 and 3 to 31 are 0.
                Dim pBitArrayValueBinString As String = StrReverse(Convert.ToString(pBitArrayValue, 2).PadLeft(32, "0"c))
                Dim pBitPosition As Integer = 0
                For Each pValueBit As Char In pBitArrayValueBinString.ToCharArray
                    ' A 0 bit marks the layer for freezing. With the value 5 above, layers 1 and 3
                    ' to 31 are frozen where such numbered layers exist, while layers 0 and 2 stay
                    ' visible.
                    If pValueBit = "0" Then
                        Dim pLayerIxInTable As Integer = pIxLast + pBitPosition
                        If pValisLayerNumbers.ContainsKey(pLayerIxInTable) Then
                            pLayersToFreeze.Add(pValisLayerNumbers(pLayerIxInTable).ObjectId)
                        End If
                    End If
                    pBitPosition = pBitPosition + 1
                Next
                ' Advances the base number for the next 32-bit word.
                pIxLast += 32
            Next

            '*********************************************************************
            '* set up viewport
            '*********************************************************************
            If pLayerNamesList.Count > 0 OrElse pLayersToFreeze.Count > 0 Then
                ' Counts viewports in block order so that the first one can be treated on its own.
                Dim pVportCounter As Integer = 0
                Dim pLayBTR As BlockTableRecord = TrAct.GetObject( _
                       Me.pLayoutBlDefID, _
                       OpenMode.ForRead)
                For Each pEntryObjId As ObjectId In pLayBTR
                    If pEntryObjId.IsValid AndAlso Not pEntryObjId.IsErased Then
                        If pEntryObjId.ObjectClass.DxfName = "VIEWPORT" Then
                            Dim pViewPortObj As Viewport = TrAct.GetObject(pEntryObjId, OpenMode.ForWrite)
                            ' GIS base layers are frozen in every viewport, including the first.
                            If pLayerNamesList.Count > 0 Then pViewPortObj.FreezeLayersInViewport(pLayerNamesList.GetEnumerator)
                            '--
                            If pVportCounter > 0 Then
                                ' Numbered layers are frozen only from the second viewport on: the
                                ' data viewport and any others left after the constructor's
                                ' cleanup, but not the first.
                                pViewPortObj.FreezeLayersInViewport(pLayersToFreeze.GetEnumerator)
                            End If
                            '---
                            pVportCounter = pVportCounter + 1
                        End If
                    End If
                Next
            End If

            ' pReturn is never changed, so the method returns True whenever it completes.
            Return pReturn

        End Function

    End Class

End Class
