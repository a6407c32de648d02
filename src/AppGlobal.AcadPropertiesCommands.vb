Imports System.Data.SqlClient
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.TORTERIOMath
Imports TORTERIO.TORTERIOAcadTextLesbar
Imports TORTERIO.TORTERIOAcadConn.AcadVersionSpecific
Imports TORTERIO.HMapOpenFiles
Imports TORTERIO.HMap.HMapVerkDB
Imports TORTERIO.HMap.HMapVerkDB2
Imports TORTERIO.TORTERIODkmTools
Imports TORTERIO.TORTERIOGeometry
Imports TORTERIO.HMapValisDbConnector

Partial Public Class AppGlobal

#Region "AcadProperties"
    Public Shared Sub getAcadSelectionPropertiesByType(ByVal ComboListtext As String)
        pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = False
        Try
            HMapSelection.PGSelectedObjects = AcadDocHandler.HMapSelectedObjects.getObjectProperties(ComboListtext).ToArray
            'Nach c_HMapClasses unterscheiden (unterscheidet aber nicht den Typ1 vom Typ2 von gleichen Klassen!)
            Dim HMapClass As String = TORTERIOString.TORTERIO_StringPart(ComboListtext, 0, "(").Trim
            ' The class is the text before "("; "HMapProfile (3)" gives "HMapProfile". Only the
            ' classes listed below show the defaults button; HMapBlöcke keeps it hidden.
            Select Case HMapClass
                Case "HMapBlöcke"

                Case "HMapSignatur-Böschungen"
                    pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = True
                Case "HMapSignatur-Mauern"
                    pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = True
                Case "HMapSignatur-Treppe"
                    pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = True
                Case "HMapSignatur-Zäune"
                    pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = True
                Case "HMapGelände"
                    pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = True
                Case "HMapProfile"
                    pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = True
                Case "HMapGelände-Raster"
                    pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = True

            End Select
        Catch ex As Exception
            ' With no selected objects, saveHMapObjPropsAsDefaults does nothing.
            HMapSelection.PGSelectedObjects = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' versucht gewählte HMapSymbolBlock Eigenschaften in conList zu speichern. Gibt zurück, ob Speichern erfolgreich
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function saveAcadSelectionProperties() As Boolean
        Dim returnVal As Boolean = False
        Try
            returnVal = saveAcadSelectionPropertiesByType(pHMapMainUI.COMB_HMapProperties_SelectedObjects.Text)
        Catch ex As Exception
            returnVal = False
        End Try
        Return returnVal
    End Function

    Public Shared Function saveAcadSelectionPropertiesByType(ByVal ComboListtext As String) As Boolean
        Dim returnVal As Boolean = False
        Try
            If HMapCommandBeforeStart(True) Then
                returnVal = HMapSelection.saveObjectProperties(AcadDocHandler.AcadDoc, ComboListtext, HMapSelection.PGSelectedObjects)
            Else
            End If
        Catch ex As Exception
            returnVal = False
        Finally
            ' This runs even when the start check failed or an exception occurred; if it fails,
            ' the whole save counts as failed.
            If AppGlobal.HMapCommandAfterEnd Then

            Else
                returnVal = False
            End If
            If returnVal = False Then returnVal = False
        End Try
        Return returnVal
    End Function

    Public Shared Sub saveHMapObjPropsAsDefaults(ByVal ComboListtext As String)
        If Not HMapSelection.PGSelectedObjects Is Nothing Then
            Dim success As Boolean = True
            Select Case TORTERIOString.TORTERIO_StringPart(ComboListtext, 0, "(").Trim
                Case "HMapBlöcke"

                Case "HMapSignatur-Böschungen"
                    ' Only the first selected object's values become the defaults, and its type
                    ' must match the class named in the combo text.
                    success = CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapSigBoesch).savePropertiesAsDefaults
                Case "HMapSignatur-Mauern"
                    success = CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapSigMauer).savePropertiesAsDefaults
                Case "HMapSignatur-Treppe"
                    success = CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapSigTreppe).savePropertiesAsDefaults
                Case "HMapSignatur-Zäune"
                    success = CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapSigZaun).savePropertiesAsDefaults
                Case "HMapGelände"
                    success = CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapDGM).savePropertiesAsDefaults
                Case "HMapGelände-Raster"
                    success = CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapRasterDGM).savePropertiesAsDefaults
                Case "HMapProfile"
                    success = CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapProfile).savePropertiesAsDefaults
            End Select

            If Not success Then TORTERIOMessaging.MessageAdd2("Vorgabewerte konnten nicht gespeichert werden ('" & TORTERIOString.TORTERIO_StringPart(ComboListtext, 0, "(").Trim & "')")
        End If

    End Sub
