''' <summary>
''' An About box: on load it writes the product name and the support name, telephone and e-mail from
''' RisorseGlobali into four labels, each after its caption, and the suggestions link passes
''' RisorseGlobali.URL_SUGGERIMENTI to Process.Start.
''' </summary>
Public Class frmInfo

    Private Sub frmInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblProdotto.Text = "Facility Tares"
        lblAssistenza.Text = "Assistenza: " & RisorseGlobali.NOME_ASSISTENZA
        lblTelefono.Text = "Telefono: " & RisorseGlobali.TELEFONO_ASSISTENZA
        lblMail.Text = "E-mail: " & RisorseGlobali.MAIL_ASSISTENZA
    End Sub

    Private Sub lnkSuggerimenti_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSuggerimenti.LinkClicked
        Process.Start(RisorseGlobali.URL_SUGGERIMENTI)
    End Sub

End Class
