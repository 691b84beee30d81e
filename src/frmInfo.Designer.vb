<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInfo
    Inherits Tares.TaresForm

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblProdotto = New System.Windows.Forms.Label
        Me.lblAssistenza = New System.Windows.Forms.Label
        Me.lblTelefono = New System.Windows.Forms.Label
        Me.lblMail = New System.Windows.Forms.Label
        Me.lnkSuggerimenti = New System.Windows.Forms.LinkLabel
        Me.btnChiudi = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblProdotto
        '
        Me.lblProdotto.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblProdotto.Location = New System.Drawing.Point(12, 15)
        Me.lblProdotto.Name = "lblProdotto"
        Me.lblProdotto.Size = New System.Drawing.Size(360, 20)
        '
        'lblAssistenza
        '
        Me.lblAssistenza.Location = New System.Drawing.Point(12, 41)
        Me.lblAssistenza.Name = "lblAssistenza"
        Me.lblAssistenza.Size = New System.Drawing.Size(360, 20)
        '
        'lblTelefono
        '
        Me.lblTelefono.Location = New System.Drawing.Point(12, 67)
        Me.lblTelefono.Name = "lblTelefono"
        Me.lblTelefono.Size = New System.Drawing.Size(360, 20)
        '
        'lblMail
        '
        Me.lblMail.Location = New System.Drawing.Point(12, 93)
        Me.lblMail.Name = "lblMail"
        Me.lblMail.Size = New System.Drawing.Size(360, 20)
        '
        'lnkSuggerimenti
        '
        Me.lnkSuggerimenti.Location = New System.Drawing.Point(12, 119)
        Me.lnkSuggerimenti.Name = "lnkSuggerimenti"
        Me.lnkSuggerimenti.Size = New System.Drawing.Size(360, 20)
        Me.lnkSuggerimenti.Text = "Pagina dei suggerimenti"
        '
        'btnChiudi
        '
        Me.btnChiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnChiudi.Location = New System.Drawing.Point(287, 140)
        Me.btnChiudi.Name = "btnChiudi"
        Me.btnChiudi.Size = New System.Drawing.Size(85, 25)
        Me.btnChiudi.Text = "CHIUDI"
        '
        'frmInfo
        '
        Me.CancelButton = Me.btnChiudi
        Me.ClientSize = New System.Drawing.Size(384, 180)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblProdotto, Me.lblAssistenza, Me.lblTelefono, Me.lblMail, Me.lnkSuggerimenti, Me.btnChiudi})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = My.Resources.TaresIcona
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Informazioni sul programma"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblProdotto As System.Windows.Forms.Label
    Friend WithEvents lblAssistenza As System.Windows.Forms.Label
    Friend WithEvents lblTelefono As System.Windows.Forms.Label
    Friend WithEvents lblMail As System.Windows.Forms.Label
    Friend WithEvents lnkSuggerimenti As System.Windows.Forms.LinkLabel
    Friend WithEvents btnChiudi As System.Windows.Forms.Button
End Class
