Imports System.ComponentModel
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapObjects
    Partial Public Class HMapProfile

#Region "      DECLARATIONS"
        ''' <summary>Kind of a profile entity, written as XData 1071 after the profile key (numbers = HMapConstants.HMapObjectBase_ItemIdent).</summary>
        Public Enum ProfEntityType
            ''' <summary>
            ''' These numbers are written by setKeyXData as the 1071 value after the profile key.
            ''' The drawing and search code compares PntType against these members, so XData already
            ''' stored in a drawing keeps whatever number was written when it was tagged.
            ''' </summary>
            unknown = 0
            Achse = 1
            ProfilLine = 2
            Dgm = 3
            Punkt = 4
            ''' <summary>
            ''' Marker lines from ManualPointAdd get this type. createPLineSymbs draws a circle and
            ''' a layer name for every shown station of this type, and ManualPointRemove only
            ''' considers stations of this type.
            ''' </summary>
            CuttingCurve = 5
            SubEnt = 6
        End Enum

        ''' <summary>
        ''' The axis curve chosen in createNew, or for a secondary profile the axis of its source
        ''' profile. ManualPointAdd and createCrossSectionPoints turn stations into plan positions
        ''' along it.
        ''' </summary>
        Protected Friend pAchseObjID As ObjectId = ObjectId.Null
        ''' <summary>
        ''' A polyline created in createNew as a two-vertex placeholder.
        ''' createProfilePlineFromStationColl later rewrites its vertices, and it also becomes
        ''' pObjID, so the profile is identified by this line.
        ''' </summary>
        Protected Friend pProfileLineObjID As ObjectId = ObjectId.Null
        ''' <summary>
        ''' Keyed by Dist0, so iteration runs in ascending distance along the axis. heightAt, the
        ''' profile line and the band labels rely on that order. Two stations can never share one
        ''' distance; ManualPointAdd skips the add when the key already exists.
        ''' </summary>
        Friend pStations As SortedList(Of Double, HMapProfilePoint)
        ''' <summary>
        ''' Entities lying in the diagram that rescaleGeomProjected shifts when place, scale or base
        ''' height change. Entries that isForeignGeom rejects, or that are erased, are passed over.
        ''' </summary>
        Protected Friend pGeomInsideProfileObjIDs As ObjectIdCollection
        ''' <summary>
        ''' The diagram's insertion point in WCS, with Z forced to 0 in createNew. bandTop measures
        ''' the band downward from its Y.
        ''' </summary>
        Protected Friend pInsPnt As Point3d
        ''' <summary>
        ''' Snapshots compared in rescaleGeomProjected and overwritten at its end. createNew sets
        ''' them equal to the current values, so the first drawing moves no user geometry.
        ''' </summary>
        Protected Friend pInsPntPrev As Point3d
        ''' <summary>
        ''' pBaseHeight is the height at which the X axis and the Y ticks start. createNew sets it
        ''' to -999 for a new main profile. getProfileExtents raises the top height to
        ''' pProfileElevMaxManual unless that value is -999.
        ''' </summary>
        Protected Friend pBaseHeight, pBaseHeightPrev, pProfileElevMaxManual As Double
        ''' <summary>
        ''' createNew starts a main profile with ScaleX 10, ScaleY 10 and ScaleAll 1; a secondary
        ''' copies the source's values. ScaleAll also multiplies every text height, tick length,
        ''' band row and search radius in this class.
        ''' </summary>
        Protected Friend pScaleAll, pScaleX, pScaleY, pScaleAllPrev, pScaleXPrev, pScaleYPrev As Double
        ''' <summary>
        ''' Added to Dist0 to get the station that is shown and labelled. ManualPointAdd subtracts
        ''' it again to get the distance along the axis. Example: offset 1000 and Dist0 12.5 give
        ''' station 1012.5.
        ''' </summary>
        Protected Friend pStationBaseOffset As Double
        Protected Friend pAxisLinesShow As Boolean = True
        Protected Friend pAxisTextXScale As Double = 1.0
        Protected Friend pAxisTextYScale As Double = 1.0
        Protected Friend pTicsXShow As Boolean = True
        Protected Friend pTicsYShow As Boolean = True
        ''' <summary>
        ''' The property setters reject values of 0 or less, and getDefaults replaces them with 10
        ''' and 1. This keeps the intervals positive, so steps() advances and the Ceiling divisions
        ''' by pTicsYInterval have a non-zero divisor.
        ''' </summary>
        Protected Friend pTicsXInterval As Double = 10
        Protected Friend pTicsYInterval As Double = 1
        Protected Friend pPntLineXShow As Boolean = True
        Protected Friend pPntLineYShow As Boolean = False
        ''' <summary>
        ''' Read by createRasterLines. Stored and reloaded as user settings by
        ''' savePropertiesAsDefaults and getDefaults.
        ''' </summary>
        Protected Friend pPntLineRasterXShow As Boolean
        Protected Friend pPntLineRasterYShow As Boolean
        ''' <summary>Raster lines in X end this far above the profile line (0 = full diagram height).</summary>
        Protected Friend pPntLineRasterXCUT As Double
        Protected Friend pPntSymbDraw As Boolean
        ''' <summary>
        ''' The DGM factor sizes the interpolated heights at the X ticks in the band. The LTG factor
        ''' sizes the labels of survey and cut points, point numbers and crossing names.
        ''' </summary>
        Protected Friend pPntTextScaleDGM As Double = 1.0
        Protected Friend pPntTextScaleLTG As Double = 1.0
        ''' <summary>
        ''' Used by createBaseBlock: when this is True, BlRefTEXT1 and BlRefTEXT2 are written above
        ''' the diagram, and each is skipped when it is empty.
        ''' </summary>
        Protected Friend pBlRefShow As Boolean = True
        Protected Friend pBlRefTEXT1, pBlRefTEXT2 As String
        ''' <summary>
        ''' A secondary profile gets its source's index plus one.
        ''' </summary>
        Protected Friend pProfileIndex As Short
        ''' <summary>
        ''' Base name of every layer drawn by layerId; an empty value falls back to cDefaultLayer.
        ''' Suffixes are appended with "_".
        ''' </summary>
        Protected Friend pProfileLayer As String
        Protected Friend pQuerProfilHandles As String
        ''' <summary>
        ''' Extra downward shift of the band, multiplied by pScaleAll in bandTop.
        ''' </summary>
        Protected Friend pBandOffset As Double
        ''' <summary>
        ''' Value 1 adds a station row under the height row in the band and its frame; any other
        ''' value gives a single height row.
        ''' </summary>
        Protected Friend pBandLabelType As Short
        ''' <summary>
        ''' pBandBaseBlockName is inserted by createBaseBlock when the block table has it. The point
        ''' block names are carried through getDefaults, savePropertiesAsDefaults and
        ''' getPropertiesFromProfile.
        ''' </summary>
        Protected Friend pBandBaseBlockName, pBandPntBlockNameDGM, pBandPntBlockNameLTG, pBandPntBlockNameINTERVAL As String
        ''' <summary>
        ''' These four drive createCrossSectionPoints: lift of the mark in diagram units, block to
        ''' insert, end of the vertical line (1 = profile line), and a Like pattern for the layers
        ''' of the crossed curves.
        ''' </summary>
        Protected Friend pSectionPoint_AddDistY As Double
        Protected Friend pSectionPoint_BlockName As String
        Protected Friend pSectionPoint_BlockPosition As Integer
        Protected Friend pSectionPoint_SourceCurveLayer As String

        ''' <summary>Text height of the diagram texts at ScaleAll 1 and text scale 1.</summary>
        Private Const cTextSize As Double = 2.0
        ''' <summary>Height of the band (Höhenband) below the diagram per label line.</summary>
        Private Const cBandRowHeight As Double = 6.0
        Private Const cDefaultLayer As String = "HMapProfil"
#End Region

#Region "      Konstruktor"
        ''' <summary>
        ''' Used by createNew and getProfileFromEnt; a Nothing key is stored as "". Settings are not
        ''' loaded here; createNew calls getDefaults itself for a main profile.
        ''' </summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            Me.New(GetType(HMapProfile))
            pObjID = ObjID
            pKey = If(Key, "")
        End Sub

        ''' <summary>Settings of a new profile (Autograf palette).</summary>
        Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid)
            ' The grid argument is not used; the profile only gets the stored defaults.
            Me.New(GetType(HMapProfile))
            getDefaults()
        End Sub

        ''' <summary>Values of the settings for a new profile.</summary>
        Public Overrides Function getDefaults() As Boolean
            ' A stored tick interval of 0 or less means "ticks hidden". The show flag is derived
            ' first, then the interval is reset to a usable spacing. Example: a stored X interval
            ' of 0 gives pTicsXShow False and pTicsXInterval 10, so turning ticks on later still
            ' has a valid spacing.
            pTicsXInterval = My.Settings.HMapPro_AxisTicsXInterval
            pTicsYInterval = My.Settings.HMapPro_AxisTicsYInterval
            pTicsXShow = pTicsXInterval > 0
            pTicsYShow = pTicsYInterval > 0
            If pTicsXInterval <= 0 Then pTicsXInterval = 10
            If pTicsYInterval <= 0 Then pTicsYInterval = 1
            pPntLineRasterXShow = My.Settings.HMapPro_PntLineRasterXShow
            pPntLineRasterYShow = My.Settings.HMapPro_PntLineRasterYShow
            pPntLineRasterXCUT = My.Settings.HMapPro_PntLineRasterX_CUT
            pBandLabelType = My.Settings.HMapPro_BandLabelType
            pBandBaseBlockName = My.Settings.HMapPro_BaseBlockName
            pBandPntBlockNameDGM = My.Settings.HMapPro_AxisPntXBlockName
            pBandPntBlockNameLTG = My.Settings.HMapPro_AxisPntXBlockName2
            pBandPntBlockNameINTERVAL = My.Settings.HMapPro_AxisPntXBlockNameINTERVAL
            pPntTextScaleLTG = My.Settings.HMapPro_PntTextScaleLTG
            pSectionPoint_AddDistY = My.Settings.HMapPro_SectionPoint_AddDistY
            pSectionPoint_BlockName = My.Settings.HMapPro_SectionPoint_BlockName
            pSectionPoint_BlockPosition = My.Settings.HMapPro_SectionPoint_BlockPosition
            pSectionPoint_SourceCurveLayer = My.Settings.HMapPro_SectionPoint_SourceCurveLayer
            Return True
        End Function

        ''' <summary>Stores the settings of this profile as the defaults of new profiles.</summary>
        Public Function savePropertiesAsDefaults() As Boolean
            Try
                ' This mirrors getDefaults: hidden ticks are saved as interval 0 so the next load
                ' reads them as hidden. Example: ticks off with interval 5 saves 0, and reloading
                ' gives hidden ticks with interval 10.
                My.Settings.HMapPro_AxisTicsXInterval = If(pTicsXShow, pTicsXInterval, 0)
                My.Settings.HMapPro_AxisTicsYInterval = If(pTicsYShow, pTicsYInterval, 0)
                My.Settings.HMapPro_PntLineRasterXShow = pPntLineRasterXShow
                My.Settings.HMapPro_PntLineRasterYShow = pPntLineRasterYShow
                My.Settings.HMapPro_PntLineRasterX_CUT = CShort(pPntLineRasterXCUT)
                My.Settings.HMapPro_BandLabelType = pBandLabelType
                ' Nothing strings are written as "" so the settings never receive Nothing.
                My.Settings.HMapPro_BaseBlockName = If(pBandBaseBlockName, "")
                My.Settings.HMapPro_AxisPntXBlockName = If(pBandPntBlockNameDGM, "")
                My.Settings.HMapPro_AxisPntXBlockName2 = If(pBandPntBlockNameLTG, "")
                My.Settings.HMapPro_AxisPntXBlockNameINTERVAL = If(pBandPntBlockNameINTERVAL, "")
                My.Settings.HMapPro_PntTextScaleLTG = pPntTextScaleLTG
                My.Settings.HMapPro_SectionPoint_AddDistY = pSectionPoint_AddDistY
                My.Settings.HMapPro_SectionPoint_BlockName = If(pSectionPoint_BlockName, "")
                My.Settings.HMapPro_SectionPoint_BlockPosition = pSectionPoint_BlockPosition
                My.Settings.HMapPro_SectionPoint_SourceCurveLayer = If(pSectionPoint_SourceCurveLayer, "")
                ' Persists the user settings. Any exception during the assignments or the save is
                ' reported, and False is returned.
                My.Settings.Save()
                Return True
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Profil-Vorgaben konnten nicht gespeichert werden", "TORTERIO.HMap.HMapObjects.HMapProfile.savePropertiesAsDefaults", ex)
                Return False
            End Try
        End Function
