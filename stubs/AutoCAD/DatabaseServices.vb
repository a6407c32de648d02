' Stand-in for the AutoCAD .NET API (Autodesk.AutoCAD.DatabaseServices): only what the plug-in calls, working in memory.
Namespace Autodesk.AutoCAD.DatabaseServices

    Public Class Transaction
    End Class

    Public Class Database
    End Class

    Public Class Curve
    End Class

    Public Class BlockTableRecord
    End Class

    Public Class ObjectIdCollection
    End Class

    Public Class BlockReference
    End Class

    Public Class ObjectContextCollection
    End Class

    Public Class AnnotationScale
    End Class

    Public Class Entity
    End Class

    Public Class Polyline
    End Class

    Public Class DBObject
    End Class

    Public Class AttributeReference
    End Class

    Public Class ResultBuffer
    End Class

    Public Class Dimension
    End Class

    Public Class LayerTableRecord
    End Class

    Public Class DBText
    End Class

    Public Class DBObjectCollection
    End Class

    Public Structure ObjectId
    End Structure

    Public Structure TypedValue
    End Structure

    Public Structure Handle
    End Structure

    Public Structure Extents3d
    End Structure

    Public Enum LineWeight
        None = 0
    End Enum

    Public Enum OpenMode
        None = 0
    End Enum

End Namespace
