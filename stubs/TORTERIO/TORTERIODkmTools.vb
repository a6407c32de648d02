' Replaces the maker's library TORTERIO.TORTERIODkmTools (not available): only what the plug-in calls.
Namespace TORTERIO.TORTERIODkmTools

    ''' <summary>Tools for DKM data (Austrian digital cadastral map).</summary>
    Public NotInheritable Class DkmTools
        Private Sub New()
        End Sub

        ''' <summary>Early initialisation call of the palette (loads the library); nothing else to prepare here.</summary>
        Public Shared Sub HMapDummyInit()
        End Sub

        ''' <summary>Writes a copy of a DXF file that keeps only its ENTITIES section, so that an insert uses the
        ''' drawing's own block and layer definitions. Name: "&lt;name&gt;_DKM.dxf" beside it; autoReplace overwrites an
        ''' existing copy, otherwise a free name "&lt;name&gt;_DKM_n.dxf" is used. Returns the new file name, "" on failure.</summary>
        Public Shared Function reduceToEntities(ByVal dxfFile As String, ByVal autoReplace As Boolean) As String
            Try
                Dim lines() As String = IO.File.ReadAllLines(dxfFile, Text.Encoding.Default)
                Dim outLines As New List(Of String)
                Dim inEntities As Boolean = False
                For i As Integer = 0 To lines.Length - 2 Step 2
                    Dim code As String = lines(i).Trim, value As String = lines(i + 1).Trim
                    If code = "2" AndAlso value = "ENTITIES" AndAlso i >= 2 AndAlso lines(i - 2).Trim = "0" AndAlso lines(i - 1).Trim = "SECTION" Then
                        inEntities = True
                        outLines.Add("  0") : outLines.Add("SECTION")
                    End If
                    If inEntities Then
                        outLines.Add(lines(i)) : outLines.Add(lines(i + 1))
                        If code = "0" AndAlso value = "ENDSEC" Then Exit For
                    End If
                Next
                If outLines.Count = 0 Then Return ""
                outLines.Add("  0") : outLines.Add("EOF")
                Dim baseName As String = IO.Path.Combine(IO.Path.GetDirectoryName(dxfFile), IO.Path.GetFileNameWithoutExtension(dxfFile) & "_DKM")
                Dim target As String = baseName & ".dxf"
                Dim n As Integer = 1
                While Not autoReplace AndAlso IO.File.Exists(target)
                    target = baseName & "_" & n & ".dxf"
                    n += 1
                End While
                IO.File.WriteAllLines(target, outLines, Text.Encoding.Default)
                Return target
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("DXF-Datei nicht aufbereitet: " & dxfFile, "TORTERIO.TORTERIODkmTools.DkmTools.reduceToEntities", ex)
                Return ""
            End Try
        End Function
    End Class

End Namespace
