Imports System.IO
Imports Xunit

''' <summary>The plug-in is loaded by the host; its licence check stays in force.</summary>
Public Class StartTests

    <Fact>
    Public Sub Load_RefusesTheLicenceAndKeepsTheCommands()
        ' The host's load output must show the licence refusal, yet the plug-in stays loaded.
        Assert.Contains("Fehler bei Registrierung der HMap-Lizenz", TestHost.LoadOutput)
        TestHost.Open()
        ' The command must still be registered: typing it must not give "Unknown command".
        Assert.DoesNotContain("Unknown command", TestHost.Type("HMapVerkehr_ResetVzIDs"))
    End Sub

    <Fact>
    Public Sub ResetVzIDs_ClearsTheTrafficIDsAndKeepsTheRest()
        Dim doc = TestHost.Open("TrafficIDs.dxf")
        Dim outFile As String = Path.Combine(TestHost.OutDir, "ResetVzIDs.dxf")
        ' The result is saved and reopened, so the checks read the stored file.
        TestHost.Type("HMapVerkehr_ResetVzIDs")
        doc.Database.SaveAs(outFile, Autodesk.AutoCAD.DatabaseServices.DwgVersion.Current)

        Dim saved = TestHost.Open(outFile)
        Dim blocks = TestHost.BlockAttributes(saved)
        Assert.Equal(2, blocks.Count)
        For Each atts In blocks
            ' Both blocks must have all three ID attributes emptied.
            Assert.Equal("", atts("MAST_ID"))
            Assert.Equal("", atts("MASTSICHT_ID"))
            Assert.Equal("", atts("DB_ID"))
        Next
        ' Line endings are normalised before the search; the LINE entity must survive the reset.
        Assert.Contains(vbLf & "LINE" & vbLf, File.ReadAllText(outFile).Replace(vbCrLf, vbLf))
    End Sub

End Class