#End Region

#Region "      APP Properties"
        ''' <summary>XData application name of the parameter block of this kind of profile.</summary>
        <Browsable(False)>
        Public Overridable ReadOnly Property ObjectName2 As String
            Get
                ' HMapProfileSecondary overrides this with its own application name. Keys from
                ' CreateKey start with HMapProfile_XDataAppName for both kinds.
                Return HMapProfile_XDataAppName
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property AchseObjID As ObjectId
            Get
                Return pAchseObjID
            End Get
        End Property

        <Browsable(True), DisplayName("Station Achsanfang"), Description("Stationswert am Anfang der Achse"), Category("HMapProfil-allgemein")>
        Public Property StationBaseOffset As Double
            Get
                Return pStationBaseOffset
            End Get
            Set(ByVal value As Double)
                pStationBaseOffset = value
            End Set
        End Property

        <Browsable(True), DisplayName("Achsen zeigen"), Category("HMapProfil-Achsen")>
        Public Property AxisLineShow As Boolean
            Get
                Return pAxisLinesShow
            End Get
            Set(ByVal value As Boolean)
                pAxisLinesShow = value
            End Set
        End Property

        <Browsable(True), DisplayName("Textgröße Stationen"), Description("Faktor für die Texte der X-Achse"), Category("HMapProfil-Achsen")>
        Public Property AxisTextXScale As Double
            Get
                Return pAxisTextXScale
            End Get
            Set(ByVal value As Double)
                ' Non-positive factors are ignored, so text heights from textSize stay positive.
                If value > 0 Then pAxisTextXScale = value
            End Set
        End Property

        <Browsable(True), DisplayName("Textgröße Höhen"), Description("Faktor für die Texte der Y-Achse"), Category("HMapProfil-Achsen")>
        Public Property AxisTextYScale As Double
            Get
                Return pAxisTextYScale
            End Get
            Set(ByVal value As Double)
                If value > 0 Then pAxisTextYScale = value
            End Set
        End Property

        <Browsable(True), DisplayName("Tics X zeigen"), Category("HMapProfil-Achsen")>
        Public Property TicsXShow As Boolean
            Get
                Return pTicsXShow
            End Get
            Set(ByVal value As Boolean)
                pTicsXShow = value
            End Set
        End Property

        <Browsable(True), DisplayName("Tics Y zeigen"), Category("HMapProfil-Achsen")>
        Public Property TicsYShow As Boolean
            Get
                Return pTicsYShow
            End Get
            Set(ByVal value As Boolean)
                pTicsYShow = value
            End Set
        End Property

        <Browsable(True), DisplayName("Tics X Intervall"), Description("Abstand der Stationsmarken (m)"), Category("HMapProfil-Achsen")>
        Public Property TicsXInterval As Double
            Get
                Return pTicsXInterval
            End Get
            Set(ByVal value As Double)
                ' Rejecting 0 or less keeps steps() from looping without advancing.
                If value > 0 Then pTicsXInterval = value
            End Set
        End Property

        <Browsable(True), DisplayName("Tics Y Intervall"), Description("Abstand der Höhenmarken (m)"), Category("HMapProfil-Achsen")>
        Public Property TicsYInterval As Double
            Get
                Return pTicsYInterval
            End Get
            Set(ByVal value As Double)
                If value > 0 Then pTicsYInterval = value
            End Set
        End Property

        <Browsable(True), DisplayName("Textgröße Punkte"), Category("HMapProfil-Punkte")>
        Public Property PntTextScale As Double
            Get
                Return pPntTextScaleDGM
            End Get
            Set(ByVal value As Double)
                If value > 0 Then pPntTextScaleDGM = value
            End Set
        End Property

        <Browsable(True), DisplayName("Punktlinien senkrecht"), Category("HMapProfil-Punkte")>
        Public Property PntLineXShow As Boolean
            Get
                Return pPntLineXShow
            End Get
            Set(ByVal value As Boolean)
                pPntLineXShow = value
            End Set
        End Property

        <Browsable(True), DisplayName("Punktlinien waagrecht"), Category("HMapProfil-Punkte")>
        Public Property PntLineYShow As Boolean
            Get
                Return pPntLineYShow
            End Get
            Set(ByVal value As Boolean)
                pPntLineYShow = value
            End Set
        End Property

        <Browsable(True), DisplayName("Querungssymbole"), Description("Symbole und Bezeichnung geschnittener Linien zeichnen"), Category("HMapProfil-Punkte")>
        Public Property PntSymbDraw As Boolean
            Get
                Return pPntSymbDraw
            End Get
            Set(ByVal value As Boolean)
                pPntSymbDraw = value
            End Set
        End Property

        <Browsable(True), DisplayName("Raster X kürzen"), Description("Rasterlinien in X enden so weit über der Profillinie (0 = volle Höhe)"), Category("HMapProfil-Raster")>
        Public Property PntLineRasterXCUT As Double
            Get
                Return pPntLineRasterXCUT
            End Get
            Set(ByVal value As Double)
                ' Negative values are ignored. 0 is kept and means the raster lines in X run to
                ' the full diagram height.
                If value >= 0 Then pPntLineRasterXCUT = value
            End Set
        End Property

        <Browsable(True), DisplayName("Bezeichnung zeigen"), Category("HMapProfil-Bezeichnung")>
        Public Property BlRefShow As Boolean
            Get
                Return pBlRefShow
            End Get
            Set(ByVal value As Boolean)
                pBlRefShow = value
            End Set
        End Property

        <Browsable(True), DisplayName("Bezeichnung 1"), Category("HMapProfil-Bezeichnung")>
        Public Property BlRefTEXT1 As String
            Get
                Return pBlRefTEXT1
            End Get
            Set(ByVal value As String)
                pBlRefTEXT1 = If(value, "")
            End Set
        End Property

        <Browsable(True), DisplayName("Bezeichnung 2"), Category("HMapProfil-Bezeichnung")>
        Public Property BlRefTEXT2 As String
            Get
                Return pBlRefTEXT2
            End Get
            Set(ByVal value As String)
                pBlRefTEXT2 = If(value, "")
            End Set
        End Property

        <Browsable(True), DisplayName("Querungen: Abstand Y"), Category("HMapProfil-Querungen")>
        Public Property HMapPro_SectionPoint_AddDistY As Double
            Get
                Return pSectionPoint_AddDistY
            End Get
            Set(ByVal value As Double)
                pSectionPoint_AddDistY = value
            End Set
        End Property

        <Browsable(True), DisplayName("Querungen: Blockname"), Category("HMapProfil-Querungen")>
        Public Property HMapPro_SectionPoint_BlockName As String
            Get
                Return pSectionPoint_BlockName
            End Get
            Set(ByVal value As String)
                pSectionPoint_BlockName = If(value, "")
            End Set
        End Property

        <Browsable(True), DisplayName("Querungen: Blockposition"), Description("0 = über dem Diagramm, 1 = an der Profillinie"), Category("HMapProfil-Querungen")>
        Public Property HMapPro_SectionPoint_BlockPosition As Integer
            Get
                Return pSectionPoint_BlockPosition
            End Get
            Set(ByVal value As Integer)
                ' No range check is done. createCrossSectionPoints treats only 1 specially; every
                ' other value behaves like 0.
                pSectionPoint_BlockPosition = value
            End Set
        End Property

        <Browsable(True), DisplayName("Querungen: Layer"), Description("Layer der Linien, deren Schnitte mit der Achse markiert werden"), Category("HMapProfil-Querungen")>
        Public Property HMapPro_SectionPoint_SourceCurveLayer As String
            Get
                Return pSectionPoint_SourceCurveLayer
            End Get
            Set(ByVal value As String)
                pSectionPoint_SourceCurveLayer = If(value, "")
            End Set
        End Property
#End Region

#Region "      create / find"
        ''' <summary>Key of a new profile on the axis with this handle.</summary>
        Private Shared Function CreateKey(ByVal AxisHandle As Handle) As String
            ' The key is the profile application name, the axis handle and a timestamp down to
            ' ten-thousandths of a second, joined by "$". getProfileFromEnt and isForeignGeom
            ' recognise profile keys by the pattern name & "$*", and profiles on the same axis
            ' differ by the timestamp part.
            Return HMapProfile_XDataAppName & "$" & AxisHandle.ToString & "$" & Format(Now, "yyyyMMddHHmmssffff")
        End Function

        ''' <summary>XData application that marks the marker line of a manually added point.</summary>
        Private Const cManPntAppName As String = "HMapProfManPnt"

        ''' <summary>
        ''' Writes three XData values under the key as application name: 1001 key, 1071 entity kind,
        ''' 1070 count. The write goes through the COM entity, opened for write in the transaction.
        ''' createNew uses count 1 for axis and points and 2 for profile line and DGM;
        ''' ManualPointAdd uses 1.
        ''' </summary>
        Private Shared Sub setKeyXData(ByVal TrAct As Transaction, ByVal ID As ObjectId, ByVal Key As String, ByVal EntType As ProfEntityType, ByVal Count As Short)
            Dim t() As Short = {1001, 1071, 1070}
            Dim v() As Object = {Key, CInt(EntType), Count}
            CType(getObjectByObjectID(TrAct, ID, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(t, v)
        End Sub

        ''' <summary>
        ''' New longitudinal profile: axis, heights from DGM(s) and/or survey points, insertion point
        ''' of the diagram. Secondary: a further profile line (other DGM/points) in the diagram of an
        ''' existing profile. Nothing when cancelled or nothing could be drawn (with a message).
        ''' </summary>
        Public Shared Function createNew(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal Secondary As Boolean) As HMapProfile
            ' The order of steps is: pick the axis or source profile, set up the profile object,
            ' choose height sources, get the insertion point (main only), create the placeholder
            ' line, tag every part with the key, save. Every cancel or empty choice returns
            ' Nothing before anything is tagged.
            Try
                Dim prof As HMapProfile
                Dim axis As Curve
                If Secondary Then
                    ' Any curve carrying a profile key can be picked; getProfileFromEnt resolves
                    ' it to its profile.
                    Dim srcEnt As DBObject = selectSingleCurve(TrAct, AcadDoc, vbCr & "Ausgangsprofil wählen: ", OpenMode.ForRead, False)
                    Dim src As HMapProfile = getProfileFromEnt(TrAct, AcadDoc, srcEnt)
                    If src Is Nothing Then
                        TORTERIOMessaging.MessageAdd2("gewähltes Objekt ist kein Profil", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                        Return Nothing
                    End If
                    ' The secondary shares the source's axis. Its own new key is added to the axis
                    ' XData next to the source's key.
                    axis = CType(TrAct.GetObject(src.pAchseObjID, OpenMode.ForRead), Curve)
                    prof = New HMapProfileSecondary(ObjectId.Null, CreateKey(axis.Handle))
                    ' Only the look is copied here (without scale). Place, base height, scales and
                    ' station offset are then copied one by one, so the new profile line lands in
                    ' the same diagram as the source.
                    prof.getPropertiesFromProfile(src, False)
                    prof.pInsPnt = src.pInsPnt
                    prof.pBaseHeight = src.pBaseHeight
                    prof.pScaleAll = src.pScaleAll : prof.pScaleX = src.pScaleX : prof.pScaleY = src.pScaleY
                    prof.pStationBaseOffset = src.pStationBaseOffset
                    prof.pProfileIndex = CShort(src.pProfileIndex + 1)
                Else
                    axis = selectSingleCurve(TrAct, AcadDoc, vbCr & "Achse wählen: ", OpenMode.ForRead, False)
                    If axis Is Nothing Then
                        TORTERIOMessaging.MessageAdd2("Keine Achse gewählt, Funktion abgebrochen", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                        Return Nothing
                    End If
                    prof = New HMapProfile(ObjectId.Null, CreateKey(axis.Handle))
                    ' The constructor does not load settings, so a main profile reads them here.
                    ' Fixed scales then replace whatever the object had.
                    prof.getDefaults()
                    prof.pScaleX = 10 : prof.pScaleY = 10 : prof.pScaleAll = 1
                End If

                ' height sources: DGM(s) and/or survey point blocks
                Dim dgmIDs As New ObjectIdCollection
                Dim useDgm As Boolean = False, usePoints As Boolean = True
                ' The keyword prompt only appears when the DGM application is available and the
                ' document has at least one DGM. Otherwise the defaults apply: survey points only.
                If Global.TORTERIO.HMap.HMapDGM.checkAeccApp(Nothing) AndAlso Global.TORTERIO.HMap.HMapDGM.DGMCount(AcadDoc) > 0 Then
                    Dim kw As New PromptKeywordOptions(vbCr & "Höhen aus: ")
                    kw.Keywords.Add("Gelaende") : kw.Keywords.Add("Punkte") : kw.Keywords.Add("Beide")
                    kw.Keywords.Default = "Gelaende"
                    kw.AppendKeywordsToMessage = True
                    Dim kr As PromptResult = AcadDoc.Editor.GetKeywords(kw)
                    ' Esc or any non-OK result cancels silently, without a message.
                    If kr.Status <> PromptStatus.OK Then Return Nothing
                    ' "Gelaende" gives DGM only, "Punkte" gives points only, "Beide" gives both.
                    useDgm = kr.StringResult <> "Punkte"
                    usePoints = kr.StringResult <> "Gelaende"
                End If
                If useDgm Then
                    ' An invalid ID (for example a cancelled selection) simply adds nothing; the
                    ' empty check below catches the case where no source is left.
                    Dim dgmID As ObjectId = Global.TORTERIO.HMap.HMapDGM.selectDgm(TrAct, AcadDoc)
                    If dgmID.IsValid Then dgmIDs.Add(dgmID)
                End If
                Dim pointIDs As New ObjectIdCollection
                If usePoints Then
                    ' The selection is filtered to the survey height block names, so only those
                    ' blocks can become Punkt stations.
                    Dim ss As SelectionSet = getSelectionSet_ByBlockNames(AcadDoc.Editor, HMapSymbols.BlockNames_HOEHE, Nothing, True, True, vbCr & "Vermessungspunkte für das Profil wählen: ")
                    If ss IsNot Nothing Then
                        For Each id As ObjectId In ss.GetObjectIds
                            pointIDs.Add(id)
                        Next
                    End If
                End If
                ' At least one DGM or one point block is required.
                If dgmIDs.Count = 0 AndAlso pointIDs.Count = 0 Then
                    TORTERIOMessaging.MessageAdd2("Kein Gelände und keine Vermessungspunkte gewählt, Funktion abgebrochen", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                    Return Nothing
                End If

                ' Only a main profile asks for an insertion point; a secondary already holds its
                ' source's.
                If Not Secondary Then
                    Dim insPnt As New Point3d, ok As Boolean = False
                    getPoint(AcadDoc.Editor, vbCr & "Einfügepunkt des Profils: ", insPnt, ok, -1, False)
                    If Not ok Then Return Nothing
                    ' The picked point is turned into WCS and flattened to Z 0.
                    insPnt = getWcsPoint(AcadDoc, insPnt)
                    prof.pInsPnt = New Point3d(insPnt.X, insPnt.Y, 0)
                    prof.pBaseHeight = -999
                End If
                ' Setting the snapshots equal to the current values lets the first
                ' rescaleGeomProjected see no change.
                prof.pInsPntPrev = prof.pInsPnt
                prof.pScaleAllPrev = prof.pScaleAll : prof.pScaleXPrev = prof.pScaleX : prof.pScaleYPrev = prof.pScaleY

                ' the profile line (its vertices are set when the profile is drawn)
                If String.IsNullOrEmpty(prof.pProfileLayer) Then prof.pProfileLayer = cDefaultLayer
                Dim layId As ObjectId = createLayer(TrAct, AcadDoc.Database, prof.pProfileLayer, If(Secondary, 1, 7))
                ' A polyline needs vertices before it can be appended. This 1-unit stub at the
                ' insertion point is replaced vertex by vertex when
                ' createProfilePlineFromStationColl draws the real line.
                Dim pl As New Polyline
                pl.AddVertexAt(0, New Point2d(prof.pInsPnt.X, prof.pInsPnt.Y), 0, 0, 0)
                pl.AddVertexAt(1, New Point2d(prof.pInsPnt.X + 1, prof.pInsPnt.Y), 0, 0, 0)
                prof.pProfileLineObjID = addEnt(TrAct, getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite), Nothing, pl, layId)
                ' The profile's own object ID is its profile line, as getProfileFromEnt also sets.
                prof.pObjID = prof.pProfileLineObjID
                prof.pAchseObjID = axis.ObjectId

                ' link the parts by the key
                setKeyXData(TrAct, prof.pAchseObjID, prof.Key, ProfEntityType.Achse, 1)
                setKeyXData(TrAct, prof.pProfileLineObjID, prof.Key, ProfEntityType.ProfilLine, 2)
                For Each id As ObjectId In dgmIDs
                    setKeyXData(TrAct, id, prof.Key, ProfEntityType.Dgm, 2)
                Next
                For Each id As ObjectId In pointIDs
                    setKeyXData(TrAct, id, prof.Key, ProfEntityType.Punkt, 1)
                Next

                ' The profile is returned only when saveCacheData reports success.
                If prof.saveCacheData(TrAct, AcadDoc, True, True) Then Return prof
                Return Nothing
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Profil konnte nicht erstellt werden", "TORTERIO.HMap.HMapObjects.HMapProfile.createNew", ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>The profile an entity belongs to (axis, profile line, diagram part, point...); Nothing when it belongs to none.</summary>
        Public Shared Function getProfileFromEnt(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal Ent As DBObject) As HMapProfile
            ' Each 1001 entry that matches the profile key pattern is tried as a main profile
            ' first, then as a secondary. The first object whose cached data loads is returned. An
            ' entity without XData or without a matching key gives Nothing.
            If Ent Is Nothing OrElse Ent.XData Is Nothing Then Return Nothing
            For Each tv As TypedValue In Ent.XData.AsArray
                If tv.TypeCode <> 1001 OrElse Not CStr(tv.Value) Like HMapProfile_XDataAppName & "$*" Then Continue For
                Dim key As String = CStr(tv.Value)
                For Each prof As HMapProfile In {New HMapProfile(Ent.ObjectId, key), New HMapProfileSecondary(Ent.ObjectId, key)}
                    If prof.getCacheData(TrAct, AcadDoc, True) Then
                        ' Whichever part was picked, the returned profile is identified by its
                        ' profile line.
                        prof.pObjID = prof.pProfileLineObjID
                        Return prof
                    End If
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>Takes over the look (not axis, place or heights) of another profile.</summary>
        Public Function getPropertiesFromProfile(ByVal Source As HMapProfile, ByVal WithScale As Boolean) As Boolean
            ' Axis, insertion point, base height, station offset, profile index, manual maximum
            ' height and the two title texts are not copied. With WithScale False the three scales
            ' are kept as well; createNew passes False and copies scales itself.
            If Source Is Nothing Then Return False
            If WithScale Then
                pScaleAll = Source.pScaleAll : pScaleX = Source.pScaleX : pScaleY = Source.pScaleY
            End If
            pAxisLinesShow = Source.pAxisLinesShow : pAxisTextXScale = Source.pAxisTextXScale : pAxisTextYScale = Source.pAxisTextYScale
            pTicsXShow = Source.pTicsXShow : pTicsYShow = Source.pTicsYShow : pTicsXInterval = Source.pTicsXInterval : pTicsYInterval = Source.pTicsYInterval
            pPntLineXShow = Source.pPntLineXShow : pPntLineYShow = Source.pPntLineYShow
            pPntLineRasterXShow = Source.pPntLineRasterXShow : pPntLineRasterYShow = Source.pPntLineRasterYShow : pPntLineRasterXCUT = Source.pPntLineRasterXCUT
            pPntSymbDraw = Source.pPntSymbDraw : pPntTextScaleDGM = Source.pPntTextScaleDGM : pPntTextScaleLTG = Source.pPntTextScaleLTG
            pBlRefShow = Source.pBlRefShow
            pBandOffset = Source.pBandOffset : pBandLabelType = Source.pBandLabelType
            pBandBaseBlockName = Source.pBandBaseBlockName : pBandPntBlockNameDGM = Source.pBandPntBlockNameDGM
            pBandPntBlockNameLTG = Source.pBandPntBlockNameLTG : pBandPntBlockNameINTERVAL = Source.pBandPntBlockNameINTERVAL
            pSectionPoint_AddDistY = Source.pSectionPoint_AddDistY : pSectionPoint_BlockName = Source.pSectionPoint_BlockName
            pSectionPoint_BlockPosition = Source.pSectionPoint_BlockPosition : pSectionPoint_SourceCurveLayer = Source.pSectionPoint_SourceCurveLayer
            ' An empty source layer leaves this profile's layer as it is.
            If Not String.IsNullOrEmpty(Source.pProfileLayer) Then pProfileLayer = Source.pProfileLayer
            Return True
        End Function

        ''' <summary>The survey point blocks the profile takes heights from.</summary>
        Public Function getStationBlockRefs() As ObjectIdCollection
            ' The result holds the distinct blocks behind Punkt stations; the Contains check keeps
            ' each block once. With no stations the collection is empty.
            Dim ids As New ObjectIdCollection
            If pStations IsNot Nothing Then
                For Each p As HMapProfilePoint In pStations.Values
                    If p.PntType = ProfEntityType.Punkt AndAlso Not ids.Contains(p.BlockObjID) Then ids.Add(p.BlockObjID)
                Next
            End If
            Return ids
        End Function

        ''' <summary>
        ''' Adds a point picked in the diagram: its station and height become a short 3D marker line
        ''' across the axis (kept as a cutting curve of the profile), so the point stays after updates.
        ''' </summary>
        Public Function ManualPointAdd(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal PntCAD As Point3d) As Boolean
            ' getProfCoord turns the picked diagram point into a station and a height. Removing
            ' the offset gives the distance along the axis, which must lie between 0 and the axis
            ' length. Example: offset 1000 and station 1012.5 give 12.5, which is rejected on a
            ' 10-unit axis.
            Dim sta, h As Double
            If Not HMapProfilePoint.getProfCoord(Me, PntCAD, sta, h) Then Return False
            ' Distances, points and tangents are taken on the curve returned by CurveProject for
            ' the axis entity.
            Dim axis As Curve = CurveProject(CType(TrAct.GetObject(pAchseObjID, OpenMode.ForRead), Entity))
            Dim dist As Double = sta - pStationBaseOffset
            If dist < 0 OrElse dist > axis.GetDistanceAtParameter(axis.EndParam) Then
                TORTERIOMessaging.MessageAdd2("Punkt liegt außerhalb der Achse", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                Return False
            End If
            Dim p As Point3d = axis.GetPointAtDist(dist)
            ' The unit tangent turned by 90° in plan gives n. The marker line is 1 unit long,
            ' centred on the axis point and level at height h. Example: an axis along +X gives n
            ' (0,1,0), so the line runs from (x, y−0.5, h) to (x, y+0.5, h). Being level, any
            ' crossing found with the axis has Z h.
            Dim dir As Vector3d = axis.GetFirstDerivative(axis.GetParameterAtPoint(p)).GetNormal
            Dim n As New Vector3d(-dir.Y, dir.X, 0)
            Dim mark As New Line(New Point3d(p.X, p.Y, h) - n * 0.5, New Point3d(p.X, p.Y, h) + n * 0.5)
            ' The marker goes on the profile's base layer (empty suffix).
            Dim id As ObjectId = addEnt(TrAct, getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite), Nothing, mark, layerId(TrAct, AcadDoc.Database, ""))
            ' Besides the profile key, a second application entry stores the key as a 1000 string.
            ' ManualPointRemove uses it to tell this profile's manual markers from other cutting
            ' curves.
            setKeyXData(TrAct, id, Key, ProfEntityType.CuttingCurve, 1)
            CType(getObjectByObjectID(TrAct, id, OpenMode.ForWrite).AcadObject, Autodesk.AutoCAD.Interop.Common.AcadEntity).SetXData(New Short() {1001, 1000}, New Object() {cManPntAppName, Key})
            ' The list is created lazily when the profile has no stations yet.
            If pStations Is Nothing Then pStations = New SortedList(Of Double, HMapProfilePoint)
            Dim pp As New HMapProfilePoint(TrAct, AcadDoc, id, dist, h)
            ' When a station already exists at the same Dist0, that station keeps its place; the
            ' marker line stays in the drawing either way.
            If Not pStations.ContainsKey(pp.Dist0) Then pStations.Add(pp.Dist0, pp)
            Return True
        End Function
        ''' <summary>Removes the manually added point nearest to a point picked in the diagram (its marker line is erased).</summary>
        Public Function ManualPointRemove(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByVal PntCAD As Point3d) As Boolean
            ' The search radius is two text heights: 4 drawing units at ScaleAll 1. Only manual
            ' markers of this profile inside it count, and bestD shrinks with each closer hit, so
            ' the nearest one wins.
            If pStations Is Nothing Then Return False
            Dim best As HMapProfilePoint = Nothing, bestD As Double = cTextSize * 2 * pScaleAll
            For Each p As HMapProfilePoint In pStations.Values
                If p.PntType <> ProfEntityType.CuttingCurve OrElse Not p.CurveID.IsValid OrElse p.CurveID.IsErased Then Continue For
                Dim xd As ResultBuffer = TrAct.GetObject(p.CurveID, OpenMode.ForRead).GetXDataForApplication(cManPntAppName)
                ' Cutting curves without the manual-point XData, or with another profile's key,
                ' are skipped.
                If xd Is Nothing OrElse Not xd.AsArray.Any(Function(tv) tv.TypeCode = 1000 AndAlso CStr(tv.Value) = Key) Then Continue For
                Dim v As Point3d
                If p.getVertexCoord(Me, v) AndAlso New Point2d(v.X, v.Y).GetDistanceTo(New Point2d(PntCAD.X, PntCAD.Y)) < bestD Then
                    best = p
                    bestD = New Point2d(v.X, v.Y).GetDistanceTo(New Point2d(PntCAD.X, PntCAD.Y))
                End If
            Next
            If best Is Nothing Then
                TORTERIOMessaging.MessageAdd2("Kein manueller Profilpunkt an dieser Stelle", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                Return False
            End If
            ' The marker line is erased, and its station is dropped from the list under its
            ' distance key.
            TrAct.GetObject(best.CurveID, OpenMode.ForWrite).Erase()
            pStations.Remove(best.Dist0)
            Return True
        End Function
#End Region

#Region "      geometry helpers"
        ''' <summary>Points where LineToPoint crosses the axis in plan; Z is the height of LineToPoint there.</summary>
        Protected Function getProjectedIntersectionPoints(ByVal AchsenLine As Curve, ByVal LineToPoint As Curve) As Point3dCollection
            ' The curve is flattened onto the WCS XY plane and intersected with the axis there.
            ' Each hit is mapped back to LineToPoint by using the parameter of that hit on the
            ' flattened copy, and Z is read at that parameter.
            Dim res As New Point3dCollection
            Dim flat As Curve = LineToPoint.GetOrthoProjectedCurve(New Plane())
            For Each p As Point3d In getIntersectPoints(AchsenLine, flat, Intersect.OnBothOperands, New Plane())
                Dim q As Point3d = flat.GetClosestPointTo(New Point3d(p.X, p.Y, 0), False)
                Dim z As Double = LineToPoint.GetPointAtParameter(flat.GetParameterAtPoint(q)).Z
                res.Add(New Point3d(p.X, p.Y, z))
            Next
            Return res
        End Function

        ''' <summary>{station min, station max, height min, height max} of the stations shown (station incl. StationBaseOffset).</summary>
        Public Function getProfileExtents() As Double()
            ' Hidden stations are skipped; with none shown, all four values stay 0. Example: shown
            ' stations at Dist0 0 and 50 with heights 102.3 and 98.7 and offset 1000 give {1000,
            ' 1050, 98.7, 102.3}.
            Dim ext() As Double = {0, 0, 0, 0}
            Dim first As Boolean = True
            If pStations IsNot Nothing Then
                For Each p As HMapProfilePoint In pStations.Values
                    If Not p.ShowInDiag Then Continue For
                    Dim sta As Double = p.Dist0 + pStationBaseOffset
                    If first Then
                        ext = {sta, sta, p.Height, p.Height}
                        first = False
                    Else
                        ext(0) = Math.Min(ext(0), sta) : ext(1) = Math.Max(ext(1), sta)
                        ext(2) = Math.Min(ext(2), p.Height) : ext(3) = Math.Max(ext(3), p.Height)
                    End If
                Next
            End If
            If pProfileElevMaxManual <> -999 AndAlso pProfileElevMaxManual > ext(3) Then ext(3) = pProfileElevMaxManual
            Return ext
        End Function

        ''' <summary>Base height (diagram Y = 0): one Y interval below the lowest height, on the interval.</summary>
        Public Function getBaseHeightAuto() As Double
            ' A non-positive interval is treated as 1. Example: lowest height 98.7 with interval 1
            ' gives 98 − 1 = 97; with interval 5 it gives 95 − 5 = 90.
            Dim iv As Double = If(pTicsYInterval > 0, pTicsYInterval, 1)
            Return Math.Floor(getProfileExtents()(2) / iv) * iv - iv
        End Function

        ''' <summary>True for geometry the user drew inside the diagram (not the axis, the profile line or a part of an HMap profile).</summary>
        Private Function isForeignGeom(ByVal TrAct As Transaction, ByVal ID As ObjectId) As Boolean
            ' Null or erased IDs and this profile's own line and axis are not foreign. An entity
            ' without XData is foreign. Any entity carrying a profile key, from this profile or
            ' another, counts as part of a profile.
            If ID.IsNull OrElse ID.IsErased OrElse ID = pProfileLineObjID OrElse ID = pAchseObjID Then Return False
            Dim xd As ResultBuffer = TrAct.GetObject(ID, OpenMode.ForRead).XData
            If xd Is Nothing Then Return True
            Return Not xd.AsArray.Any(Function(tv) tv.TypeCode = 1001 AndAlso CStr(tv.Value) Like HMapProfile_XDataAppName & "$*")
        End Function

        ''' <summary>Height of the profile at a station (incl. StationBaseOffset), linear between the stations shown; NaN outside.</summary>
        Private Function heightAt(ByVal Sta As Double) As Double
            ' pStations must be set. Stations are walked in ascending order: a hit within 1e-6
            ' returns its height, and the first station beyond Sta is interpolated with the
            ' previous one. Example: 1000→100 and 1010→104 give 101 at 1002.5. Before the first
            ' station or after the last, the result is NaN.
            Dim prev As HMapProfilePoint = Nothing
            For Each p As HMapProfilePoint In pStations.Values
                If Not p.ShowInDiag Then Continue For
                Dim s As Double = p.Dist0 + pStationBaseOffset
                If Math.Abs(s - Sta) < 0.000001 Then Return p.Height
                If s > Sta Then
                    If prev Is Nothing Then Return Double.NaN
                    Dim s0 As Double = prev.Dist0 + pStationBaseOffset
                    Return prev.Height + (p.Height - prev.Height) * (Sta - s0) / (s - s0)
                End If
                prev = p
            Next
            Return Double.NaN
        End Function

        ''' <summary>Top of the band: below the X axis and its station texts, moved down by BandOffset.</summary>
        Private Function bandTop() As Double
            ' On a main profile with X ticks, the gap also leaves room for the tick, 1.5 tick
            ' lengths and seven text heights of the rotated station labels. Example: ScaleAll 1,
            ' text factor 1, offset 0 gives 2 + 3 + 14 = 19 below pInsPnt.Y. The exact type check
            ' leaves secondary profiles at 2.
            Dim gap As Double = cTextSize * pScaleAll
            If pTicsXShow AndAlso Me.GetType.Equals(GetType(HMapProfile)) Then gap += cTextSize * pScaleAll * 1.5 + 7 * textSize(pAxisTextXScale)
            Return pInsPnt.Y - gap - pBandOffset * pScaleAll
        End Function

        ''' <summary>From, From + Interval, ... up to [To]; OnInterval starts at the first multiple of Interval from From on.</summary>
        Private Shared Iterator Function steps(ByVal From As Double, ByVal [To] As Double, ByVal Interval As Double, Optional ByVal OnInterval As Boolean = True) As IEnumerable(Of Double)
            ' Interval must be positive. Example: From 1003, To 1050, interval 10 yield 1010 …
            ' 1050. With OnInterval False, From 97 and interval 1 yield 97, 98, …. The 1e-6
            ' tolerance keeps To itself when rounding leaves the sum slightly above it.
            Dim v As Double = If(OnInterval, Math.Ceiling(From / Interval) * Interval, From)
            While v <= [To] + 0.000001
                Yield v
                v += Interval
            End While
        End Function

        ''' <summary>
        ''' The conversion is left to HMapProfilePoint.getCADCoord, so diagram positions match those
        ''' of the stations. OffY is passed through.
        ''' </summary>
        Private Function cad(ByVal Sta As Double, ByVal H As Double, Optional ByVal OffY As Double = 0) As Point3d
            Dim p As Point3d
            HMapProfilePoint.getCADCoord(Me, Sta, H, p, OffY)
            Return p
        End Function

        ''' <summary>
        ''' Example: factor 1.5 at ScaleAll 2 gives 2 × 1.5 × 2 = 6.
        ''' </summary>
        Private Function textSize(ByVal Factor As Double) As Double
            Return cTextSize * Factor * pScaleAll
        End Function

        ''' <summary>
        ''' Example: with the default layer, suffix "Achsen" asks createLayer for
        ''' "HMapProfil_Achsen"; an empty suffix gives the base name itself.
        ''' </summary>
        Private Function layerId(ByVal TrAct As Transaction, ByVal Db As Database, ByVal Suffix As String) As ObjectId
            Dim baseName As String = If(String.IsNullOrEmpty(pProfileLayer), cDefaultLayer, pProfileLayer)
            Return createLayer(TrAct, Db, If(Suffix = "", baseName, baseName & "_" & Suffix))
        End Function

        ''' <summary>
        ''' The layer is set only when its ID is valid. ModSp must be open for write to append. When
        ''' ObjIDs is given, the new ID is collected there, which is how the drawing functions
        ''' report what they drew.
        ''' </summary>
        Private Shared Function addEnt(ByVal TrAct As Transaction, ByVal ModSp As BlockTableRecord, ByVal ObjIDs As ObjectIdCollection, ByVal Ent As Entity, ByVal LayID As ObjectId) As ObjectId
            If LayID.IsValid Then Ent.LayerId = LayID
            Dim id As ObjectId = ModSp.AppendEntity(Ent)
            TrAct.AddNewlyCreatedDBObject(Ent, True)
            If ObjIDs IsNot Nothing Then ObjIDs.Add(id)
            Return id
        End Function

        ''' <summary>
        ''' Alignment modes are set before setPositionPoint places the text.
        ''' </summary>
        Private Shared Function newText(ByVal Pos As Point3d, ByVal Txt As String, ByVal Height As Double, ByVal Hor As TextHorizontalMode, ByVal Ver As TextVerticalMode, Optional ByVal Rot As Double = 0) As DBText
            Dim t As New DBText With {.TextString = Txt, .Height = Height, .HorizontalMode = Hor, .VerticalMode = Ver, .Rotation = Rot}
            setPositionPoint(t, Pos)
            Return t
        End Function

        ''' <summary>
        ''' Format follows the current culture; replacing the comma gives a decimal point in every
        ''' culture, e.g. "98,70" becomes "98.70".
        ''' </summary>
        Private Shared Function fmt(ByVal V As Double, ByVal Digits As String) As String
            Return Format(V, Digits).Replace(",", ".")
        End Function

        ''' <summary>Station as km+m (e.g. 1+234.50).</summary>
        Private Shared Function fmtSta(ByVal Sta As Double) As String
            ' Example: 1234.5 gives km 1 and remainder 234.5, so "1+234.50"; 56.7 gives
            ' "0+056.70".
            Dim km As Double = Math.Truncate(Sta / 1000)
            Return fmt(km, "0") & "+" & fmt(Sta - km * 1000, "000.00")
        End Function
#End Region

#Region "      drawing"
        ''' <summary>The profile line through all stations shown.</summary>
        Protected Function createProfilePlineFromStationColl(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord) As Boolean
            ' The existing polyline is reused so its ID and its key XData stay. Hidden stations
            ' and stations without a diagram vertex are left out.
            Dim pl As Polyline = TryCast(TrAct.GetObject(pProfileLineObjID, OpenMode.ForWrite), Polyline)
            If pl Is Nothing Then Return False
            Dim pts As New List(Of Point2d)
            For Each p As HMapProfilePoint In pStations.Values
                If Not p.ShowInDiag Then Continue For
                Dim v As Point3d
                If p.getVertexCoord(Me, v) Then pts.Add(New Point2d(v.X, v.Y))
            Next
            ' With fewer than two points the polyline keeps its old vertices and False is
            ' returned.
            If pts.Count < 2 Then
                TORTERIOMessaging.MessageAdd("zu wenige Punkte für eine Profillinie", "TORTERIO.HMap.HMapObjects.HMapProfile.createProfilePlineFromStationColl")
                Return False
            End If
            ' Existing vertices are overwritten and missing ones appended, then the surplus is
            ' removed from the end. Example: the 2-vertex stub and 5 points give 2 moved vertices
            ' and 3 added; 7 vertices and 5 points remove vertices 6 and 5.
            For i As Integer = 0 To pts.Count - 1
                If i < pl.NumberOfVertices Then pl.SetPointAt(i, pts(i)) Else pl.AddVertexAt(i, pts(i), 0, 0, 0)
            Next
            For i As Integer = pl.NumberOfVertices - 1 To pts.Count Step -1
                pl.RemoveVertexAt(i)
            Next
            Return True
        End Function

        ''' <summary>X axis (at the base height) and Y axis (at the first station) of the diagram.</summary>
        Protected Function createAxisLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection, ByVal AllExtents() As Double) As Boolean
            ' Hidden axes still return True, because this is not a failure. top rounds the highest
            ' height up to the Y interval: 102.3 with interval 1 gives 103. The X axis runs at
            ' base height across all stations, and the Y axis at the first station from base
            ' height up to top.
            If Not pAxisLinesShow Then Return True
            Dim lay As ObjectId = layerId(TrAct, AcadDoc.Database, "Achsen")
            Dim top As Double = Math.Ceiling(AllExtents(3) / pTicsYInterval) * pTicsYInterval
            addEnt(TrAct, ModSp, ObjIDs, New Line(cad(AllExtents(0), pBaseHeight), cad(AllExtents(1), pBaseHeight)), lay)
            addEnt(TrAct, ModSp, ObjIDs, New Line(cad(AllExtents(0), pBaseHeight), cad(AllExtents(0), top)), lay)
            Return True
        End Function

        ''' <summary>Station marks with texts on the X axis, height marks with texts on the Y axis.</summary>
        Protected Function createTics(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection, ByVal AllExtents() As Double) As Boolean
            ' X ticks point down from the X axis, each with a rotated, right-aligned station label
            ' that ends 1.5 tick lengths below. Y ticks start exactly at base height (OnInterval
            ' False) and stop at the last value not above AllExtents(3). Example: base 97,
            ' interval 1 and maximum 102.3 give ticks 97 … 102.
            Dim lay As ObjectId = layerId(TrAct, AcadDoc.Database, "Achsen")
            Dim len As Double = cTextSize * pScaleAll
            If pTicsXShow AndAlso pTicsXInterval > 0 Then
                For Each s As Double In steps(AllExtents(0), AllExtents(1), pTicsXInterval)
                    Dim p As Point3d = cad(s, pBaseHeight)
                    addEnt(TrAct, ModSp, ObjIDs, New Line(p, p - Vector3d.YAxis * len), lay)
                    addEnt(TrAct, ModSp, ObjIDs, newText(p - Vector3d.YAxis * len * 1.5, fmtSta(s), textSize(pAxisTextXScale), TextHorizontalMode.TextRight, TextVerticalMode.TextVerticalMid, Math.PI / 2), lay)
                Next
            End If
            If pTicsYShow AndAlso pTicsYInterval > 0 Then
                For Each h As Double In steps(pBaseHeight, AllExtents(3), pTicsYInterval, False)
                    Dim p As Point3d = cad(AllExtents(0), h)
                    addEnt(TrAct, ModSp, ObjIDs, New Line(p, p - Vector3d.XAxis * len), lay)
                    addEnt(TrAct, ModSp, ObjIDs, newText(p - Vector3d.XAxis * len * 1.5, fmt(h, "0.00"), textSize(pAxisTextYScale), TextHorizontalMode.TextRight, TextVerticalMode.TextVerticalMid), lay)
                Next
            End If
            Return True
        End Function

        ''' <summary>Raster lines at the tick intervals (X: up to the profile line plus PntLineRasterXCUT, or full height).</summary>
        Protected Function createRasterLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection, ByVal AllExtents() As Double) As Boolean
            ' X raster lines run from base height to the rounded top at each X tick. With a cut
            ' above 0, each line ends pPntLineRasterXCUT × ScaleAll above its first hit with the
            ' profile line. Example: a hit at Y 45 with cut 2 and ScaleAll 1 ends the line at 47.
            ' Without a hit it stays full height.
            Dim lay As ObjectId = layerId(TrAct, AcadDoc.Database, "Raster")
            Dim top As Double = Math.Ceiling(AllExtents(3) / pTicsYInterval) * pTicsYInterval
            If pPntLineRasterXShow AndAlso pTicsXInterval > 0 Then
                Dim line As Curve = TryCast(TrAct.GetObject(pProfileLineObjID, OpenMode.ForRead), Curve)
                For Each s As Double In steps(AllExtents(0), AllExtents(1), pTicsXInterval)
                    Dim p0 As Point3d = cad(s, pBaseHeight), p1 As Point3d = cad(s, top)
                    If pPntLineRasterXCUT > 0 AndAlso line IsNot Nothing Then
                        Dim hits As Point3dCollection = getIntersectPoints(New Line(p0, p1), line, Intersect.OnBothOperands, Nothing)
                        If hits.Count > 0 Then p1 = New Point3d(p0.X, hits(0).Y + pPntLineRasterXCUT * pScaleAll, 0)
                    End If
                    addEnt(TrAct, ModSp, ObjIDs, New Line(p0, p1), lay)
                Next
            End If
            If pPntLineRasterYShow AndAlso pTicsYInterval > 0 Then
                ' Horizontal raster starts one interval above base height, since the X axis
                ' already lies at base height.
                For Each h As Double In steps(pBaseHeight + pTicsYInterval, top, pTicsYInterval, False)
                    addEnt(TrAct, ModSp, ObjIDs, New Line(cad(AllExtents(0), h), cad(AllExtents(1), h)), lay)
                Next
            End If
            Return True
        End Function

        ''' <summary>Helper lines of the survey/cut points and of the projected geometries.</summary>
        Friend Function createPntLines(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection, ByVal Projected As Dictionary(Of Integer, projectedGeomPoints)) As Boolean
            ' DGM stations and hidden stations get no helper lines. Projected geometries are drawn
            ' only when isForeignGeom accepts their source entity.
            Dim lay As ObjectId = layerId(TrAct, AcadDoc.Database, "Punktlinien")
            For Each p As HMapProfilePoint In pStations.Values
                If p.ShowInDiag AndAlso p.PntType <> ProfEntityType.Dgm Then p.createPntLines(TrAct, AcadDoc, ModSp, Me, lay, ObjIDs)
            Next
            If Projected IsNot Nothing Then
                For Each pg As projectedGeomPoints In Projected.Values
                    If pg Is Nothing OrElse Not isForeignGeom(TrAct, pg.GeomObjID) Then Continue For
                    For Each gp As projectedGeomPoint In pg.GeomPoints.Values
                        HMapProfilePoint.createPntLines(TrAct, AcadDoc, ModSp, Me, lay, ObjIDs, gp)
                    Next
                Next
            End If
            Return True
        End Function

        ''' <summary>
        ''' Band below the diagram: heights (and with BandLabelType 1 stations) of the survey and cut
        ''' points, and of the profile line at every X tick (interpolated, main profile only).
        ''' </summary>
        Friend Function createStationBlocks(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection, ByVal Projected As Dictionary(Of Integer, projectedGeomPoints)) As Boolean
            ' VB lambdas cannot use ByRef parameters, so the transaction, model space and ID
            ' collection are copied to locals for the label lambda.
            Dim tr As Transaction = TrAct, ms As BlockTableRecord = ModSp, ids As ObjectIdCollection = ObjIDs
            Dim lay As ObjectId = layerId(TrAct, AcadDoc.Database, "Band")
            Dim row As Double = cBandRowHeight * pScaleAll
            Dim y0 As Double = bandTop()
            ' Each label is rotated 90° at the station's X. The height goes in the middle of the
            ' first band row, and with BandLabelType 1 the station goes in the middle of the
            ' second row.
            Dim label = Sub(sta As Double, h As Double, ts As Double)
                            Dim x As Double = cad(sta, pBaseHeight).X
                            addEnt(tr, ms, ids, newText(New Point3d(x, y0 - row * 0.5, 0), fmt(h, "0.00"), ts, TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, Math.PI / 2), lay)
                            If pBandLabelType = 1 Then addEnt(tr, ms, ids, newText(New Point3d(x, y0 - row * 1.5, 0), fmtSta(sta), ts, TextHorizontalMode.TextCenter, TextVerticalMode.TextVerticalMid, Math.PI / 2), lay)
                        End Sub
            ' Survey and cut points get labels at the LTG text scale. DGM stations get no labels
            ' of their own.
            For Each p As HMapProfilePoint In pStations.Values
                If p.ShowInDiag AndAlso p.PntType <> ProfEntityType.Dgm Then label(p.Dist0 + pStationBaseOffset, p.Height, textSize(pPntTextScaleLTG))
            Next
            ' Only a main profile adds interpolated heights at every X tick, at the DGM text
            ' scale. Ticks outside the shown stations give NaN in heightAt and are skipped.
            If Me.GetType.Equals(GetType(HMapProfile)) AndAlso pTicsXInterval > 0 Then
                Dim ext() As Double = getProfileExtents()
                For Each s As Double In steps(ext(0), ext(1), pTicsXInterval)
                    Dim h As Double = heightAt(s)
                    If Not Double.IsNaN(h) Then label(s, h, textSize(pPntTextScaleDGM))
                Next
            End If
            Return True
        End Function

        ''' <summary>Point numbers of the survey points at the profile line.</summary>
        Friend Function createPLineBlocks(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection, ByVal Projected As Dictionary(Of Integer, projectedGeomPoints)) As Boolean
            Dim lay As ObjectId = layerId(TrAct, AcadDoc.Database, "Punkte")
            For Each p As HMapProfilePoint In pStations.Values
                ' Only shown Punkt stations with a point number get a label. It is rotated 90° and
                ' starts one text height above the vertex.
                If p.PntType <> ProfEntityType.Punkt OrElse Not p.ShowInDiag OrElse p.PNr = "" Then Continue For
                Dim v As Point3d
                If p.getVertexCoord(Me, v) Then addEnt(TrAct, ModSp, ObjIDs, newText(v + Vector3d.YAxis * textSize(pPntTextScaleLTG), p.PNr, textSize(pPntTextScaleLTG), TextHorizontalMode.TextLeft, TextVerticalMode.TextBase, Math.PI / 2), lay)
            Next
            Return True
        End Function

        ''' <summary>Band frame with its titles and the profile's name (BlRefTEXT1/2) above the diagram.</summary>
        Protected Function createBaseBlock(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection) As Boolean
            ' Only the exact main type draws a band frame and titles; a secondary profile returns
            ' True at once.
            If Not Me.GetType.Equals(GetType(HMapProfile)) Then Return True
            Dim lay As ObjectId = layerId(TrAct, AcadDoc.Database, "Band")
            Dim ext() As Double = getProfileExtents()
            Dim x0 As Double = cad(ext(0), pBaseHeight).X, x1 As Double = cad(ext(1), pBaseHeight).X
            Dim y0 As Double = bandTop()
            Dim row As Double = cBandRowHeight * pScaleAll
            ' The frame has rows + 1 horizontal lines from the first to the last station. Example:
            ' BandLabelType 1 at ScaleAll 1 gives lines at y0, y0 − 6 and y0 − 12.
            Dim rows As Integer = If(pBandLabelType = 1, 2, 1)
            For r As Integer = 0 To rows
                addEnt(TrAct, ModSp, ObjIDs, New Line(New Point3d(x0, y0 - r * row, 0), New Point3d(x1, y0 - r * row, 0)), lay)
            Next
            Dim bt As BlockTable = CType(TrAct.GetObject(AcadDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            ' A base block that exists in the drawing replaces the default row titles. It is
            ' inserted at the top left of the band and scaled by ScaleAll.
            If Not String.IsNullOrEmpty(pBandBaseBlockName) AndAlso bt.Has(pBandBaseBlockName) Then
                Dim bid As ObjectId = BlockRefInsert(TrAct, ModSp, pBandBaseBlockName, New Point3d(x0, y0, 0), lay, pScaleAll, 0)
                If bid.IsValid Then ObjIDs.Add(bid)
            Else
                addEnt(TrAct, ModSp, ObjIDs, newText(New Point3d(x0 - row * 0.3, y0 - row * 0.5, 0), "Höhe", textSize(1), TextHorizontalMode.TextRight, TextVerticalMode.TextVerticalMid), lay)
                If rows = 2 Then addEnt(TrAct, ModSp, ObjIDs, newText(New Point3d(x0 - row * 0.3, y0 - row * 1.5, 0), "Station", textSize(1), TextHorizontalMode.TextRight, TextVerticalMode.TextVerticalMid), lay)
            End If
            If pBlRefShow Then
                ' The titles sit above the rounded top of the Y axis. Example at ScaleAll 1: text
                ' 1 is 4 high with its base 10 above top, and text 2 is 3 high with its base 3
                ' above top, so text 2 stays below text 1.
                Dim top As Double = cad(ext(0), Math.Ceiling(ext(3) / pTicsYInterval) * pTicsYInterval).Y
                If Not String.IsNullOrEmpty(pBlRefTEXT1) Then addEnt(TrAct, ModSp, ObjIDs, newText(New Point3d(x0, top + textSize(2) * 2.5, 0), pBlRefTEXT1, textSize(2), TextHorizontalMode.TextLeft, TextVerticalMode.TextBase), lay)
                If Not String.IsNullOrEmpty(pBlRefTEXT2) Then addEnt(TrAct, ModSp, ObjIDs, newText(New Point3d(x0, top + textSize(1.5), 0), pBlRefTEXT2, textSize(1.5), TextHorizontalMode.TextLeft, TextVerticalMode.TextBase), lay)
            End If
            Return True
        End Function

        ''' <summary>Crossing lines (cutting curves): a mark at the profile line and the layer name of the crossed line.</summary>
        Protected Function createPLineSymbs(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection) As Boolean
            ' Example: at ScaleAll 1 the circle radius is 1 and the text starts 2 above the
            ' vertex. The text is the layer of the cutting curve itself, which for manual markers
            ' is the profile's base layer.
            Dim lay As ObjectId = layerId(TrAct, AcadDoc.Database, "Querungen")
            Dim r As Double = cTextSize * 0.5 * pScaleAll
            For Each p As HMapProfilePoint In pStations.Values
                If p.PntType <> ProfEntityType.CuttingCurve OrElse Not p.CurveID.IsValid OrElse p.CurveID.IsErased Then Continue For
                Dim v As Point3d
                If Not p.getVertexCoord(Me, v) Then Continue For
                addEnt(TrAct, ModSp, ObjIDs, New Circle(v, Vector3d.ZAxis, r), lay)
                Dim crossed As Entity = CType(TrAct.GetObject(p.CurveID, OpenMode.ForRead), Entity)
                addEnt(TrAct, ModSp, ObjIDs, newText(v + Vector3d.YAxis * r * 2, crossed.Layer, textSize(pPntTextScaleLTG), TextHorizontalMode.TextLeft, TextVerticalMode.TextBase, Math.PI / 2), lay)
            Next
            Return True
        End Function

        ''' <summary>Further drawing functions of the symbols (site-plan names): none are configured in this version.</summary>
        Protected Function execDrawFunctions(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection) As Boolean
            Return True
        End Function

        ''' <summary>Geometries drawn by the user inside the diagram follow a changed place, scale or base height.</summary>
        Protected Function rescaleGeomProjected(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord) As Boolean
            ' Only a change of insertion point, any of the three scales or base height moves
            ' anything. Each foreign entity is shifted in plan (translation only, no scaling) so
            ' its lower-left extents corner lands where getStaElev and getXYZ put it.
            Dim changed As Boolean = pInsPnt <> pInsPntPrev OrElse pScaleAll <> pScaleAllPrev OrElse pScaleX <> pScaleXPrev OrElse pScaleY <> pScaleYPrev OrElse pBaseHeight <> pBaseHeightPrev
            If changed AndAlso pGeomInsideProfileObjIDs IsNot Nothing Then
                For Each id As ObjectId In pGeomInsideProfileObjIDs
                    If id.IsErased OrElse Not isForeignGeom(TrAct, id) Then Continue For
                    Try
                        Dim ent As Entity = CType(TrAct.GetObject(id, OpenMode.ForWrite), Entity)
                        Dim ref As Point3d = ent.GeometricExtents.MinPoint
                        Dim moved As Point3d = projectedGeomPoint.getXYZ(projectedGeomPoint.getStaElev(ref, Me), Me)
                        ent.TransformBy(Matrix3d.Displacement(New Point3d(moved.X, moved.Y, 0) - New Point3d(ref.X, ref.Y, 0)))
                    Catch ex As Exception
                        TORTERIOMessaging.MessageAdd2("Element &h" & id.Handle.ToString & " im Profil konnte nicht mitgeführt werden", ex)
                    End Try
                Next
            End If
            ' The snapshots are updated even when nothing moved, so a second call with unchanged
            ' values moves nothing.
            pInsPntPrev = pInsPnt : pScaleAllPrev = pScaleAll : pScaleXPrev = pScaleX : pScaleYPrev = pScaleY : pBaseHeightPrev = pBaseHeight
            Return True
        End Function

        ''' <summary>
        ''' Crossings of the axis with the lines on HMapPro_SectionPoint_SourceCurveLayer: a vertical
        ''' line in the diagram and the block HMapPro_SectionPoint_BlockName (or the layer name) above
        ''' the diagram (BlockPosition 0) or at the profile line (1), raised by AddDistY.
        ''' </summary>
        Friend Function createCrossSectionPoints(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByVal AchseID As ObjectId, ByRef ObjIDs As ObjectIdCollection, ByVal AllExtents() As Double, ByVal Projected As Dictionary(Of Integer, projectedGeomPoints)) As Boolean
            ' An empty or blank layer pattern means no crossings are drawn.
            If String.IsNullOrWhiteSpace(pSectionPoint_SourceCurveLayer) Then Return True
            Dim axis As Curve = CurveProject(CType(TrAct.GetObject(AchseID, OpenMode.ForRead), Entity))
            Dim lay As ObjectId = layerId(TrAct, AcadDoc.Database, "Querungen")
            Dim bt As BlockTable = CType(TrAct.GetObject(AcadDoc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            Dim top As Double = Math.Ceiling(AllExtents(3) / pTicsYInterval) * pTicsYInterval
            Dim line As Curve = TryCast(TrAct.GetObject(pProfileLineObjID, OpenMode.ForRead), Curve)
            Dim crossing As New List(Of Curve)
            ' Model space is enumerated for curves other than the axis. Their layer must match the
            ' pattern with Like, ignoring case, so wildcards apply: "LTG*" also matches
            ' "ltg_wasser".
            For Each id As ObjectId In CType(TrAct.GetObject(ModSp.ObjectId, OpenMode.ForRead), BlockTableRecord)
                If id.IsErased OrElse id = AchseID Then Continue For
                Dim c As Curve = TryCast(TrAct.GetObject(id, OpenMode.ForRead), Curve)
                If c IsNot Nothing AndAlso c.Layer.ToUpper Like pSectionPoint_SourceCurveLayer.ToUpper Then crossing.Add(c)
            Next
            For Each crv As Curve In crossing
                For Each ip As Point3d In getProjectedIntersectionPoints(axis, crv)
                    ' The station is the distance along the projected axis to the crossing's plan
                    ' position, plus the station offset.
                    Dim sta As Double = axis.GetDistAtPoint(axis.GetClosestPointTo(New Point3d(ip.X, ip.Y, 0), False)) + pStationBaseOffset
                    Dim p0 As Point3d = cad(sta, pBaseHeight), p1 As Point3d = cad(sta, top)
                    ' With BlockPosition 1 the vertical line ends at its first hit with the
                    ' profile line. Otherwise, or when there is no hit, it runs up to the rounded
                    ' top. Either end is then raised by AddDistY × ScaleAll.
                    If pSectionPoint_BlockPosition = 1 AndAlso line IsNot Nothing Then
                        Dim hits As Point3dCollection = getIntersectPoints(New Line(p0, p1), line, Intersect.OnBothOperands, Nothing)
                        If hits.Count > 0 Then p1 = New Point3d(p0.X, hits(0).Y, 0)
                    End If
                    p1 = p1 + Vector3d.YAxis * pSectionPoint_AddDistY * pScaleAll
                    addEnt(TrAct, ModSp, ObjIDs, New Line(p0, p1), lay)
                    ' The block is used when it exists in the drawing; otherwise the crossed
                    ' curve's layer name is written rotated at the line's top.
                    If Not String.IsNullOrEmpty(pSectionPoint_BlockName) AndAlso bt.Has(pSectionPoint_BlockName) Then
                        Dim bid As ObjectId = BlockRefInsert(TrAct, ModSp, pSectionPoint_BlockName, p1, lay, pScaleAll, 0)
                        If bid.IsValid Then ObjIDs.Add(bid)
                    Else
                        addEnt(TrAct, ModSp, ObjIDs, newText(p1, crv.Layer, textSize(pPntTextScaleLTG), TextHorizontalMode.TextLeft, TextVerticalMode.TextVerticalMid, Math.PI / 2), lay)
                    End If
                Next
            Next
            Return True
        End Function
#End Region

        Partial Friend Class HMapProfilePoint
            Private pIsValid As Boolean = False
            Private pHeight As Double
            ''' <summary>Distance along the axis (plan) from its start.</summary>
            Private pDist0 As Double
            Private pDgmObjID As ObjectId = ObjectId.Null
            Private pHMapBlock As HMapBlock
            Private pCurveID As ObjectId = ObjectId.Null
            ''' <summary>Entity of a manually given point.</summary>
            Private pManPnt As ObjectId = ObjectId.Null
            ''' <summary>Place in the diagram, kept once computed (pCadCoordOK).</summary>
            Private pCadCoord As Point3d
            Private pCadCoordOK As Boolean = False
        End Class

    End Class

    ''' <summary>Secondary (abgeleitetes) profile: a further profile line in the diagram of a profile; no axes, tics or raster of its own.</summary>
    Public Class HMapProfileSecondary
        Inherits HMapProfile

        ''' <summary>
        ''' Nothing is added to the base construction. Its key still comes from CreateKey with the
        ''' main profile's application name, and the drawing functions that check for the exact main
        ''' type skip the band frame, the tick-label room and the interpolated band heights for it.
        ''' </summary>
        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            MyBase.New(ObjID, Key)
        End Sub

        Public Overrides ReadOnly Property ObjectName2 As String
            Get
                ' The secondary kind returns its own XData application name for its parameter
                ' block.
                Return HMapProfSec_XDataAppName
            End Get
        End Property
    End Class

End Class
