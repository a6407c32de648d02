''' <summary>
''' Dialog of the draw function "Trennstück-Block": number of the parcel part and the usage
''' (Benützungsart/Nutzung) it leaves (AUS) and joins (ZU). The picked DKM usage symbols are shown;
''' the usage codes are chosen from the list or typed.
''' </summary>
Public Class F_BenuetzungsArten

    ' Benützungsarten/Nutzungen of the Austrian cadastre as written into the parcel block
    ' (blanks become "/" in the Trennstück export).
    Private Shared ReadOnly pGDBCodes As String() = {
        "Baufläche Gebäude", "Baufläche befestigt", "Baufläche begrünt",
        "Landwirtschaftlich genutzt", "Gärten", "Weingärten", "Alpen", "Wald",
        "Gewässer fließend", "Gewässer stehend", "Gewässerrandfläche",
        "Straßenverkehrsanlagen", "Schienenverkehrsanlagen", "Verkehrsrandfläche",
        "Sonstige Friedhof", "Sonstige Ödland", "Sonstige Abbaufläche"}

    Private pOwnerWindow As Autodesk.AutoCAD.Windows.Window = Nothing

    Public Sub New()
        InitializeComponent()
        COMB_GDBCodeAUS.Items.AddRange(pGDBCodes)
        COMB_GDBCodeZU.Items.AddRange(pGDBCodes)
    End Sub

    ''' <summary>Centred on the screen of the host; the host window gets the focus back when closed.</summary>
    Public Sub setLocation(ByVal HostWindow As Autodesk.AutoCAD.Windows.Window)
        pOwnerWindow = HostWindow
        Me.StartPosition = FormStartPosition.CenterScreen
    End Sub

    ''' <summary>Block name of the picked usage symbol (AUS); the code list preselects its usage.</summary>
    Public WriteOnly Property DKMSymbAUS As String
        Set(value As String)
            L_DKMSymbAUS.Text = value
            COMB_GDBCodeAUS.Text = findCode(value)
        End Set
    End Property
    Public WriteOnly Property DKMSymbZU As String
        Set(value As String)
            L_DKMSymbZU.Text = value
            COMB_GDBCodeZU.Text = findCode(value)
        End Set
    End Property

    Public Property TeilungNr As String
        Get
            Return TXT_TeilungNr.Text.Trim
        End Get
        Set(value As String)
            TXT_TeilungNr.Text = value
        End Set
    End Property

    Public ReadOnly Property GDBCodeAUS As String
        Get
            Return COMB_GDBCodeAUS.Text.Trim
        End Get
    End Property
    Public ReadOnly Property GDBCodeZU As String
        Get
            Return COMB_GDBCodeZU.Text.Trim
        End Get
    End Property

    ''' <summary>
    ''' The usage whose words all occur in the symbol name (e.g. "DKM_Wald" gives "Wald"); without
    ''' a match the symbol name itself.
    ''' </summary>
    Private Shared Function findCode(ByVal SymbName As String) As String
        If String.IsNullOrEmpty(SymbName) Then Return ""
        Dim nameU As String = SymbName.ToUpper
        For Each code As String In pGDBCodes
            If code.ToUpper.Split(" "c).All(Function(w) nameU.Contains(w)) Then Return code
        Next
        Return SymbName
    End Function

    Private Sub CMD_OK_Click(sender As Object, e As EventArgs) Handles CMD_OK.Click
        ' Without a usage on both sides the block would be filled with empty codes. OK closes the dialog only here: a
        ' DialogResult of the button closes it (under Mono) before this handler runs.
        If GDBCodeAUS = "" OrElse GDBCodeZU = "" Then
            MsgBox("Benützungsart AUS und ZU angeben", MsgBoxStyle.Exclamation)
        Else
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub F_BenuetzungsArten_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If pOwnerWindow IsNot Nothing Then pOwnerWindow.Focus()
    End Sub

End Class
