Imports System.ComponentModel
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports AcadAPP = Autodesk.AutoCAD.ApplicationServices
Imports ACADDB = Autodesk.AutoCAD.DatabaseServices
Imports CivilDB = Autodesk.Civil.DatabaseServices
Imports TORTERIO.TORTERIOAcadConn

Partial Public Class HMapObjects

#Region "HMapDGM (Geländemodell als Auswahlobjekt)"
    ''' <summary>
    ''' A terrain model (Civil TIN surface) in the selection / property grid: name, description and
    ''' what it is built of. The DGM services are in the outer class TORTERIO.HMap.HMapDGM; the
    ''' shared members here forward to them for the code inside HMapObjects.
    ''' </summary>
    Public Class HMapDGM
        Inherits HMapObjectBase

        ''' <summary>
        ''' Cached counts of the surface, filled by getCacheData and shown read-only in the grid;
        ''' saveCacheData never writes them back to the surface.
        ''' </summary>
        Protected pPointCount As Integer
        Protected pBreaklineCount As Integer
        Protected pBoundaryCount As Integer
        Protected pElevMin As Double
        Protected pElevMax As Double

        ''' <summary>
        ''' Wraps an existing surface; the base key is "HMapDGM$" plus the handle, so handle 2A3
        ''' gives "HMapDGM$2A3".
        ''' </summary>
        Public Sub New(ByVal ObjID As ACADDB.ObjectId)
            MyBase.New(GetType(HMapDGM), ObjID, "HMapDGM$" & ObjID.Handle.ToString)
        End Sub

        ''' <summary>Settings of a new DGM (Autograf palette).</summary>
        Public Sub New(ByRef PG As PropertyGrid)
            ' Without an ObjectId the object only carries settings; getDefaults fills the name
            ' from the palette.
            MyBase.New(GetType(HMapDGM))
            getDefaults()
        End Sub

        Public Overrides Function getDefaults() As Boolean
            ' The name comes from the palette's DGM name box when the main UI exists; otherwise
            ' pName is left as it was, and the result is True either way.
            If AppGlobal.HMapMainUI IsNot Nothing Then pName = AppGlobal.HMapMainUI.COMB_DGMName.Text
            Return True
        End Function