#End Region

#Region "AcadSysvar"

    Public Shared Sub AcadSysvarChanged_CANNOSCALE()
#If AutocadVers > 2008 Then

        If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
            Dim pAcadAnnoScale As AnnotationScale = AcadDocHandler.AcadDocDB.Cannoscale
            HMapLoad.HMapMainUI.setScaleComboActiveItem(pAcadAnnoScale.Name, True)
        End If
#End If

    End Sub

    Public Shared Sub AcadSysvarChanged_CVPORT()
#If AutocadVers > 2008 Then

        If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
            Dim pAcadTrans As Transaction = Nothing
            Try
                pAcadTrans = AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction()
                ' The annotation scale is read from the current viewport rather than from the
                ' drawing's CANNOSCALE.
                Dim pAcadVP As Viewport = CType(pAcadTrans.GetObject(AcadDocHandler.AcadDocED.CurrentViewportObjectId, OpenMode.ForRead), Viewport)
                Dim pAcadAnnoScaleName As String = pAcadVP.AnnotationScale.Name
                ' The transaction is closed before the UI is updated. Finally closes it if an
                ' exception came first.
                If Not pAcadTrans Is Nothing Then pAcadTrans.Dispose() : pAcadTrans = Nothing
                HMapLoad.HMapMainUI.setScaleComboActiveItem(pAcadAnnoScaleName, False)
            Catch ex As Exception
            Finally
                If Not pAcadTrans Is Nothing Then pAcadTrans.Dispose() : pAcadTrans = Nothing
            End Try

        End If
#End If

    End Sub
#End Region

