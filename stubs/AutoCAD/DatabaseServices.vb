' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices): only what the plug-in calls, working in memory.
' Placeholders of entity types until the entity stand-in (Entities*.vb) declares them.
Namespace Autodesk.AutoCAD.DatabaseServices

    Public Class Curve : Inherits Entity
    End Class

    Public Class Entity : Inherits DBObject
    End Class

    Public Class Polyline : Inherits Curve
    End Class

    Public Class BlockReference : Inherits Entity
    End Class

    Public Class AttributeReference : Inherits Entity
    End Class

    Public Class Dimension : Inherits Entity
    End Class

    Public Class DBText : Inherits Entity
    End Class

    Public Structure Extents3d
    End Structure

    Public Enum LineWeight
        ByLineWeightDefault = -3
    End Enum

End Namespace
