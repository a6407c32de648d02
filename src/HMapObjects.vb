' Turns drawing database objects into HMap wrapper objects, converts colours to and from text, and
' places and maintains traffic point blocks. getHMapSelFromDBObj tests one object at a time. It
' checks the Aecc object name, then raster terrain block references, then known symbol blocks,
' then XData application names. Each match is added to a caller-owned HMapSelection, but only once
' per key and only after its getCacheData succeeds. A shared flag records profiles skipped while
' auto-update is off, and ProfileInactiveWarning_SendNow reports them as one message.
' HMapVerkPunkt inserts traffic point blocks and keeps their ID attributes, link-line attributes
' and split marking text consistent. AcColorToStringConverter edits colour strings in a property
' grid through the AutoCAD colour dialog, using the two colour conversions.
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadTextLesbar

Partial Public Class HMapObjects

    '------PublicField---------------------------------------------------------
    Public Shared pPlaneXY As New Autodesk.AutoCAD.Geometry.Plane


#Region "Private Fields"
    '------Private Fields-------------------------------------------------------
    '------008_Profil-Autoupdate-ajustiert für Aux 61.30.09.2008-------------
    Private Shared ProfileInactiveWarningToSend As Boolean = False
#End Region

#Region "ProfileInactiveWarning_SendNow"
    ''' <summary>
    ''' Reports skipped profiles at most once per batch. Detection only sets the shared flag, so any
    ''' number of profiles skipped with auto-update off produce a single command-line message when
    ''' this is called.
    ''' </summary>
    Public Shared Sub ProfileInactiveWarning_SendNow()
        ' Clearing the flag after sending means a second call without new detections prints
        ' nothing; only a later skipped profile in getHMapSelFromDBObj arms it again.
        If ProfileInactiveWarningToSend Then
            TORTERIOAcConn.AcSendMessage(vbCrLf & "HMapProfil-Autoupdate deaktiviert", True, False, True)
            ProfileInactiveWarningToSend = False
        End If
    End Sub
#End Region

#Region "getHMapObjects"
    '1 -----------------------------------------------
    Public Shared Function getHMapSelFromDBObj(ByRef Tract As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef DBObj As Autodesk.AutoCAD.DatabaseServices.DBObject, ByRef HMapSelSet As HMapSelection) As Boolean
        ' The result is False unless the try block finishes. It becomes True when the selection
        ' holds at least one object afterwards, so an exception or an unsupported or dictionary
        ' object leaves it False.
        Dim blnStatus As Boolean = False

        ' The selection is passed ByRef and created on demand, so callers can pass Nothing on the
        ' first call and reuse the returned set for further objects; the duplicate checks against
        ' AllObjColl rely on that shared set.
        If HMapSelSet Is Nothing Then HMapSelSet = New HMapSelection
        ' Dictionaries are skipped before any cast, because the object name is read through the
        ' entity COM wrapper below.
        If Not (Tract Is Nothing) AndAlso Not (DBObj Is Nothing) AndAlso Not (TypeOf DBObj Is Autodesk.AutoCAD.DatabaseServices.DBDictionary) Then
            Try
                Dim blnIsDGM As Boolean = False
                Dim blnIsNured As Boolean = False
                ' The dispatch key is the COM object name, for example "AeccDbSurfaceTin" or
                ' "AcDbBlockReference", not the managed .NET type. Objects whose COM wrapper is
                ' not an AcadEntity throw here and end in the catch block.
                Dim strObjectName As String = DirectCast(DBObj.AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).ObjectName
                Select Case strObjectName
                    ' A TIN surface is wrapped as HMapDGM. blnIsDGM is set even when the wrapper
                    ' is a duplicate or its cache read fails, so the general block and XData pass
                    ' below is still suppressed for it.
                    Case "AeccDbSurfaceTin"
                        blnIsDGM = True
                        Dim objHMapDGM As HMapDGM = New HMapDGM(DBObj.ObjectId)
                        'HMapHoehenModell bzw. Aufhebung der Einschränkung auf TIN:
                        If Not (objHMapDGM Is Nothing) Then
                            ' The pattern here repeats in every branch: skip when the key is
                            ' already in the set, and add only when getCacheData succeeds. A
                            ' surface that cannot be read is silently left out rather than added
                            ' half-filled.
                            If Not HMapSelSet.AllObjColl.Contains(objHMapDGM.Key) Then
                                If objHMapDGM.getCacheData(Tract, AcadDoc) Then
                                    HMapSelSet.AddDgm(objHMapDGM)
                                End If
                            End If
                        End If


                    ' Every object name other than a TIN surface comes through this branch,
                    ' including block references. The alignment, profile and section types are
                    ' only recognised when the DGMV2 module is enabled; otherwise they fall
                    ' through to the general pass.
                    Case Else 'Else-Fall um Warning in Select Case Construct abzuschalten
                        If ModuleEnabled_DGMV2 Then
                            Select Case strObjectName
                                'Alignment
                                Case "AeccDbAlignmentStationLabeling", "AeccDbAlignmentMinorStationLabeling", "AeccDbAlignmentGeomPointLabeling"
                                    blnIsNured = True
                                    Dim objHMapCivilAlignment As HMapCivilAlignment = New HMapCivilAlignment(AcadVersionSpecific.getHandle_HMapAlignment(DBObj.ObjectId))
                                    If Not (objHMapCivilAlignment Is Nothing) Then
                                        If Not HMapSelSet.AllObjColl.Contains(objHMapCivilAlignment.Key) Then
                                            If objHMapCivilAlignment.getCacheData(Tract, AcadDoc) Then
                                                HMapSelSet.AddCivilAlignment(objHMapCivilAlignment)
                                            End If
                                        End If
                                    End If

                                ' Selecting the alignment directly wraps its own ObjectId; it
                                ' shares the duplicate check with the label case above through the
                                ' key.
                                Case "AeccDbAlignment"
                                    blnIsNured = True
                                    Dim objHMapCivilAlignment As HMapCivilAlignment = New HMapCivilAlignment(DBObj.ObjectId)
                                    If Not (objHMapCivilAlignment Is Nothing) Then
                                        If Not HMapSelSet.AllObjColl.Contains(objHMapCivilAlignment.Key) Then
                                            If objHMapCivilAlignment.getCacheData(Tract, AcadDoc) Then
                                                HMapSelSet.AddCivilAlignment(objHMapCivilAlignment)
                                            End If
                                        End If
                                    End If

                                ' Profile labels are resolved to their parent profile in the same
                                ' way as alignment labels, so the label and the profile produce
                                ' one HMapCivilProfile entry.
                                Case "AeccDbVAlignmentLineLabeling", "AeccDbVAlignmentPVILabeling"
                                    blnIsNured = True
                                    Dim objHMapCivilProfile As HMapCivilProfile = New HMapCivilProfile(AcadVersionSpecific.getHandle_HMapProfile(DBObj.ObjectId))
                                    If Not (objHMapCivilProfile Is Nothing) Then
                                        If Not HMapSelSet.AllObjColl.Contains(objHMapCivilProfile.Key) Then
                                            If objHMapCivilProfile.getCacheData(Tract, AcadDoc) Then
                                                HMapSelSet.AddCivilProfile(objHMapCivilProfile)
                                            End If
                                        End If
                                    End If

                                Case "AeccDbVAlignment"
                                    blnIsNured = True
                                    Dim objHMapCivilProfile As HMapCivilProfile = New HMapCivilProfile(DBObj.ObjectId)
                                    If Not (objHMapCivilProfile Is Nothing) Then
                                        If Not HMapSelSet.AllObjColl.Contains(objHMapCivilProfile.Key) Then
                                            If objHMapCivilProfile.getCacheData(Tract, AcadDoc) Then
                                                HMapSelSet.AddCivilProfile(objHMapCivilProfile)
                                            End If
                                        End If
                                    End If

                                ' The remaining Aecc cases map one object name each to a wrapper:
                                ' profile view, sample line, section and section view. Each sets
                                ' blnIsNured so the general pass is skipped for them unless the
                                ' update-raises-event setting is on.
                                Case "AeccDbGraphProfile"
                                    blnIsNured = True
                                    Dim objHMapCivilProfileView As HMapCivilProfileView = New HMapCivilProfileView(DBObj.ObjectId)
                                    If Not (objHMapCivilProfileView Is Nothing) Then
                                        If Not HMapSelSet.AllObjColl.Contains(objHMapCivilProfileView.Key) Then
                                            If objHMapCivilProfileView.getCacheData(Tract, AcadDoc) Then
                                                HMapSelSet.AddCivilProfileView(objHMapCivilProfileView)
                                            End If
                                        End If
                                    End If

                                ' Sample lines are wrapped directly from their ObjectId, with the
                                ' same duplicate and cache checks as the cases above.
                                Case "AeccDbSampleLine"
                                    blnIsNured = True
                                    Dim objHMapCivilSampleLine As HMapCivilSampleLine = New HMapCivilSampleLine(DBObj.ObjectId)
                                    If Not (objHMapCivilSampleLine Is Nothing) Then
                                        If Not HMapSelSet.AllObjColl.Contains(objHMapCivilSampleLine.Key) Then
                                            If objHMapCivilSampleLine.getCacheData(Tract, AcadDoc) Then
                                                HMapSelSet.AddCivilSampleLine(objHMapCivilSampleLine)
                                            End If
                                        End If
                                    End If

                                ' A section object is wrapped as HMapCivilSectionLine, while the
                                ' section view case that follows becomes HMapCivilSectionView.
                                Case "AeccDbSection"
                                    blnIsNured = True
                                    Dim objHMapCivilSectionLine As HMapCivilSectionLine = New HMapCivilSectionLine(DBObj.ObjectId)
                                    If Not (objHMapCivilSectionLine Is Nothing) Then
                                        If Not HMapSelSet.AllObjColl.Contains(objHMapCivilSectionLine.Key) Then
                                            If objHMapCivilSectionLine.getCacheData(Tract, AcadDoc) Then
                                                HMapSelSet.AddCivilSectionLine(objHMapCivilSectionLine)
                                            End If
                                        End If
                                    End If

                                Case "AeccDbGraphCrossSection"
                                    blnIsNured = True
                                    Dim objHMapCivilSectionView As HMapCivilSectionView = New HMapCivilSectionView(DBObj.ObjectId)
                                    If Not (objHMapCivilSectionView Is Nothing) Then
                                        If Not HMapSelSet.AllObjColl.Contains(objHMapCivilSectionView.Key) Then
                                            If objHMapCivilSectionView.getCacheData(Tract, AcadDoc) Then
                                                HMapSelSet.AddCivilSectionView(objHMapCivilSectionView)
                                            End If
                                        End If
                                    End If
                            End Select
                        End If
                End Select

                'Rasterdgm als Blockreference
                If strObjectName = "AcDbBlockReference" Then
                    ' Any block reference is probed as a raster terrain model. The third argument
                    ' is passed as False, and isValid decides whether the block really is one;
                    ' ordinary blocks fail here and continue to the general pass.
                    Dim objDgm As New TORTERIOAcadConn.TORTERIODgmRaster(Tract, DBObj.ObjectId, False)
                    ' Only a valid raster block marks the object as terrain. For an invalid probe
                    ' blnIsDGM stays False, so the symbol block test below still runs for that
                    ' same reference.
                    If Not (objDgm Is Nothing) AndAlso objDgm.isValid Then
                        blnIsDGM = True
                        Dim objHMapRasterDGM As HMapRasterDGM = New HMapRasterDGM(DBObj.ObjectId)
                        If Not (objHMapRasterDGM Is Nothing) Then
                            If Not HMapSelSet.AllObjColl.Contains(objHMapRasterDGM.Key) Then
                                If objHMapRasterDGM.getCacheData(Tract, AcadDoc) Then
                                    HMapSelSet.AddRasterDgm(objHMapRasterDGM)
                                End If
                            End If
                        End If
                    End If
                End If

                ' The general pass runs for anything not recognised as terrain or Aecc object.
                ' When My.Settings.HMapDGM_UpdateRaisesEvent is True it also runs for those, so
                ' one object can appear twice, for example as a raster DGM and as a known symbol
                ' block.
                If (Not (blnIsDGM OrElse blnIsNured)) OrElse My.Settings.HMapDGM_UpdateRaisesEvent Then
                    'Part 2 allgemeine Objekte, RasterDGM wird hier erkannt, ebenso TORTERIOAktion-Verursacher
                    'HMapBlock
                    If TypeOf (DBObj) Is Autodesk.AutoCAD.DatabaseServices.BlockReference AndAlso HMapSymbols.torteRioMapKnownBlock(Tract, CType(DBObj, Autodesk.AutoCAD.DatabaseServices.BlockReference), False, False) Then
                        ' Only blocks accepted by HMapSymbols.torteRioMapKnownBlock become points.
                        ' Their cache is read with the transaction alone, unlike the other
                        ' wrappers that also take the document.
                        Dim objHMapBlock As HMapBlock = New HMapBlock(DBObj.ObjectId)
                        If Not (objHMapBlock Is Nothing) Then
                            If Not HMapSelSet.AllObjColl.Contains(objHMapBlock.Key) Then
                                If objHMapBlock.getCacheData(Tract) Then
                                    HMapSelSet.AddPoint(objHMapBlock)
                                End If
                            End If
                        End If
                    End If

                    'die HMapText, die Punktgraphik, die Layer sowie HMapLinie und die HMapFläche kommen erst im XData zur Geltung
                    If Not (DBObj.XData Is Nothing) Then
                        ' Texts, lines, areas and similar objects are recognised only through the
                        ' application names in their XData, so an object without XData adds
                        ' nothing in this section.
                        Dim tvColl() As Autodesk.AutoCAD.DatabaseServices.TypedValue = DBObj.XData.AsArray
                        If Not tvColl Is Nothing AndAlso tvColl.Length > 0 Then
                            For Each tv As Autodesk.AutoCAD.DatabaseServices.TypedValue In tvColl
                                ' Group code 1001 marks a registered application name in XData.
                                ' The case-insensitive "*HMAP*" test only filters candidates; the
                                ' branches below compare the name with case-sensitive-looking
                                ' patterns such as "HMapBoesch*".
                                If tv.TypeCode = 1001 AndAlso LCase(CStr(tv.Value)) Like LCase("*HMAP*") Then
                                    Dim strAppName As String = CStr(tv.Value)
                                    ' Here the duplicate check uses the application name itself as
                                    ' key. The wrapper constructors receive the same name, so
                                    ' their keys are expected to follow it; one object with
                                    ' several HMap application names can yield several entries.
                                    If Not HMapSelSet.AllObjColl.Contains(strAppName) Then
                                        ' "HMapPoint*" names are only reported as an info message
                                        ' with the handle in hex, and nothing is added to the
                                        ' selection for them.
                                        If (strAppName) Like "HMapPoint*" Then
                                            'Zombie-Objekt, fall nicht umbenannt
                                            'Objekt 'weiterreichen' = Objekt mit HMapSelSet.AddZombie(objHMapMyObj) erfassen
                                            'und dann zur weiteren Verwendung abholen (wird aus Kompatibilität mit älteren Versionen weiter gehandhabt)
                                            'User informieren
                                            TORTERIOTools.TORTERIOMessaging.MessageAdd("Punkttyp, der nicht als HMap-Objekt abgehandelt wurde (Handle: '" & Hex(DBObj.Handle.Value) & "')", "TORTERIO.HMap.HMapObjects.getHMapObjectsFromEnt", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Info, False, Nothing)

                                        ElseIf (strAppName) Like "HMapBoesch*" Then
                                            'Zombie-Objekt (in Vorgängerversionen DG)
                                            Dim objHMapBoesch As HMapSigBoesch = New HMapSigBoesch(DBObj.ObjectId, CStr(tv.Value))
                                            ' The Boesch, Mauer, Zaun and Treppe branches all call
                                            ' getCacheData with a third argument of True and add
                                            ' the wrapper only when it succeeds. Their patterns
                                            ' are plain prefixes, so "HMapMauer2" matches
                                            ' "HMapMauer*".
                                            If Not (objHMapBoesch Is Nothing) Then
                                                If objHMapBoesch.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddSigBoesch(objHMapBoesch)
                                                End If
                                            End If

                                        ElseIf (strAppName) Like "HMapMauer*" Then
                                            'Zombie-Objekt (in Vorgängerversionen DG)
                                            Dim objHMapMauer As HMapSigMauer = New HMapSigMauer(DBObj.ObjectId, CStr(tv.Value))
                                            If Not (objHMapMauer Is Nothing) Then
                                                If objHMapMauer.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddSigMauer(objHMapMauer)
                                                End If
                                            End If

                                        ElseIf (strAppName) Like "HMapZaun*" Then
                                            'Zombie-Objekt (in Vorgängerversionen DG)
                                            Dim objHMapZaun As HMapSigZaun = New HMapSigZaun(DBObj.ObjectId, CStr(tv.Value))
                                            If Not (objHMapZaun Is Nothing) Then
                                                If objHMapZaun.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddSigZaun(objHMapZaun)
                                                End If
                                            End If

                                        ElseIf (strAppName) Like "HMapTreppe*" Then

                                            'Zombie-Objekt
                                            Dim objHMapTreppe As HMapSigTreppe = New HMapSigTreppe(DBObj.ObjectId, CStr(tv.Value))
                                            If Not (objHMapTreppe Is Nothing) Then
                                                If objHMapTreppe.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddSigTreppe(objHMapTreppe)
                                                End If
                                            End If

                                        ElseIf (strAppName) Like "HMapProf$*" Then
                                            ' Profiles tagged "HMapProf$..." are wrapped only
                                            ' while auto-update is on. With the setting off
                                            ' nothing is added and the shared warning flag is
                                            ' raised for ProfileInactiveWarning_SendNow. In VB
                                            ' Like the "$" is a literal character, so the name
                                            ' must contain it right after "HMapProf".
                                            If My.Settings.HMapPro_AutoUpdate Then
                                                Dim objHMapProfile As HMapProfile = New HMapProfile(DBObj.ObjectId, CStr(tv.Value))
                                                If Not (objHMapProfile Is Nothing) Then
                                                    If objHMapProfile.getCacheData(Tract, AcadDoc, True) Then
                                                        HMapSelSet.AddProfile(objHMapProfile)
                                                    End If
                                                End If
                                            Else
                                                '008_Profil-Autoupdate-ajustiert für Aux 6
                                                '1.30.09.2008-- (siehe /*Kommentar*/ unten)
                                                ProfileInactiveWarningToSend = True
                                            End If
                                            '/*008_Profil-Autoupdate-ajustiert für Aux 6
                                            '1.30.09.2008--Kommentar Ende*/
                                        ElseIf (strAppName) Like "HMapVerkehrFlaeche$*" Then
                                            'Zombie-Objekt
                                            Dim objHMapVerkFlaeche As HMapVerkFlaeche = New HMapVerkFlaeche(DBObj.ObjectId, CStr(tv.Value))
                                            ' The traffic area, traffic line and parking area
                                            ' branches use the same literal-"$" prefix patterns,
                                            ' for example "HMapVerkehrLinie$12" matches while
                                            ' "HMapVerkehrLinie12" does not.
                                            If Not (objHMapVerkFlaeche Is Nothing) Then
                                                If objHMapVerkFlaeche.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddVerkFlaeche(objHMapVerkFlaeche)
                                                End If
                                            End If
                                        ElseIf (strAppName) Like "HMapVerkehrLinie$*" Then
                                            'Zombie-Objekt
                                            Dim objHMapVerkLinie As HMapVerkLinie = New HMapVerkLinie(DBObj.ObjectId, CStr(tv.Value))
                                            If Not (objHMapVerkLinie Is Nothing) Then
                                                If objHMapVerkLinie.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddVerkLinie(objHMapVerkLinie)
                                                End If
                                            End If
                                        ElseIf (strAppName) Like "HMapParkplatzFlaeche$*" Then
                                            'Zombie-Objekt
                                            Dim objHMapVerkParkplatzFlaeche As HMapVerkParkplatzFlaeche = New HMapVerkParkplatzFlaeche(DBObj.ObjectId, CStr(tv.Value))
                                            If Not (objHMapVerkParkplatzFlaeche Is Nothing) Then
                                                If objHMapVerkParkplatzFlaeche.getCacheData(Tract, AcadDoc, True) Then
                                                    HMapSelSet.AddVerkParkplatzflaeche(objHMapVerkParkplatzFlaeche)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If

                ' Success counts everything in the set, not only what this call added. A set
                ' already filled by earlier calls therefore yields True even when this object
                ' matched nothing.
                If (Not HMapSelSet Is Nothing) AndAlso (HMapSelSet.Count("") > 0) Then
                    blnStatus = True
                End If
            Catch ex As System.Exception
                ' The handle is logged in hex. Entries added before the exception stay in the set,
                ' but the function returns False.
                TORTERIOTools.TORTERIOMessaging.MessageAdd("HMap-Objekt-Erkennung gescheitert (Handle: '" & Hex(DBObj.Handle.Value) & "')", "TORTERIO.HMap.HMapObjects.getHMapObjectsFromEnt", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
            End Try
        End If

        ' Assigning the function name returns the status, which is equivalent to Return here.
        getHMapSelFromDBObj = blnStatus
    End Function

#End Region

    ''' <summary>
    ''' Parses a colour string produced by ColorToColorStr or typed by hand: "BYLAYER" and "BYBLOCK"
    ''' in any case, an ACI number, or three comma or semicolon separated RGB bytes.
    ''' </summary>
    Public Shared Function ColorStrToColor(ByVal ColStr As String) As Autodesk.AutoCAD.Colors.Color
        Dim ACI As Integer
        ColorStrToColor = Nothing
        ' Normalising first makes " byLayer " match "BYLAYER" and lets "255;128;0" become
        ' "255,128,0". The comma test below then decides between ACI and RGB.
        Dim strVal As String = ColStr.ToUpper.Trim.Replace(";", ",")
        Select Case strVal
            Case "BYLAYER"
                ' These index values follow the ACI convention, where 256 stands for ByLayer and 0
                ' for ByBlock; the colour method parameter makes the meaning explicit.
                Return Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, CShort(256))
            Case "BYBLOCK"
                Return Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByBlock, CShort(0))

            Case Else
                If strVal.IndexOf(",") < 0 Then
                    'ACI
                    ACI = CInt(Val(strVal))
                    ' Val reads leading digits only, so "7" and "7 white" both give ACI 7. Text
                    ' without leading digits gives 0, which becomes ACI 0.
                    ColorStrToColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, CShort(ACI))
                Else
                    'RGB
                    Dim RGB As String() = Split(strVal, ",")
                    ' Each part is converted with CByte. For "255,128,0" this gives R=255, G=128,
                    ' B=0; parts after the third are ignored.
                    ColorStrToColor = Autodesk.AutoCAD.Colors.Color.FromRgb(CByte(RGB(0)), CByte(RGB(1)), CByte(RGB(2)))
                End If

        End Select
    End Function
    ''' <summary>
    ''' Produces the text form read back by ColorStrToColor. Nothing and ByLayer both give
    ''' "byLayer", so an absent colour round-trips to a ByLayer colour.
    ''' </summary>
    Public Shared Function ColorToColorStr(ByVal Col As Autodesk.AutoCAD.Colors.Color) As String
        ColorToColorStr = "byLayer"
        If Not Col Is Nothing Then
            If Col.IsByLayer Then
                ColorToColorStr = "byLayer"
            ElseIf Col.IsByBlock Then
                ColorToColorStr = "byBlock"
            ElseIf Col.IsByAci Then
                ColorToColorStr = Col.ColorIndex.ToString
            Else
                ' True colours are written as "R,G,B" with commas, for example 255,128,0 becomes
                ' "255,128,0", which ColorStrToColor parses through its RGB path.
                ColorToColorStr = Col.ColorValue.R.ToString & "," & Col.ColorValue.G.ToString & "," & Col.ColorValue.B.ToString
            End If
        Else
            ColorToColorStr = "byLayer"
        End If
    End Function

#Region "HMapVerkPunkt"
    ''' <summary>
    ''' Helpers for traffic point blocks. createObj interactively inserts a block for a point type.
    ''' The shared methods classify blocks by attribute tags, copy mast IDs between a master and a
    ''' dependent block, move link-line attributes, and split marking text into per-character
    ''' attributes.
    ''' </summary>
    Public Class HMapVerkPunkt
        '-------------------------------------------
        'Attribute-Namen der Verweislinien
        Public Const AttName_MASTID As String = "MAST_ID"
        ''' <summary>
        ''' Tags are compared in upper case by the lookups below, so these constants match
        ''' attributes regardless of the case used in the block definition.
        ''' </summary>
        Public Const AttName_MASTSICHTID As String = "MASTSICHT_ID"
        ''' <summary>
        ''' The link-line tags are Like patterns. "$" and ";" are literal and "*" matches any
        ''' suffix, so "$BLINSLINE_MAST;1" matches while "$BLINSLINE_MASTSICHT;1" does not, because
        ''' ";" must follow "MAST" directly.
        ''' </summary>
        Public Const AttName_VerweisLinie_MAST As String = "$BlInsLine_MAST;*"
        Public Const AttName_VerweisLinie_MASTSICHT As String = "$BlInsLine_MASTSICHT;*"

