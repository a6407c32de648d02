Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

''' <summary>Autograf actions that insert symbols found in the settings' symbol folder, run from the Autograf
''' palette (action chosen in the combo, settings in the grid, "Start / OK", the prompts answered).</summary>
Public Class AutografMoreTests

    Shared Sub New()
        PaletteHost.AutografStart()
    End Sub

    <Fact>
    Public Sub OrthogonalSurveyPlacesTheSymbolFromAbscissaAndOrdinate()
        Dim doc = TestHost.Open("draw_ag.dxf")
        KeepSettings(Sub()
                         ' baseline (0,0)-(0,10) measured as 20: abscissa 4 / ordinate 2 are (2, 1) in the drawing
                         AutografTests.Act("AGPunktKlein", Sub(s)
                                                               s.BlockName = "VP" : s.LayerName = "KLEINPUNKTE"
                                                           End Sub, "0,0", "0,10", "20", "4", "2", "")
                         Dim b = Entities(doc).OfType(Of BlockReference).Last()
                         Assert.Equal({"VP", "KLEINPUNKTE"}, {b.Name, b.Layer})
                         Assert.True(b.Position.IsEqualTo(New Autodesk.AutoCAD.Geometry.Point3d(-1, 2, 0)), b.Position.ToString())
                     End Sub)
    End Sub

    <Fact>
    Public Sub SymbolsAtTheVerticesOfAPickedCurve()
        Dim doc = TestHost.Open("draw_ag.dxf")
        KeepSettings(Sub()
                         AutografTests.Act("AGBlockAlongCurve", Sub(s)
                                                                    s.BlockName = "VP" : s.LayerName = "KURVENPUNKTE" : s.Point_VorgabePNR = "50"
                                                                End Sub, "1C1", "")
                         Dim placed = Entities(doc).OfType(Of BlockReference).Where(Function(b) b.Layer = "KURVENPUNKTE").Select(Function(b) b.Position.ToString()).ToList()
                         Assert.Equal({"(0,20,0)", "(30,20,0)"}, placed)
                         Assert.Equal({"50", "51"}, TestHost.BlockAttributes(doc).Skip(3).Select(Function(a) a("PNR")).ToArray())
                     End Sub)
    End Sub

End Class
