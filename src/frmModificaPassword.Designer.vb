<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmModificaPassword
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtPasswordAttuale = New System.Windows.Forms.TextBox
        Me.txtNuovaPassword = New System.Windows.Forms.TextBox
        Me.txtConfermaPassword = New System.Windows.Forms.TextBox
        Me.btnConferma = New System.Windows.Forms.Button
        Me.btnAnnulla = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Size = New System.Drawing.Size(140, 20)
        Me.Label1.Text = "Password attuale:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 45)
        Me.Label2.Size = New System.Drawing.Size(140, 20)
        Me.Label2.Text = "Nuova password:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 75)
        Me.Label3.Size = New System.Drawing.Size(140, 20)
        Me.Label3.Text = "Conferma password:"
        '
        'txtPasswordAttuale
        '
        Me.txtPasswordAttuale.Location = New System.Drawing.Point(160, 12)
        Me.txtPasswordAttuale.Name = "txtPasswordAttuale"
        Me.txtPasswordAttuale.Size = New System.Drawing.Size(180, 20)
        Me.txtPasswordAttuale.UseSystemPasswordChar = True
        '
        'txtNuovaPassword
        '
        Me.txtNuovaPassword.Location = New System.Drawing.Point(160, 42)
        Me.txtNuovaPassword.Name = "txtNuovaPassword"
        Me.txtNuovaPassword.Size = New System.Drawing.Size(180, 20)
        Me.txtNuovaPassword.UseSystemPasswordChar = True
        '
        'txtConfermaPassword
        '
        Me.txtConfermaPassword.Location = New System.Drawing.Point(160, 72)
        Me.txtConfermaPassword.Name = "txtConfermaPassword"
        Me.txtConfermaPassword.Size = New System.Drawing.Size(180, 20)
        Me.txtConfermaPassword.UseSystemPasswordChar = True
        '
        'btnConferma
        '
        Me.btnConferma.Location = New System.Drawing.Point(160, 108)
        Me.btnConferma.Name = "btnConferma"
        Me.btnConferma.Size = New System.Drawing.Size(85, 25)
        Me.btnConferma.Text = "CONFERMA"
        '
        'btnAnnulla
        '
        Me.btnAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAnnulla.Location = New System.Drawing.Point(255, 108)
        Me.btnAnnulla.Name = "btnAnnulla"
        Me.btnAnnulla.Size = New System.Drawing.Size(85, 25)
        Me.btnAnnulla.Text = "ANNULLA"
        '
        'frmModificaPassword
        '
        Me.AcceptButton = Me.btnConferma
        Me.CancelButton = Me.btnAnnulla
        Me.ClientSize = New System.Drawing.Size(356, 146)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.Label2, Me.Label3, Me.txtPasswordAttuale, Me.txtNuovaPassword, Me.txtConfermaPassword, Me.btnConferma, Me.btnAnnulla})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = My.Resources.TaresIcona
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmModificaPassword"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Cambio Password"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPasswordAttuale As System.Windows.Forms.TextBox
    Friend WithEvents txtNuovaPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtConfermaPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnConferma As System.Windows.Forms.Button
    Friend WithEvents btnAnnulla As System.Windows.Forms.Button
End Class
