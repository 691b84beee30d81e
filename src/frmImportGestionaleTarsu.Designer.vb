<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportGestionaleTarsu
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

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'E' possibile modificarla utilizzando Progettazione Windows Form.  
    'Non modificarla utilizzando l'editor del codice. 
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnSfogliaTARSUDenunce = New System.Windows.Forms.Button()
        Me.txtPathTARSUDenunce = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnSfogliaTARSUOggetti = New System.Windows.Forms.Button()
        Me.txtPathTARSUOggetti = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnSfogliaTARSUContribuenti = New System.Windows.Forms.Button()
        Me.txtPathTARSUContribuenti = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblMessaggioImport = New System.Windows.Forms.Label()
        Me.pbarImport = New System.Windows.Forms.ProgressBar()
        Me.btnAvviaImport = New System.Windows.Forms.Button()
        Me.btnAnnullaImport = New System.Windows.Forms.Button()
        Me.bckImport = New System.ComponentModel.BackgroundWorker()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnSalvaIn = New System.Windows.Forms.Button()
        Me.txtFileLog = New System.Windows.Forms.TextBox()
        Me.txtSeparatoreCampi = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.DarkBlue
        Me.Label3.Location = New System.Drawing.Point(11, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(135, 14)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = "TABELLA DENUNCE"
        '
        'btnSfogliaTARSUDenunce
        '
        Me.btnSfogliaTARSUDenunce.Location = New System.Drawing.Point(723, 79)
        Me.btnSfogliaTARSUDenunce.Name = "btnSfogliaTARSUDenunce"
        Me.btnSfogliaTARSUDenunce.Size = New System.Drawing.Size(75, 23)
        Me.btnSfogliaTARSUDenunce.TabIndex = 21
        Me.btnSfogliaTARSUDenunce.Text = "Sfoglia..."
        Me.btnSfogliaTARSUDenunce.UseVisualStyleBackColor = True
        '
        'txtPathTARSUDenunce
        '
        Me.txtPathTARSUDenunce.Location = New System.Drawing.Point(14, 82)
        Me.txtPathTARSUDenunce.Name = "txtPathTARSUDenunce"
        Me.txtPathTARSUDenunce.ReadOnly = True
        Me.txtPathTARSUDenunce.Size = New System.Drawing.Size(703, 20)
        Me.txtPathTARSUDenunce.TabIndex = 20
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.DarkBlue
        Me.Label1.Location = New System.Drawing.Point(11, 129)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(131, 14)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "TABELLA OGGETTI"
        '
        'btnSfogliaTARSUOggetti
        '
        Me.btnSfogliaTARSUOggetti.Location = New System.Drawing.Point(723, 142)
        Me.btnSfogliaTARSUOggetti.Name = "btnSfogliaTARSUOggetti"
        Me.btnSfogliaTARSUOggetti.Size = New System.Drawing.Size(75, 23)
        Me.btnSfogliaTARSUOggetti.TabIndex = 24
        Me.btnSfogliaTARSUOggetti.Text = "Sfoglia..."
        Me.btnSfogliaTARSUOggetti.UseVisualStyleBackColor = True
        '
        'txtPathTARSUOggetti
        '
        Me.txtPathTARSUOggetti.Location = New System.Drawing.Point(14, 145)
        Me.txtPathTARSUOggetti.Name = "txtPathTARSUOggetti"
        Me.txtPathTARSUOggetti.ReadOnly = True
        Me.txtPathTARSUOggetti.Size = New System.Drawing.Size(703, 20)
        Me.txtPathTARSUOggetti.TabIndex = 23
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.DarkBlue
        Me.Label4.Location = New System.Drawing.Point(11, 193)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(174, 14)
        Me.Label4.TabIndex = 31
        Me.Label4.Text = "TABELLA CONTRIBUENTI"
        '
        'btnSfogliaTARSUContribuenti
        '
        Me.btnSfogliaTARSUContribuenti.Location = New System.Drawing.Point(723, 206)
        Me.btnSfogliaTARSUContribuenti.Name = "btnSfogliaTARSUContribuenti"
        Me.btnSfogliaTARSUContribuenti.Size = New System.Drawing.Size(75, 23)
        Me.btnSfogliaTARSUContribuenti.TabIndex = 30
        Me.btnSfogliaTARSUContribuenti.Text = "Sfoglia..."
        Me.btnSfogliaTARSUContribuenti.UseVisualStyleBackColor = True
        '
        'txtPathTARSUContribuenti
        '
        Me.txtPathTARSUContribuenti.Location = New System.Drawing.Point(14, 209)
        Me.txtPathTARSUContribuenti.Name = "txtPathTARSUContribuenti"
        Me.txtPathTARSUContribuenti.ReadOnly = True
        Me.txtPathTARSUContribuenti.Size = New System.Drawing.Size(703, 20)
        Me.txtPathTARSUContribuenti.TabIndex = 29
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.DarkBlue
        Me.Label5.Location = New System.Drawing.Point(12, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(494, 29)
        Me.Label5.TabIndex = 32
        Me.Label5.Text = "IMPORTA DATI GESTIONALE TARSU"
        '
        'lblMessaggioImport
        '
        Me.lblMessaggioImport.AutoSize = True
        Me.lblMessaggioImport.Location = New System.Drawing.Point(11, 357)
        Me.lblMessaggioImport.Name = "lblMessaggioImport"
        Me.lblMessaggioImport.Size = New System.Drawing.Size(38, 13)
        Me.lblMessaggioImport.TabIndex = 116
        Me.lblMessaggioImport.Text = "Pronto"
        '
        'pbarImport
        '
        Me.pbarImport.Location = New System.Drawing.Point(14, 373)
        Me.pbarImport.Name = "pbarImport"
        Me.pbarImport.Size = New System.Drawing.Size(784, 23)
        Me.pbarImport.TabIndex = 115
        '
        'btnAvviaImport
        '
        Me.btnAvviaImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAvviaImport.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAvviaImport.Location = New System.Drawing.Point(253, 312)
        Me.btnAvviaImport.Name = "btnAvviaImport"
        Me.btnAvviaImport.Size = New System.Drawing.Size(302, 55)
        Me.btnAvviaImport.TabIndex = 114
        Me.btnAvviaImport.Text = "AVVIA IMPORTAZIONE"
        Me.btnAvviaImport.UseVisualStyleBackColor = True
        '
        'btnAnnullaImport
        '
        Me.btnAnnullaImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAnnullaImport.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAnnullaImport.ForeColor = System.Drawing.Color.Red
        Me.btnAnnullaImport.Location = New System.Drawing.Point(253, 312)
        Me.btnAnnullaImport.Name = "btnAnnullaImport"
        Me.btnAnnullaImport.Size = New System.Drawing.Size(302, 55)
        Me.btnAnnullaImport.TabIndex = 117
        Me.btnAnnullaImport.Text = "ANNULLA SINCRONIZZAZIONE"
        Me.btnAnnullaImport.UseVisualStyleBackColor = True
        '
        'bckImport
        '
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Red
        Me.Label6.Location = New System.Drawing.Point(11, 270)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(126, 14)
        Me.Label6.TabIndex = 123
        Me.Label6.Text = "FILE LOG ERRORI"
        '
        'btnSalvaIn
        '
        Me.btnSalvaIn.Location = New System.Drawing.Point(725, 284)
        Me.btnSalvaIn.Name = "btnSalvaIn"
        Me.btnSalvaIn.Size = New System.Drawing.Size(75, 23)
        Me.btnSalvaIn.TabIndex = 122
        Me.btnSalvaIn.Text = "Salva in..."
        Me.btnSalvaIn.UseVisualStyleBackColor = True
        '
        'txtFileLog
        '
        Me.txtFileLog.Location = New System.Drawing.Point(14, 286)
        Me.txtFileLog.Name = "txtFileLog"
        Me.txtFileLog.ReadOnly = True
        Me.txtFileLog.Size = New System.Drawing.Size(703, 20)
        Me.txtFileLog.TabIndex = 121
        '
        'txtSeparatoreCampi
        '
        Me.txtSeparatoreCampi.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSeparatoreCampi.Location = New System.Drawing.Point(12, 323)
        Me.txtSeparatoreCampi.Name = "txtSeparatoreCampi"
        Me.txtSeparatoreCampi.Size = New System.Drawing.Size(65, 29)
        Me.txtSeparatoreCampi.TabIndex = 124
        Me.txtSeparatoreCampi.Text = ";"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.DarkBlue
        Me.Label2.Location = New System.Drawing.Point(11, 306)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(144, 14)
        Me.Label2.TabIndex = 125
        Me.Label2.Text = "SEPARATORE CAMPI"
        '
        'frmEnterpriseTarsuImporta
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(808, 408)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtSeparatoreCampi)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnSalvaIn)
        Me.Controls.Add(Me.txtFileLog)
        Me.Controls.Add(Me.lblMessaggioImport)
        Me.Controls.Add(Me.pbarImport)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnSfogliaTARSUContribuenti)
        Me.Controls.Add(Me.txtPathTARSUContribuenti)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSfogliaTARSUOggetti)
        Me.Controls.Add(Me.txtPathTARSUOggetti)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnSfogliaTARSUDenunce)
        Me.Controls.Add(Me.txtPathTARSUDenunce)
        Me.Controls.Add(Me.btnAvviaImport)
        Me.Controls.Add(Me.btnAnnullaImport)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmEnterpriseTarsuImporta"
        Me.Icon = Global.Tares.My.Resources.Resources.TaresIcona
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Importa dati gestionale TARSU"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnSfogliaTARSUDenunce As System.Windows.Forms.Button
    Friend WithEvents txtPathTARSUDenunce As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSfogliaTARSUOggetti As System.Windows.Forms.Button
    Friend WithEvents txtPathTARSUOggetti As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnSfogliaTARSUContribuenti As System.Windows.Forms.Button
    Friend WithEvents txtPathTARSUContribuenti As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblMessaggioImport As System.Windows.Forms.Label
    Friend WithEvents pbarImport As System.Windows.Forms.ProgressBar
    Friend WithEvents btnAvviaImport As System.Windows.Forms.Button
    Friend WithEvents btnAnnullaImport As System.Windows.Forms.Button
    Friend WithEvents bckImport As System.ComponentModel.BackgroundWorker
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnSalvaIn As System.Windows.Forms.Button
    Friend WithEvents txtFileLog As System.Windows.Forms.TextBox
    Friend WithEvents txtSeparatoreCampi As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
