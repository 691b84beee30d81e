<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInfoVersione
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
        Me.lblRelease = New System.Windows.Forms.Label
        Me.lblVersione = New System.Windows.Forms.Label
        Me.lblBuild = New System.Windows.Forms.Label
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
        'lblRelease
        '
        Me.lblRelease.Location = New System.Drawing.Point(12, 41)
        Me.lblRelease.Name = "lblRelease"
        Me.lblRelease.Size = New System.Drawing.Size(360, 20)
        '
        'lblVersione
        '
        Me.lblVersione.Location = New System.Drawing.Point(12, 67)
        Me.lblVersione.Name = "lblVersione"
        Me.lblVersione.Size = New System.Drawing.Size(360, 20)
        '
        'lblBuild
        '
        Me.lblBuild.Location = New System.Drawing.Point(12, 93)
        Me.lblBuild.Name = "lblBuild"
        Me.lblBuild.Size = New System.Drawing.Size(360, 20)
        '
        'btnChiudi
        '
        Me.btnChiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnChiudi.Location = New System.Drawing.Point(287, 120)
        Me.btnChiudi.Name = "btnChiudi"
        Me.btnChiudi.Size = New System.Drawing.Size(85, 25)
        Me.btnChiudi.Text = "CHIUDI"
        '
        'frmInfoVersione
        '
        Me.CancelButton = Me.btnChiudi
        Me.ClientSize = New System.Drawing.Size(384, 160)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblProdotto, Me.lblRelease, Me.lblVersione, Me.lblBuild, Me.btnChiudi})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = My.Resources.TaresIcona
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInfoVersione"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Info sulla versione"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblProdotto As System.Windows.Forms.Label
    Friend WithEvents lblRelease As System.Windows.Forms.Label
    Friend WithEvents lblVersione As System.Windows.Forms.Label
    Friend WithEvents lblBuild As System.Windows.Forms.Label
    Friend WithEvents btnChiudi As System.Windows.Forms.Button
End Class
