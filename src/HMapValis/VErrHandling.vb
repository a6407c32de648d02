Namespace HMapValis

''' <summary>
''' Fehler-/Debug-Ausgaben des Valis-Moduls.
''' </summary>
Public Class VErrHandling

    ''' <summary>Ablaufinformation für die Fehlersuche (nur im Debug-Ausgabefenster).</summary>
    Public Shared Sub debugOut(ByVal Msg As String)
        Debug.Print(Msg)
    End Sub

End Class

End Namespace
