' Saves and restores the settings of a height profile as AutoCAD extended entity data (XData) on
' its profile line entity. getCacheData first refreshes the slave and base geometry. It then finds
' this profile's application block in the line's XData and reads the values by fixed offset from
' the application name, including three optional sections opened by "Add01 {", "Add02 {" and
' "Add03 {", with My.Settings defaults when a section is absent. saveCacheData rebuilds the
' generated slave objects and then calls saveCacheData2, which tags the slave, station, axis and
' profile line entities with the profile Key and writes the full 53-entry parameter block back.
' The offsets written by saveCacheData2 and those read by getCacheData must be changed together.
Option Explicit On 

Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools


Partial Public Class HMapObjects
    Partial Public Class HMapProfile
        Inherits HMapObjectBase

#Region "      SETTINGS"
#End Region

#Region "      DECLARATIONS"
#End Region

#Region "      Konstruktor und Destruktor"
#End Region

#Region "      APP Properties"
#End Region

#Region "      APP Methods"

        ''' <summary>
        ''' Loads the profile parameters from the profile line's XData into the fields. Returns True
        ''' only when both geometry lookups succeeded and a matching parameter block was read
        ''' without an exception, in which case CacheValuesOK is also set. When no block matches,
        ''' the result stays False and the parameter fields are not assigned here.
        ''' </summary>
        Overridable Function getCacheData(ByRef TrAct As Transaction, _
                                          ByRef AcadDoc As Document, _
                                          ReInit As Boolean) As Boolean
            getCacheData = False

            ' Both geometry lookups must succeed; AndAlso skips getAllBaseGeom when
            ' getAllSlaveGeom fails, and the extra True argument goes only to the slave lookup.
            If getAllSlaveGeom(TrAct, AcadDoc, ReInit, True) _
                AndAlso getAllBaseGeom(TrAct, AcadDoc, ReInit) Then

                ' The parameters live on the profile line entity itself; a null object or one
                ' without XData ends the method with False.
                Dim ObjDbObject As Autodesk.AutoCAD.DatabaseServices.DBObject = _
                    getObjectByObjectID(TrAct, Me.pProfileLineObjID, OpenMode.ForRead)
                If Not ObjDbObject Is Nothing Then
                    If Not ObjDbObject.XData Is Nothing Then
                        Dim typArray() As TypedValue = ObjDbObject.XData.AsArray()
                        Dim iCount As Integer
                        ' Scans the flattened XData for a 1001 entry (registered application
                        ' name). It qualifies as "HMapProf" only when this instance's runtime type
                        ' is exactly HMapProfile, since GetType reports the runtime type even
                        ' through MyBase. Otherwise it qualifies when the name equals ObjectName2.
                        ' Every later read is addressed relative to iCount.
                        For iCount = 0 To typArray.GetUpperBound(0)
                            If typArray(iCount).TypeCode = 1001 AndAlso _
                                ((typArray(iCount).Value.ToString = "HMapProf" AndAlso _
                                    MyBase.GetType.Equals(GetType(HMapProfile))) OrElse _
                                typArray(iCount).Value.ToString = Me.ObjectName2) Then

                                Try
                                    ' Offsets mirror the layout written by saveCacheData2, with
                                    ' the application name at offset 0: insertion point at +2..+4,
                                    ' overall scale +5, base height +6, station base offset +7,
                                    ' X/Y scale +8/+9. Example: with the name at index 3, the X
                                    ' coordinate is typArray(5).
                                    Me.pInsPnt = New Point3d(CDbl(typArray(iCount + 2).Value), _
                                                             CDbl(typArray(iCount + 3).Value), _
                                                             CDbl(typArray(iCount + 4).Value))
                                    ' The read order differs from the offset order; +1, +13, +17,
                                    ' +22, +23 and +26 are written but never read back.
                                    Me.pBaseHeight = CDbl(typArray(iCount + 6).Value)
                                    Me.pScaleAll = CDbl(typArray(iCount + 5).Value)
                                    Me.pScaleX = CDbl(typArray(iCount + 8).Value)
                                    Me.pScaleY = CDbl(typArray(iCount + 9).Value)
                                    Me.pStationBaseOffset = CDbl(typArray(iCount + 7).Value)
                                    ' Flags stored as 1070 integers count as set for any value of
                                    ' 1 or more; PntSymbDraw at +20 is instead a "TRUE"/"FALSE"
                                    ' string compared case-insensitively.
                                    Me.pAxisLinesShow = CShort(typArray(iCount + 12).Value) >= 1
                                    Me.pAxisTextXScale = CDbl(typArray(iCount + 14).Value)
                                    Me.pAxisTextYScale = CDbl(typArray(iCount + 15).Value)
                                    Me.pTicsXInterval = CDbl(typArray(iCount + 10).Value)
                                    Me.pTicsYInterval = CDbl(typArray(iCount + 11).Value)
                                    Me.pPntLineXShow = CShort(typArray(iCount + 18).Value) >= 1
                                    Me.pPntLineYShow = CShort(typArray(iCount + 19).Value) >= 1
                                    Me.pPntSymbDraw = (typArray(iCount + 20).Value.ToString.ToUpper = "TRUE")
                                    Me.pPntTextScaleDGM = CDbl(typArray(iCount + 16).Value)
                                    Me.pBlRefShow = CShort(typArray(iCount + 21).Value) >= 1
                                    Me.pBlRefTEXT1 = CStr(typArray(iCount + 24).Value)
                                    Me.pBlRefTEXT2 = CStr(typArray(iCount + 25).Value)

                                    'ab Versino 4.5 alle Punktzuordnungen in der Profillinie
                                    If Me.pTicsXInterval <= 0 Then
                                        ' A tick interval of zero or less means hidden ticks: the
                                        ' stored value is replaced by the settings default and
                                        ' TicsXShow becomes False, while a stored 5.0 is kept and
                                        ' turns the ticks on.
                                        Me.pTicsXInterval = My.Settings.HMapPro_AxisTicsXInterval
                                        Me.pTicsXShow = False
                                    Else
                                        Me.pTicsXShow = True
                                    End If

                                    ' Same rule for the Y ticks.
                                    If Me.pTicsYInterval <= 0 Then
                                        Me.pTicsYInterval = My.Settings.HMapPro_AxisTicsYInterval
                                        Me.pTicsYShow = False
                                    Else
                                        Me.pTicsYShow = True
                                    End If

                                    '******************************************************
                                    'Addition eigentlich eines zweiter Objects 
                                    'ist AM SELBEN ZEICHENELEMENT abgelegt 
                                    '******************************************************
                                    Dim lngCheck1 As Integer = iCount + 27
                                    ' The optional sections follow the fixed part, so the search
                                    ' starts at +27, where saveCacheData2 puts "DefaultEnd". It
                                    ' stops at the first 1000 string matching the marker, and -1
                                    ' remains when the block has no such section.
                                    Dim lngCheckValueIndex1 As Integer = -1
                                    While lngCheck1 <= typArray.GetUpperBound(0)
                                        If typArray(lngCheck1).TypeCode = 1000 AndAlso _
                                                typArray(lngCheck1).Value.ToString Like "Add01 {" Then

                                            lngCheckValueIndex1 = lngCheck1
                                            Exit While
                                        End If
                                        lngCheck1 += 1
                                    End While

                                    ' Any hit is at least 27, so the check against 0 only
                                    ' separates found from -1. The values after the marker are
                                    ' profile index, band offset, base block name and DGM point
                                    ' block name.
                                    If lngCheckValueIndex1 > 0 Then
                                        'vorhandene Werte laden
                                        Me.pProfileIndex = CShort(typArray(lngCheckValueIndex1 + 1).Value)
                                        Me.pBandOffset = CDbl(typArray(lngCheckValueIndex1 + 2).Value)   'Studie Höhenbalken, 17.12.2013
                                        Me.pBandBaseBlockName = CStr(typArray(lngCheckValueIndex1 + 3).Value)
                                        Me.pBandPntBlockNameDGM = CStr(typArray(lngCheckValueIndex1 + 4).Value)
                                        ' pPntTextScaleLTG is not stored in Add01; both branches
                                        ' take the settings default, which the Add02 section may
                                        ' overwrite below.
                                        Me.pPntTextScaleLTG = My.Settings.HMapPro_PntTextScaleLTG

                                    Else
                                        'vorhandene Werte laden
                                        Me.pProfileIndex = 0
                                        Me.pBandOffset = 0.0
                                        Me.pBandBaseBlockName = My.Settings.HMapPro_BaseBlockName
                                        Me.pBandPntBlockNameDGM = My.Settings.HMapPro_AxisPntXBlockName
                                        Me.pPntTextScaleLTG = My.Settings.HMapPro_PntTextScaleLTG
                                    End If
                                    '******************************************************
                                    Me.pProfileLayer = CType(ObjDbObject, Autodesk.AutoCAD.DatabaseServices.Entity).Layer

                                    ' The freshly loaded insertion point, base height and scales
                                    ' are copied into the Prev fields, so both sets match right
                                    ' after a load.
                                    Me.pInsPntPrev = Me.pInsPnt
                                    Me.pBaseHeightPrev = pBaseHeight
                                    Me.pScaleAllPrev = pScaleAll
                                    Me.pScaleXPrev = pScaleX
                                    Me.pScaleYPrev = pScaleY

                                    '******************************************************
                                    'Addition eigentlich eines zweiter Objects 
                                    'ist AM SELBEN ZEICHENELEMENT abgelegt
                                    '******************************************************
                                    Dim lngCheck As Integer = iCount + 27
                                    ' Add02 is searched on its own from the same start, so the
                                    ' sections need not come in a fixed order after the fixed
                                    ' part; a missing Add02 falls back to settings defaults.
                                    Dim lngCheckValueIndex As Integer = -1
                                    While lngCheck <= typArray.GetUpperBound(0)
                                        If typArray(lngCheck).TypeCode = 1000 AndAlso _
                                                typArray(lngCheck).Value.ToString Like "Add02 {" Then

                                            lngCheckValueIndex = lngCheck
                                            Exit While
                                        End If
                                        lngCheck += 1
                                    End While

                                    If lngCheckValueIndex > 0 Then
                                        ' Unlike the fixed part, these raster flags count as set
                                        ' only for exactly 1.
                                        Me.pPntLineRasterXShow = CShort(typArray(lngCheckValueIndex + 1).Value) = 1
                                        Me.pPntLineRasterYShow = CShort(typArray(lngCheckValueIndex + 2).Value) = 1
                                        Me.pBandLabelType = CShort(typArray(lngCheckValueIndex + 3).Value)
                                        Me.PntLineRasterXCUT = CShort(typArray(lngCheckValueIndex + 4).Value)
                                        Me.pBandPntBlockNameLTG = typArray(lngCheckValueIndex + 5).Value.ToString
                                        Me.pBandPntBlockNameINTERVAL = typArray(lngCheckValueIndex + 6).Value.ToString
                                        ' Only here is the LTG text scale read from the drawing;
                                        ' in the else branch it keeps the default assigned in the
                                        ' Add01 step.
                                        Me.pPntTextScaleLTG = CDbl(typArray(lngCheckValueIndex + 7).Value)
                                    Else
                                        Me.pPntLineRasterXShow = My.Settings.HMapPro_PntLineRasterXShow
                                        Me.pPntLineRasterYShow = My.Settings.HMapPro_PntLineRasterYShow
                                        Me.pBandLabelType = My.Settings.HMapPro_BandLabelType
                                        Me.PntLineRasterXCUT = My.Settings.HMapPro_PntLineRasterX_CUT
                                        Me.pBandPntBlockNameLTG = My.Settings.HMapPro_AxisPntXBlockName2
                                        Me.pBandPntBlockNameINTERVAL = My.Settings.HMapPro_AxisPntXBlockNameINTERVAL
                                    End If
                                    '******************************************************


                                    '******************************************************
                                    'Addition eigentlich eines dritten Objects 
                                    'ist AM SELBEN ZEICHENELEMENT abgelegt
                                    '******************************************************
                                    Dim lngCheck3 As Integer = iCount + 27
                                    ' Add03 holds the section point settings: extra Y distance,
                                    ' block name, block position and source curve layer, again
                                    ' with settings defaults when the marker is absent.
                                    Dim lngCheckValueIndex3 As Integer = -1
                                    While lngCheck3 <= typArray.GetUpperBound(0)
                                        If typArray(lngCheck3).TypeCode = 1000 AndAlso _
                                                typArray(lngCheck3).Value.ToString Like "Add03 {" Then

                                            lngCheckValueIndex3 = lngCheck3
                                            Exit While
                                        End If
                                        lngCheck3 += 1
                                    End While

                                    If lngCheckValueIndex3 > 0 Then
                                        Me.pSectionPoint_AddDistY = CDbl(typArray(lngCheckValueIndex3 + 1).Value)
                                        Me.pSectionPoint_BlockName = typArray(lngCheckValueIndex3 + 2).Value.ToString
                                        Me.pSectionPoint_BlockPosition = CInt(typArray(lngCheckValueIndex3 + 3).Value)
                                        Me.pSectionPoint_SourceCurveLayer = typArray(lngCheckValueIndex3 + 4).Value.ToString
                                    Else
                                        Me.pSectionPoint_AddDistY = My.Settings.HMapPro_SectionPoint_AddDistY
                                        Me.pSectionPoint_BlockName = My.Settings.HMapPro_SectionPoint_BlockName
                                        Me.pSectionPoint_BlockPosition = My.Settings.HMapPro_SectionPoint_BlockPosition
                                        Me.pSectionPoint_SourceCurveLayer = My.Settings.HMapPro_SectionPoint_SourceCurveLayer
                                    End If
                                    'Ende: von oben, eigentlich drittes Objects
                                    '******************************************************

                                    Me.CacheValuesOK = True
                                    ' Reached only after every read in the Try succeeded, so a
                                    ' partly read block never reports success, although fields
                                    ' assigned before a failure keep their new values.
                                    getCacheData = True

                                Catch ex As Exception
                                    ' A failed conversion or an offset past the end of the array,
                                    ' as in a truncated block, logs a message with the profile Key
                                    ' and the line's handle in hex.
                                    TORTERIOMessaging.MessageAdd("Daten der Profillinie nicht konsistent, Detailinformation-Abrufen wurde abgebrochen " & _
                                        "(ProfilID: '" & Me.Key & "', " & _
                                        "Element-Handle: '" & Hex(Me.pProfileLineObjID.Handle.Value) & "')", _
                                        "TORTERIO.HMap.HMapObjects.HMapProfile.getCacheData", ex)
                                    ' Continue For resumes the scan after the bad block, so a
                                    ' later block with a matching name can still be read; the Exit
                                    ' For below is reached only after a successful read.
                                    Continue For

                                End Try
                                Exit For
                            End If
                        Next iCount
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Regenerates the profile's drawn objects and rewrites its XData when DoUpdateGeom is
        ''' True; with DoUpdateGeom False nothing is done and True is returned. Returns False after
        ''' logging a message when the axis ID is invalid, the base geometry cannot be retrieved, or
        ''' creating the slave objects, the profile line check or the XData write fails.
        ''' </summary>
        Overridable Function saveCacheData(ByRef TrAct As Transaction, _
                        ByRef AcadDoc As Document, _
                        ReInit As Boolean, _
                        DoUpdateGeom As Boolean) As Boolean
            saveCacheData = True

            ' Steps run in a fixed order: base geometry, automatic base height for the sentinel
            ' -999, profile extents, deletion of the old slave objects, creation of new ones from
            ' those extents, then the XData write.
            If DoUpdateGeom Then
                If Me.pAchseObjID.IsValid Then
                    If getAllBaseGeom(TrAct, AcadDoc, ReInit) Then
                        'Band Geom prüfen, bzw. auto Ermittlung veranlassen (erfolgt hier vor dem Delete)
                        If Me.BaseHeight = -999 Then Me.BaseHeight = Me.getBaseHeightAuto

                        'max/min Höhe der Profillinie abrufen
                        Dim dblProExtent() As Double = Me.getProfileExtents()

                        'alte Objekte löschen
                        Me.deleteSlaveObjects(TrAct, AcadDoc)

                        ' AndAlso stops at the first failing step, so saveCacheData2 runs only
                        ' when new slave objects were created and the profile line ID is valid;
                        ' all three failures share one message.
                        If Me.createSlaveObjects(TrAct, AcadDoc, dblProExtent) AndAlso _
                            Me.pProfileLineObjID.IsValid AndAlso _
                            Me.saveCacheData2(TrAct, AcadDoc) Then
                        Else
                            TORTERIOMessaging.MessageAdd("Es konnten keine Profilelemente generiert werden", _
                                                    "TORTERIO.HMap.HMapObjects.HMapProfile.saveCacheData")
                            Return False
                        End If

                    Else
                        TORTERIOMessaging.MessageAdd("Es konnten keine Höheninformationen errechnet werden", _
                                                "TORTERIO.HMap.HMapObjects.HMapProfile.saveCacheData")
                        Return False
                    End If

                Else
                    TORTERIOMessaging.MessageAdd("Achselement nicht vorhanden", _
                                            "TORTERIO.HMap.HMapObjects.HMapProfile.saveCacheData")
                    Return False
                End If
            End If
        End Function

