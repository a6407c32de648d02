' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Windows): only what the plug-in calls, working in memory.
Namespace Autodesk.AutoCAD.Windows

    Public Class PaletteSet
    End Class

    Public Class PaletteActivatedEventArgs
    End Class

    Public Class DropTarget
    End Class

End Namespace
