' Describes one cross-section of an alignment curve for a cross-section diagram. The constructor
' places the station point at a given length along the curve, then derives a left and a right end
' point on either side of the curve direction there. The read-only properties supply the sizes
' used to draw the diagram: title text, line and grid labels, and grid spacing.
Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.Geometry
Imports TORTERIO.HMapDGM.HMapDGM_Base


Partial Public Class HMapObjects

    Partial Public Class HMapCrossSections
        Inherits HMapObjectBase

        Partial Public Class QPCrossSectionItem

            ''' <summary>
            ''' A quarter turn, added to or subtracted from the station direction to get the two
            ''' side directions.
            ''' </summary>
            Shared pPI2 As Double = Math.PI / 2
            ''' <summary>
            ''' Default plane, the XY plane at the origin, against which the direction's angle is
            ''' measured; it is shared by all items.
            ''' </summary>
            Shared pPlaneXY As Plane = New Plane

            Private pID As Integer = -1
            Private pSta As Double
            Private pStaPnt As Point3d
            Private pStaDirection As Vector3d = Nothing
            Private pPntLeft As Point3d = Nothing
            Private pPntRight As Point3d = Nothing
            Private pDistLeft As Double
            Private pDistRight As Double
            Private pAlignmentID As ObjectId
            Private pDgmIDs As ObjectIdCollection = Nothing

            Public Sub New(ByRef Alignment As Curve,
                           ByVal ID As Integer,
                           ByRef Sta As Double,
                           ByVal DistLeft As Double,
                           ByVal DistRight As Double)
                ' Only the alignment's ObjectId is kept, not the Curve object itself.
                pAlignmentID = Alignment.ObjectId
                pID = ID
                pSta = Sta
                ' Sta is a length measured along the curve from its start, as GetPointAtDist
                ' expects.
                pStaPnt = Alignment.GetPointAtDist(Sta)
                pStaDirection = getDirection(Alignment)
                pDistLeft = DistLeft
                pDistRight = DistRight
                ' The left end lies DistLeft from the station point at the direction angle plus a
                ' quarter turn, and the right end lies DistRight away at the angle minus a quarter
                ' turn. For a direction angle of 0 these are π/2 and −π/2.
                pPntLeft = TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(pStaPnt,
                                                                DistLeft,
                                                                pStaDirection.AngleOnPlane(pPlaneXY) + pPI2)
                pPntRight = TORTERIOAcadConn.TORTERIOAcTools.getPolarPoint(pStaPnt,
                                                                 DistRight,
                                                                 pStaDirection.AngleOnPlane(pPlaneXY) - pPI2)
            End Sub

            ''' <summary>
            ''' Zeichnungsskala (nur Faktor, keine absolute Zahl)
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property QPDiagramPlotScale As Double
                Get
                    ' The factor comes from the constant cQPDiagramPlotScale.
                    Return cQPDiagramPlotScale
                End Get
            End Property

            ''' <summary>
            ''' Höhe der Titelzeile (Station / Pnr)
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property TextSizeTitle() As Double
                Get
                    ' Only the title size follows the plot scale: a factor of 2 gives 10 drawing
                    ' units.
                    Return 5 * QPDiagramPlotScale ' 5mm
                End Get
            End Property

            ''' <summary>
            ''' Höhenüberhöhung (Skalierung vertikale Ordinate)
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property verticalExaggeration() As Double
                Get
                    ' Fixed at 1, so heights are drawn at the same scale as horizontal distances.
                    Return 1
                End Get
            End Property

            ''' <summary>
            ''' Textgröße für Längenschnitt- und Kreuzprofil-Linien
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property TextSizeQPLine() As Double
                Get
                    ' 0.25 × 6 = 1.5 drawing units, independent of the plot scale.
                    Return (0.25 * 6)
                End Get
            End Property

            ''' <summary>
            ''' Textgröße für Gitter-Bemaßungen
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property TextSizeGrid() As Double
                Get
                    ' The same 1.5 units as the line text, also unscaled.
                    Return (0.25 * 6)
                End Get
            End Property

            ''' <summary>
            ''' Abstand der kleinen Gitterlinien
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property TicsDistXMinor() As Double
                Get
                    ' X grid: a minor line every 2 units and a major line every 10, so every fifth
                    ' minor line falls on a major one.
                    Return 2
                End Get
            End Property

            ''' <summary>
            ''' Abstand der großen Gitterlinien
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property TicsDistXMajor() As Double
                Get
                    Return 10
                End Get
            End Property

            ''' <summary>
            ''' Abstand der kleinen Gitterlinien
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property TicsDistYMinor() As Double
                Get
                    ' Y grid: a minor line every unit and a major line every 5, which also gives a
                    ' 1:5 ratio.
                    Return 1
                End Get
            End Property

            ''' <summary>
            ''' Abstand der großen Gitterlinien
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property TicsDistYMajor() As Double
                Get
                    Return 5
                End Get
            End Property


        End Class

    End Class

End Class
