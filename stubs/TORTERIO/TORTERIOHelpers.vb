' Replaces the maker's library namespace TORTERIO.TORTERIOTools.TORTERIOHelpers (not available): only what the
' plug-in calls. HMap.Main.vb imports this namespace (and not TORTERIO.TORTERIOTools) and calls
' TORTERIOString.TORTERIO_StringPart, so the name is reachable here too; it is the same function.
Namespace TORTERIO.TORTERIOTools.TORTERIOHelpers

    Public Module TORTERIOString

        Public Function TORTERIO_StringPart(Text As String, Index As Integer, Separator As String) As String
            Return TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(Text, Index, Separator)
        End Function

    End Module

End Namespace
