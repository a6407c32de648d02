' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.ApplicationServices): only what the plug-in calls, working in memory.
Namespace Autodesk.AutoCAD.ApplicationServices

    Public Class Document
    End Class

    Public Class DocumentBeginCloseEventArgs
    End Class

End Namespace
