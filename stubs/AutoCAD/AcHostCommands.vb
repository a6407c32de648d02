' Host side of the AutoCAD stand-in (not AutoCAD API): AutoCAD's 3DPOLY command, which the plug-in starts by sending its
' name (SendStringToExecute "_3DPOLY" when a 3D break line is drawn); registered in AcBuiltInCommands.vb.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.Internal

    Partial Public NotInheritable Class CommandLine

        ''' <summary>3DPOLY: a 3D polyline through the points (with their heights) until Enter.</summary>
        Private Shared Sub Ac3DPoly()
            Dim pts As New Point3dCollection
            Do
                Dim p As PromptPointResult = NextPoint(vbLf & If(pts.Count = 0, "Specify start point of polyline: ", "Specify endpoint of line: "))
                If p.Status <> PromptStatus.OK Then Exit Do
                pts.Add(p.Value)
            Loop
            If pts.Count < 2 Then Return
            AddToModel({New Polyline3d(Poly3dType.SimplePoly, pts, False)})
        End Sub

    End Class

End Namespace
