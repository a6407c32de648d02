' Exposes the editable settings of four drawing-linked object types to a property grid: a section
' line, a section view, a raster terrain model and an abstract traffic base class. Each property
' reads and writes a p-prefixed field, and positive-only numeric setters reject zero or negatives
' with a message box. getCacheData fills those fields from the drawing and saveCacheData writes
' them back, through AcadVersionSpecific, TORTERIODgmRaster or XData. For the traffic base,
' getCacheData first runs getAllGeom, which scans all entities tagged with the object's Key and
' sorts their ids by a code. It then reads type settings at fixed offsets from the first display
' line's "HMapSig" XData block.
Imports System.ComponentModel
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports AcadCONN = TORTERIO.TORTERIOAcadConn
Imports ACADCore = Autodesk.AutoCAD
Imports AcadAPP = Autodesk.AutoCAD.ApplicationServices
Imports ACADDB = Autodesk.AutoCAD.DatabaseServices
Imports gPoint = Autodesk.AutoCAD.Geometry.Point2d
Imports gPoint3D = Autodesk.AutoCAD.Geometry.Point3d
Imports gVector3d = Autodesk.AutoCAD.Geometry.Vector3d
Imports geApp = Autodesk.AutoCAD.EditorInput
Imports System.Windows.Forms
Imports TORTERIO.TORTERIOStringLib.StringLibrary
Imports TORTERIO.TORTERIOAcadConn

Partial Public Class HMapObjects

    Partial Public Class HMapCivilSectionLine
        Inherits HMapObjectBase

#Region " Properties "
        ''' <summary>
        ''' Stores any string as given, with no check and no isChanged flag, unlike the section view
        ''' setters; the value only reaches the drawing through saveCacheData.
        ''' </summary>
        <Browsable(True)> _
        <DisplayName("Stil-Profillinie")> _
        <Description("Darstellungsstil fuer SampleLine/Querprofillinie in Querprofilplan")> _
        <Category("STIL")> _
        Public Property SectionLineStyleName() As String
            Get
                Return pSectionLineStyleName
            End Get
            Set(ByVal value As String)
                pSectionLineStyleName = value
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Stil-Profillinie-Beschriftung")> _
        <Description("Beschriftungsstil fuer SampleLine/Querprofillinie in Querprofilplan")> _
        <Category("STIL")> _
        Public Property SectionLineLabelStyleName() As String
            Get
                Return pSectionLineLabelStyleName
            End Get
            Set(ByVal value As String)
                pSectionLineLabelStyleName = value
            End Set
        End Property
#End Region


#Region " Methods "
        ''' <summary>
        ''' Calls the single-argument overload first, but ignores its result. The Boolean from the
        ''' version-specific reader alone becomes CacheValuesOK and the return value. That reader
        ''' receives ObjID together with the name field, both style names and both style option
        ''' lists.
        ''' </summary>
        Public Overloads Overrides Function getCacheData(ByRef TrAct As ACADDB.Transaction, ByRef AcadDoc As AcadAPP.Document) As Boolean
            getCacheData(TrAct)
            CacheValuesOK = AcadVersionSpecific.getHMapObjCacheData_HMapSectionLine(ObjID, pName, pSectionLineStyleName, pSectionLineStyleNameList, pSectionLineLabelStyleName, pSectionLineLabelStyleNameList)
            Return CacheValuesOK
        End Function

        ''' <summary>
        ''' Mirrors getCacheData: the base overload runs first, then only name and the two chosen
        ''' style names are written. The style name lists are not passed because they hold the
        ''' available choices, not settings of this object.
        ''' </summary>
        Public Overloads Overrides Function saveCacheData(ByRef TrAct As ACADDB.Transaction, ByRef AcadDoc As AcadAPP.Document) As Boolean
            saveCacheData(TrAct)
            CacheValuesOK = AcadVersionSpecific.saveHMapObjCacheData_HMapSectionLine(TrAct, AcadDoc, ObjID, pName, pSectionLineStyleName, pSectionLineLabelStyleName)
            Return CacheValuesOK
        End Function
#End Region

    End Class


    Partial Public Class HMapCivilSectionView
        Inherits HMapObjectBase

        ''' <summary>
        ''' Forwards to myFinalize.
        ''' </summary>
        Overloads Sub myFinalizes()
            myFinalize()
        End Sub


