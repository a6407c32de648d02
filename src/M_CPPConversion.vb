' Turns the first C printf-style specifier found in a string into a .NET standard numeric format
' string such as N2 or D5, and returns that string rather than a formatted value. If no specifier
' is found, the value's own text is returned.
#If CONFIG <> "ToolRelease" Then
Imports System.Text.RegularExpressions

Module M_CPPConversion
    Private Const _format_string As String = "\%(?<length>\d+)?(\.?(?<precision>\d+)?)(?<type>\w)"

    Public Function getNumberValueFormatted(ByVal SourceValue As Object, ByVal FormatStr As String) As String
        Dim r_value As String = SourceValue.ToString()
        Dim rx As New Regex(_format_string, RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace Or RegexOptions.CultureInvariant)
        Dim m As Match = rx.Match(FormatStr.Replace("lf", "f"))

        Dim fmt As String = String.Empty
        Dim prec As Integer = 1
        Dim group As String = "precision"
        If m.Success Then
            Select Case m.Groups("type").Value
                Case "d", "i", "n", "u", "o"
                    fmt = "D"
                    group = "length"
                Case "D", "I", "N", "U", "O"
                    fmt = "D"
                    group = "length"
                Case "x", "X"
                    fmt = "X"
                Case "f", "F"
                    fmt = "N"
                    prec = 6
                Case "e", "E"
                    fmt = "E"
                    prec = 6
                Case "s", "S"
                    Throw New ArgumentException("String type format string not supported", "format")


            End Select


            ' Integer types take the width as the digit count, the others take the precision:
            ' "%8.2lf" becomes "%8.2f" and gives N2, "%5d" gives D5, and "%2f" has its 2 matched
            ' as length, giving N6.
            If m.Groups(group).Success Then prec = Integer.Parse(m.Groups(group).Value)
            r_value = String.Format("{0}{1}", fmt, prec)
        Else
        End If
        Return r_value
    End Function

End Module
#End If