#Region "Variables"
        '------Variables------------------------------------------------------
        ' Temp. Variablen während der Bearbeitung Verk-Objekte
        Friend pInsPnt As Autodesk.AutoCAD.Geometry.Point3d    'Einfügepunkt
        ''' <summary>
        ''' Insertion point and rotation are set by createObj from user input before the block is
        ''' inserted; the rotation comes from getRotAngle and is passed unchanged to BlockRefInsert.
        ''' </summary>
        Friend pInsRot As Double = 0.0                'Drehung

#End Region

#Region "Constructor"
        '-------------------------------------------
        Public Sub myFinalize()

        End Sub
#End Region

#Region "createVerkPunktObj"


        ''' <summary>
        ''' Returns the new point only when a block was actually inserted. A cancelled point prompt,
        ''' an unknown or negative type, a type without block name, a failed insertion or any
        ''' exception all return Nothing.
        ''' </summary>
        Public Shared Function createObj(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByVal PktTyp As HMapVerkehrPointType) As HMapVerkPunkt
            Dim NewObj As HMapVerkPunkt
            Dim pt As Autodesk.AutoCAD.Geometry.Point3d
            createObj = Nothing

            Try
                ' The picked point is in the current UCS and is converted to world coordinates
                ' before it is stored, because BlockRefInsert and the rotation prompt work from
                ' pInsPnt.
                If getPoint(AcadDoc.Editor, vbCrLf & "Punkt zeigen: ", pt) Then
                    NewObj = New HMapVerkPunkt
                    NewObj.pInsPnt = getWcsPoint(AcadDoc, pt)
                    With NewObj
                        .pInsRot = getRotAngle(AcadDoc.Editor, vbCrLf & "Drehung: ", NewObj.pInsPnt, True, -1)
                    End With
                    Dim oVerkTypeDef As HMapVerkBase.HMapVerkTypeDef = Nothing
                    ' PktTyp >= 0 excludes unknown (-1). The enum value itself is the type ID
                    ' turned into the collection key, so for example Befestigung looks up the
                    ' definition registered for ID 300.
                    If PktTyp >= 0 AndAlso HMapObjects.HMapVerkBase.HMapVerkTypes.HMapVerkTypeDefs.Contains(HMapObjects.HMapVerkBase.HMapVerkTypeDef.IDtoKey(CInt(PktTyp))) Then
                        oVerkTypeDef = CType(HMapObjects.HMapVerkBase.HMapVerkTypes.HMapVerkTypeDefs(HMapObjects.HMapVerkBase.HMapVerkTypeDef.IDtoKey(CInt(PktTyp))), HMapObjects.HMapVerkBase.HMapVerkTypeDef)
                        If Not (oVerkTypeDef.PBlockName Is Nothing) AndAlso (oVerkTypeDef.PBlockName.Length > 0) Then
                            ' Model space is opened for write inside the caller's transaction; the
                            ' block, layer and attributes created below all belong to that
                            ' transaction and are kept only if the caller commits.
                            Dim ms As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                            ' The block name is resolved against two directories, the preferred
                            ' one first. Both have the "<TORTERIOAcadAppsPath>" placeholder
                            ' replaced; the preferred path is upper-cased first, so the
                            ' placeholder is replaced regardless of how the setting spells it.
                            Dim strBlockPath As String = TORTERIOAcadConn.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, oVerkTypeDef.PBlockName,
                                                                                                    New String() {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath),
                                                                                                    Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                            'allenfalls Layer vorbereiten
                            Dim objIDLayer As Autodesk.AutoCAD.DatabaseServices.ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, oVerkTypeDef.ALayerName0, CShort(7), -1, 0.0, "", True, True, CShort(0))
                            ' The scale defaults to 1 in each axis. It remains 1 when a distance
                            ' prompt is cancelled, and for types that no case below handles.
                            Dim SCL As Autodesk.AutoCAD.Geometry.Scale3d = New Autodesk.AutoCAD.Geometry.Scale3d(1, 1, 1)

                            ' With My.Settings.HMapVerk_VZScaleFromMassstab off, the symbol scale
                            ' comes from the type definition, the configured factor and the
                            ' drawing scale.
                            If Not My.Settings.HMapVerk_VZScaleFromMassstab Then
                                ' Example: PBlockScale 2, ScaleBef 1.5 and drawing scale 500 give
                                ' 2 × 1.5 × 500 / 1000 = 1.5. Initialising with ScaleBef means
                                ' every type except Betrachtung uses that factor.
                                Dim BlkScaleFac As Double = oVerkTypeDef.PBlockScale * (UC_HMapConfig.HMapSettings_VerkehrDBInterface.SharedRef.ScaleBef) * (AppGlobal.getDwgScale() / 1000)
                                Select Case PktTyp
                                    Case HMapVerkPunkt.HMapVerkehrPointType.Befestigung
                                        BlkScaleFac = oVerkTypeDef.PBlockScale * (UC_HMapConfig.HMapSettings_VerkehrDBInterface.SharedRef.ScaleBef) * (AppGlobal.getDwgScale() / 1000)
                                    Case HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
                                        BlkScaleFac = oVerkTypeDef.PBlockScale * (UC_HMapConfig.HMapSettings_VerkehrDBInterface.SharedRef.ScaleBetr) * (AppGlobal.getDwgScale() / 1000)
                                End Select
                                SCL = New Autodesk.AutoCAD.Geometry.Scale3d(BlkScaleFac, BlkScaleFac, BlkScaleFac)
                            Else
                                ' With the setting on, the user enters a real size instead: the
                                ' mast diameter for Befestigung or the viewing height for
                                ' Betrachtung, each taken directly as a uniform scale. The value
                                ' is read with GetDistance, so it can also be picked in the
                                ' drawing.
                                Select Case PktTyp
                                    Case HMapVerkPunkt.HMapVerkehrPointType.Befestigung
                                        Dim res = AcadDoc.Editor.GetDistance(vbCrLf & "Mastdurchmesser (m): ")
                                        If res.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                                            SCL = New Autodesk.AutoCAD.Geometry.Scale3d(res.Value, res.Value, res.Value)
                                        End If
                                    Case HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
                                        Dim res = AcadDoc.Editor.GetDistance(vbCrLf & "Betrachtungshöhe (m): ")
                                        If res.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                                            SCL = New Autodesk.AutoCAD.Geometry.Scale3d(res.Value, res.Value, res.Value)
                                        End If

                                    Case HMapVerkPunkt.HMapVerkehrPointType.BodenMarkText
                                        SCL = New Autodesk.AutoCAD.Geometry.Scale3d(1, 1, 1)
                                End Select
                            End If
                            ' The insertion result is checked through IsValid below, and only a
                            ' valid reference leads to a returned object.
                            Dim idBlockDef As Autodesk.AutoCAD.DatabaseServices.ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ms, strBlockPath, NewObj.pInsPnt, objIDLayer, SCL, NewObj.pInsRot, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler)

                            'allenfalls Textfelder ausfüllen:
                            '------------------------------------------

                            If idBlockDef.IsValid Then
                                ' Only marking text blocks prompt for text. The text goes into
                                ' TEXTSPLIT and the integer rotation in degrees goes into
                                ' TEXTSPLITROTATE, which setBodenMarkTextAttributes reads back to
                                ' build the character attributes.
                                If PktTyp = HMapVerkPunkt.HMapVerkehrPointType.BodenMarkText Then
                                    Dim res = AcadDoc.Editor.GetString(vbCrLf & "Beschriftungstext: ")
                                    If res.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                                        Dim BlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference = CType(getObjectByObjectID(TrAct, idBlockDef, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.BlockReference)
                                        If Not (BlRef.AttributeCollection Is Nothing) AndAlso BlRef.AttributeCollection.Count > 0 Then
                                            ' If the block has no attributes, the prompts for text
                                            ' rotation are skipped, but the split routine below is
                                            ' still called and does nothing for such a block.
                                            BlockRefSetAttValue(TrAct, BlRef.AttributeCollection, "TEXTSPLIT", res.StringResult, False, False)
                                            Dim res2 = AcadDoc.Editor.GetInteger(vbCrLf & "Drehung des Textes (bez 90 gegen UZ): ")
                                            If res2.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
                                                BlockRefSetAttValue(TrAct, BlRef.AttributeCollection, "TEXTSPLITROTATE", res2.Value.ToString, False, False)
                                            End If
                                        End If
                                        ' This runs whether or not the rotation prompt succeeded.
                                        ' Without a stored rotation, Val of the attribute value
                                        ' decides the angle, and 0 keeps the text as a single
                                        ' attribute.
                                        setBodenMarkTextAttributes(TrAct, BlRef)
                                    End If
                                End If
                                ' The block is left in the drawing even when the text prompt is
                                ' cancelled, and the object is still returned.
                                createObj = NewObj
                            Else
                                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Blockeinfügung", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.createObj", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                                ' A failed insertion is reported here, and the function returns
                                ' Nothing because createObj was set to Nothing at the start.
                                Exit Function

                            End If

                        Else
                            Exit Function

                        End If
                    Else
                        Exit Function
                    End If
                Else
                    Exit Function
                End If
            Catch ex As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Blockeinfügung", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.createObj", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                Exit Function
            End Try
        End Function


#End Region

#Region "getVerkehrBlockType"

        ''' <summary>
        ''' This overload opens its own transaction only to read attributes. Disposing it without
        ''' commit leaves the database unchanged, and any exception returns unknown.
        ''' </summary>
        Public Shared Function getVerkehrBlockType(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef BlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference) As HMapVerkPunkt.HMapVerkehrPointType
            Dim VerkTyp As HMapVerkPunkt.HMapVerkehrPointType = HMapVerkPunkt.HMapVerkehrPointType.unknown
            Dim Tr As Autodesk.AutoCAD.DatabaseServices.Transaction = Nothing
            Try
                ' The transaction comes from the document's transaction manager, so it can be
                ' nested inside a transaction the caller already has open.
                Tr = AcadDoc.TransactionManager.StartTransaction
                VerkTyp = HMapObjects.HMapVerkPunkt.getVerkehrBlockType(Tr, BlRef)
            Catch ex As System.Exception
            Finally
                If Not Tr Is Nothing Then Tr.Dispose() : Tr = Nothing
            End Try
            Return VerkTyp
        End Function

        ''' <summary>
        ''' Classifies a traffic block by attribute tags only. A block with no attributes, or a
        ''' Nothing transaction or reference, gives unknown, and BodenMarkText is never returned.
        ''' </summary>
        Public Shared Function getVerkehrBlockType(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef BlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference) As HMapVerkPunkt.HMapVerkehrPointType
            Dim VerkTyp As HMapVerkPunkt.HMapVerkehrPointType = HMapVerkPunkt.HMapVerkehrPointType.unknown
            Dim MasterBef As Boolean = False
            Dim MasterSicht As Boolean = False
            Dim VZ As Boolean = False
            If Not (TrAct Is Nothing) AndAlso Not (BlRef Is Nothing) AndAlso Not (BlRef.AttributeCollection Is Nothing) AndAlso BlRef.AttributeCollection.Count > 0 Then

                ' Every attribute is opened for read through the given transaction; the tag is
                ' upper-cased so the constants match in any case.
                For Each objID As Autodesk.AutoCAD.DatabaseServices.ObjectId In BlRef.AttributeCollection
                    Dim attRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = CType(getObjectByObjectID(TrAct, objID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.AutoCAD.DatabaseServices.AttributeReference)
                    If attRef.Tag.ToUpper = HMapVerkPunkt.AttName_MASTID Then
                        MasterBef = True
                    ElseIf attRef.Tag.ToUpper = HMapVerkPunkt.AttName_MASTSICHTID Then
                        MasterSicht = True
                    ElseIf attRef.Tag.ToUpper Like HMapVerkPunkt.AttName_VerweisLinie_MASTSICHT.ToUpper Then
                        VZ = True
                        ' A MASTSICHT link-line tag decides the type on its own, so the scan stops
                        ' at the first one.
                        Exit For
                    End If
                Next
                ' Precedence: a link line means traffic sign, otherwise MASTSICHT_ID means
                ' Betrachtung, otherwise MAST_ID means Befestigung. A block with MAST_ID and
                ' MASTSICHT_ID but no link line is therefore Betrachtung.
                If VZ Then
                    VerkTyp = HMapVerkPunkt.HMapVerkehrPointType.VerkehrsZeichen
                ElseIf MasterSicht Then
                    VerkTyp = HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
                ElseIf MasterBef Then
                    VerkTyp = HMapVerkPunkt.HMapVerkehrPointType.Befestigung
                End If
            End If
            Return VerkTyp
        End Function
#End Region

#Region "getVerkehrBlockAtt"
        ''' <summary>
        ''' Returns the first attribute whose tag matches AttName, or Nothing. A name containing "*"
        ''' or "?" is used as a case-insensitive Like pattern; any other name needs an exact match
        ''' in upper case.
        ''' </summary>
        Public Shared Function getVerkehrBlockAtt(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef BlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference, ByVal AttName As String, OpenMode As Autodesk.AutoCAD.DatabaseServices.OpenMode) As Autodesk.AutoCAD.DatabaseServices.AttributeReference
            Dim retAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = Nothing
            Try
                If Not (BlRef Is Nothing) AndAlso Not (BlRef.AttributeCollection Is Nothing) AndAlso BlRef.AttributeCollection.Count > 0 Then

                    For Each objID As Autodesk.AutoCAD.DatabaseServices.ObjectId In BlRef.AttributeCollection
                        ' Each attribute visited is opened in the requested mode, so a ForWrite
                        ' lookup opens for write every attribute it visits up to the match.
                        Dim attRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = CType(getObjectByObjectID(TrAct, objID, OpenMode), Autodesk.AutoCAD.DatabaseServices.AttributeReference)
                        If AttName.IndexOfAny(New Char() {CChar("*"), CChar("?")}) >= 0 Then
                            'Wildcard
                            If attRef.Tag.ToUpper Like AttName.ToUpper Then
                                retAttRef = attRef
                            End If
                        Else
                            If attRef.Tag.ToUpper = AttName.ToUpper Then
                                retAttRef = attRef
                            End If
                        End If
                        ' Stopping at the first match makes attribute order significant when a
                        ' pattern such as "$BlInsLine_MAST;*" matches more than one tag.
                        If Not (retAttRef Is Nothing) Then Exit For
                    Next
                End If
            Catch ex As System.Exception
                TORTERIOTools.TORTERIOMessaging.MessageAdd("AttributReferenzen konnten nicht abgearbeitet werden", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                retAttRef = Nothing
            End Try
            Return retAttRef
        End Function
#End Region

#Region "setVerkehrBlockVerweisLinien"

        ''' <summary>
        ''' Moves the two link-line attributes of a traffic block to the given fastening and viewing
        ''' points and redraws each line. The MAST line is required, and the MASTSICHT line is
        ''' handled only after it succeeds.
        ''' </summary>
        Public Shared Function setVerkehrBlockVerweisLinien(ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document,
                                                            ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                                            ByRef ModSp As Autodesk.AutoCAD.DatabaseServices.BlockTableRecord,
                                                            ByRef BlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference,
                                                            ByVal BefInsPnt As Autodesk.AutoCAD.Geometry.Point3d,
                                                            ByVal BetrInsPnt As Autodesk.AutoCAD.Geometry.Point3d,
                                                            updateDrawOrder As Boolean) As Boolean
            Dim blnStatus As Boolean = True
            'Verweislinien:
            'Befestigung $BlInsLine_MAST-->BefInsPnt
            'Betrachtung $BlInsLine_MASTSICHT-->BetrInsPnt
            Try
                ' The MAST pattern cannot match MASTSICHT tags, because it needs ";" right after
                ' "MAST", so this finds only the fastening link line.
                Dim attRefBef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(TrAct, BlRef, HMapVerkPunkt.AttName_VerweisLinie_MAST, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                If Not (attRefBef Is Nothing) Then
                    ' The attribute position is updated before updateVerweisLinie is called, so
                    ' the redrawn line runs to the new point.
                    attRefBef.Position = BefInsPnt
                    TORTERIO.HMap.HMapVerkDB2.VerkehrObjFunctions.updateVerweisLinie(AcadDoc, TrAct, ModSp, BlRef, attRefBef, updateDrawOrder)
                    attRefBef = Nothing
                    ' A missing MASTSICHT attribute is not an error. Blocks with only a fastening
                    ' line still return True.
                    Dim attRefBetr As Autodesk.AutoCAD.DatabaseServices.AttributeReference = HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(TrAct, BlRef, HMapVerkPunkt.AttName_VerweisLinie_MASTSICHT, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                    If Not (attRefBetr Is Nothing) Then
                        attRefBetr.Position = BetrInsPnt
                        TORTERIO.HMap.HMapVerkDB2.VerkehrObjFunctions.updateVerweisLinie(AcadDoc, TrAct, ModSp, BlRef, attRefBetr, updateDrawOrder)
                    End If
                Else
                    ' Without a MAST link line nothing is moved, the failure is logged and the
                    ' method returns False.
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Verweislinienupdate nicht erfolgreich", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setVerkehrBlockVerweisLinien", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                    blnStatus = False
                End If
            Catch ex As System.Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Verweislinienupdate nicht erfolgreich", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setVerkehrBlockVerweisLinien", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                blnStatus = False
            End Try
            Return blnStatus
        End Function

#End Region

#Region "setVerkehrBlockAttIDs"
        ''' <summary>
        ''' Copies MAST_ID and MASTSICHT_ID text from the master block to the dependent block.
        ''' MAST_ID must exist on both; MASTSICHT_ID is copied only when the master has it and must
        ''' then exist on the dependent block too.
        ''' </summary>
        Public Shared Function setVerkehrBlockAttIDs(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef MasterBlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference, ByRef SlaveBlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference) As Boolean
            Dim blnStatus As Boolean = True
            'Kopieren der MASTID und MASTSICHTID von der übergeordneten Blockreference MasterBlRef zur untergeordneten Blockref SlaveBlRef
            Try
                ' The master is only read, and the dependent attribute is opened for write so its
                ' TextString can be replaced.
                Dim MasterAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(TrAct, MasterBlRef, HMapVerkPunkt.AttName_MASTID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                If Not (MasterAttRef Is Nothing) Then
                    Dim SlaveAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(TrAct, SlaveBlRef, HMapVerkPunkt.AttName_MASTID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                    If Not (SlaveAttRef Is Nothing) Then
                        SlaveAttRef.TextString = MasterAttRef.TextString
                    Else
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("untergeordnete BlockReference enthält kein Attribut für MastID, Abbruch", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setVerkehrBlockAttIDs", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                        blnStatus = False
                        ' Exit Try leaves only this first block. The MASTSICHT_ID copy below still
                        ' runs even after a MAST_ID failure, but the result stays False.
                        Exit Try
                    End If
                ElseIf MasterAttRef Is Nothing Then
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("übergeordnete BlockReference enthält kein Attribut für MastID, Abbruch", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setVerkehrBlockAttIDs", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                    blnStatus = False
                    Exit Try
                End If
            Catch ex As System.Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("AttributReferenzen konnten nicht abgearbeitet werden", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setVerkehrBlockAttIDs", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                blnStatus = False
            End Try

            ' Second independent step: for example, a master with MASTSICHT_ID "12" copies "12" to
            ' the dependent block, while a master without that attribute leaves the status
            ' unchanged.
            Try
                Dim MasterAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(TrAct, MasterBlRef, HMapVerkPunkt.AttName_MASTSICHTID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead)
                If Not (MasterAttRef Is Nothing) Then
                    Dim SlaveAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(TrAct, SlaveBlRef, HMapVerkPunkt.AttName_MASTSICHTID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite)
                    If Not (SlaveAttRef Is Nothing) Then
                        SlaveAttRef.TextString = MasterAttRef.TextString
                    Else
                        TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("untergeordnete BlockReference enthält kein Attribut für MastSichtID, Abbruch", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setVerkehrBlockAttIDs", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                        blnStatus = False
                        ' A dependent block lacking MASTSICHT_ID turns the result False even when
                        ' MAST_ID was copied.
                        Exit Try
                    End If
                ElseIf MasterAttRef Is Nothing Then
                    'Hier habe ich keinen Exit Try
                End If
            Catch ex As System.Exception
            End Try
            Return blnStatus
        End Function
#End Region

#Region "setBodenMarkTextAttributes"
        ''' <summary>
        ''' Rebuilds the visible marking text of a block from its TEXTSPLIT and TEXTSPLITROTATE
        ''' attributes. All old TEXTSPLITCHAR* attributes are erased first, so repeated calls
        ''' replace the characters rather than piling them up.
        ''' </summary>
        Public Shared Function setBodenMarkTextAttributes(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction,
                                                          ByRef BlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference) As Boolean
            Dim blnStatus As Boolean = True
            If Not (TrAct Is Nothing) AndAlso Not (BlRef Is Nothing) AndAlso Not (BlRef.AttributeCollection Is Nothing) AndAlso BlRef.AttributeCollection.Count > 0 Then
                'Auslesen der Attribute
                Dim strText As String = ""
                Dim intAngleDeg As Integer = 0
                Dim RotAng As Double
                Dim attrefText As Autodesk.AutoCAD.DatabaseServices.AttributeReference = Nothing
                Try
                    ' The text and the angle are read before the loop, because the loop erases
                    ' attributes and collects TEXTSPLIT as the template for the new ones.
                    strText = BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, "TEXTSPLIT")
                    ' Val tolerates empty or non-numeric values and yields 0 for them, which
                    ' selects the single whole-text attribute below.
                    intAngleDeg = CInt(Val(BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, "TEXTSPLITROTATE")))
                    RotAng = intAngleDeg * Math.PI / 180.0#
                    ' Every attribute is opened for write, since those tagged TEXTSPLITCHAR* are
                    ' erased in the same pass.
                    For Each objID As Autodesk.AutoCAD.DatabaseServices.ObjectId In BlRef.AttributeCollection
                        Dim attRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = CType(getObjectByObjectID(TrAct, objID, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForWrite), Autodesk.AutoCAD.DatabaseServices.AttributeReference)
                        If attRef.Tag.ToUpper Like "TEXTSPLITCHAR*" Then
                            attRef.Erase(True)
                        ElseIf attRef.Tag.ToUpper = "TEXTSPLIT" Then
                            attrefText = attRef
                        End If
                    Next
                    ' Nothing is recreated when the block has no TEXTSPLIT attribute, but the old
                    ' character attributes have already been erased by then.
                    If Not (attrefText Is Nothing) Then
                        ' Angle 0 creates one attribute holding the whole text, tagged
                        ' "TEXTSPLITCHAR-1". Any other angle creates one attribute per character,
                        ' so "ABC" at 90 degrees gives TEXTSPLITCHAR0 to TEXTSPLITCHAR2.
                        If intAngleDeg = 0 Then
                            createAtt(TrAct, BlRef, attrefText, RotAng, -1)
                        Else
                            For I As Integer = 0 To strText.Length - 1
                                createAtt(TrAct, BlRef, attrefText, RotAng, I)
                            Next
                        End If
                    End If
                Catch ex As System.Exception
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Textaufteilung von Bodenmarkierung", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setBodenMarkTextAttributes", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
                End Try
            End If
            Return blnStatus
        End Function
        ''' <summary>
        ''' Adds one attribute, copied in style from the TEXTSPLIT template. Index -1 means the
        ''' whole text at the block origin; any other index means that single character placed along
        ''' RotAng. BlRef must already be open for write.
        ''' </summary>
        Private Shared Function createAtt(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef BlRef As Autodesk.AutoCAD.DatabaseServices.BlockReference, ByRef AttRefSource As Autodesk.AutoCAD.DatabaseServices.AttributeReference, ByVal RotAng As Double, ByVal Index As Integer) As Boolean
            Dim blnStatus As Boolean = False
            Try
                ' The tag carries the index, which is what the TEXTSPLITCHAR* erase pattern in
                ' setBodenMarkTextAttributes matches on the next rebuild.
                Dim strAttTag As String = "TEXTSPLITCHAR" & Index.ToString
                Dim destAttRef As Autodesk.AutoCAD.DatabaseServices.AttributeReference = New Autodesk.AutoCAD.DatabaseServices.AttributeReference(New Autodesk.AutoCAD.Geometry.Point3d(0.0#, 0.0#, 0.0#), "", strAttTag, TORTERIOAcadConn.TORTERIOAcTools.getTextStyleID(AttRefSource))
                ' With centre and base alignment the text is positioned by AlignmentPoint rather
                ' than Position, which is why only AlignmentPoint is set below.
                destAttRef.HorizontalMode = Autodesk.AutoCAD.DatabaseServices.TextHorizontalMode.TextCenter 'Definiert, um Alignment Point setzen zu können
                destAttRef.VerticalMode = Autodesk.AutoCAD.DatabaseServices.TextVerticalMode.TextBase 'Definiert, um Alignment Point setzen zu können
                ' The constructor's empty text and origin point are replaced here, and the text
                ' style is taken from the template through getTextStyleID.
                If Index = -1 Then
                    destAttRef.TextString = AttRefSource.TextString
                    destAttRef.AlignmentPoint = New Autodesk.AutoCAD.Geometry.Point3d(0.0#, 0.0#, 0.0#)
                Else
                    ' The character is taken from the template's own text, so it must agree with
                    ' the TEXTSPLIT value the caller used to count characters.
                    If AttRefSource.TextString.Length >= Index Then
                        destAttRef.TextString = AttRefSource.TextString.Substring(Index, 1)
                    End If
                    ' Characters are spaced 1.2 text heights apart along the angle in block
                    ' coordinates. Example: index 2, height 0.5 and 90 degrees give x ≈ 0 and y =
                    ' 2 × 1.2 × 0.5 = 1.2.
                    destAttRef.AlignmentPoint = New Autodesk.AutoCAD.Geometry.Point3d(CDbl(Index * 1.2# * AttRefSource.Height * Math.Cos(RotAng)), CDbl(Index * 1.2# * AttRefSource.Height * Math.Sin(RotAng)), 0.0#)
                End If
                destAttRef.Color = AttRefSource.Color
                destAttRef.Height = AttRefSource.Height
                destAttRef.Invisible = False
                destAttRef.LayerId = AttRefSource.LayerId
                destAttRef.LinetypeId = AttRefSource.LinetypeId
                destAttRef.LinetypeScale = AttRefSource.LinetypeScale
                destAttRef.LineWeight = AttRefSource.LineWeight
                destAttRef.Oblique = AttRefSource.Oblique
                ' Rotation 0 keeps each character upright relative to the block. Only the spacing
                ' direction follows RotAng, and the block's own rotation is added by the transform
                ' below.
                destAttRef.Rotation = 0.0#
                destAttRef.WidthFactor = AttRefSource.WidthFactor

                ' The position is built in block-local units and then mapped through the block
                ' transform, so insertion point, scale and rotation of the reference also apply to
                ' the new attribute.
                destAttRef.TransformBy(BlRef.BlockTransform)

                ' The attribute is appended to the reference before it is registered with the
                ' transaction; the caller's transaction must be committed for it to persist.
                BlRef.AttributeCollection.AppendAttribute(destAttRef)
                TrAct.AddNewlyCreatedDBObject(destAttRef, True)
                blnStatus = True
            Catch ex As System.Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Textaufteilung von Bodenmarkierung", "TORTERIO.HMap.HMapObjects.HMapVerkPunkt.setBodenMarkTextAttributes", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Fehler, False, Nothing)
            End Try
            Return blnStatus
        End Function
#End Region

#Region "Enums"
        ''' <summary>
        ''' The values double as type-definition IDs: createObj passes them through IDtoKey to find
        ''' the block definition, so changing a number breaks that lookup.
        ''' </summary>
        Public Enum HMapVerkehrPointType
            ''' <summary>
            ''' -1 marks a block that getVerkehrBlockType could not classify, and createObj rejects
            ''' it through its PktTyp &gt;= 0 check.
            ''' </summary>
            unknown = -1
            Befestigung = 300
            Betrachtung = 301
            BodenMarkText = 302
            VerkehrsZeichen = 900
        End Enum
#End Region

    End Class
#End Region


    ''' <summary>
    ''' Property-grid editor that stores colours as strings. It converts the current text with
    ''' ColorStrToColor, lets the user choose in the AutoCAD colour dialog and writes the choice
    ''' back with ColorToColorStr.
    ''' </summary>
    Public Class AcColorToStringConverter
        Inherits System.Drawing.Design.UITypeEditor
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Modal style makes the property grid show a button that opens the dialog through
        ''' EditValue.
        ''' </summary>
        Public Overrides Function GetEditStyle(ByVal Context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            Return System.Drawing.Design.UITypeEditorEditStyle.Modal
        End Function 'GetEditStyle


        ''' <summary>
        ''' Returns the edited colour string. Without an editor service it returns the original text
        ''' unchanged; after a cancelled dialog it returns the parsed colour rewritten in normal
        ''' form, for example "BYLAYER" becomes "byLayer".
        ''' </summary>
        Public Overrides Function EditValue(ByVal Context As System.ComponentModel.ITypeDescriptorContext, ByVal Provider As System.IServiceProvider, ByVal Value As Object) As Object
            Dim strColor As String = Value.ToString
            ' The string is parsed before the dialog opens, so the dialog starts on the current
            ' value.
            Dim newCol As Autodesk.AutoCAD.Colors.Color = ColorStrToColor(strColor)
            Try
                ' The editor service is present only when the grid hosts the editor; its absence
                ' skips the dialog entirely.
                Dim edSvc As System.Windows.Forms.Design.IWindowsFormsEditorService = CType(Provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)
                If Not edSvc Is Nothing Then
                    Dim colorDialog As New Autodesk.AutoCAD.Windows.ColorDialog
                    colorDialog.SetDialogTabs(Autodesk.AutoCAD.Windows.ColorDialog.ColorTabs.ACITab Or Autodesk.AutoCAD.Windows.ColorDialog.ColorTabs.TrueColorTab)
                    ' If you wish to change the default Autodesk.AutoCAD.Colors we show in the dialog, set them here
                    colorDialog.Color = newCol
                    ' Allowing ByBlock and ByLayer lets the dialog produce every form that
                    ' ColorToColorStr can write.
                    colorDialog.IncludeByBlockByLayer = True ' Undocumented property


                    ' ShowModal returns True only when the user confirms; otherwise newCol keeps
                    ' the parsed colour.
                    If colorDialog.ShowModal() Then
                        ' Obtain the Autodesk.AutoCAD.Colors.Color that was selected

                        newCol = colorDialog.Color
                    End If

                    ' strColor is replaced only here, so an exception anywhere before this line
                    ' returns the original string.
                    strColor = ColorToColorStr(newCol)
                End If
            Catch ex As System.Exception
            End Try
            ' The string is returned rather than a Color object, so the property keeps its text
            ' form.
            Return strColor

        End Function 'EditValue
    End Class 'AcColorToStringConverter

End Class 'HMapObjects