#Region " Properties "
        <Browsable(True)> _
        <DisplayName("Name")> _
        <Description("Name")> _
        <Category("allgemein")> _
        Public Shadows Property Name() As String
            Get
                Return pName
            End Get
            Set(ByVal value As String)
                If value.Trim.Length > 0 Then
                    pName = value.Trim
                    isChanged = True
                Else
                    MsgBox("Wert muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        <Browsable(True)> _
        Public Shadows Property LayerName() As String
            Get
                Return MyBase.LayerName
            End Get
            Set(ByVal value As String)
                MyBase.LayerName = value
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Ueberhoehungsfaktor")> _
        <Description("Überhöhung des Diagramms (vertikaler Skalierfaktor)")> _
        <Category("allgemein")> _
        Public Property VertScale() As Double
            Get
                Return pVertScale
            End Get
            Set(ByVal value As Double)
                ' Only values above 0.0 are stored and flag isChanged; 0.0 or a negative value
                ' shows the message and leaves the previous factor unchanged.
                If value > 0.0 Then
                    pVertScale = value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Rasterinterval: Höhe Hauptlinien")> _
        <Description("Rasterabstand für Höhe - Hauptrasterlinien" & vbCrLf & "VORSICHT: Stilbezogen, ändert alle Querprofilpläne mit diesem Stil")> _
        <Category("STIL-Eigenschaften")> _
        Public Property LeftAxisIntervalMain() As Double
            Get
                Return pLeftAxisIntervalMain
            End Get
            Set(ByVal value As Double)
                ' The four grid interval properties share one rule: a value must be > 0.0 to be
                ' stored and to set isChanged. Otherwise the old interval stays. Saved values are
                ' written as style data by saveCacheData.
                If value > 0.0 Then
                    pLeftAxisIntervalMain = value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Rasterinterval: Höhe Nebenlinien")> _
        <Description("Rasterabstand für Höhe - Nebenrasterlinien" & vbCrLf & "VORSICHT: Stilbezogen, ändert alle Querprofilpläne mit diesem Stil")> _
        <Category("STIL-Eigenschaften")> _
        Public Property LeftAxisIntervalSub() As Double
            Get
                Return pLeftAxisIntervalSub
            End Get
            Set(ByVal value As Double)
                If value > 0.0 Then
                    pLeftAxisIntervalSub = value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Rasterinterval: Stationierung Hauptlinien")> _
        <Description("Rasterabstand für Stationierung - Hauptrasterlinien" & vbCrLf & "VORSICHT: Stilbezogen, ändert alle Querprofilpläne mit diesem Stil")> _
        <Category("STIL-Eigenschaften")> _
        Public Property BottomAxisIntervalMain() As Double
            Get
                Return pBottomAxisIntervalMain
            End Get
            Set(ByVal value As Double)
                If value > 0.0 Then
                    pBottomAxisIntervalMain = value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Rasterinterval: Stationierung Nebenlinien")> _
        <Description("Rasterabstand für Stationierung - Nebenrasterlinien" & vbCrLf & "VORSICHT: Stilbezogen, ändert alle Querprofilpläne mit diesem Stil")> _
        <Category("STIL-Eigenschaften")> _
        Public Property BottomAxisIntervalSub() As Double
            Get
                Return pBottomAxisIntervalSub
            End Get
            Set(ByVal value As Double)
                If value > 0.0 Then
                    pBottomAxisIntervalSub = value
                    isChanged = True
                Else
                    MsgBox("Wert muss > 0.0 sein", MsgBoxStyle.OkOnly, "HMap - Hinweis")
                End If
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Stil")> _
        <Description("Darstellungsstil fuer Profil")> _
        <Category("STIL")> _
        Public Property StyleName() As String
            Get
                Return pStyleName
            End Get
            Set(ByVal value As String)
                ' Stored without validation and without setting isChanged; valid choices are the
                ' entries filled into pStyleNameList by getCacheData.
                pStyleName = value
            End Set
        End Property
#End Region


#Region " Methods "
        Public Overloads Overrides Function getCacheData(ByRef TrAct As ACADDB.Transaction, ByRef AcadDoc As AcadAPP.Document) As Boolean
            getCacheData(TrAct)
            ' Fills name, vertical scale, the four axis intervals, the style name and its option
            ' list from the version-specific reader for ObjID. The base overload result is
            ' discarded, and CacheValuesOK records only the reader's result.
            CacheValuesOK = AcadVersionSpecific.getHMapObjCacheData_HMapSectionView(ObjID, pName, pVertScale, pLeftAxisIntervalMain, pLeftAxisIntervalSub, pBottomAxisIntervalMain, pBottomAxisIntervalSub, pStyleName, pStyleNameList)
            Return CacheValuesOK
        End Function

        Public Overloads Overrides Function saveCacheData(ByRef TrAct As ACADDB.Transaction, ByRef AcadDoc As AcadAPP.Document) As Boolean
            saveCacheData(TrAct)
            ' Writes every editable field except the style list back through the version-specific
            ' writer. The returned Boolean is both stored in CacheValuesOK and returned.
            CacheValuesOK = AcadVersionSpecific.saveHMapObjCacheData_HMapSectionView(TrAct, AcadDoc, ObjID, pName, pVertScale, pLeftAxisIntervalMain, pLeftAxisIntervalSub, pBottomAxisIntervalMain, pBottomAxisIntervalSub, pStyleName)
            Return CacheValuesOK
        End Function
#End Region

    End Class


    Partial Public Class HMapRasterDGM
        Inherits HMapObjectBase

        Overloads Sub myFinalizes()
            ' Calls the base myFinalize explicitly.
            MyBase.myFinalize()
        End Sub


#Region " Properties "
        '** it is faster to store all properties in local variables inside Class, this makes 40% faster in overall dwg-reload
        <Browsable(True)> _
        <DisplayName("Rasterweite")> _
        <Description("Rasterweite / Abstand (Achtung, je kleiner dieser Abstand, umso mehr Speicher und Performance wird benötigt." & vbCrLf & "Beginnen mit einem größeren Wert und erst am Ende auf feiner stellen ist empfohlen.")> _
        <Category("HMapRasterDgm-Anzeige")> _
        Public Property RasterDist() As Double
            Get
                Return pRasterDist
            End Get
            Set(ByVal value As Double)
                ' Unlike the section view setters, the raster setters never set isChanged.
                ' Non-positive spacing shows the message and keeps the old value.
                If value > 0.0 Then
                    pRasterDist = value
                Else
                    MsgBox("Wert für 'Rasterweite' muss > 0.0 sein")
                End If
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Rasterwinkel")> _
        <Description("Winkel des Rasters (basierend auf 90° für rechter Winkel)")> _
        <Category("HMapRasterDgm-Anzeige")> _
        Public Property GridAng360() As Double
            Get
                Return pRasterAng360
            End Get
            Set(ByVal value As Double)
                ' Stored without any range check, so negative angles or values above 360 pass
                ' through unchanged to saveCacheData.
                pRasterAng360 = value
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Dreiecke anzeigen")> _
        <Description("DGM Dreiecke anzeigen")> _
        <Category("HMapRasterDgm-Anzeige")> _
        Public Property TriangleShow() As Boolean
            Get
                Return pTriangleShow
            End Get
            Set(ByVal value As Boolean)
                pTriangleShow = value
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Höhenlinien anzeigen")> _
        <Description("DGM Höhenlinien anzeigen")> _
        <Category("HMapRasterDgm-Anzeige")> _
        Public Property ContourShow() As Boolean
            Get
                Return pContourShow
            End Get
            Set(ByVal value As Boolean)
                pContourShow = value
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Höhenlinien Hauptintervall")> _
        <Description("DGM Höhenlinien Hauptintervall")> _
        <Category("HMapRasterDgm-Anzeige")> _
        Public Property ContourDistMjr() As Double
            Get
                Return pContourDistMjr
            End Get
            Set(ByVal value As Double)
                ' Setting the current value again does nothing. For a new value, the old
                ' major/minor ratio is captured before the overwrite. If the new major is not a
                ' whole multiple of the minor, a new minor is derived.
                If value > 0.0 Then
                    If value <> pContourDistMjr Then
                        ' CInt rounds the ratio to the nearest integer, with halves to even. For
                        ' example, 5/1 gives 5, while 5/2 = 2.5 gives 2.
                        Dim Verhaeltnis As Double = CInt(Math.Round(pContourDistMjr / pContourDistMnr, 8))
                        pContourDistMjr = value
                        ' Example: old 5/1, ratio 5, new major 2.5. Since 2.5 is not a multiple of
                        ' 1, the minor becomes 2.5/5 = 0.5. If the new major were 10, 10 is a
                        ' multiple of 1, so the minor stays 1.
                        If Not contIntervalValid(pContourDistMjr, pContourDistMnr) Then
                            If Verhaeltnis > 1.0 Then
                                ' Assigned through the ContourDistMnr property so its > 0.0 check
                                ' applies. The quotient is positive here because the major already
                                ' passed that check.
                                ContourDistMnr = Math.Round(pContourDistMjr / Verhaeltnis, 8)
                            Else
                                ' A ratio of 1 or less, such as old major 1 and minor 1, carries
                                ' no useful subdivision. In that case the minor falls back to one
                                ' fifth of the new major, so new 2.5 gives 0.5.
                                ContourDistMnr = Math.Round(pContourDistMjr / 5.0, 8)
                            End If
                        End If
                    End If
                Else
                    MsgBox("Wert für 'Höhenlinien Hauptintervall' muss > 0.0 sein")
                End If
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Höhenlinien Nebenintervall")> _
        <Description("DGM Höhenlinien Nebenintervall")> _
        <Category("HMapRasterDgm-Anzeige")> _
        Public Property ContourDistMnr() As Double
            Get
                Return pContourDistMnr
            End Get
            Set(ByVal value As Double)
                ' No check against the major interval is made here. A minor that does not divide
                ' the major is accepted as is, and only a later major change re-derives it.
                If value > 0.0 Then
                    pContourDistMnr = value

                Else
                    MsgBox("Wert für 'Höhenlinien Nebenintervall' muss > 0.0 sein")
                End If
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Raster glätten")> _
        <Description("Raster glätten (vermeidet harte Kanten, weicht damit etwas von Quelldaten ab)")> _
        <Category("HMapRasterDgm-Anzeige")> _
        Public Property Smoothing() As Boolean
            Get
                Return pSmoothing
            End Get
            Set(ByVal value As Boolean)
                pSmoothing = value
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Farbverlauf")> _
        <Description("Farbverlauf Z-Werte")> _
        <Category("HMapRasterDgm-Anzeige")> _
        Public Property ColorShow() As Boolean
            Get
                Return pColorShow
            End Get
            Set(ByVal value As Boolean)
                pColorShow = value
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Farbverlauf Farbe 1")> _
        <Description("Farbverlauf Farbe 1 (unten)")> _
        <Category("HMapRasterDgm-Anzeige")> _
        Public Property Color1() As System.Drawing.Color
            Get
                Return pColor1
            End Get
            Set(ByVal value As System.Drawing.Color)
                ' Color1 is the low end and Color2 the high end of the Z color ramp. They are
                ' saved as GridColorMin and GridColorMax.
                pColor1 = value
            End Set
        End Property

        <Browsable(True)> _
        <DisplayName("Farbverlauf Farbe 2")> _
        <Description("Farbverlauf Farbe 2 (oben)")> _
        <Category("HMapRasterDgm-Anzeige")> _
        Public Property Color2() As System.Drawing.Color
            Get
                Return pColor2
            End Get
            Set(ByVal value As System.Drawing.Color)
                pColor2 = value
            End Set
        End Property
#End Region


#Region " Methods "
        Public Overloads Overrides Function getCacheData(ByRef TrAct As ACADDB.Transaction, ByRef AcadDoc As AcadAPP.Document) As Boolean
            Dim ret_val As Boolean = False
            Try
                ' Opens the raster object for ObjID inside the given transaction. The third
                ' argument is False here and True in saveCacheData.
                Dim neu As New TORTERIOAcadConn.TORTERIODgmRaster(TrAct, ObjID, False)
                If Not neu Is Nothing Then
                    pDgmRaster = neu
                    ' Cache Daten füllen
                    pRasterDist = pDgmRaster.GridSize
                    pRasterAng360 = pDgmRaster.AngDegree
                    pTriangleShow = pDgmRaster.ShowTriang
                    pContourShow = pDgmRaster.ShowContour
                    ' Both contour intervals are copied straight into the fields, bypassing the
                    ' ContourDistMjr setter. This avoids re-deriving the minor from stored data
                    ' during loading.
                    pContourDistMnr = pDgmRaster.ContourDistMnr
                    pContourDistMjr = pDgmRaster.ContourDistMjr
                    pSmoothing = pDgmRaster.DGMSmoothing
                    pColorShow = pDgmRaster.ShowColors
                    pColor1 = pDgmRaster.GridColorMin
                    pColor2 = pDgmRaster.GridColorMax
                    ret_val = True
                Else
                    pDgmRaster = Nothing
                    ret_val = False
                End If
            Catch ex As Exception
                MessageAdd2("Unbekannter Fehler bei der Abfrage der DGM-Daten", Nothing, MsgTypes.Err)
                ret_val = False
            End Try
            Return ret_val
        End Function

        Public Overloads Overrides Function saveCacheData(ByRef TrAct As ACADDB.Transaction, ByRef AcadDoc As AcadAPP.Document) As Boolean
            Dim ret_val As Boolean = True
            ' Has no Try block, so exceptions from opening or setting the raster reach the caller.
            ' Otherwise the result is True.
            Dim neu As New TORTERIOAcadConn.TORTERIODgmRaster(TrAct, ObjID, True)
            If Not neu Is Nothing Then
                neu.GridSize = pRasterDist
                neu.AngDegree = pRasterAng360
                neu.ShowTriang = pTriangleShow
                neu.ShowContour = pContourShow
                ' Both contour intervals are set in one assignment, major first and minor second,
                ' rather than through two separate properties.
                neu.ContourDistALL = {pContourDistMjr, pContourDistMnr}
                neu.DGMSmoothing = pSmoothing
                neu.ShowColors = pColorShow
                neu.GridColorMin = pColor1
                neu.GridColorMax = pColor2
                ' Multithreading is switched on with every save, regardless of what was loaded.
                neu.Multithreading = True

                ret_val = True
            End If
            Return ret_val
        End Function

        ''' <summary>
        ''' Selectiertes DGM als Template/Default Werte abspeichern
        ''' </summary>
        ''' <returns>True/False</returns>
        ''' <remarks></remarks>
        Public Function savePropertiesAsDefaults() As Boolean
            Dim ret_val As Boolean = False
            MessageAdd2("SaveAsDefaults not implemented yet", Nothing, MsgTypes.Err)
            Return ret_val
        End Function

        Private Function contIntervalValid(ByVal MjrInterval As Double, ByVal MnrInterval As Double) As Boolean
            ' Rounds both intervals to 8 decimals and scales them by 1,000,000 so that typical
            ' decimal steps become whole numbers before the Double Mod. For example, 5 and 1 give
            ' 5000000 Mod 1000000 = 0, so True. Values 2.5 and 1 give a remainder of 500000, so
            ' False. A zero minor makes Mod return NaN, which compares unequal to 0, so False.
            Return (Math.Round(MjrInterval, 8) * 1000000) Mod (Math.Round(MnrInterval, 8) * 1000000) = 0
        End Function

#End Region

    End Class


    ' ******************
    ' * Class HMapVerkPv - HMAP-VERKEHR
    ' * Basis Klasse: Linie, Fläche, Punkt, ...
    ' *
    ' ******************
    Public MustInherit Class HMapVerkBase
        Inherits HMapObjectBase

        ' Intern Variables / Properties
        Protected pVerkTypeID As Short
        ''' <summary>
        ''' Defaults of 2001 apply until getCacheData finds an "HMapSig" block with at least 20
        ''' values from its marker. Those values are read from offsets 7 to 10.
        ''' </summary>
        Protected pTypeID2 As Short = 2001
        Protected pTypeID3 As Short = 2001
        Protected pTypeID4 As Short = 2001
        Protected pTypeID5 As Short = 2001
        ''' <summary>
        ''' Ids of every entity tagged with code 8193 under Key. getAllGeom disposes and recreates
        ''' this collection on each full search. getCacheData reads settings only from its first
        ''' entry.
        ''' </summary>
        Protected pDispLines As ACADDB.ObjectIdCollection
        ''' <summary>
        ''' pLineObjID, the pCurveID fields and pBlRefObjID are assigned by getAllGeom from codes
        ''' 8448, 8450, 8451, 8452 and 8704. If several entities carry the same code, the last one
        ''' scanned wins.
        ''' </summary>
        Protected pLineObjID As ACADDB.ObjectId ' zugehörige Lage (Polylinie) ID
        Protected pCurveID2 As ACADDB.ObjectId ' zugehörige Kurvenpolylinie2
        Protected pCurveID3 As ACADDB.ObjectId ' zugehörige Kurvenpolylinie3
        Protected pCurveID4 As ACADDB.ObjectId ' zugehörige Kurvenpolylinie4
        Protected pBlRefObjID As ACADDB.ObjectId
        ''' <summary>
        ''' The five show flags come from offsets 11 to 15 after the "HMapSig" marker.
        ''' </summary>
        Protected pTypeShow1 As Boolean = False  ' Zeige1 zum Anzeigen REVIT-Res_-331
        Protected pTypeShow2 As Boolean = True  ' Zeige2 zum Anzeigen REVIT-Res_-331
        Protected pTypeShow3 As Boolean = True  ' Zeige3 zum Anzeigen REVIT-Res_-331
        Protected pTypeShow4 As Boolean = True  ' Zeige4 zum Anzeigen REVIT-Res_-331
        Protected pTypeShow5 As Boolean = True  ' Zeige5 zum Anzeigen REVIT-Res_-331
        ''' <summary>
        ''' The two distances and the count come from offsets 16 to 18. pTypeGeomSymbol comes from
        ''' 19, and pTypeGeomSymbol2 from 20 only when that value exists.
        ''' </summary>
        Protected pTypeGeomDist1 As Double = 5 ' Distanz 1 zum Anzeigen REVIT-Res_-331
        Protected pTypeGeomDist2 As Double = 2.5 ' Distanz 2 zum Anzeigen REVIT-Res_-331
        Protected pTypeGeomCount As Int16 = 0 ' Anzahl Geometrien (Fahrstreifen, Parkplätze,..)
        Protected pTypeGeomSymbol As String = "" ' Symbol für Geometrie (Fahrstreifen, Parkplätze,..)
        Protected pTypeGeomSymbol2 As String = "" ' zweites Symbol für Geometrie (Fahrstreifen, Parkplätze,..)
        ''' <summary>
        ''' The seven place-number settings from here to pTypePlatzNummerBlockMoveY are read from
        ''' offsets 21 to 27. They are read only when the block holds at least 28 values from the
        ''' marker; otherwise these defaults stay.
        ''' </summary>
        Protected pTypePlatzNummerBlock As String = "" ' Blockname für "Platznummer"
        Protected pTypePlatzNummerStart As Integer = 0
        Protected pTypePlatzNummerIntervall As Integer = 1
        Protected pTypePlatzNummerInsAngleRelative As Double = 0.0
        Protected pTypePlatzNummerBlockScale As Double = 1.0
        Protected pTypePlatzNummerBlockMoveX As Double = 0.0
        Protected pTypePlatzNummerBlockMoveY As Double = 0.0
        ''' <summary>
        ''' The eleven parking attributes down to pTypePlatzZUWEISUNG_HNR map to offsets 28 to 38.
        ''' pTypePlatzAnzahlBlockScale maps to 39.
        ''' </summary>
        Protected pTypePlatzKAT As String = ""
        Protected pTypePlatzBESCHRAENKUNG As String = ""
        Protected pTypePlatzBESCHRAENKUNG_ZEITEN1 As String = ""
        Protected pTypePlatzBESCHRAENKUNG_ZEITEN2 As String = ""
        Protected pTypePlatzGEBUEHRENPFLICHT As String = ""
        Protected pTypePlatzHANDYZONEN As String = ""
        Protected pTypePlatzZUSATZINFO As String = ""
        Protected pTypePlatzZUWEISUNG_PLZ As String = ""
        Protected pTypePlatzZUWEISUNG_ORT As String = ""
        Protected pTypePlatzZUWEISUNG_STR As String = ""
        Protected pTypePlatzZUWEISUNG_HNR As String = ""
        Protected pTypePlatzAnzahlBlockScale As Double = 1.0

        Public Sub New(ByRef ParentClassType As System.Type, ByRef ObjID As ACADDB.ObjectId, ByVal Key As String)
            ' Passes type, object id and Key unchanged to the base constructor. Key is the XData
            ' application name that getAllGeom searches for.
            MyBase.New(ParentClassType, ObjID, Key)
        End Sub

        Public Shadows Sub myFinalize()
            ' Shadows rather than overrides the base myFinalize and only forwards to it.
            MyBase.myFinalize()
        End Sub


#Region " Methods "
        ''' <summary>
        ''' lt. EEDAppName (=Key) in DB alle Objekte mit dem diesem Key suchen + automatische Einordnung in pLineObjID (Polylinie), oder pColorID2, 3, 4 (Kurventypen) oder BlockRef (wenn vorhanden)
        '''    - Eine Sig-DB-Objekt ist ein 1001, XDATA-Satz beginnend mit dem Key (= Sig-ID/VERKEHR) - diesen zuerst suchen. 
        '''    - Den Folgesatz mit ACAD_BLOCKREFERENCEID suchen und als BlockRef ausgeben
        '''    - Den dazugehörigen 1001, XDATA-Satz für die Anzeigehilfe "HMapSigDisp" ausgeben 
        ''' </summary>
        ''' <param name="ReInit">Wenn TRUE, dann immer neu abfragen und auch bestehende Werte ersetzen</param>
        ''' <returns>boolean TRUE wenn alles ok war</returns>
        ''' <remarks>
        ''' Zu einem Knoten-Eintrag in der pedbm_m_koten korrespondieren immer Datensätze (genau dasselbe Objekt !) in den OB-Gruppen:
        ''' 1.) 1001 = Array(0) = KnSysId, Array(1) = KnSig (nur wenn KnSig<>"")
        ''' 2.) 1001 = Array(0) = KnSysId, Array(1) = KnSig (nur wenn KnSig<>""), Array(2) = 100, Array(3) = ZustandID (nur wenn ZustandID <> 0)
        ''' + 3.) 1001 = Array(0) = KnSysId, Array(1) = KnSig (nur wenn KnSig<>""), Array(2...) = Knotenwerte (siehe Code)
        ''' </remarks>
        ''' <history>
        '''</history>
        Public Overloads Function getAllGeom(ByRef TrAct As ACADDB.Transaction, ByRef AcadDoc As ACADCore.ApplicationServices.Document, ByVal ReInit As Boolean) As Boolean
            Dim ret As Boolean = False
            ' A Nothing or empty Key skips all work and returns False.
            If Not Key Is Nothing AndAlso Key.Length > 0 Then
                Try
                    ' Test ob bereits alle notwendigen Objekte vorhanden sind, wenn ja und ReInit=TRUE dann return
                    If ReInit = False AndAlso (Not pLineObjID.IsNull AndAlso (Me.GetType.Equals(GetType(HMapVerkLinie)) OrElse pBlRefObjID.IsValid)) Then
                        ret = True
                    Else
                        ' The old id collection is disposed before being replaced, so ids from a
                        ' previous search never mix with the new ones.
                        If Not pDispLines Is Nothing AndAlso Not pDispLines.IsDisposed Then pDispLines.Dispose()
                        pDispLines = New ACADDB.ObjectIdCollection
                        'Alle Verk-Objekte abrufen, die den selben Key (EEDAppname) als Eintrag besitzen (es müsste denn 1...
                        Dim ed As geApp.Editor = AcadDoc.Editor

                        ' suchen nach Gruppierungskoordination
                        Dim ss As geApp.SelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByEEDAppName(ed, Key, False, "", False)

                        If Not ss Is Nothing AndAlso ss.GetObjectIds.Length > 0 Then
                            For Each selval As geApp.SelectedObject In ss
                                ' Each hit is opened for read inside TrAct, and its whole XData is
                                ' walked value by value. An entity can hold several Key markers,
                                ' and each one is classified.
                                Dim xdataTypedValueArray As ACADDB.TypedValue() = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, selval.ObjectId, ACADDB.OpenMode.ForRead).XData.AsArray()
                                Dim iMax As Integer = xdataTypedValueArray.GetUpperBound(0)
                                Dim i As Integer = 0
                                While i <= iMax
                                    ' A value with code 1001 equal to Key marks the start of this
                                    ' object's block. The following value holds the numeric code
                                    ' that decides which field receives the entity id.
                                    If xdataTypedValueArray(i).TypeCode = 1001 AndAlso xdataTypedValueArray(i).Value.ToString = Key Then
                                        ' Any exception during the scan, such as a marker being
                                        ' the last value, is swallowed by the outer Catch. Ids
                                        ' found before that point stay assigned, and the
                                        ' validation below still runs.
                                        Select Case CInt(xdataTypedValueArray(i + 1).Value)
                                            ' lt. EEDAppName (=Key) in DB alle Objekte mit dem diesem Key suchen + automatische Einordnung in die jeweiligen Properties
                                            Case 8448 ' siehe VerkBase.Tools --> Code 8448 "HashCodeForSegmentline"
                                                pLineObjID = selval.ObjectId
                                            Case 8450 ' siehe VerkBase.Tools --> Code 8450 "HashCodeForSegmentCurve"
                                                pCurveID2 = selval.ObjectId
                                            Case 8451 ' siehe VerkBase.Tools --> Code 8451 "HashCodeForSegmentCurve"
                                                pCurveID3 = selval.ObjectId
                                            Case 8452 ' siehe VerkBase.Tools --> Code 8452 "HashCodeForSegmentCurve"
                                                pCurveID4 = selval.ObjectId
                                            Case 8704 ' siehe VerkBase.Tools --> Code Code 8704 "HashCodeForSegmentInstert"
                                                pBlRefObjID = selval.ObjectId
                                            Case 8193 ' siehe VerkBase.Tools --> Code 8193 "HashCodeForLineShowSegments"
                                                ' Display lines are the only code that accumulates;
                                                ' every other code overwrites a single id.
                                                pDispLines.Add(selval.ObjectId)
                                            ' Code 8449 and all unlisted codes are recognised but
                                            ' deliberately leave every field unchanged.
                                            Case 8449
                                                ' 8449 ist die Descriptionsangabe des Linien-Verkehrs - wird derzeit nicht benötigt
                                            Case Else
                                                ' alle anderen Verk-Spezifischen Verk-Segment-Werte
                                                ' sind derzeit noch nicht als eigene property in die Klasse aufgenommen worden - siehe Klasse "TORTERIOVertVerkSegment" für aktuell nutzbare Daten über Key
                                        End Select
                                    End If
                                    ' in jedem Fall den nächsten Wert in der Arraylist/Array weiterbearbeiten
                                    i += 1
                                End While
                            Next
                        End If
                    End If
                Catch ex As Exception
                    'Nichts weiter ausführen
                End Try
                ' Validierung auf Polylinie und Textverweis
                If pLineObjID.IsValid AndAlso Not pDispLines Is Nothing AndAlso pDispLines.Count > 0 Then ret = True

            End If
            Return ret
        End Function

        ''' <summary>
        ''' lt. EEDAppName (=Key) in DB alle Objekte mit dem diesem Key suchen + automatische Einordnung in pLineObjID (Polylinie), oder pColorID2, 3, 4 (Kurventypen) oder BlockRef (wenn vorhanden)
        '''    - Eine Sig-DB-Objekt ist ein 1001, XDATA-Satz beginnend mit dem Key (= Sig-ID/VERKEHR) - diesen zuerst suchen. 
        '''    - Den Folgesatz mit ACAD_BLOCKREFERENCEID suchen und als BlockRef ausgeben
        '''    - Den dazugehörigen 1001, XDATA-Satz für die Anzeigehilfe "HMapSigDisp" ausgeben 
        ''' </summary>
        ''' <param name="ReInit">Wenn TRUE, dann immer neu abfragen und auch bestehende Werte ersetzen</param>
        ''' <returns>boolean TRUE wenn alles ok war</returns>
        ''' <remarks>
        ''' </remarks>
        ''' <history>
        '''</history>
        Public Overloads Function getCacheData(ByRef TrAct As ACADDB.Transaction, ByRef AcadDoc As ACADCore.ApplicationServices.Document, ByVal ReInit As Boolean) As Boolean

            ' Only continues when geometry was found and a display line exists. For a ReInit=False
            ' shortcut, the display lines from the earlier search are used.
            Dim ret As Boolean = False
            If getAllGeom(TrAct, AcadDoc, ReInit) AndAlso Not pDispLines Is Nothing AndAlso pDispLines.Count > 0 Then
                ' Alle Eigenschaftswerte eintragen (aber nur die Object-eigenschaften - die Properties sollten Objektunabhängig sein)
                Dim testobj As ACADDB.DBObject = TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, pDispLines.Item(0), ACADDB.OpenMode.ForRead)
                If Not testobj Is Nothing AndAlso Not testobj.XData Is Nothing Then
                    Dim xdataTypedValueArray As ACADDB.TypedValue() = testobj.XData.AsArray()
                    Dim iMax As Integer = xdataTypedValueArray.GetUpperBound(0)
                    For i As Integer = 0 To iMax
                        ' The first "HMapSig" block that parses without error wins. Offsets below
                        ' are counted from its 1001 marker at index i.
                        If xdataTypedValueArray(i).TypeCode = 1001 AndAlso xdataTypedValueArray(i).Value.ToString = "HMapSig" Then
                            Try
                                ' The type id at offset 3 is read without a length check. Offsets
                                ' 4 to 6 are not read. Values are converted implicitly to each
                                ' field's type, and a missing index or a non-convertible value
                                ' throws into the Catch below.
                                pVerkTypeID = xdataTypedValueArray(i + 3).Value
                                ' Each group is guarded by the array length. Example: a marker at
                                ' index 0 in a 28-value array reads offsets 3 and 7 to 19 (length
                                ' ≥ 20), offset 20 (≥ 21) and 21 to 27 (≥ 28). It skips the
                                ' parking data, which needs 39 values.
                                If xdataTypedValueArray.GetLength(0) >= i + 20 Then
                                    pTypeID2 = xdataTypedValueArray(i + 7).Value
                                    pTypeID3 = xdataTypedValueArray(i + 8).Value
                                    pTypeID4 = xdataTypedValueArray(i + 9).Value
                                    pTypeID5 = xdataTypedValueArray(i + 10).Value
                                    pTypeShow1 = xdataTypedValueArray(i + 11).Value
                                    pTypeShow2 = xdataTypedValueArray(i + 12).Value
                                    pTypeShow3 = xdataTypedValueArray(i + 13).Value
                                    pTypeShow4 = xdataTypedValueArray(i + 14).Value
                                    pTypeShow5 = xdataTypedValueArray(i + 15).Value
                                    pTypeGeomDist1 = xdataTypedValueArray(i + 16).Value
                                    pTypeGeomDist2 = xdataTypedValueArray(i + 17).Value
                                    pTypeGeomCount = xdataTypedValueArray(i + 18).Value

                                    '****************************************************************************************************************************************************
                                    ' Lib Richtung->Verkehrsrichtung gilt nur mehr für den RBS-Verkehr
                                    '****************************************************************************************************************************************************
                                    pTypeGeomSymbol = xdataTypedValueArray(i + 19).Value
                                End If

                                If xdataTypedValueArray.GetLength(0) >= i + 21 Then
                                    pTypeGeomSymbol2 = xdataTypedValueArray(i + 20).Value
                                End If
                                If xdataTypedValueArray.GetLength(0) >= i + 28 Then
                                    pTypePlatzNummerBlock = xdataTypedValueArray(i + 21).Value
                                    pTypePlatzNummerStart = xdataTypedValueArray(i + 22).Value
                                    pTypePlatzNummerIntervall = xdataTypedValueArray(i + 23).Value
                                    pTypePlatzNummerInsAngleRelative = xdataTypedValueArray(i + 24).Value
                                    pTypePlatzNummerBlockScale = xdataTypedValueArray(i + 25).Value
                                    pTypePlatzNummerBlockMoveX = xdataTypedValueArray(i + 26).Value
                                    pTypePlatzNummerBlockMoveY = xdataTypedValueArray(i + 27).Value
                                End If
                                '****************************************************************************************************************************************************
                                ' ParkplatzDatensatz ab 28 (28-38 = 11 Datensaetze)
                                '****************************************************************************************************************************************************
                                If xdataTypedValueArray.GetLength(0) >= i + 39 Then
                                    pTypePlatzKAT = xdataTypedValueArray(i + 28).Value
                                    pTypePlatzBESCHRAENKUNG = xdataTypedValueArray(i + 29).Value
                                    pTypePlatzBESCHRAENKUNG_ZEITEN1 = xdataTypedValueArray(i + 30).Value
                                    pTypePlatzBESCHRAENKUNG_ZEITEN2 = xdataTypedValueArray(i + 31).Value
                                    pTypePlatzGEBUEHRENPFLICHT = xdataTypedValueArray(i + 32).Value
                                    pTypePlatzHANDYZONEN = xdataTypedValueArray(i + 33).Value
                                    pTypePlatzZUSATZINFO = xdataTypedValueArray(i + 34).Value
                                    pTypePlatzZUWEISUNG_PLZ = xdataTypedValueArray(i + 35).Value
                                    pTypePlatzZUWEISUNG_ORT = xdataTypedValueArray(i + 36).Value
                                    pTypePlatzZUWEISUNG_STR = xdataTypedValueArray(i + 37).Value
                                    pTypePlatzZUWEISUNG_HNR = xdataTypedValueArray(i + 38).Value
                                End If
                                If xdataTypedValueArray.GetLength(0) >= i + 40 Then
                                    pTypePlatzAnzahlBlockScale = xdataTypedValueArray(i + 39).Value
                                End If
                                ' Reached only if every guarded read in this block succeeded.
                                ret = True
                            Catch ex2 As Exception
                                ' On failure, the Key and the display line's handle in hex are
                                ' logged. The loop then continues with the next "HMapSig" marker.
                                ' Fields already assigned from the failed block keep their new
                                ' values.
                                TORTERIOTools.TORTERIOMessaging.MessageAdd(String.Format("Daten des VerkehrsObjekts nicht konsistent, Detailinformation Abrufen wurde abgebrochen (VerkehrObjID: '{0}', Element-Handle: '{1}')", Key, Hex(pDispLines.Item(0).Handle.Value)), "TORTERIO.HMap.HMapObjects.HMapVerkBase.getCacheData", ex2, TORTERIOTools.TORTERIOMessaging.MsgTypes.Err)
                                Continue For
                            End Try
                            ' Stops after the first block that parsed successfully; later
                            ' "HMapSig" blocks are ignored.
                            Exit For
                        End If
                    Next
                End If
            ElseIf pLineObjID.IsValid AndAlso Not pLineObjID.IsErased Then
                ' Wenn ja, sollte es dieses Objekt noch im Dwg geben, dann defaults aufrufen
                ret = getDefaults()
            End If

            ' False when no display line and no usable line id are available. It is also False
            ' when the first display line has no XData or no readable "HMapSig" block.
            Return ret

        End Function
#End Region


    End Class


End Class
