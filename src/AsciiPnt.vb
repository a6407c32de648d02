''' <summary>
''' One point of an ASCII point file (palette "AsciiInOut"): its fields by name. KnownCodes are the
''' field names a point can carry (also offered as the field that gives the layer on import).
''' </summary>
Public Class AsciiPnt

    Public Shared ReadOnly KnownCodes As String() = {"PNR", "CODE", "LCODE", "POINTDESC", "KGNR", "VHW", "INDEX", "DATUM", "LAYER"}

    Public X As Double
    Public Y As Double
    Public Z As Double
    ''' <summary>True when the line had a height value.</summary>
    Public HasZ As Boolean
    Private ReadOnly pFields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Text field by its name (one of KnownCodes); "" when the point has none.</summary>
    Default Public Property Item(ByVal Code As String) As String
        Get
            Dim v As String = Nothing
            Return If(pFields.TryGetValue(Code, v), v, "")
        End Get
        Set(value As String)
            pFields(Code) = If(value, "").Trim
        End Set
    End Property

    Public ReadOnly Property PNr As String
        Get
            Return Item("PNR")
        End Get
    End Property

End Class