#Region "AcadCommands"

    ''' <summary>
    ''' Simuliert Insert einer Block Referenz und schreibt alle Attribute wieder in HMapConData (Setzt komplettes Set an Attributen).
    ''' </summary>
    ''' <param name="BlRefCOM">BlockReference</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Arbeitet in createHMapSymbolBlocks mit einem vorhandenen oder einzutragenden BlockNamen. 
    ''' Der Block muss in der Autocad DB (BlockTable) existieren, andere Blöcke werden nicht berücksichtigt.
    ''' Sind mehrere Einträge mit einem Namen in HMapConData vorhanden, so wird der mit der geringstem internem ID verwendet.
    ''' Es werden die Attribute HMap_ClassName, HMap_SymbolID und HMap_Bemerkung gesetzt.
    ''' </remarks>
    Public Shared Function AcadInsertSimulate(ByRef BlRefCOM As Autodesk.AutoCAD.Interop.Common.AcadBlockReference) As Boolean
        Dim returnVal As Boolean = False
        Try
            ' Block info keys use the upper case block name, so the lookup ignores case.
            If HMapSymbols.torteRioMapKnownBlock(BlRefCOM.Name, False, False) AndAlso _
            HMapSymbols.HMapBlockInfos.Contains("TORTERIOKey_" & BlRefCOM.Name.ToUpper) Then
                'Daten für Block sind vorhanden, neuer Update wird gestartet 
                'BlockInfo ist Type2Block
                Dim pHMapBlockInfo As Type2Block = CType(HMapSymbols.HMapBlockInfos.Item("TORTERIOKey_" & BlRefCOM.Name.ToUpper), Type2Block)
                If Not pHMapBlockInfo Is Nothing Then
                    'Post Processing starten
                    AcadInsertSimulatePostProcess(AcadDocHandler.AcadDoc, BlRefCOM, pHMapBlockInfo)
                    returnVal = True
                End If
            End If
        Catch ex As Exception
            returnVal = False
            TORTERIOMessaging.MessageAdd2("Block-Attribute konnten nicht geschrieben werden: " & ex.Message)
        Finally
        End Try
        Return returnVal
    End Function
    ''' <summary>
    ''' Simuliert Insert einer FileName(DWG oder DXF) - Referenz und schreibt alle Attribute wieder in HMapConData (Setzt komplettes Set an Attributen).
    ''' </summary>
    ''' <param name="FileName">String Dateiname des Blocks</param>
    ''' <param name="DropFromAppFormObj">Boolean gibt an ob direkt nach einem Klick in das Formular abgewickelt oder programmiert (True)</param>
    ''' <param name="DropXY"></param>
    ''' <param name="ShowErr">Boolean gibt an ob Fehler angezeige werden sollen</param>
    ''' <returns>Boolean ob  Einfügung erfolgreich</returns>
    ''' <remarks>
    ''' Arbeitet in createHMapSymbolBlocks mit einem vorhandenen oder einzutragenden BlockNamen (ohne Extension dwg oder DXF). 
    ''' Existiert schon einer der Name Im Zeichnungsnamen und ClassName in HMapConData, so wird nichts gemacht, aber true zurückgegeben.
    ''' Es werden die Attribute HMap_ClassName, HMap_SymbolID und HMap_Bemerkung gesetzt.
    ''' </remarks>
    Public Shared Function AcadInsertSimulate(ByVal FileName As String, ByVal DropFromAppFormObj As Boolean, ByVal DropXY As Autodesk.AutoCAD.Geometry.Point3d, Optional ByVal ShowErr As Boolean = False, Optional LayerName As String = "") As Boolean
        Dim blnImport As Boolean = True
        Dim ExpBlocknameFromFILENAME As String = ""
        Dim dblScale As Double = 1
        Dim dblRotation As Double = 0

        'letzen MSG-Key lesen, zum ev. späteren Anzeigen
        Dim lngLastMessageKey As Long = MessagesLastID()
        Dim pAcadDoc As Autodesk.AutoCAD.ApplicationServices.Document = AcadDocHandler.AcadDoc
        Dim pAcadDocCOM As Autodesk.AutoCAD.Interop.IAcadDocument = getAcadDocCOM(pAcadDoc)
        Dim LastEntityHandle As String = ""

        'Prüfe, ob FileName nicht empty
        If Not FileName Is Nothing AndAlso FileName.Length > 0 Then
            If FileName.ToUpper.EndsWith(".DWG") Then
                ' The block name is the file name without folder or ".DWG"; "C:\Sym\Baum.dwg"
                ' gives "Baum" and the key "TORTERIOKey_BAUM".
                ExpBlocknameFromFILENAME = FileName.Substring(FileName.LastIndexOfAny({"\"c, "/"c}) + 1)
                If ExpBlocknameFromFILENAME.ToUpper.EndsWith(".DWG") Then
                    ExpBlocknameFromFILENAME = ExpBlocknameFromFILENAME.Substring(0, ExpBlocknameFromFILENAME.Length - 4)
                End If

                'BlockInfo mit AppForm vergleichen
                'Scale ist geladene Größe
                If HMapSymbols.HMapBlockInfos.Contains("TORTERIOKey_" & ExpBlocknameFromFILENAME.ToUpper) Then
                    'Scale ist geladene Größe
                    Dim pHMapBlockInfo As Type2Block = CType(HMapSymbols.HMapBlockInfos.Item("TORTERIOKey_" & ExpBlocknameFromFILENAME.ToUpper), Type2Block)
                    'ScaleToPlanScale: wenn zu skalieren (ungleich 0/False), dann bei skalierbaren Zeichnungen Scale = aktueller Zoom
                    If pHMapBlockInfo.ScaleToPlanscale > 0 Then
                        ' The base scale is the plan scale over 1000; for example, 500 gives 0.5.
                        ' When annotation scaling is active, the scale stays 1.
                        If Not F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then dblScale = HMapDWGMassstab / 1000
                    End If

                    If My.Settings.HMapVerk_UseProgVersion = 1 Then
                        If Not My.Settings.HMapVerk_VZScaleFromMassstab Then
                            'Zeichenmassstab auf Originalmaßstab der Symbole      
                            If pHMapBlockInfo.BlockFullName.ToUpper Like "*[\/]CARLO[\/]*" Then
                                If pHMapBlockInfo.BlockName.ToUpper Like "AL_AL_MAST*" Then
                                    ' The configured factor multiplies the plan scale; for
                                    ' example, a factor of 2 at 1:500 gives 2 * 500 / 1000 = 1.
                                    dblScale = CDbl(HMapVerkDB.HMapVerkConfig.ScaleBef) * HMapDWGMassstab / 1000
                                ElseIf pHMapBlockInfo.BlockName.ToUpper Like "VT_VZ_MASTSICHT" Then
                                    dblScale = CDbl(HMapVerkDB.HMapVerkConfig.ScaleBetr) * HMapDWGMassstab / 1000
                                ElseIf pHMapBlockInfo.BlockName.ToUpper Like "VT_VZ_*" Then
                                    dblScale = CDbl(HMapVerkDB.HMapVerkConfig.ScaleVZ) * HMapDWGMassstab / 1000
                                End If
                            End If
                        End If
                    ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
                        ' In version 2 the configured scale is used as is, with no plan scale
                        ' factor.
                        If VerkehrObjFunctions.isVerkehrBlock(pHMapBlockInfo.BlockName) Then
                            'Zeichenmassstab auf origionalmassstab des Symbols 
                            dblScale = HMapVerkDB2.VerkehrConfig.ScaleVZ
                        End If
                    End If
                    'WenRotateToView mit Rotation der aktuellen Ansicht
                    If My.Settings.AppForm_Point_RotateToView Then
                        ' Both angles are in radians. The symbol is turned against the view twist
                        ' and against the UCS X direction so that it shows upright in the current
                        ' view. ANGDIR = 1 means angles run clockwise, so the sign is flipped.
                        dblRotation = -CDbl(pAcadDocCOM.GetVariable("VIEWTWIST")) - pAcadDocCOM.Utility.AngleFromXAxis(New Double() {0, 0, 0}, (pAcadDocCOM.GetVariable("UCSXDIR")))
                        If CInt(pAcadDocCOM.GetVariable("ANGDIR")) = 1 Then dblRotation = -dblRotation
                    End If
                Else
                End If
            ElseIf FileName.ToUpper.EndsWith(".DXF") Then
                ' Answering No, or a conversion that returns an empty name, cancels the import and
                ' the function returns False.
                If MsgBox("Soll DXF-Datei vor Einlesen konvertiert werden (DKM-interne Aufbereitung)?", MsgBoxStyle.YesNo, "HMap-Frage") = MsgBoxResult.Yes Then
                    Dim DKMCorrFileName As String = DkmTools.reduceToEntities(FileName, My.Settings.HMapDkmImport_AutoReplace)
                    If DKMCorrFileName.Length > 0 Then
                        FileName = DKMCorrFileName
                    Else
                        blnImport = False
                    End If
                Else
                    blnImport = False
                End If
            Else
                blnImport = False
            End If
        Else
            blnImport = False
        End If
        If blnImport Then
            Dim AcC_CurrentClayer As String = pAcadDocCOM.GetVariable("CLAYER").ToString
            Dim AcC_attdia As Integer = pAcadDocCOM.GetVariable("ATTDIA")
            ' Each system variable saved here is written back once the import is done.
            pAcadDocCOM.SetVariable("ATTDIA", 0) 'Verhindern, dass Befehlszeile aufgeht
            Dim AcC_aunit As Integer = pAcadDocCOM.GetVariable("AUNITS")
            ' AUNITS 3 makes the command line read angles in radians, which matches the radian
            ' value in Rotate.
            pAcadDocCOM.SetVariable("AUNITS", 3) 'Verhindert blöd Fehlermeldung
            Dim AcC_attreq As Integer = pAcadDocCOM.GetVariable("ATTREQ")
            pAcadDocCOM.SetVariable("ATTREQ", 0) 'Verhindert, dass bei Insert gefragt wird
            Dim AcC_insunit As Integer = pAcadDocCOM.GetVariable("INSUNITS")
            pAcadDocCOM.SetVariable("INSUNITS", 6) 'Verhindert, dass bei Insert gefragt wird
            Dim AcC_lightingunits As Integer = pAcadDocCOM.GetVariable("LIGHTINGUNITS")
            pAcadDocCOM.SetVariable("LIGHTINGUNITS", 2) 'Verhindert, dass bei Insert gefragt wird
            Dim AcC_filedia As Integer = pAcadDocCOM.GetVariable("FILEDIA")
            pAcadDocCOM.SetVariable("FILEDIA", 0)

            Dim pstrCommand As String = ""

            If FileName.ToUpper.EndsWith(".DXF") Then
                ' Backslashes are escape characters inside an AutoLISP string, so the path is
                ' written with forward slashes.
                pstrCommand = "(command ""_dxfin"" """ & Replace(FileName, "\", "/") & """)"

                If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
                    'scale fixieren
                    Dim pCannoScale As String = pAcadDocCOM.GetVariable("CANNOSCALE").ToString
                    ' While DXFIN runs, CANNOSCALE is pinned to the scale from getAnnoScale1000,
                    ' and the user's scale is put back afterwards.
                    pAcadDocCOM.SetVariable("CANNOSCALE", F_HMapScaleListEdit.getAnnoScale1000(pAcadDoc.Database).Name)
                    pAcadDocCOM.SendCommand(pstrCommand & vbCr)
                    F_HMapScaleListEdit.updateAnnoSettings()
                    'Scale restaurieren
                    pAcadDocCOM.SetVariable("CANNOSCALE", pCannoScale)
                Else
                    pAcadDocCOM.SendCommand(pstrCommand & vbCr)
                End If

                ' Undo recording is switched back on after the DXF import.
                pAcadDoc.Database.DisableUndoRecording(False)
            ElseIf FileName.ToUpper.EndsWith(".DWG") Then
                ' Under a culture with a decimal comma, 0.5 prints as "0,5"; the command line
                ' needs "0.5".
                Dim Scale As String = dblScale.ToString.Replace(",", ".")
                Dim Rotate As String = dblRotation.ToString.Replace(",", ".")
                Dim ObjCount As Integer = pAcadDocCOM.ModelSpace.Count

                pstrCommand = ""
                If Not String.IsNullOrWhiteSpace(LayerName) Then
                    ' _MAKE creates the layer if needed and makes it current; the extra Enter ends
                    ' the LAYER command. CLAYER is reset further below.
                    pstrCommand &= "_-LAYER" & vbCr & "_MAKE" & vbCr & LayerName & vbCr & vbCr
                End If
                pstrCommand &= "_-insert" & vbCr & FileName & vbCr & "_S" & vbCr & Scale & vbCr & "_R" & vbCr & Rotate & vbCr
                ' A drop exactly at the origin counts as no drop point, so no insertion point is
                ' added to the command string.
                If DropXY.DistanceTo(Point3d.Origin) > 0 Then
                    ' This transforms by the inverse of the current UCS, mapping world coordinates
                    ' into the UCS the command line reads its input in.
                    Dim pDropWCS As Point3d = DropXY.TransformBy(pAcadDoc.Editor.CurrentUserCoordinateSystem.Inverse)
                    ' The coordinates are joined with ",", so any decimal comma in X, Y or Z must
                    ' become "." first.
                    pstrCommand &= "_NONE" & vbCr & pDropWCS.X.ToString.Replace(",", ".") & "," & pDropWCS.Y.ToString.Replace(",", ".") & "," & pDropWCS.Z.ToString.Replace(",", ".") & vbCr
                End If
                pAcadDocCOM.SendCommand(pstrCommand)

                'Änderung Autocad 2014 - nach _-insert geht Befehlszeile auf
                Dim pAcadDocCOMTser As Autodesk.AutoCAD.Interop.IAcadDocument = TORTERIOAcadConn.TORTERIOAcConn.AcadDocCOM
                pAcadDocCOM = CType(pAcadDocCOMTser, Autodesk.AutoCAD.Interop.AcadDocument)

                ' If the count did not grow, no handle is kept, no post processing runs and the
                ' selection is left unchanged.
                If pAcadDocCOM.ModelSpace.Count > ObjCount Then
                    'Eine Entity hat sich geändert
                    LastEntityHandle = pAcadDocCOM.ModelSpace.Item(pAcadDocCOM.ModelSpace.Count - 1).Handle
                    'Posprocessing für neuen Block aufrufen, gilt pHandle als für gut befundener neuer Block
                    If HMapSymbols.torteRioMapKnownBlock(ExpBlocknameFromFILENAME, False) AndAlso _
                                    HMapSymbols.HMapBlockInfos.Contains("TORTERIOKey_" & ExpBlocknameFromFILENAME.ToUpper) Then
                        'Daten für Block sind vorhanden, neuer Update wird gestartet 
                        'Attribute schreiben
                        Dim pBlRefCom As Autodesk.AutoCAD.Interop.Common.AcadBlockReference = CType(pAcadDocCOM.ModelSpace.Item(pAcadDocCOM.ModelSpace.Count - 1), Autodesk.AutoCAD.Interop.Common.AcadBlockReference)
                        'BlockInfo ist Type2Block
                        Dim pHMapBlockInfo As Type2Block = CType(HMapSymbols.HMapBlockInfos.Item("TORTERIOKey_" & ExpBlocknameFromFILENAME.ToUpper), Type2Block)
                        If Not pHMapBlockInfo Is Nothing Then
                            'Post Processing starten
                            AcadInsertSimulatePostProcess(AcadDocHandler.AcadDoc, pBlRefCom, pHMapBlockInfo)
                        End If
                    End If
                End If 'Count
            End If

            If LastEntityHandle.Length > 0 Then
                Dim pObjId As ObjectId = pAcadDoc.Database.
                    GetObjectId(False, New Handle(CType(("&h" & LastEntityHandle), Int64)), 0)
                pAcadDoc.Editor.SetImpliedSelection(New ObjectId() {pObjId})
                'neue Objekte in aktuelle Selektion aufnehmen
                AcadDocHandler.pAcad_SelectionChanged()
            End If

            pAcadDocCOM.SetVariable("CLAYER", AcC_CurrentClayer)
            pAcadDocCOM.SetVariable("ATTDIA", AcC_attdia)
            pAcadDocCOM.SetVariable("AUNITS", AcC_aunit)
            pAcadDocCOM.SetVariable("ATTREQ", AcC_attreq)
            pAcadDocCOM.SetVariable("INSUNITS", AcC_insunit)
            pAcadDocCOM.SetVariable("LIGHTINGUNITS", AcC_lightingunits)
            pAcadDocCOM.SetVariable("FILEDIA", AcC_filedia)
        End If
        If ShowErr Then
            If lngLastMessageKey < MessagesLastID() Then MessagesShow(lngLastMessageKey)
        End If

        ' True means the insert or DXFIN command was sent, whether or not a new entity appeared.
        Return blnImport
    End Function

#End Region

End Class
