''' <summary>
''' A password-change dialog whose confirm button passes the three trimmed boxes to
''' ModificaPassword. An empty result means the change went through and the form closes. Any other
''' result is the reason, shown as a warning, and the form stays open for another try.
''' </summary>
Public Class frmModificaPassword

    Private Sub btnConferma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConferma.Click
        Dim esito As String = ModificaPassword(txtPasswordAttuale.Text.Trim, txtNuovaPassword.Text.Trim, txtConfermaPassword.Text.Trim)
        If esito = "" Then
            MessageBox.Show("La password è stata modificata.", "Cambio Password", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
        Else
            MessageBox.Show(esito, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Changes the signed-in user's password; returns "" when done, otherwise why nothing changed.
    ''' </summary>
    Public Function ModificaPassword(ByVal attuale As String, ByVal nuova As String, ByVal conferma As String) As String
        If nuova <> conferma Then Return "La nuova password e la conferma non coincidono."
        If Not ControllaUsername(Sicurezza.Username, attuale) Then Return "La password attuale non è corretta."
        ' Sicurezza.Password is set only after CambiaPassword returns, so if that call throws, the
        ' stored password stays the old one and the exception leaves btnConferma_Click unhandled.
        CambiaPassword(Sicurezza.Username, attuale, nuova)
        Sicurezza.Password = nuova
        Return ""
    End Function

End Class
