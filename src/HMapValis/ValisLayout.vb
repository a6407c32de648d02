' Builds a paper-space layout for a project from its PLA settings and helps place and show data in
' it. The constructor creates the layout with a fixed PDF plotter and A0 sheet and keeps a single
' viewport. It then draws the title-block ("Kopf") and data ("Daten") views from the two PLA view
' items and stores their ids. The title-block position drives the coordinate shift in
' getLayoutCoord and transformEntToLayoutCoords, and the data view's layer masks drive
' freezeGisBaseLayers, so these need a fully built instance (see isValid).
Imports TORTERIO.HMap.HMapValis.VGeom
Imports System.Text
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports TORTERIO.TORTERIOTools

Namespace HMapValis

    Public Class ValisLayout

#Region "Members"

        ''' <summary>
        ''' Settings read from the project's PLA file; stays Nothing when the file does not yield
        ''' exactly two view items, and then every other member keeps its default.
        ''' </summary>
        Friend pPlaInfo As ValisEnvironmentContent.EnvSettings_PLA = Nothing
        ' Member eines Layouts (aus PlaInfo)
        Friend pLayoutBlDefID As ObjectId = ObjectId.Null ' ID des Layout (BlockDef)
        Friend pPlaInfoView_TitleblockBorder As ValisEnvironmentContent.EnvSettings_PLA.ViewItem = Nothing ' Member eines Layouts (bzw. View aus PlaInfo)
        Friend pPlaInfoView_DataBorder As ValisEnvironmentContent.EnvSettings_PLA.ViewItem = Nothing ' Member eines Layouts (bzw. View aus PlaInfo)
        ''' <summary>
        ''' Set only when the first view item is named "Kopf", and the data-border id only when the
        ''' second is named "Daten"; otherwise they stay ObjectId.Null and isValid returns False.
        ''' </summary>
        Friend pTitleBlockBorderObjID As ObjectId ' ID des Rahmens, ENT
        Friend pDataBorderVPOObjID As ObjectId ' ID des Rahmens, VPO

        Private pPaperSpaceBlRef As BlockTableRecord = Nothing

        ''' <summary>
        ''' True only when the constructor ran through every step: PLA settings loaded, layout
        ''' created, and both view entities drawn under the expected view names.
        ''' </summary>
        Friend ReadOnly Property isValid() As Boolean
            Get
                Return pPlaInfo IsNot Nothing AndAlso pLayoutBlDefID.IsValid AndAlso
                    pTitleBlockBorderObjID.IsValid AndAlso pDataBorderVPOObjID.IsValid AndAlso pPlaInfoView_TitleblockBorder IsNot Nothing AndAlso pPlaInfoView_DataBorder IsNot Nothing
            End Get
        End Property

#End Region


