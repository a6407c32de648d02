' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.Runtime): only what the plug-in calls, working in memory.
Namespace Autodesk.AutoCAD.Runtime

    Public Class CommandMethodAttribute : Inherits System.Attribute
    End Class

    Public Class LispFunctionAttribute : Inherits System.Attribute
    End Class

    Public Interface IExtensionApplication
    End Interface

    Public Enum CommandFlags
        None = 0
    End Enum

End Namespace
