' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Interop.Common): only what the plug-in calls, working in memory.
Namespace Autodesk.AutoCAD.Interop.Common

    Public Class AcadUCS
    End Class

    Public Class AcadBlockReference
    End Class

    Public Class Acad3DPolyline
    End Class

End Namespace