#Region "Constructor / closeLayoutObjects"
        Public Sub New(ByRef AcadDocDB As Database, ByRef TrAct As Transaction, ByVal ProjectName As String)
            Dim PlaInfo As New ValisEnvironmentContent.EnvSettings_PLA(ProjectName)

            ' Exactly two view items are required: index 0 is taken as the title block and index 1
            ' as the data area.
            If PlaInfo IsNot Nothing AndAlso PlaInfo.pViewItems.Count = 2 Then
                pPlaInfo = PlaInfo

                ' Layout mit Plot-Einstellungen anlegen
                Dim layoutName As String = ProjectName
                Dim plotDeviceName As String = "" ' 'DWG to PDF.pc3'
                Dim plotterSettingsName As String = "" ' 'ISO full bleed A0 (841.00 x 1189.00 mm)'

                plotDeviceName = "DWG to PDF.pc3"
                plotterSettingsName = "ISO full bleed A0 (841.00 x 1189.00 mm)"

                ' An invalid id means no layout could be created and leads to the error message
                ' below.
                Dim LayoutID As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcLayout.createLayout(AcadDocDB, layoutName,
                                                              plotDeviceName, plotterSettingsName, False, True) ' palette=false,UserPlotSettings=true
                If LayoutID.IsValid Then

                    Dim Layout As Layout = TrAct.GetObject(LayoutID, OpenMode.ForRead)
                    ' Regable führt nur zur Bildschirmausgabe nicht aber in die Datenbank
                    LayoutManager.Current.CurrentLayout = Layout.LayoutName

                    Dim LayBlDef As BlockTableRecord = TrAct.GetObject(Layout.BlockTableRecordId, OpenMode.ForWrite)
                    pLayoutBlDefID = Layout.BlockTableRecordId

                    ' erfasste ViewPorts entfernen
                    Dim iCnt As Int32 = 0
                    ' Counts VIEWPORT entities in stored order and erases each one after the
                    ' first, so at most one viewport remains before the data view is added.
                    For Each idInLayout As ObjectId In LayBlDef
                        If idInLayout.IsValid AndAlso Not idInLayout.IsErased Then
                            If idInLayout.ObjectClass.DxfName = "VIEWPORT" Then
                                iCnt += 1
                                If iCnt > 1 Then
                                    Dim EntInLayout As Entity = TrAct.GetObject(idInLayout, OpenMode.ForWrite)
                                    EntInLayout.Erase()
                                End If
                            End If
                        End If
                    Next

                    pPlaInfoView_TitleblockBorder = PlaInfo.pViewItems(0)
                    ' The title-block border is drawn only when the first view is named "Kopf",
                    ' placed relative to the layout origin.
                    If pPlaInfoView_TitleblockBorder.pAusschnittName = "Kopf" Then
                        ' Rahmen in Kopf-View im Layout-Ursprung auftragen
                        Dim RelPnt As VGeomPoint = New VGeomPoint(0, 0, 0)
                        pTitleBlockBorderObjID = pPlaInfoView_TitleblockBorder.createCadEntity(TrAct, LayBlDef, RelPnt, False)
                    End If

                    pPlaInfoView_DataBorder = PlaInfo.pViewItems(1)
                    Dim ViewPortID As ObjectId = ObjectId.Null
                    If pPlaInfoView_DataBorder.pAusschnittName = "Daten" Then
                        ' Daten-View vom Layoutursprung verschieben;
                        ' die eigentliche Verschiebung kann in Ableitrungs-Klassen erfolgen
                        Dim RelPnt As VGeomPoint = New VGeomPoint(0, 0, 0)
                        ' Also placed relative to the origin, but with the last flag True where
                        ' the title block passes False.
                        pDataBorderVPOObjID = pPlaInfoView_DataBorder.createCadEntity(TrAct, LayBlDef, RelPnt, True)
                    End If
                Else
                    TORTERIOMessaging.MessageAdd2("Unknwon error creating layout based on PLA-file (2)", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If
            Else
                TORTERIOMessaging.MessageAdd2("Unknwon error creating layout based on PLA-file (PLA file not found, not evaluated or does not hold 2 views (titleblock and data)", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End If 'PLA file exists

        End Sub

        ''' <summary>
        ''' Drops the cached block record so the next getPaperSpaceBlRef call opens it again through
        ''' whatever transaction is passed then; the record itself is not closed here.
        ''' </summary>
        Public Sub closeLayoutObjects()
            If pPaperSpaceBlRef IsNot Nothing Then
                pPaperSpaceBlRef = Nothing
            End If
        End Sub
#End Region

#Region "Blockreferenz"

        Public Function getPaperSpaceBlRef(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByVal OpenMode As Autodesk.AutoCAD.DatabaseServices.OpenMode) As BlockTableRecord
            ' Reopens the record when nothing is cached, or when write access is requested but the
            ' cached record is read-only; a cached writable record is also returned for a read
            ' request.
            If pPaperSpaceBlRef Is Nothing OrElse (Not pPaperSpaceBlRef.IsWriteEnabled AndAlso OpenMode = Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite) Then
                pPaperSpaceBlRef = TrAct.GetObject(pLayoutBlDefID, OpenMode)
            End If
            Return pPaperSpaceBlRef
        End Function

#End Region
#Region "Coordinate transformations"
        ''' <summary>
        ''' Converts a point given in a Valis PLAN mode into layout coordinates; only modes 2 and 3
        ''' yield a point, all others post a message and return Nothing, so callers must check the
        ''' result.
        ''' </summary>
        Public Function getLayoutCoord(ByVal SourcePnt As VGeomPoint, ByVal ValisValue_PLAN As Integer) As VGeomPoint
            Dim ret As VGeomPoint = Nothing
            Select Case ValisValue_PLAN
                Case 0
                    TORTERIOMessaging.MessageAdd2("Valis value for PLAN value = '" & ValisValue_PLAN.ToString & "' not supported (yet)", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                Case 1 ' Umrechnen vom LayoutUrsprung
                    TORTERIOMessaging.MessageAdd2("Valis value for PLAN value = '" & ValisValue_PLAN.ToString & "' not supported (yet)", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                Case 2 ' PDAT Datenort: X=REL-X vom Datenrahmen, Y= REL-Y vom Datenrahmen in "Inch"
                    ' umrechnen in HMap-Koordinaten

                    ' real world coordinates: ViewItem.pX, ViewItem.pY, ViewItem.pGo
                    ' normale metrisches system
                    ' 1 cm = 0,3937 inch
                    ' 1 m = 39,37 inch
                    ' Hier VerschiebeVector aus Rahmen-Pnt ermitteln
                    Dim VerschiebeVector As Vector3d = New Vector3d(-Me.pPlaInfoView_TitleblockBorder.pX, -Me.pPlaInfoView_TitleblockBorder.pY, 0)
                    ' Mode 2 is a pure shift by the negative title-block position, with no unit
                    ' scaling: with the border at (100, 50), the point (130, 70) becomes (30, 20).
                    ret = New VGeomPoint(SourcePnt.Pnt3D.TransformBy(Matrix3d.Displacement(VerschiebeVector)))

                Case 3
                    ' absolut in Valis coord system
                    ret = SourcePnt
                Case Else
                    TORTERIOMessaging.MessageAdd2("Valis value for PLAN has invalid value '" & ValisValue_PLAN.ToString & "'", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Select
            Return ret
        End Function

        ''' <summary>
        ''' Moves an entity in place by the same rule as getLayoutCoord; modes 0 and 3 leave it
        ''' untouched, and the result is always True, even for modes that only post a message.
        ''' </summary>
        Public Function transformEntToLayoutCoords(ByRef Ent As Autodesk.AutoCAD.DatabaseServices.Entity, ByVal ValisValue_PLAN As Integer) As Boolean
            Dim ret As Boolean = True
            Select Case ValisValue_PLAN
                Case 0
                    ' nothing

                Case 1 ' Umrechnen vom LayoutUrsprung
                    TORTERIOMessaging.MessageAdd2("Valis value for PLAN value = '" & ValisValue_PLAN.ToString & "' not supported (yet)", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                Case 2 ' PDAT Datenort: X=REL-X vom Datenrahmen, Y= REL-Y vom Datenrahmen in "Inch"
                    ' umrechnen in HMap-Koordinaten

                    ' real world coordinates: ViewItem.pX, ViewItem.pY, ViewItem.pGo
                    ' normale metrisches system
                    ' 1 cm = 0,3937 inch
                    ' 1 m = 39,37 inch

                    ' Hier VerschiebeVector aus Rahmen-Pnt ermitteln
                    Dim VerschiebeVector As Vector3d = New Vector3d(-Me.pPlaInfoView_TitleblockBorder.pX, -Me.pPlaInfoView_TitleblockBorder.pY, 0)
                    ' TransformBy changes the entity itself, so it must be open for write here.
                    Ent.TransformBy(Matrix3d.Displacement(VerschiebeVector))

                Case 3
                    ' absolut in Valis coord system
                Case Else
                    TORTERIOMessaging.MessageAdd2("Valis value for PLAN has invalid value '" & ValisValue_PLAN.ToString & "'", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Select
            Return ret
        End Function

#End Region
#Region "GisBase-layer-freeze"

        Public Function freezeGisBaseLayers(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction) As Boolean
            Dim ret As Boolean = True

            ' Collect all "ValisGisBaseGeom" layers
            Dim GisBaseGeomLayers As ObjectIdCollection = New ObjectIdCollection()

            ' The layer table comes from the database that owns the layout block record.
            Dim LayerTable As LayerTable = TrAct.GetObject(Me.pLayoutBlDefID.Database.LayerTableId, OpenMode.ForRead)

            ' Maps a layer number, read from a layer's numeric description, to its layer record,
            ' so bit positions in the data view's layer settings can be turned into layers.
            Dim GisBaseLayerGroups As New Generic.Dictionary(Of Long, Autodesk.AutoCAD.DatabaseServices.LayerTableRecord)
            For Each LayerTableRecID In DirectCast(LayerTable, SymbolTable)
                If LayerTableRecID.IsValid AndAlso Not LayerTableRecID.IsErased Then
                    Dim LayerTableRec As LayerTableRecord = TrAct.GetObject(LayerTableRecID, OpenMode.ForRead)

                    ' Layers whose name starts with ValisGisBaseGeom are frozen in every viewport;
                    ' other layers can only join the numbered groups.
                    If LayerTableRec.Name.StartsWith("ValisGisBaseGeom") Then
                        GisBaseGeomLayers.Add(LayerTableRecID)
                    ElseIf Not String.IsNullOrWhiteSpace(LayerTableRec.Description) AndAlso IsNumeric(LayerTableRec.Description) Then
                        Dim iLayNr As Integer = CInt(LayerTableRec.Description)
                        ' Only positive numbers are kept and the first layer seen with a number
                        ' wins, so number 0 is never frozen through the bit masks below.
                        If iLayNr > 0 AndAlso Not GisBaseLayerGroups.ContainsKey(iLayNr) Then
                            GisBaseLayerGroups.Add(iLayNr, LayerTableRec)
                        End If
                    End If
                End If
            Next

            ''Valis uses only 1022 layers
            Dim NullLayerCol As ObjectIdCollection = New ObjectIdCollection()
            Dim StartLayNr As Integer = 0
            ' Each entry is a 32-bit mask for the next 32 layer numbers: the first covers 0 to 31,
            ' the second 32 to 63, and so on, since StartLayNr grows by 32 per entry.
            For Each lNr As Long In Me.pPlaInfoView_DataBorder.pLayerSettings
                Dim strbla As StringBuilder = New StringBuilder(System.Convert.ToString(lNr, 2).PadLeft(32, "0"))
                ' Reversing the padded binary text puts bit 0 at index 0. For the value 5 the text
                ' is 29 zeros then 101, reversed 101 then zeros, so bits 0 and 2 are set and
                ' numbers 1 and 3 to 31 count as zero bits.
                Dim strbla2 As String = StrReverse(strbla.ToString())

                Dim bitCounter As Integer = 0
                For Each zeichen In strbla2.ToCharArray()
                    If zeichen = "0" Then
                        ' A zero bit marks an unused layer number; the layer carrying that number,
                        ' if any, is collected for freezing.
                        Dim checkNr As Integer = StartLayNr + bitCounter
                        If GisBaseLayerGroups.ContainsKey(checkNr) Then
                            NullLayerCol.Add(GisBaseLayerGroups(checkNr).ObjectId)

                        End If
                    End If
                    bitCounter += 1
                Next
                StartLayNr += 32
            Next
            ''-- get layer-ids for the data-limimit "null" (=bit=0: not in use) layers


            If GisBaseGeomLayers.Count > 0 OrElse NullLayerCol.Count > 0 Then
                ' Layout for paper space  
                Dim LC As Integer = 0
                ' Reached when a ValisGisBaseGeom layer or a zero-bit base-map layer was
                ' collected.
                Dim LayBlDefLayout As BlockTableRecord = TrAct.GetObject(Me.pLayoutBlDefID, OpenMode.ForRead)
                ' Viewports are handled in stored order: the first gets only the ValisGisBaseGeom
                ' layers, each later one also gets the zero-bit layers.
                For Each idInLayout As ObjectId In LayBlDefLayout
                    If idInLayout.IsValid AndAlso Not idInLayout.IsErased Then
                        If idInLayout.ObjectClass.DxfName = "VIEWPORT" Then
                            'restricted areas (data-octagon) defined in first viewport
                            Dim Viewport As Autodesk.AutoCAD.DatabaseServices.Viewport = TrAct.GetObject(idInLayout, OpenMode.ForWrite)
                            Viewport.FreezeLayersInViewport(GisBaseGeomLayers.GetEnumerator)
                            If LC > 0 Then Viewport.FreezeLayersInViewport(NullLayerCol.GetEnumerator)

                            LC += 1
                        End If
                    End If
                Next
            End If

            ' Always True; no step changes the result.
            Return ret
        End Function

#End Region

    End Class


End Namespace
