<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEsploraGestionaleTarsu
    Inherits Tares.TaresForm

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tabcGestionaleTarsu As System.Windows.Forms.TabControl
    Friend WithEvents tabRicercaIntestatario As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tabImmobile As System.Windows.Forms.TabPage
    Friend WithEvents btnStampaGrigliaIntestatari As System.Windows.Forms.Button
    Friend WithEvents lblRINumeroRisultati As System.Windows.Forms.Label
    Friend WithEvents grdRIIntestatari As System.Windows.Forms.DataGridView
    Friend WithEvents btnRICerca As System.Windows.Forms.Button
    Friend WithEvents btnRISvuotaFiltri As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmbRIFiltroTipoPersona As System.Windows.Forms.ComboBox
    Friend WithEvents txtRIFiltroComuneNascita As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtRIFiltroCodFiscale As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtRIFiltroNome As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtRIFiltroDenominazione As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtRIFiltroPIVA As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtRIFiltroDataNascita As Tares.cntMaskedDateTimePicker
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents lblRINumeroDenunceImmobili As System.Windows.Forms.Label
    Friend WithEvents grdRIDenunceImmobili As System.Windows.Forms.DataGridView
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents pnlCaricamento As System.Windows.Forms.Panel
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtRIFiltroComuneResidenza As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtRIFiltroIndirizzoResidenza As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblRDNumeroIntestatari As System.Windows.Forms.Label
    Friend WithEvents grdRDIntestatari As System.Windows.Forms.DataGridView
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents txtRDFiltroSupDa As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtRDFiltroFoglio As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtRDFiltroNumDichiarazione As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtRDFiltroDataDenuncia As Tares.cntMaskedDateTimePicker
    Friend WithEvents btnStampaGrigliaImmobile As System.Windows.Forms.Button
    Friend WithEvents lblRDNumeroRisultati As System.Windows.Forms.Label
    Friend WithEvents grdRDDenunceImmobili As System.Windows.Forms.DataGridView
    Friend WithEvents btnRDCerca As System.Windows.Forms.Button
    Friend WithEvents btnRDSvuotaFiltri As System.Windows.Forms.Button
    Friend WithEvents txtRDFiltroSezione As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtRDFiltroAnno As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtRDFiltroCivico As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtRDFiltroIndirizzo As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents txtRDDataFineDenuncia As Tares.cntMaskedDateTimePicker
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtRDFiltroSubalterno As System.Windows.Forms.TextBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtRDFiltroNumero As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents txtRDFiltroSupA As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabRIDatiMetrici As System.Windows.Forms.TabPage
    Friend WithEvents tabRICatasto As System.Windows.Forms.TabPage
    Friend WithEvents tabRIDocfa As System.Windows.Forms.TabPage
    Friend WithEvents grdRIDatiMetrici As System.Windows.Forms.DataGridView
    Friend WithEvents grdRICatasto As System.Windows.Forms.DataGridView
    Friend WithEvents grdRIDocfa As System.Windows.Forms.DataGridView
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents tabRDDatiMetrici As System.Windows.Forms.TabPage
    Friend WithEvents grdRDDatiMetrici As System.Windows.Forms.DataGridView
    Friend WithEvents tabRDCatasto As System.Windows.Forms.TabPage
    Friend WithEvents grdRDCatasto As System.Windows.Forms.DataGridView
    Friend WithEvents tabRDDocfa As System.Windows.Forms.TabPage
    Friend WithEvents grdRDDocfa As System.Windows.Forms.DataGridView
    Friend WithEvents lblSincronizzato As System.Windows.Forms.Label
    Friend WithEvents lblNonSincronizzato As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents btnRIApriLeggiTarsu As System.Windows.Forms.Button
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents btnRIApriLeggiCatasto As System.Windows.Forms.Button
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents btnRIApriLeggiDocfa As System.Windows.Forms.Button
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents btnRDApriLeggiTarsu As System.Windows.Forms.Button
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents btnRDApriLeggiCatasto As System.Windows.Forms.Button
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents btnRDApriLeggiDocfa As System.Windows.Forms.Button
    Friend WithEvents PictureBox7 As System.Windows.Forms.PictureBox
    Friend WithEvents ctxMenuSoggetti As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsitmSoggettiApriRicercaIncrociataGepraCF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsitmSoggettiApriRicercaIncrociataGepraPIVA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxMenuImmobiliSoggetti As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsitmImmobiliSoggettiApriRicercaIncrociataGepraCF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsitmImmobiliSoggettiApriRicercaIncrociataGepraPIVA As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents cmbRDIncrocioDocfa As System.Windows.Forms.ComboBox
    Friend WithEvents cmbRDIncrocioCatasto As System.Windows.Forms.ComboBox
    Friend WithEvents cmbRDIncrocioDatiMerici As System.Windows.Forms.ComboBox
    Friend WithEvents cmbRIIncrocioDocfa As System.Windows.Forms.ComboBox
    Friend WithEvents cmbRIIncrocioCatasto As System.Windows.Forms.ComboBox
    Friend WithEvents cmbRIIncrocioDatiMetrici As System.Windows.Forms.ComboBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
End Class
