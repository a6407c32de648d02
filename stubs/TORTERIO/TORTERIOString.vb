' Replaces the maker's library TORTERIO.TORTERIOTools.TORTERIOString (not available): only what the plug-in calls.
Namespace TORTERIO.TORTERIOTools

    Public Module TORTERIOString

        ''' <summary>Part number Index of Text split at Separator (0 = first; -1 = last, -2 = last but one …).
        ''' Without the separator the whole text is part 0 and part -1; a part that does not exist gives "".</summary>
        Public Function TORTERIO_StringPart(Text As String, Index As Integer, Separator As String) As String
            If Text Is Nothing Then Return ""
            If String.IsNullOrEmpty(Separator) Then Return If(Index = 0 OrElse Index = -1, Text, "")
            Dim parts As String() = Text.Split(New String() {Separator}, StringSplitOptions.None)
            If Index < 0 Then Index = parts.Length + Index
            If Index < 0 OrElse Index >= parts.Length Then Return ""
            Return parts(Index)
        End Function

        ''' <summary>Text between StartMark and EndMark, occurrence number Index (0 = first, -1 = last), e.g.
        ''' ("Name [12]", 0, "[", "]") = "12"; "" if there is no such pair. TrimResult trims the result.</summary>
        Public Function TORTERIO_StringPart2(Text As String, Index As Integer, StartMark As String, EndMark As String,
                                             Optional TrimResult As Boolean = False) As String
            If String.IsNullOrEmpty(Text) OrElse String.IsNullOrEmpty(StartMark) OrElse String.IsNullOrEmpty(EndMark) Then Return ""
            Dim found As New List(Of String)
            Dim pos As Integer = 0
            Do
                Dim s As Integer = Text.IndexOf(StartMark, pos, StringComparison.Ordinal)
                If s < 0 Then Exit Do
                Dim e As Integer = Text.IndexOf(EndMark, s + StartMark.Length, StringComparison.Ordinal)
                If e < 0 Then Exit Do
                found.Add(Text.Substring(s + StartMark.Length, e - s - StartMark.Length))
                pos = e + EndMark.Length
            Loop
            If Index < 0 Then Index = found.Count + Index
            If Index < 0 OrElse Index >= found.Count Then Return ""
            Return If(TrimResult, found(Index).Trim, found(Index))
        End Function

    End Module

End Namespace