#Region " Properties "
        <Browsable(True), DisplayName("Name"), Description("Name des Geländemodells"), Category("allgemein")>
        Public Overrides Property Name As String
            Get
                Return pName
            End Get
            Set(ByVal value As String)
                ' Blank or whitespace-only input is rejected with a message, and pName and
                ' isChanged stay untouched; otherwise the value is stored trimmed, so "  DGM 1 "
                ' becomes "DGM 1".
                If value IsNot Nothing AndAlso value.Trim.Length > 0 Then
                    pName = value.Trim
                    isChanged = True
                Else
                    MsgBox("Wert muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        <Browsable(True), DisplayName("Beschreibung"), Category("allgemein")>
        Public Property Beschreibung As String
            Get
                Return pDescription
            End Get
            Set(ByVal value As String)
                ' Nothing is stored as "", so the string comparison in saveCacheData always has a
                ' value to compare.
                pDescription = If(value, "")
                isChanged = True
            End Set
        End Property

        <Browsable(True), DisplayName("Anzahl Punkte"), Category("Inhalt")>
        Public ReadOnly Property PointCount As Integer
            Get
                Return pPointCount
            End Get
        End Property

        <Browsable(True), DisplayName("Anzahl Bruchkanten"), Category("Inhalt")>
        Public ReadOnly Property BreaklineCount As Integer
            Get
                Return pBreaklineCount
            End Get
        End Property

        <Browsable(True), DisplayName("Anzahl Grenzen/Inseln"), Category("Inhalt")>
        Public ReadOnly Property BoundaryCount As Integer
            Get
                Return pBoundaryCount
            End Get
        End Property

        <Browsable(True), DisplayName("Höhe min"), Category("Inhalt")>
        Public ReadOnly Property ElevMin As Double
            Get
                Return pElevMin
            End Get
        End Property

        <Browsable(True), DisplayName("Höhe max"), Category("Inhalt")>
        Public ReadOnly Property ElevMax As Double
            Get
                Return pElevMax
            End Get
        End Property
#End Region

#Region " Methods "
        Public Overrides Function getCacheData(ByRef TrAct As ACADDB.Transaction, ByRef AcadDoc As AcadAPP.Document) As Boolean
            ' Reset first, so a failed read leaves CacheValuesOK False even if an earlier read
            ' succeeded.
            CacheValuesOK = False
            If getCacheData(TrAct) Then
                ' TryCast yields Nothing for anything that is not a TIN surface; the method then
                ' returns False and the cached fields keep their earlier values.
                Dim surf As CivilDB.TinSurface = TryCast(TrAct.GetObject(ObjID, ACADDB.OpenMode.ForRead), CivilDB.TinSurface)
                If surf IsNot Nothing Then
                    pName = surf.Name
                    pDescription = surf.Description
                    pPointCount = surf.PointCount
                    pBreaklineCount = surf.BreaklineCount
                    pBoundaryCount = surf.Boundaries.Count
                    ' Index 0 is read as the minimum and index 1 as the maximum elevation.
                    Dim rng As Double() = surf.GetElevationRange()
                    pElevMin = rng(0)
                    pElevMax = rng(1)
                    CacheValuesOK = True
                End If
            End If
            Return CacheValuesOK
        End Function

        Public Overrides Function saveCacheData(ByRef TrAct As ACADDB.Transaction, ByRef AcadDoc As AcadAPP.Document) As Boolean
            ' The base save must succeed before the surface is opened for write.
            If Not saveCacheData(TrAct) Then Return False
            Dim surf As CivilDB.TinSurface = TryCast(TrAct.GetObject(ObjID, ACADDB.OpenMode.ForWrite), CivilDB.TinSurface)
            If surf Is Nothing Then Return False
            ' Only name and description go back to the surface, and each only when it differs, so
            ' unchanged values are not rewritten.
            If surf.Name <> pName Then surf.Name = pName
            If surf.Description <> pDescription Then surf.Description = pDescription
            ' isChanged is cleared only on this successful path; every early return keeps it set.
            isChanged = False
            Return True
        End Function

        ''' <summary>The name of this DGM becomes the name for the next "DGM aus Punkten".</summary>
        Public Function savePropertiesAsDefaults() As Boolean
            ' The instance form forwards to the shared overload with itself.
            Return savePropertiesAsDefaults(Me)
        End Function

        Public Shared Function savePropertiesAsDefaults(ByVal HMapObj As HMapDGM) As Boolean
            ' Returns False when there is no object or no main UI; otherwise the palette's name
            ' box takes this DGM's name.
            If HMapObj Is Nothing OrElse AppGlobal.HMapMainUI Is Nothing Then Return False
            AppGlobal.HMapMainUI.COMB_DGMName.Text = HMapObj.Name
            Return True
        End Function
#End Region

#Region " Services (forwarded to TORTERIO.HMap.HMapDGM) "
        Public Shared Function getDgms(ByVal AcadDoc As AcadAPP.Document, ByVal TrAct As ACADDB.Transaction) As ACADDB.ObjectIdCollection
            ' Global. makes the name resolve from the root namespace instead of binding to this
            ' nested HMapDGM class of the same name.
            Return Global.TORTERIO.HMap.HMapDGM.getDgms(AcadDoc, TrAct)
        End Function

        Public Shared Function getDGMPointsFromCurve(ByVal TrAct As ACADDB.Transaction, ByVal AcadDoc As AcadAPP.Document, ByVal DgmID As ACADDB.ObjectId, ByVal Crv As ACADDB.Curve, ByVal ChordHeight As Double) As Autodesk.AutoCAD.Geometry.Point3dCollection
            Return Global.TORTERIO.HMap.HMapDGM.getDGMPointsFromCurve(TrAct, AcadDoc, DgmID, Crv, ChordHeight)
        End Function
#End Region

    End Class
#End Region

#Region "Civil objects (alignment, profile, profile view, sample line): name and style"
    ''' <summary>Common part of the Civil wrappers: name and style of the Civil object.</summary>
    Public MustInherit Class HMapCivilFeatureBase
        Inherits HMapObjectBase

        ''' <summary>
        ''' The style list is rebuilt by getCacheData and acts as the set of names the StyleName
        ''' setter accepts; before the first read it is empty, so every assignment is rejected.
        ''' </summary>
        Protected pStyleName As String = ""
        Protected pStyleNameList As New Collection
        ''' <summary>
        ''' Style kind passed to StyleNames when the list is built; each subclass fixes it in its
        ''' constructor, for example "Alignment".
        ''' </summary>
        Protected ReadOnly pStyleKind As String

        Protected Sub New(ByVal ClassType As Type, ByVal ObjID As ACADDB.ObjectId, ByVal StyleKind As String)
            ' The key is built from the concrete type name, so HMapCivilProfile with handle 1F
            ' gives "HMapCivilProfile$1F".
            MyBase.New(ClassType, ObjID, ClassType.Name & "$" & ObjID.Handle.ToString)
            pStyleKind = StyleKind
        End Sub

        <Browsable(True), DisplayName("Name"), Description("Name"), Category("allgemein")>
        Public Overrides Property Name As String
            Get
                Return pName
            End Get
            Set(ByVal value As String)
                ' Same rule as the DGM name: blank input is rejected, and other input is trimmed
                ' before it is stored.
                If value IsNot Nothing AndAlso value.Trim.Length > 0 Then
                    pName = value.Trim
                    isChanged = True
                Else
                    MsgBox("Wert muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        <Browsable(True), DisplayName("Stil"), Description("Darstellungsstil (einer der Stile der Zeichnung)"), Category("STIL")>
        Public Property StyleName As String
            Get
                Return pStyleName
            End Get
            Set(ByVal value As String)
                ' Contains checks the collection's keys, and each style name is stored under
                ' itself as key; Collection keys are compared without regard to case.
                If value IsNot Nothing AndAlso pStyleNameList.Contains(value) Then
                    pStyleName = value
                    isChanged = True
                Else
                    ' A rejected value leaves pStyleName and isChanged unchanged.
                    MsgBox("Stil '" & value & "' ist in der Zeichnung nicht vorhanden", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        Public Overrides Function getCacheData(ByRef TrAct As ACADDB.Transaction, ByRef AcadDoc As AcadAPP.Document) As Boolean
            CacheValuesOK = False
            If getCacheData(TrAct) Then
                ' Casting to the common Feature type lets the one method serve alignments,
                ' profiles, profile views and sample lines; any other object type gives False.
                Dim f As CivilDB.Feature = TryCast(TrAct.GetObject(ObjID, ACADDB.OpenMode.ForRead), CivilDB.Feature)
                If f IsNot Nothing Then
                    pName = f.Name
                    pStyleName = f.StyleName
                    ' A fresh collection on each read keeps names from an earlier read out of the
                    ' list.
                    pStyleNameList = New Collection
                    For Each s As String In Autodesk.Civil.ApplicationServices.CivilDocument.GetCivilDocument(f.Database).StyleNames(pStyleKind)
                        ' Collection.Add throws when the key is already present, so the same name
                        ' twice in the list aborts the read.
                        pStyleNameList.Add(s, s)
                    Next
                    CacheValuesOK = True
                End If
            End If
            Return CacheValuesOK
        End Function

        Public Overrides Function saveCacheData(ByRef TrAct As ACADDB.Transaction, ByRef AcadDoc As AcadAPP.Document) As Boolean
            ' The base save runs first; the object is opened for write only when it succeeds.
            If Not saveCacheData(TrAct) Then Return False
            Dim f As CivilDB.Feature = TryCast(TrAct.GetObject(ObjID, ACADDB.OpenMode.ForWrite), CivilDB.Feature)
            If f Is Nothing Then Return False
            If f.Name <> pName Then f.Name = pName
            ' Name and style are written only when they differ from the drawing, and isChanged is
            ' cleared only after both checks.
            If f.StyleName <> pStyleName Then f.StyleName = pStyleName
            isChanged = False
            Return True
        End Function
    End Class

    Public Class HMapCivilAlignment
        Inherits HMapCivilFeatureBase

        Public Sub New(ByVal ObjID As ACADDB.ObjectId)
            ' The style kind "Alignment" selects which style names become valid for StyleName.
            MyBase.New(GetType(HMapCivilAlignment), ObjID, "Alignment")
        End Sub
    End Class

    Public Class HMapCivilProfile
        Inherits HMapCivilFeatureBase

        Public Sub New(ByVal ObjID As ACADDB.ObjectId)
            ' Style kind "Profile".
            MyBase.New(GetType(HMapCivilProfile), ObjID, "Profile")
        End Sub
    End Class

    Public Class HMapCivilProfileView
        Inherits HMapCivilFeatureBase

        Public Sub New(ByVal ObjID As ACADDB.ObjectId)
            ' Style kind "ProfileView".
            MyBase.New(GetType(HMapCivilProfileView), ObjID, "ProfileView")
        End Sub
    End Class

    Public Class HMapCivilSampleLine
        Inherits HMapCivilFeatureBase

        Public Sub New(ByVal ObjID As ACADDB.ObjectId)
            ' Style kind "SampleLine".
            MyBase.New(GetType(HMapCivilSampleLine), ObjID, "SampleLine")
        End Sub
    End Class

    Partial Public Class HMapCivilSectionLine
        ''' <summary>
        ''' Section-line style and label style, each with a list of names, kept in the same way as
        ''' the style pair of HMapCivilFeatureBase.
        ''' </summary>
        Protected pSectionLineStyleName As String = ""
        Protected pSectionLineStyleNameList As New Collection
        Protected pSectionLineLabelStyleName As String = ""
        Protected pSectionLineLabelStyleNameList As New Collection

        Public Sub New(ByVal ObjID As ACADDB.ObjectId)
            ' The key is "HMapCivilSectionLine$" plus the handle.
            MyBase.New(GetType(HMapCivilSectionLine), ObjID, "HMapCivilSectionLine$" & ObjID.Handle.ToString)
        End Sub
    End Class

    Partial Public Class HMapCivilSectionView
        ''' <summary>
        ''' The vertical scale starts at 1 rather than 0, while the axis intervals start at 0.
        ''' </summary>
        Protected pVertScale As Double = 1
        Protected pLeftAxisIntervalMain As Double
        Protected pLeftAxisIntervalSub As Double
        Protected pBottomAxisIntervalMain As Double
        Protected pBottomAxisIntervalSub As Double
        ''' <summary>
        ''' This class keeps its own style name and list; it does not use those of
        ''' HMapCivilFeatureBase.
        ''' </summary>
        Protected pStyleName As String = ""
        Protected pStyleNameList As New Collection

        Public Sub New(ByVal ObjID As ACADDB.ObjectId)
            MyBase.New(GetType(HMapCivilSectionView), ObjID, "HMapCivilSectionView$" & ObjID.Handle.ToString)
        End Sub
    End Class
#End Region

#Region "HMapRasterDGM"
    Partial Public Class HMapRasterDGM
        ''' <summary>
        ''' Raster DGM settings: raster spacing and angle, switches for triangles, contours,
        ''' smoothing and colouring, major and minor contour spacing, and two colours.
        ''' </summary>
        Protected pDgmRaster As TORTERIODgmRaster
        Protected pRasterDist As Double
        Protected pRasterAng360 As Double
        Protected pTriangleShow As Boolean
        Protected pContourShow As Boolean
        Protected pContourDistMjr As Double
        Protected pContourDistMnr As Double
        Protected pSmoothing As Boolean
        Protected pColorShow As Boolean
        Protected pColor1 As System.Drawing.Color
        Protected pColor2 As System.Drawing.Color

        Public Sub New(ByVal ObjID As ACADDB.ObjectId)
            ' The key is "HMapRasterDGM$" plus the handle, the same pattern as the other wrappers.
            MyBase.New(GetType(HMapRasterDGM), ObjID, "HMapRasterDGM$" & ObjID.Handle.ToString)
        End Sub
    End Class
#End Region

End Class
