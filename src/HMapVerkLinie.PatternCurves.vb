Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Partial Public Class HMapObjects
    Partial Public Class HMapVerkLinie

        Public Sub New(ByVal ObjID As ObjectId, ByVal Key As String)
            MyBase.New(GetType(HMapVerkLinie), ObjID, Key)
        End Sub

        ''' <summary>
        ''' Zeichnet die Markierungslinien zur Achse LineObjID: je Versatz der Typdefinition eine Parallele, bei Strich &gt; 0
        ''' unterbrochen (Strich, Lücke, Strich ... ab dem Anfang); die Elemente kommen auf den Layer des Typs und in DispLines.
        ''' </summary>
        Private Sub createLineObjs(ByVal AcadDoc As Document, ByVal TrAct As Transaction, ByVal LineObjID As ObjectId, ByVal TypDef As HMapVerkBase.HMapVerkTypeDef, ByVal DispLines As ObjectIdCollection)
            Dim baseCurve As Curve = TrAct.GetObject(LineObjID, OpenMode.ForRead)
            Dim layerID As ObjectId = getDispLayer(TrAct, AcadDoc, TypDef)
            For Each off As Double In TypDef.Offsets
                For Each c As Curve In patternCurves(baseCurve, off, TypDef.DashLen, TypDef.GapLen)
                    addDispEnt(TrAct, AcadDoc, c, layerID)
                Next
            Next
        End Sub

        ''' <summary>Parallele im Abstand Offset (0 = Kopie), bei Dash &gt; 0 in Striche der Länge Dash mit Lücken Gap zerlegt.</summary>
        Friend Shared Function patternCurves(ByVal BaseCurve As Curve, ByVal Offset As Double, ByVal Dash As Double, ByVal Gap As Double) As List(Of Curve)
            Dim res As New List(Of Curve)
            Dim c As Curve
            If Math.Abs(Offset) < 0.0000001 Then
                c = DirectCast(BaseCurve.Clone, Curve)
            Else
                c = DirectCast(BaseCurve.GetOffsetCurves(Offset)(0), Curve)
            End If
            c.XData = Nothing
            If Dash <= 0 Then
                res.Add(c)
                Return res
            End If
            Dim len As Double = c.GetDistanceAtParameter(c.EndParam)
            Dim pts As New Point3dCollection
            Dim d As Double = 0
            Do While d < len
                pts.Add(c.GetPointAtDist(d))
                If d + Dash < len Then pts.Add(c.GetPointAtDist(d + Dash))
                d += Dash + Gap
            Loop
            For Each piece As Curve In c.GetSplitCurves(pts)
                ' die Stücke wechseln zwischen Strich und Lücke; das erste Stück beginnt mit einem Strich
                Dim startDist As Double = c.GetDistAtPoint(piece.StartPoint)
                If (startDist Mod (Dash + Gap)) < Dash - 0.000001 OrElse Math.Abs((startDist Mod (Dash + Gap)) - (Dash + Gap)) < 0.000001 Then res.Add(piece)
            Next
            Return res
        End Function

    End Class
End Class
