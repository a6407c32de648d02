' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Colors): only what the plug-in calls, working in memory.
Namespace Autodesk.AutoCAD.Colors

    Public Class Color
    End Class

End Namespace
