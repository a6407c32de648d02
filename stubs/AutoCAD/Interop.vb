' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Interop): only what the plug-in calls, working in memory.
Namespace Autodesk.AutoCAD.Interop

    Public Interface IAcadDocument
    End Interface

End Namespace
