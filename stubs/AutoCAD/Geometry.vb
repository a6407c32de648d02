' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Geometry): only what the plug-in calls, working in memory.
Namespace Autodesk.AutoCAD.Geometry

    Public Structure Point3d
    End Structure

    Public Structure Point2d
    End Structure

    Public Structure Scale3d
    End Structure

    Public Structure Matrix3d
    End Structure

    Public Structure Vector3d
    End Structure

    Public Class Plane
    End Class

End Namespace
