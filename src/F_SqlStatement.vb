''' <summary>
''' SQL-Statement bearbeiten (Benutzer-Statement, Standard, Hilfetext) und gegen die Valis-Datenbank
''' ausführen; das Ergebnis steht in der Tabelle. OK übernimmt das bearbeitete Statement.
''' </summary>
Public Class F_SqlStatement

    ''' <summary>
    ''' Never Nothing, because the setter turns Nothing into "". The Default button is enabled only
    ''' while this holds text.
    ''' </summary>
    Private pSqlDefault As String = ""

    Public Property SQLStatementUser As String
        Get
            Return TXT_SqlStatement.Text
        End Get
        Set(value As String)
            TXT_SqlStatement.Text = value
        End Set
    End Property

    Public Property SQLStatementDefault As String
        Get
            Return pSqlDefault
        End Get
        Set(value As String)
            pSqlDefault = If(value, "")
            CMD_Default.Enabled = pSqlDefault <> ""
        End Set
    End Property

    Public Property SQLStatementHelpText As String
        Get
            Return LBL_HelpText.Text
        End Get
        Set(value As String)
            LBL_HelpText.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Führt das Statement aus und zeigt das Ergebnis (oder den Fehler). Gibt die Zeilenzahl zurück, -1 bei Fehler.
    ''' </summary>
    Public Function SqlExecute() As Integer
        Dim rowCount As Integer = -1
        ' The old result is cleared before any early return, so an empty or failed run leaves an
        ' empty grid.
        DGV_Result.DataSource = Nothing
        If String.IsNullOrWhiteSpace(SQLStatementUser) Then
            LBL_Status.Text = "Kein SQL-Statement."
            ' Still -1 here. It becomes a row count only when getData returns a table.
            Return rowCount
        End If
        ' Marks the last message ID before running. Only messages added after it are shown
        ' afterwards: with 40 here and 42 after the run, the list is shown from ID 40.
        Dim lastMsg As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        Me.Cursor = Cursors.WaitCursor
        Try
            ' neue Kommando-ID, damit nicht das zwischengespeicherte Ergebnis einer früheren Ausführung kommt
            HMapValis.VApplication.createValisCommandID()
            Dim tb As DataTable = ValisDbConnect.getData(SQLStatementUser, False, True, "SQL_RESULT", False, False, True)
            If tb IsNot Nothing Then
                DGV_Result.DataSource = tb
                rowCount = tb.Rows.Count
                LBL_Status.Text = rowCount.ToString & " Datensätze"
            Else
                LBL_Status.Text = "Fehler bei der Ausführung (siehe Meldungen)."
            End If
        Finally
            ' The cursor is reset even when getData throws. Such an exception leaves the function,
            ' so the message check below does not run.
            Me.Cursor = Cursors.Default
        End Try
        If lastMsg < TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All) Then
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(lastMsg, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, True, False, False)
        End If
        Return rowCount
    End Function

    Private Sub CMD_Execute_Click(sender As Object, e As EventArgs) Handles CMD_Execute.Click
        SqlExecute()
    End Sub

    Private Sub CMD_Default_Click(sender As Object, e As EventArgs) Handles CMD_Default.Click
        ' Replaces the edited text, so the user's changes are lost.
        SQLStatementUser = pSqlDefault
    End Sub

    ''' <summary>
    ''' When opened modeless, OK's DialogResult is cleared and Cancel is hidden. CMD_OK_Click then
    ''' closes the form itself.
    ''' </summary>
    Private Sub F_SqlStatement_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Nicht-modal geöffnet (Datenanzeige): OK schließt nur
        If Not Me.Modal Then CMD_OK.DialogResult = DialogResult.None : CMD_Cancel.Visible = False
        CMD_Default.Enabled = pSqlDefault <> ""
    End Sub

    Private Sub CMD_OK_Click(sender As Object, e As EventArgs) Handles CMD_OK.Click
        ' In the modal case the button's DialogResult already closes the dialog, so only the
        ' modeless form needs Close.
        If Not Me.Modal Then Me.Close()
    End Sub

End Class