#End Region

#Region "      APP Functions"

        ''' <summary>
        ''' Writes the XData that binds the drawing entities to this profile: a short Key tag on the
        ''' slave, station, axis and profile line entities, then the full parameter block on the
        ''' profile line. Returns False after logging if any step throws; this method does not undo
        ''' tags written before the exception.
        ''' </summary>
        Friend Function saveCacheData2(ByRef TrAct As Transaction, _
                                    ByRef AcadDoc As Document) As Boolean

            saveCacheData2 = True

            ' A three-entry tag is reused for every entity. Index 0 is the 1001 application name
            ' (the profile Key), index 1 a 1071 entity kind from ProfEntityType and index 2 a 1070
            ' count; only indices 1 and 2 change between kinds.
            Dim iXDataTyp(2) As Short
            Dim iXDataValue(2) As Object
            Try
                '******************************************************
                'hier werden die XData-Informationen zugewiesen
                '******************************************************

                'Slave Geom speichern
                If Not Me.pSlaveObjectIDs Is Nothing AndAlso Me.pSlaveObjectIDs.Count > 0 Then
                    iXDataTyp(0) = 1001     'das defininert den geometrien API rückrückgabewert
                    iXDataValue(0) = Key
                    iXDataTyp(1) = 1071     'subtyp entity name
                    iXDataValue(1) = ProfEntityType.SubEnt
                    iXDataTyp(2) = 1070     'subtyp entity Anzahl
                    iXDataValue(2) = 2

                    '******************************************************
                    'hier die child geometrien abarbeiten
                    '******************************************************
                    For Each slaveObjID As ObjectId In Me.pSlaveObjectIDs
                        ' Each slave entity is opened for write and tagged through its COM
                        ' AcadEntity, whose SetXData takes the parallel type and value arrays.
                        CType(TORTERIOAcTools.getObjectByObjectID(TrAct, slaveObjID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(iXDataTyp, iXDataValue)
                    Next
                End If

                ' Station tags: DGM entities get kind Dgm with 2, block references get Punkt with
                ' 1, and cutting curves get CuttingCurve with 1. Other point types, and points
                ' whose entity ID is invalid, get no tag.
                If Not Me.pStations Is Nothing AndAlso Me.pStations.Count > 0 Then
                    iXDataTyp(0) = 1001
                    iXDataValue(0) = Me.Key
                    iXDataTyp(1) = 1071
                    iXDataValue(1) = ProfEntityType.Punkt
                    iXDataTyp(2) = 1070
                    iXDataValue(2) = 2
                    ' Several stations can share one DGM entity; this collection, keyed
                    ' "TORTERIOKey_" plus the DGM handle, ensures each is tagged once. Example:
                    ' ten stations on the same DGM give one SetXData call.
                    Dim xDataDgmsSetted As New Collection
                    For Each oHMapProfilePoint As HMapObjects.HMapProfile.HMapProfilePoint In Me.pStations.Values
                        Select Case oHMapProfilePoint.PntType
                            Case ProfEntityType.Dgm
                                ' Contains is checked before Add because adding an existing key to
                                ' a VB Collection throws, which would abort the whole method in
                                ' the Catch.
                                If oHMapProfilePoint.DgmHandleStr.Length > 0 AndAlso _
                                Not xDataDgmsSetted.Contains("TORTERIOKey_" & oHMapProfilePoint.DgmHandleStr) AndAlso _
                                oHMapProfilePoint.DgmObjID.IsValid Then
                                    iXDataTyp(1) = 1071
                                    iXDataValue(1) = ProfEntityType.Dgm
                                    iXDataTyp(2) = 1070
                                    iXDataValue(2) = 2
                                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, oHMapProfilePoint.DgmObjID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(iXDataTyp, iXDataValue)
                                    xDataDgmsSetted.Add("TORTERIOKey_" & oHMapProfilePoint.DgmHandleStr, "TORTERIOKey_" & oHMapProfilePoint.DgmHandleStr)
                                End If
                            Case ProfEntityType.Punkt
                                If oHMapProfilePoint.BlockObjID.IsValid Then
                                    iXDataTyp(1) = 1071
                                    iXDataValue(1) = ProfEntityType.Punkt
                                    iXDataTyp(2) = 1070
                                    iXDataValue(2) = 1
                                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, oHMapProfilePoint.BlockObjID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(iXDataTyp, iXDataValue)
                                End If
                            Case ProfEntityType.CuttingCurve
                                If oHMapProfilePoint.CurveID.IsValid Then
                                    iXDataTyp(1) = 1071
                                    iXDataValue(1) = ProfEntityType.CuttingCurve
                                    iXDataTyp(2) = 1070
                                    iXDataValue(2) = 1
                                    CType(TORTERIOAcTools.getObjectByObjectID(TrAct, oHMapProfilePoint.CurveID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(iXDataTyp, iXDataValue)
                                End If
                        End Select
                    Next
                End If

                'Achse speichern
                iXDataTyp(0) = 1001
                ' The axis is tagged with kind Achse and count 1 whether or not any slaves or
                ' stations exist.
                iXDataValue(0) = Me.Key
                iXDataTyp(1) = 1071
                iXDataValue(1) = ProfEntityType.Achse
                iXDataTyp(2) = 1070
                iXDataValue(2) = 1
                CType(TORTERIOAcTools.getObjectByObjectID(TrAct, Me.pAchseObjID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(iXDataTyp, iXDataValue)

                'Profillinie speichern
                iXDataTyp(0) = 1001
                iXDataValue(0) = Me.Key
                iXDataTyp(1) = 1071
                iXDataValue(1) = ProfEntityType.ProfilLine
                iXDataTyp(2) = 1070
                iXDataValue(2) = 2
                ' The profile line gets the same Key tag. Its parameter block below is written
                ' under a different application name, and XData is grouped per application, so
                ' both groups remain side by side.
                CType(TORTERIOAcTools.getObjectByObjectID(TrAct, Me.pProfileLineObjID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(iXDataTyp, iXDataValue)


                '******************************************************
                'Parameters speichern
                '******************************************************
                Dim iXDataTypArray(52) As Short
                ' The parameter block has 53 entries (indices 0 to 52), and getCacheData reads
                ' them by offset from index 0. New values belong inside a marked section or after
                ' the last one, not between existing entries.
                Dim iXDataValueArray(52) As Object

                ' MyBase.GetType still reports the runtime type, so only an exact HMapProfile
                ' writes "HMapProf"; any derived class writes "HMapProS".
                If MyBase.GetType.Equals(GetType(HMapProfile)) Then 'für die unterklasse noch überschreiben
                    iXDataTypArray(0) = 1001
                    iXDataValueArray(0) = "HMapProf"
                Else
                    iXDataTypArray(0) = 1001
                    iXDataValueArray(0) = "HMapProS"
                End If

                iXDataTypArray(1) = 1000
                ' Index 1 holds the axis handle as hex text; getCacheData skips it.
                iXDataValueArray(1) = Hex(Me.pAchseObjID.Handle.Value)

                iXDataTypArray(2) = 1040
                iXDataValueArray(2) = Me.InsPnt.X
                iXDataTypArray(3) = 1040
                iXDataValueArray(3) = Me.InsPnt.Y
                iXDataTypArray(4) = 1040
                iXDataValueArray(4) = Me.InsPnt.Z
                iXDataTypArray(5) = 1040
                iXDataValueArray(5) = Me.ScaleAll
                iXDataTypArray(6) = 1040
                iXDataValueArray(6) = Me.BaseHeight
                iXDataTypArray(7) = 1040
                iXDataValueArray(7) = Me.StationBaseOffset
                iXDataTypArray(8) = 1040
                iXDataValueArray(8) = Me.ScaleX
                iXDataTypArray(9) = 1040
                iXDataValueArray(9) = Me.ScaleY


                iXDataTypArray(10) = 1040 'TIC_x-wert
                iXDataValueArray(10) = Me.TicsXInterval      '_TIC_xInterval
                iXDataTypArray(11) = 1040 'TIC_y-wert
                iXDataValueArray(11) = Me.TicsYInterval             '_TIC_yInterval
                iXDataTypArray(12) = 1070 'darstellung möglich
                iXDataValueArray(12) = CShort(IIf(AxisLineShow, 1, 0))
                iXDataTypArray(13) = 1070 'darstellung aktiv
                ' Indices 12 and 13 both carry AxisLineShow; getCacheData reads only 12.
                iXDataValueArray(13) = CShort(IIf(AxisLineShow, 1, 0))

                iXDataTypArray(14) = 1040
                iXDataValueArray(14) = Me.AxisTextXScale
                iXDataTypArray(15) = 1040
                iXDataValueArray(15) = Me.AxisTextYScale

                iXDataTypArray(16) = 1040
                iXDataValueArray(16) = Me.PntTextScale
                ' Index 17 repeats AxisTextXScale and is not read back; index 16 holds
                ' PntTextScale, which getCacheData loads into pPntTextScaleDGM.
                iXDataTypArray(17) = 1040
                iXDataValueArray(17) = Me.AxisTextXScale

                'darstellung möglich
                iXDataTypArray(18) = 1070
                iXDataValueArray(18) = CShort(IIf(PntLineXShow, 1, 0))
                iXDataTypArray(19) = 1070
                iXDataValueArray(19) = CShort(IIf(PntLineYShow, 1, 0))
                iXDataTypArray(20) = 1000
                ' Stored as the text "TRUE" or "FALSE" to match the string comparison in
                ' getCacheData.
                iXDataValueArray(20) = IIf(Me.PntSymbDraw, "TRUE", "FALSE").ToString

                'blockobjektebene
                iXDataTypArray(21) = 1070
                iXDataValueArray(21) = CShort(IIf(BlRefShow, 1, 0))
                iXDataTypArray(22) = 1000
                ' Indices 22, 23 and 26 are placeholders that getCacheData never reads, but they
                ' keep BlRefTEXT1/2 at offsets 24/25 and the end marker at 27.
                iXDataValueArray(22) = ""

                '20.1.2012 erweitert auf max 2
                iXDataTypArray(23) = 1000
                iXDataValueArray(23) = ""
                iXDataTypArray(24) = 1000
                iXDataValueArray(24) = Me.BlRefTEXT1
                iXDataTypArray(25) = 1000
                iXDataValueArray(25) = Me.BlRefTEXT2

                iXDataTypArray(26) = 1070
                iXDataValueArray(26) = -1

                'das ist das Ende als stationmarker
                'das Ende als default
                iXDataTypArray(27) = 1000
                ' "DefaultEnd" sits at offset 27, where getCacheData begins searching for the
                ' optional sections; the VP and MP bracket pairs follow it with nothing between
                ' them.
                iXDataValueArray(27) = "DefaultEnd"

                iXDataTypArray(28) = 1000
                iXDataValueArray(28) = "VP {"

                iXDataTypArray(29) = 1000
                iXDataValueArray(29) = "} VP"

                iXDataTypArray(30) = 1000
                iXDataValueArray(30) = "MP {"

                iXDataTypArray(31) = 1000
                iXDataValueArray(31) = "} MP"


                ' The intervals at 10 and 11 are zeroed after the fact when ticks are hidden,
                ' which getCacheData reads back as hidden. Example: TicsXShow False with interval
                ' 10 stores 0, and a reload restores the settings interval with the ticks off.
                If Me.TicsXShow = False Then
                    iXDataValueArray(10) = 0
                End If
                If Me.TicsYShow = False Then
                    iXDataValueArray(11) = 0
                End If

                'Addition eigentlich eines zweiter Objects ist AM SELBEN ZEICHENELEMENT abgelegt
                ' Variante für die Höhenbalken 
                iXDataTypArray(32) = 1000
                ' Each optional section is framed by an opening marker ("Add01 {") and a closing
                ' one ("} Add01"). getCacheData finds only the opening marker and reads fixed
                ' offsets after it, so entries inside a section must keep their order.
                iXDataValueArray(32) = "Add01 {"

                iXDataTypArray(33) = 1070 '  pProfileIndex 
                ' Add01 holds profile index (1070), band offset (1040), band base block name and
                ' DGM point block name, at marker +1 to +4.
                iXDataValueArray(33) = Me.pProfileIndex

                iXDataTypArray(34) = 1040 '  pBandOffset  '   Studie Höhenbalken, 17.12.2013
                iXDataValueArray(34) = Me.pBandOffset

                iXDataTypArray(35) = 1000 '  pBandBaseBlockName 
                iXDataValueArray(35) = Me.pBandBaseBlockName

                iXDataTypArray(36) = 1000 ' pBandPntBlockNameDGM 
                iXDataValueArray(36) = Me.pBandPntBlockNameDGM

                iXDataTypArray(37) = 1000
                iXDataValueArray(37) = "} Add01"

                'Addition eigentlich eines zweiter Objects ist AM SELBEN ZEICHENELEMENT abgelegt
                ' Variante für die Höhenbalken 
                iXDataTypArray(38) = 1000
                iXDataValueArray(38) = "Add02 {"

                iXDataTypArray(39) = 1070
                ' Add02 stores the raster flags as 1 or 0, which getCacheData tests for exactly 1.
                iXDataValueArray(39) = CShort(IIf(Me.pPntLineRasterXShow, 1, 0))

                iXDataTypArray(40) = 1070
                iXDataValueArray(40) = CShort(IIf(Me.pPntLineRasterYShow, 1, 0))

                iXDataTypArray(41) = 1070 '  pBandLabelType
                iXDataValueArray(41) = Me.pBandLabelType

                iXDataTypArray(42) = 1040 ' Me.pPntLineRasterXCUT 
                ' The XCUT value is written as a 1040 real and read back through CShort.
                iXDataValueArray(42) = Me.pPntLineRasterXCUT

                iXDataTypArray(43) = 1000 '  pBandPntBlockNameLTG 
                iXDataValueArray(43) = Me.pBandPntBlockNameLTG

                iXDataTypArray(44) = 1000 ' pBandPntBlockNameINTERVAL
                iXDataValueArray(44) = Me.pBandPntBlockNameINTERVAL

                iXDataTypArray(45) = 1040 '  pPntTextScaleLTG 
                iXDataValueArray(45) = Me.pPntTextScaleLTG

                iXDataTypArray(46) = 1000
                iXDataValueArray(46) = "} Add02"


                'Addition eigentlich eines dritten Objects ist AM SELBEN ZEICHENELEMENT abgelegt
                iXDataTypArray(47) = 1000
                iXDataValueArray(47) = "Add03 {"

                iXDataTypArray(48) = 1040 ' Me.HMapPro_SectionPoint_AddDistY
                ' Add03 is written from the HMapPro_SectionPoint members; getCacheData reads the
                ' same four offsets into the pSectionPoint fields.
                iXDataValueArray(48) = Me.HMapPro_SectionPoint_AddDistY

                iXDataTypArray(49) = 1000 ' Me.HMapPro_SectionPoint_BlockName 
                iXDataValueArray(49) = Me.HMapPro_SectionPoint_BlockName

                iXDataTypArray(50) = 1070 ' Me.HMapPro_SectionPoint_BlockPosition 
                iXDataValueArray(50) = CShort(Me.HMapPro_SectionPoint_BlockPosition)

                iXDataTypArray(51) = 1000 ' Me.HMapPro_SectionPoint_SourceCurveLayer
                iXDataValueArray(51) = Me.HMapPro_SectionPoint_SourceCurveLayer

                iXDataTypArray(52) = 1000
                iXDataValueArray(52) = "} Add03"

                'der Layer nachziehen, nach einer Layer Änderung am Quellprofil
                Dim objEnt As Autodesk.AutoCAD.DatabaseServices.Entity = CType(getObjectByObjectID(TrAct, Me.pProfileLineObjID, OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.Entity)
                ' The layer names are compared ignoring case. When pProfileLayer differs,
                ' createLayer supplies its ID, and the line is moved only if that ID is valid.
                If Not objEnt.Layer.ToUpper = Me.pProfileLayer.ToUpper Then
                    Dim objLayOutProfileLayer As ObjectId = createLayer(TrAct, AcadDoc.Database, Me.pProfileLayer)
                    If objLayOutProfileLayer.IsValid Then objEnt.LayerId = objLayOutProfileLayer
                End If

                ' The parameter block is written last, after the layer update, on the same entity
                ' already opened for write.
                CType(objEnt.AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(iXDataTypArray, iXDataValueArray)

            Catch ex As Exception
                ' Any exception, such as an entity that cannot be opened or cast, lands here and
                ' turns the result into False.
                TORTERIOMessaging.MessageAdd("Schreiben der Profil-Detailinformation wurde abgebrochen " & _
            "(ProfilID: '" & Me.Key & "')", "TORTERIO.HMap.HMapObjects.HMapProfile.saveCacheData2", ex)
                Return False
            End Try
        End Function

#End Region

#Region "      Miscellaneous Functions and Events"
#End Region

    End Class

End Class
