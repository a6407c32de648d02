Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class AppGlobal

    Partial Private Class createBreakLines_DwgValues
        ''' <summary>Look of a new breakline layer: colour red, the drawing's default linetype, default lineweight.</summary>
        Private Const LayerDefColor As Short = 1
        Private Shared ReadOnly LayerDefLinetypeObjID As ObjectId = ObjectId.Null
        Private Const LayerDefLineweight As Double = 0
    End Class

End Class
