' Holds a point as both an AutoCAD 2D and a 3D value, with a coordinate system taken from a shared
' list keyed by EPSG code. VGeomCoordSysList.init has to run once before points are built. Each
' VGeomPoint reads the default coordinate system when it is constructed, and before init that
' default is Nothing.
Option Explicit On

Namespace HMapValis
Public Class VGeom
    Public Const DistTolerance As Double = 0.0001
    Public Class VGeomPoint
        Private pPnt3D As Autodesk.AutoCAD.Geometry.Point3d
        Private pPnt2D As Autodesk.AutoCAD.Geometry.Point2d
        ''' <summary>
        ''' Stays True only for the constructors given a Z or a Point3d; the 2D constructors clear
        ''' it and store Z = 0 in the 3D copy.
        ''' </summary>
        Private pIsInitializedAs3D As Boolean = True
        ''' <summary>
        ''' This initializer runs for every constructor, so points built before init hold Nothing
        ''' here unless a CrdSys or EPSG constructor overwrites it.
        ''' </summary>
        Private pCrdSys As VGeomCoordSys = VGeomCoordSysList.getCrdSysDefault
        Public Sub New(X As Double, Y As Double)
            pPnt3D = New Autodesk.AutoCAD.Geometry.Point3d(X, Y, 0)
            pPnt2D = New Autodesk.AutoCAD.Geometry.Point2d(X, Y)
            pIsInitializedAs3D = False
        End Sub
        Public Sub New(X As Double, Y As Double, Z As Double)
            pPnt3D = New Autodesk.AutoCAD.Geometry.Point3d(X, Y, Z)
            pPnt2D = New Autodesk.AutoCAD.Geometry.Point2d(X, Y)
        End Sub
        Public Sub New(Pnt As Autodesk.AutoCAD.Geometry.Point2d)
            pPnt3D = New Autodesk.AutoCAD.Geometry.Point3d(Pnt.X, Pnt.Y, 0)
            pPnt2D = Pnt
            pIsInitializedAs3D = False
        End Sub
        Public Sub New(Pnt As Autodesk.AutoCAD.Geometry.Point3d)
            pPnt3D = Pnt
            pPnt2D = New Autodesk.AutoCAD.Geometry.Point2d(pPnt3D.X, pPnt3D.Y)
        End Sub
        Public Sub New(Pnt As Autodesk.AutoCAD.Geometry.Point2d, CrdSys As VGeomCoordSys)
            pPnt3D = New Autodesk.AutoCAD.Geometry.Point3d(Pnt.X, Pnt.Y, 0)
            pPnt2D = Pnt
            pCrdSys = CrdSys
            pIsInitializedAs3D = False
        End Sub
        Public Sub New(Pnt As Autodesk.AutoCAD.Geometry.Point3d, CrdSys As VGeomCoordSys)
            pPnt3D = Pnt
            pPnt2D = New Autodesk.AutoCAD.Geometry.Point2d(pPnt3D.X, pPnt3D.Y)
            pCrdSys = CrdSys
        End Sub
        ''' <summary>
        ''' An EPSG code not in the list, such as any code other than the three registered by init,
        ''' or any code before init runs, leaves the point with Nothing as its coordinate system.
        ''' </summary>
        Public Sub New(Pnt As Autodesk.AutoCAD.Geometry.Point2d, CrdSysEPSG As Integer)
            pPnt3D = New Autodesk.AutoCAD.Geometry.Point3d(Pnt.X, Pnt.Y, 0)
            pPnt2D = Pnt
            pCrdSys = VGeomCoordSysList.getCrdSys(CrdSysEPSG)
            pIsInitializedAs3D = False
        End Sub
        Public Sub New(Pnt As Autodesk.AutoCAD.Geometry.Point3d, CrdSysEPSG As Integer)
            pPnt3D = Pnt
            pPnt2D = New Autodesk.AutoCAD.Geometry.Point2d(pPnt3D.X, pPnt3D.Y)
            pCrdSys = VGeomCoordSysList.getCrdSys(CrdSysEPSG)
        End Sub
        Public ReadOnly Property Pnt2D As Autodesk.AutoCAD.Geometry.Point2d
            Get
                Return pPnt2D
            End Get
        End Property
        Public ReadOnly Property Pnt3D As Autodesk.AutoCAD.Geometry.Point3d
            Get
                Return pPnt3D
            End Get
        End Property
        ''' <summary>
        ''' X, Y and Z all read the 3D copy, so a point built from 2D values reports Z as 0.
        ''' </summary>
        Public ReadOnly Property X As Double
            Get
                Return Pnt3D.X
            End Get
        End Property
        Public ReadOnly Property Y As Double
            Get
                Return Pnt3D.Y
            End Get
        End Property
        Public ReadOnly Property Z As Double
            Get
                Return Pnt3D.Z
            End Get
        End Property
    End Class
    Public Class VGeomCoordSys
        Private pEPSG As Integer
        Private pName As String
        Public Sub New(EPSG As Integer, Name As String)
            pEPSG = EPSG
            pName = Name
        End Sub
    End Class
    Public Class VGeomCoordSysList
        Private Shared pList As New SortedList(Of Integer, VGeomCoordSys)
        Private Shared pDefault As VGeomCoordSys 'Default Austria East
        ''' <summary>
        ''' SortedList.Add throws ArgumentException on a duplicate key, so a second call fails at
        ''' the first entry.
        ''' </summary>
        Public Shared Sub init()
            pList.Add(31254, New VGeomCoordSys(31254, "MGI-AT/a.AUT-West/GK"))
            pList.Add(31255, New VGeomCoordSys(31255, "MGI-AT/a.AUT-Center/GK"))
            pList.Add(31256, New VGeomCoordSys(31256, "MGI-AT/a.AUT-East/GK"))
            pDefault = pList(31256)
        End Sub
        ''' <summary>
        ''' Unknown codes return Nothing instead of throwing.
        ''' </summary>
        Public Shared Function getCrdSys(EPSG As Integer) As VGeomCoordSys
            If pList.ContainsKey(EPSG) Then Return pList(EPSG)
            Return Nothing
        End Function

        Public Shared Function getCrdSysDefault() As VGeomCoordSys
            Return pDefault
        End Function
    End Class
End Class 'VGeom
End Namespace
