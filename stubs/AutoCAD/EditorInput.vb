' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.EditorInput): only what the plug-in calls, working in memory.
Namespace Autodesk.AutoCAD.EditorInput

    Public Class Editor
    End Class

End Namespace
