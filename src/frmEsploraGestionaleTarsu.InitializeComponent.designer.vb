Partial Class frmEsploraGestionaleTarsu
    Inherits TaresForm

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle73 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle82 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle74 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle75 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle76 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle77 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle78 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle79 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle80 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle81 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        DataGridViewCellStyle82 = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEsploraGestionaleTarsu))
        Me.tabcGestionaleTarsu = New System.Windows.Forms.TabControl()
        Me.tabImmobile = New System.Windows.Forms.TabPage()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.tabRDDatiMetrici = New System.Windows.Forms.TabPage()
        Me.btnRDApriLeggiTarsu = New System.Windows.Forms.Button()
        Me.grdRDDatiMetrici = New System.Windows.Forms.DataGridView()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.tabRDCatasto = New System.Windows.Forms.TabPage()
        Me.btnRDApriLeggiCatasto = New System.Windows.Forms.Button()
        Me.grdRDCatasto = New System.Windows.Forms.DataGridView()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.tabRDDocfa = New System.Windows.Forms.TabPage()
        Me.btnRDApriLeggiDocfa = New System.Windows.Forms.Button()
        Me.grdRDDocfa = New System.Windows.Forms.DataGridView()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtRDFiltroSupA = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtRDFiltroSubalterno = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.txtRDFiltroNumero = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.txtRDDataFineDenuncia = New cntMaskedDateTimePicker()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtRDFiltroSupDa = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtRDFiltroFoglio = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtRDFiltroNumDichiarazione = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtRDFiltroDataDenuncia = New cntMaskedDateTimePicker()
        Me.btnStampaGrigliaImmobile = New System.Windows.Forms.Button()
        Me.lblRDNumeroRisultati = New System.Windows.Forms.Label()
        Me.grdRDDenunceImmobili = New System.Windows.Forms.DataGridView()
        Me.btnRDCerca = New System.Windows.Forms.Button()
        Me.btnRDSvuotaFiltri = New System.Windows.Forms.Button()
        Me.txtRDFiltroSezione = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtRDFiltroAnno = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtRDFiltroCivico = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtRDFiltroIndirizzo = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblRDNumeroIntestatari = New System.Windows.Forms.Label()
        Me.grdRDIntestatari = New System.Windows.Forms.DataGridView()
        Me.ctxMenuImmobiliSoggetti = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsitmImmobiliSoggettiApriRicercaIncrociataGepraCF = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsitmImmobiliSoggettiApriRicercaIncrociataGepraPIVA = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.tabRicercaIntestatario = New System.Windows.Forms.TabPage()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tabRIDatiMetrici = New System.Windows.Forms.TabPage()
        Me.grdRIDatiMetrici = New System.Windows.Forms.DataGridView()
        Me.btnRIApriLeggiTarsu = New System.Windows.Forms.Button()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.tabRICatasto = New System.Windows.Forms.TabPage()
        Me.btnRIApriLeggiCatasto = New System.Windows.Forms.Button()
        Me.grdRICatasto = New System.Windows.Forms.DataGridView()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.tabRIDocfa = New System.Windows.Forms.TabPage()
        Me.btnRIApriLeggiDocfa = New System.Windows.Forms.Button()
        Me.grdRIDocfa = New System.Windows.Forms.DataGridView()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtRIFiltroComuneResidenza = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtRIFiltroIndirizzoResidenza = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtRIFiltroPIVA = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtRIFiltroDataNascita = New cntMaskedDateTimePicker()
        Me.btnStampaGrigliaIntestatari = New System.Windows.Forms.Button()
        Me.grdRIIntestatari = New System.Windows.Forms.DataGridView()
        Me.ctxMenuSoggetti = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsitmSoggettiApriRicercaIncrociataGepraCF = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsitmSoggettiApriRicercaIncrociataGepraPIVA = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRICerca = New System.Windows.Forms.Button()
        Me.btnRISvuotaFiltri = New System.Windows.Forms.Button()
        Me.cmbRIFiltroTipoPersona = New System.Windows.Forms.ComboBox()
        Me.txtRIFiltroComuneNascita = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtRIFiltroCodFiscale = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtRIFiltroNome = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtRIFiltroDenominazione = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblRINumeroRisultati = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.lblRINumeroDenunceImmobili = New System.Windows.Forms.Label()
        Me.grdRIDenunceImmobili = New System.Windows.Forms.DataGridView()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.pnlCaricamento = New System.Windows.Forms.Panel()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblSincronizzato = New System.Windows.Forms.Label()
        Me.lblNonSincronizzato = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cmbRDIncrocioDatiMerici = New System.Windows.Forms.ComboBox()
        Me.cmbRDIncrocioCatasto = New System.Windows.Forms.ComboBox()
        Me.cmbRDIncrocioDocfa = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.cmbRIIncrocioDocfa = New System.Windows.Forms.ComboBox()
        Me.cmbRIIncrocioCatasto = New System.Windows.Forms.ComboBox()
        Me.cmbRIIncrocioDatiMetrici = New System.Windows.Forms.ComboBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.tabcGestionaleTarsu.SuspendLayout()
        Me.tabImmobile.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.tabRDDatiMetrici.SuspendLayout()
        CType(Me.grdRDDatiMetrici, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabRDCatasto.SuspendLayout()
        CType(Me.grdRDCatasto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabRDDocfa.SuspendLayout()
        CType(Me.grdRDDocfa, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.grdRDDenunceImmobili, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.grdRDIntestatari, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctxMenuImmobiliSoggetti.SuspendLayout()
        Me.tabRicercaIntestatario.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tabRIDatiMetrici.SuspendLayout()
        CType(Me.grdRIDatiMetrici, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabRICatasto.SuspendLayout()
        CType(Me.grdRICatasto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabRIDocfa.SuspendLayout()
        CType(Me.grdRIDocfa, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.grdRIIntestatari, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctxMenuSoggetti.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.grdRIDenunceImmobili, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCaricamento.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tabcGestionaleTarsu
        '
        Me.tabcGestionaleTarsu.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabcGestionaleTarsu.Controls.Add(Me.tabImmobile)
        Me.tabcGestionaleTarsu.Controls.Add(Me.tabRicercaIntestatario)
        Me.tabcGestionaleTarsu.Location = New System.Drawing.Point(4, 3)
        Me.tabcGestionaleTarsu.Name = "tabcGestionaleTarsu"
        Me.tabcGestionaleTarsu.SelectedIndex = 0
        Me.tabcGestionaleTarsu.Size = New System.Drawing.Size(976, 656)
        Me.tabcGestionaleTarsu.TabIndex = 0
        '
        'tabImmobile
        '
        Me.tabImmobile.Controls.Add(Me.TabControl2)
        Me.tabImmobile.Controls.Add(Me.Panel2)
        Me.tabImmobile.Controls.Add(Me.GroupBox1)
        Me.tabImmobile.Location = New System.Drawing.Point(4, 22)
        Me.tabImmobile.Name = "tabImmobile"
        Me.tabImmobile.Padding = New System.Windows.Forms.Padding(3)
        Me.tabImmobile.Size = New System.Drawing.Size(968, 630)
        Me.tabImmobile.TabIndex = 1
        Me.tabImmobile.Text = "Ricerca immobile                                   "
        Me.tabImmobile.UseVisualStyleBackColor = True
        '
        'TabControl2
        '
        Me.TabControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl2.Controls.Add(Me.tabRDDatiMetrici)
        Me.TabControl2.Controls.Add(Me.tabRDCatasto)
        Me.TabControl2.Controls.Add(Me.tabRDDocfa)
        Me.TabControl2.Location = New System.Drawing.Point(4, 465)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(961, 163)
        Me.TabControl2.TabIndex = 16
        '
        'tabRDDatiMetrici
        '
        Me.tabRDDatiMetrici.Controls.Add(Me.btnRDApriLeggiTarsu)
        Me.tabRDDatiMetrici.Controls.Add(Me.grdRDDatiMetrici)
        Me.tabRDDatiMetrici.Controls.Add(Me.PictureBox5)
        Me.tabRDDatiMetrici.Location = New System.Drawing.Point(4, 22)
        Me.tabRDDatiMetrici.Name = "tabRDDatiMetrici"
        Me.tabRDDatiMetrici.Padding = New System.Windows.Forms.Padding(3)
        Me.tabRDDatiMetrici.Size = New System.Drawing.Size(953, 137)
        Me.tabRDDatiMetrici.TabIndex = 0
        Me.tabRDDatiMetrici.Text = "DATI METRICI"
        Me.tabRDDatiMetrici.UseVisualStyleBackColor = True
        '
        'btnRDApriLeggiTarsu
        '
        Me.btnRDApriLeggiTarsu.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnRDApriLeggiTarsu.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRDApriLeggiTarsu.Location = New System.Drawing.Point(423, 118)
        Me.btnRDApriLeggiTarsu.Name = "btnRDApriLeggiTarsu"
        Me.btnRDApriLeggiTarsu.Size = New System.Drawing.Size(133, 20)
        Me.btnRDApriLeggiTarsu.TabIndex = 35
        Me.btnRDApriLeggiTarsu.Text = "APRI LEGGI TARSU"
        Me.btnRDApriLeggiTarsu.UseVisualStyleBackColor = True
        '
        'grdRDDatiMetrici
        '
        Me.grdRDDatiMetrici.AllowUserToAddRows = False
        Me.grdRDDatiMetrici.AllowUserToDeleteRows = False
        Me.grdRDDatiMetrici.AllowUserToResizeRows = False
        DataGridViewCellStyle73.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.grdRDDatiMetrici.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle73
        Me.grdRDDatiMetrici.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdRDDatiMetrici.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdRDDatiMetrici.Location = New System.Drawing.Point(5, 6)
        Me.grdRDDatiMetrici.MultiSelect = False
        Me.grdRDDatiMetrici.Name = "grdRDDatiMetrici"
        Me.grdRDDatiMetrici.ReadOnly = True
        Me.grdRDDatiMetrici.RowHeadersVisible = False
        Me.grdRDDatiMetrici.RowTemplate.Height = 16
        Me.grdRDDatiMetrici.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdRDDatiMetrici.Size = New System.Drawing.Size(942, 112)
        Me.grdRDDatiMetrici.TabIndex = 31
        '
        'PictureBox5
        '
        Me.PictureBox5.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.PictureBox5.BackgroundImage = Global.Tares.My.Resources.Resources.Tarsu
        Me.PictureBox5.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox5.Location = New System.Drawing.Point(396, 117)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(33, 21)
        Me.PictureBox5.TabIndex = 34
        Me.PictureBox5.TabStop = False
        '
        'tabRDCatasto
        '
        Me.tabRDCatasto.Controls.Add(Me.btnRDApriLeggiCatasto)
        Me.tabRDCatasto.Controls.Add(Me.grdRDCatasto)
        Me.tabRDCatasto.Controls.Add(Me.PictureBox6)
        Me.tabRDCatasto.Location = New System.Drawing.Point(4, 22)
        Me.tabRDCatasto.Name = "tabRDCatasto"
        Me.tabRDCatasto.Padding = New System.Windows.Forms.Padding(3)
        Me.tabRDCatasto.Size = New System.Drawing.Size(953, 137)
        Me.tabRDCatasto.TabIndex = 1
        Me.tabRDCatasto.Text = "CATASTO"
        Me.tabRDCatasto.UseVisualStyleBackColor = True
        '
        'btnRDApriLeggiCatasto
        '
        Me.btnRDApriLeggiCatasto.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnRDApriLeggiCatasto.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRDApriLeggiCatasto.Location = New System.Drawing.Point(415, 118)
        Me.btnRDApriLeggiCatasto.Name = "btnRDApriLeggiCatasto"
        Me.btnRDApriLeggiCatasto.Size = New System.Drawing.Size(150, 20)
        Me.btnRDApriLeggiCatasto.TabIndex = 37
        Me.btnRDApriLeggiCatasto.Text = "APRI LEGGI CATASTO"
        Me.btnRDApriLeggiCatasto.UseVisualStyleBackColor = True
        '
        'grdRDCatasto
        '
        Me.grdRDCatasto.AllowUserToAddRows = False
        Me.grdRDCatasto.AllowUserToDeleteRows = False
        Me.grdRDCatasto.AllowUserToResizeRows = False
        DataGridViewCellStyle74.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.grdRDCatasto.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle74
        Me.grdRDCatasto.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdRDCatasto.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdRDCatasto.Location = New System.Drawing.Point(5, 6)
        Me.grdRDCatasto.MultiSelect = False
        Me.grdRDCatasto.Name = "grdRDCatasto"
        Me.grdRDCatasto.ReadOnly = True
        Me.grdRDCatasto.RowHeadersVisible = False
        Me.grdRDCatasto.RowTemplate.Height = 16
        Me.grdRDCatasto.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdRDCatasto.Size = New System.Drawing.Size(942, 112)
        Me.grdRDCatasto.TabIndex = 32
        '
        'PictureBox6
        '
        Me.PictureBox6.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.PictureBox6.BackgroundImage = Global.Tares.My.Resources.Resources.catasto
        Me.PictureBox6.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox6.Location = New System.Drawing.Point(388, 117)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(33, 21)
        Me.PictureBox6.TabIndex = 36
        Me.PictureBox6.TabStop = False
        '
        'tabRDDocfa
        '
        Me.tabRDDocfa.Controls.Add(Me.btnRDApriLeggiDocfa)
        Me.tabRDDocfa.Controls.Add(Me.grdRDDocfa)
        Me.tabRDDocfa.Controls.Add(Me.PictureBox7)
        Me.tabRDDocfa.Location = New System.Drawing.Point(4, 22)
        Me.tabRDDocfa.Name = "tabRDDocfa"
        Me.tabRDDocfa.Size = New System.Drawing.Size(953, 137)
        Me.tabRDDocfa.TabIndex = 2
        Me.tabRDDocfa.Text = "DOCFA"
        Me.tabRDDocfa.UseVisualStyleBackColor = True
        '
        'btnRDApriLeggiDocfa
        '
        Me.btnRDApriLeggiDocfa.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnRDApriLeggiDocfa.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRDApriLeggiDocfa.Location = New System.Drawing.Point(415, 118)
        Me.btnRDApriLeggiDocfa.Name = "btnRDApriLeggiDocfa"
        Me.btnRDApriLeggiDocfa.Size = New System.Drawing.Size(150, 20)
        Me.btnRDApriLeggiDocfa.TabIndex = 39
        Me.btnRDApriLeggiDocfa.Text = "APRI LEGGI DOCFA"
        Me.btnRDApriLeggiDocfa.UseVisualStyleBackColor = True
        '
        'grdRDDocfa
        '
        Me.grdRDDocfa.AllowUserToAddRows = False
        Me.grdRDDocfa.AllowUserToDeleteRows = False
        Me.grdRDDocfa.AllowUserToResizeRows = False
        DataGridViewCellStyle75.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.grdRDDocfa.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle75
        Me.grdRDDocfa.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdRDDocfa.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdRDDocfa.Location = New System.Drawing.Point(5, 6)
        Me.grdRDDocfa.MultiSelect = False
        Me.grdRDDocfa.Name = "grdRDDocfa"
        Me.grdRDDocfa.ReadOnly = True
        Me.grdRDDocfa.RowHeadersVisible = False
        Me.grdRDDocfa.RowTemplate.Height = 16
        Me.grdRDDocfa.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdRDDocfa.Size = New System.Drawing.Size(942, 112)
        Me.grdRDDocfa.TabIndex = 33
        '
        'PictureBox7
        '
        Me.PictureBox7.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.PictureBox7.BackgroundImage = Global.Tares.My.Resources.Resources.docfa
        Me.PictureBox7.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox7.Location = New System.Drawing.Point(388, 117)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(33, 21)
        Me.PictureBox7.TabIndex = 38
        Me.PictureBox7.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.Color.OldLace
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.cmbRDIncrocioDocfa)
        Me.Panel2.Controls.Add(Me.cmbRDIncrocioCatasto)
        Me.Panel2.Controls.Add(Me.cmbRDIncrocioDatiMerici)
        Me.Panel2.Controls.Add(Me.txtRDFiltroSupA)
        Me.Panel2.Controls.Add(Me.Label30)
        Me.Panel2.Controls.Add(Me.txtRDFiltroSubalterno)
        Me.Panel2.Controls.Add(Me.Label27)
        Me.Panel2.Controls.Add(Me.txtRDFiltroNumero)
        Me.Panel2.Controls.Add(Me.Label28)
        Me.Panel2.Controls.Add(Me.txtRDDataFineDenuncia)
        Me.Panel2.Controls.Add(Me.Label17)
        Me.Panel2.Controls.Add(Me.txtRDFiltroSupDa)
        Me.Panel2.Controls.Add(Me.Label14)
        Me.Panel2.Controls.Add(Me.txtRDFiltroFoglio)
        Me.Panel2.Controls.Add(Me.Label15)
        Me.Panel2.Controls.Add(Me.txtRDFiltroNumDichiarazione)
        Me.Panel2.Controls.Add(Me.Label16)
        Me.Panel2.Controls.Add(Me.txtRDFiltroDataDenuncia)
        Me.Panel2.Controls.Add(Me.btnStampaGrigliaImmobile)
        Me.Panel2.Controls.Add(Me.lblRDNumeroRisultati)
        Me.Panel2.Controls.Add(Me.grdRDDenunceImmobili)
        Me.Panel2.Controls.Add(Me.btnRDCerca)
        Me.Panel2.Controls.Add(Me.btnRDSvuotaFiltri)
        Me.Panel2.Controls.Add(Me.txtRDFiltroSezione)
        Me.Panel2.Controls.Add(Me.Label19)
        Me.Panel2.Controls.Add(Me.txtRDFiltroAnno)
        Me.Panel2.Controls.Add(Me.Label20)
        Me.Panel2.Controls.Add(Me.Label21)
        Me.Panel2.Controls.Add(Me.txtRDFiltroCivico)
        Me.Panel2.Controls.Add(Me.Label22)
        Me.Panel2.Controls.Add(Me.txtRDFiltroIndirizzo)
        Me.Panel2.Controls.Add(Me.Label23)
        Me.Panel2.Controls.Add(Me.Label24)
        Me.Panel2.Controls.Add(Me.Label26)
        Me.Panel2.Controls.Add(Me.Label29)
        Me.Panel2.Controls.Add(Me.Label18)
        Me.Panel2.Controls.Add(Me.Label33)
        Me.Panel2.Controls.Add(Me.Label32)
        Me.Panel2.Controls.Add(Me.Label31)
        Me.Panel2.Location = New System.Drawing.Point(5, 6)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(958, 324)
        Me.Panel2.TabIndex = 14
        '
        'txtRDFiltroSupA
        '
        Me.txtRDFiltroSupA.Location = New System.Drawing.Point(480, 72)
        Me.txtRDFiltroSupA.Name = "txtRDFiltroSupA"
        Me.txtRDFiltroSupA.Size = New System.Drawing.Size(69, 20)
        Me.txtRDFiltroSupA.TabIndex = 120
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(465, 78)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(13, 13)
        Me.Label30.TabIndex = 129
        Me.Label30.Text = "a"
        '
        'txtRDFiltroSubalterno
        '
        Me.txtRDFiltroSubalterno.Location = New System.Drawing.Point(279, 72)
        Me.txtRDFiltroSubalterno.Name = "txtRDFiltroSubalterno"
        Me.txtRDFiltroSubalterno.Size = New System.Drawing.Size(69, 20)
        Me.txtRDFiltroSubalterno.TabIndex = 100
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(276, 59)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(68, 13)
        Me.Label27.TabIndex = 124
        Me.Label27.Text = "Subalterno"
        '
        'txtRDFiltroNumero
        '
        Me.txtRDFiltroNumero.Location = New System.Drawing.Point(189, 73)
        Me.txtRDFiltroNumero.Name = "txtRDFiltroNumero"
        Me.txtRDFiltroNumero.Size = New System.Drawing.Size(69, 20)
        Me.txtRDFiltroNumero.TabIndex = 90
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(186, 60)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(50, 13)
        Me.Label28.TabIndex = 123
        Me.Label28.Text = "Numero"
        '
        'txtRDDataFineDenuncia
        '
        Me.txtRDDataFineDenuncia.Location = New System.Drawing.Point(343, 31)
        Me.txtRDDataFineDenuncia.Name = "txtRDDataFineDenuncia"
        Me.txtRDDataFineDenuncia.Size = New System.Drawing.Size(119, 27)
        Me.txtRDDataFineDenuncia.TabIndex = 40
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(346, 20)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(115, 13)
        Me.Label17.TabIndex = 121
        Me.Label17.Text = "Data fine denuncia"
        '
        'txtRDFiltroSupDa
        '
        Me.txtRDFiltroSupDa.Location = New System.Drawing.Point(392, 72)
        Me.txtRDFiltroSupDa.Name = "txtRDFiltroSupDa"
        Me.txtRDFiltroSupDa.Size = New System.Drawing.Size(69, 20)
        Me.txtRDFiltroSupDa.TabIndex = 110
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(372, 60)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(89, 13)
        Me.Label14.TabIndex = 59
        Me.Label14.Text = "Sup.dichiarata"
        '
        'txtRDFiltroFoglio
        '
        Me.txtRDFiltroFoglio.Location = New System.Drawing.Point(93, 72)
        Me.txtRDFiltroFoglio.Name = "txtRDFiltroFoglio"
        Me.txtRDFiltroFoglio.Size = New System.Drawing.Size(69, 20)
        Me.txtRDFiltroFoglio.TabIndex = 80
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(90, 59)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(41, 13)
        Me.Label15.TabIndex = 57
        Me.Label15.Text = "Foglio"
        '
        'txtRDFiltroNumDichiarazione
        '
        Me.txtRDFiltroNumDichiarazione.Location = New System.Drawing.Point(93, 35)
        Me.txtRDFiltroNumDichiarazione.MaxLength = 16
        Me.txtRDFiltroNumDichiarazione.Name = "txtRDFiltroNumDichiarazione"
        Me.txtRDFiltroNumDichiarazione.Size = New System.Drawing.Size(110, 20)
        Me.txtRDFiltroNumDichiarazione.TabIndex = 20
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(90, 19)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(113, 13)
        Me.Label16.TabIndex = 55
        Me.Label16.Text = "Num.Dichiarazione"
        '
        'txtRDFiltroDataDenuncia
        '
        Me.txtRDFiltroDataDenuncia.Location = New System.Drawing.Point(217, 31)
        Me.txtRDFiltroDataDenuncia.Name = "txtRDFiltroDataDenuncia"
        Me.txtRDFiltroDataDenuncia.Size = New System.Drawing.Size(119, 27)
        Me.txtRDFiltroDataDenuncia.TabIndex = 30
        '
        'btnStampaGrigliaImmobile
        '
        Me.btnStampaGrigliaImmobile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStampaGrigliaImmobile.Image = Global.Tares.My.Resources.Resources.Print_32
        Me.btnStampaGrigliaImmobile.Location = New System.Drawing.Point(909, 73)
        Me.btnStampaGrigliaImmobile.Name = "btnStampaGrigliaImmobile"
        Me.btnStampaGrigliaImmobile.Size = New System.Drawing.Size(45, 32)
        Me.btnStampaGrigliaImmobile.TabIndex = 150
        Me.btnStampaGrigliaImmobile.UseVisualStyleBackColor = True
        '
        'lblRDNumeroRisultati
        '
        Me.lblRDNumeroRisultati.AutoSize = True
        Me.lblRDNumeroRisultati.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRDNumeroRisultati.Location = New System.Drawing.Point(81, 96)
        Me.lblRDNumeroRisultati.Name = "lblRDNumeroRisultati"
        Me.lblRDNumeroRisultati.Size = New System.Drawing.Size(131, 13)
        Me.lblRDNumeroRisultati.TabIndex = 49
        Me.lblRDNumeroRisultati.Text = "0 elementi visualizzati"
        '
        'grdRDDenunceImmobili
        '
        Me.grdRDDenunceImmobili.AllowUserToAddRows = False
        Me.grdRDDenunceImmobili.AllowUserToDeleteRows = False
        Me.grdRDDenunceImmobili.AllowUserToResizeRows = False
        DataGridViewCellStyle76.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.grdRDDenunceImmobili.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle76
        Me.grdRDDenunceImmobili.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdRDDenunceImmobili.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdRDDenunceImmobili.Location = New System.Drawing.Point(3, 111)
        Me.grdRDDenunceImmobili.MultiSelect = False
        Me.grdRDDenunceImmobili.Name = "grdRDDenunceImmobili"
        Me.grdRDDenunceImmobili.ReadOnly = True
        Me.grdRDDenunceImmobili.RowHeadersVisible = False
        Me.grdRDDenunceImmobili.RowTemplate.Height = 16
        Me.grdRDDenunceImmobili.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdRDDenunceImmobili.Size = New System.Drawing.Size(951, 204)
        Me.grdRDDenunceImmobili.TabIndex = 200
        '
        'btnRDCerca
        '
        Me.btnRDCerca.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRDCerca.Location = New System.Drawing.Point(815, 33)
        Me.btnRDCerca.Name = "btnRDCerca"
        Me.btnRDCerca.Size = New System.Drawing.Size(100, 35)
        Me.btnRDCerca.TabIndex = 130
        Me.btnRDCerca.Text = "CERCA"
        Me.btnRDCerca.UseVisualStyleBackColor = True
        '
        'btnRDSvuotaFiltri
        '
        Me.btnRDSvuotaFiltri.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnRDSvuotaFiltri.Image = Global.Tares.My.Resources.Resources.erase1
        Me.btnRDSvuotaFiltri.Location = New System.Drawing.Point(914, 33)
        Me.btnRDSvuotaFiltri.Name = "btnRDSvuotaFiltri"
        Me.btnRDSvuotaFiltri.Size = New System.Drawing.Size(40, 35)
        Me.btnRDSvuotaFiltri.TabIndex = 140
        Me.btnRDSvuotaFiltri.UseVisualStyleBackColor = True
        '
        'txtRDFiltroSezione
        '
        Me.txtRDFiltroSezione.Location = New System.Drawing.Point(3, 73)
        Me.txtRDFiltroSezione.Name = "txtRDFiltroSezione"
        Me.txtRDFiltroSezione.Size = New System.Drawing.Size(69, 20)
        Me.txtRDFiltroSezione.TabIndex = 70
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(0, 60)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(52, 13)
        Me.Label19.TabIndex = 41
        Me.Label19.Text = "Sezione"
        '
        'txtRDFiltroAnno
        '
        Me.txtRDFiltroAnno.Location = New System.Drawing.Point(3, 35)
        Me.txtRDFiltroAnno.MaxLength = 4
        Me.txtRDFiltroAnno.Name = "txtRDFiltroAnno"
        Me.txtRDFiltroAnno.Size = New System.Drawing.Size(73, 20)
        Me.txtRDFiltroAnno.TabIndex = 10
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(0, 19)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(36, 13)
        Me.Label20.TabIndex = 39
        Me.Label20.Text = "Anno"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(220, 20)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(90, 13)
        Me.Label21.TabIndex = 38
        Me.Label21.Text = "Data denuncia"
        '
        'txtRDFiltroCivico
        '
        Me.txtRDFiltroCivico.Location = New System.Drawing.Point(759, 35)
        Me.txtRDFiltroCivico.Name = "txtRDFiltroCivico"
        Me.txtRDFiltroCivico.Size = New System.Drawing.Size(50, 20)
        Me.txtRDFiltroCivico.TabIndex = 60
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(756, 19)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(42, 13)
        Me.Label22.TabIndex = 36
        Me.Label22.Text = "Civico"
        '
        'txtRDFiltroIndirizzo
        '
        Me.txtRDFiltroIndirizzo.Location = New System.Drawing.Point(481, 35)
        Me.txtRDFiltroIndirizzo.Name = "txtRDFiltroIndirizzo"
        Me.txtRDFiltroIndirizzo.Size = New System.Drawing.Size(264, 20)
        Me.txtRDFiltroIndirizzo.TabIndex = 50
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(478, 19)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(54, 13)
        Me.Label23.TabIndex = 34
        Me.Label23.Text = "Indirizzo"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.ForeColor = System.Drawing.Color.Red
        Me.Label24.Location = New System.Drawing.Point(0, 3)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(49, 15)
        Me.Label24.TabIndex = 33
        Me.Label24.Text = "FILTRI"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.ForeColor = System.Drawing.Color.Red
        Me.Label26.Location = New System.Drawing.Point(0, 94)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(76, 15)
        Me.Label26.TabIndex = 48
        Me.Label26.Text = "RISULTATI"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(373, 78)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(21, 13)
        Me.Label29.TabIndex = 127
        Me.Label29.Text = "Da"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblRDNumeroIntestatari)
        Me.GroupBox1.Controls.Add(Me.grdRDIntestatari)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 329)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(962, 133)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        '
        'lblRDNumeroIntestatari
        '
        Me.lblRDNumeroIntestatari.AutoSize = True
        Me.lblRDNumeroIntestatari.BackColor = System.Drawing.Color.White
        Me.lblRDNumeroIntestatari.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRDNumeroIntestatari.Location = New System.Drawing.Point(219, 2)
        Me.lblRDNumeroIntestatari.Name = "lblRDNumeroIntestatari"
        Me.lblRDNumeroIntestatari.Size = New System.Drawing.Size(384, 13)
        Me.lblRDNumeroIntestatari.TabIndex = 31
        Me.lblRDNumeroIntestatari.Text = "Doppio click sulla riga della denuncia/immobile per scaricare i dati"
        '
        'grdRDIntestatari
        '
        Me.grdRDIntestatari.AllowUserToAddRows = False
        Me.grdRDIntestatari.AllowUserToDeleteRows = False
        Me.grdRDIntestatari.AllowUserToResizeRows = False
        DataGridViewCellStyle77.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.grdRDIntestatari.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle77
        Me.grdRDIntestatari.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdRDIntestatari.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdRDIntestatari.ContextMenuStrip = Me.ctxMenuImmobiliSoggetti
        Me.grdRDIntestatari.Location = New System.Drawing.Point(3, 19)
        Me.grdRDIntestatari.MultiSelect = False
        Me.grdRDIntestatari.Name = "grdRDIntestatari"
        Me.grdRDIntestatari.ReadOnly = True
        Me.grdRDIntestatari.RowHeadersVisible = False
        Me.grdRDIntestatari.RowTemplate.Height = 16
        Me.grdRDIntestatari.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdRDIntestatari.Size = New System.Drawing.Size(956, 108)
        Me.grdRDIntestatari.TabIndex = 300
        '
        'ctxMenuImmobiliSoggetti
        '
        Me.ctxMenuImmobiliSoggetti.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsitmImmobiliSoggettiApriRicercaIncrociataGepraCF, Me.tsitmImmobiliSoggettiApriRicercaIncrociataGepraPIVA})
        Me.ctxMenuImmobiliSoggetti.Name = "ctxSoggettiMenu"
        Me.ctxMenuImmobiliSoggetti.Size = New System.Drawing.Size(271, 48)
        '
        'tsitmImmobiliSoggettiApriRicercaIncrociataGepraCF
        '
        Me.tsitmImmobiliSoggettiApriRicercaIncrociataGepraCF.Image = Global.Tares.My.Resources.Resources.gallarex
        Me.tsitmImmobiliSoggettiApriRicercaIncrociataGepraCF.Name = "tsitmImmobiliSoggettiApriRicercaIncrociataGepraCF"
        Me.tsitmImmobiliSoggettiApriRicercaIncrociataGepraCF.Size = New System.Drawing.Size(270, 22)
        Me.tsitmImmobiliSoggettiApriRicercaIncrociataGepraCF.Text = "Apri ricerca codice fiscale in GE.DA.T."
        '
        'tsitmImmobiliSoggettiApriRicercaIncrociataGepraPIVA
        '
        Me.tsitmImmobiliSoggettiApriRicercaIncrociataGepraPIVA.Image = Global.Tares.My.Resources.Resources.gallarex
        Me.tsitmImmobiliSoggettiApriRicercaIncrociataGepraPIVA.Name = "tsitmImmobiliSoggettiApriRicercaIncrociataGepraPIVA"
        Me.tsitmImmobiliSoggettiApriRicercaIncrociataGepraPIVA.Size = New System.Drawing.Size(270, 22)
        Me.tsitmImmobiliSoggettiApriRicercaIncrociataGepraPIVA.Text = "Apri ricerca partita IVA in GE.DA.T."
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.White
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.Blue
        Me.Label13.Location = New System.Drawing.Point(6, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(152, 15)
        Me.Label13.TabIndex = 29
        Me.Label13.Text = "ELENCO INTESTATARI"
        '
        'tabRicercaIntestatario
        '
        Me.tabRicercaIntestatario.Controls.Add(Me.TabControl1)
        Me.tabRicercaIntestatario.Controls.Add(Me.Panel1)
        Me.tabRicercaIntestatario.Controls.Add(Me.GroupBox5)
        Me.tabRicercaIntestatario.Location = New System.Drawing.Point(4, 22)
        Me.tabRicercaIntestatario.Name = "tabRicercaIntestatario"
        Me.tabRicercaIntestatario.Padding = New System.Windows.Forms.Padding(3)
        Me.tabRicercaIntestatario.Size = New System.Drawing.Size(968, 630)
        Me.tabRicercaIntestatario.TabIndex = 0
        Me.tabRicercaIntestatario.Text = "Ricerca intestatario                                   "
        Me.tabRicercaIntestatario.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tabRIDatiMetrici)
        Me.TabControl1.Controls.Add(Me.tabRICatasto)
        Me.TabControl1.Controls.Add(Me.tabRIDocfa)
        Me.TabControl1.Location = New System.Drawing.Point(3, 465)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(961, 164)
        Me.TabControl1.TabIndex = 14
        '
        'tabRIDatiMetrici
        '
        Me.tabRIDatiMetrici.Controls.Add(Me.grdRIDatiMetrici)
        Me.tabRIDatiMetrici.Controls.Add(Me.btnRIApriLeggiTarsu)
        Me.tabRIDatiMetrici.Controls.Add(Me.PictureBox2)
        Me.tabRIDatiMetrici.Location = New System.Drawing.Point(4, 22)
        Me.tabRIDatiMetrici.Name = "tabRIDatiMetrici"
        Me.tabRIDatiMetrici.Padding = New System.Windows.Forms.Padding(3)
        Me.tabRIDatiMetrici.Size = New System.Drawing.Size(953, 138)
        Me.tabRIDatiMetrici.TabIndex = 0
        Me.tabRIDatiMetrici.Text = "DATI METRICI"
        Me.tabRIDatiMetrici.UseVisualStyleBackColor = True
        '
        'grdRIDatiMetrici
        '
        Me.grdRIDatiMetrici.AllowUserToAddRows = False
        Me.grdRIDatiMetrici.AllowUserToDeleteRows = False
        Me.grdRIDatiMetrici.AllowUserToResizeRows = False
        DataGridViewCellStyle78.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.grdRIDatiMetrici.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle78
        Me.grdRIDatiMetrici.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdRIDatiMetrici.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdRIDatiMetrici.Location = New System.Drawing.Point(5, 6)
        Me.grdRIDatiMetrici.MultiSelect = False
        Me.grdRIDatiMetrici.Name = "grdRIDatiMetrici"
        Me.grdRIDatiMetrici.ReadOnly = True
        Me.grdRIDatiMetrici.RowHeadersVisible = False
        Me.grdRIDatiMetrici.RowTemplate.Height = 16
        Me.grdRIDatiMetrici.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdRIDatiMetrici.Size = New System.Drawing.Size(942, 113)
        Me.grdRIDatiMetrici.TabIndex = 31
        '
        'btnRIApriLeggiTarsu
        '
        Me.btnRIApriLeggiTarsu.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnRIApriLeggiTarsu.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRIApriLeggiTarsu.Location = New System.Drawing.Point(410, 119)
        Me.btnRIApriLeggiTarsu.Name = "btnRIApriLeggiTarsu"
        Me.btnRIApriLeggiTarsu.Size = New System.Drawing.Size(133, 20)
        Me.btnRIApriLeggiTarsu.TabIndex = 33
        Me.btnRIApriLeggiTarsu.Text = "APRI LEGGI TARSU"
        Me.btnRIApriLeggiTarsu.UseVisualStyleBackColor = True
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.PictureBox2.BackgroundImage = Global.Tares.My.Resources.Resources.Tarsu
        Me.PictureBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox2.Location = New System.Drawing.Point(383, 118)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(33, 21)
        Me.PictureBox2.TabIndex = 32
        Me.PictureBox2.TabStop = False
        '
        'tabRICatasto
        '
        Me.tabRICatasto.Controls.Add(Me.btnRIApriLeggiCatasto)
        Me.tabRICatasto.Controls.Add(Me.grdRICatasto)
        Me.tabRICatasto.Controls.Add(Me.PictureBox3)
        Me.tabRICatasto.Location = New System.Drawing.Point(4, 22)
        Me.tabRICatasto.Name = "tabRICatasto"
        Me.tabRICatasto.Padding = New System.Windows.Forms.Padding(3)
        Me.tabRICatasto.Size = New System.Drawing.Size(953, 138)
        Me.tabRICatasto.TabIndex = 1
        Me.tabRICatasto.Text = "CATASTO"
        Me.tabRICatasto.UseVisualStyleBackColor = True
        '
        'btnRIApriLeggiCatasto
        '
        Me.btnRIApriLeggiCatasto.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnRIApriLeggiCatasto.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRIApriLeggiCatasto.Location = New System.Drawing.Point(415, 119)
        Me.btnRIApriLeggiCatasto.Name = "btnRIApriLeggiCatasto"
        Me.btnRIApriLeggiCatasto.Size = New System.Drawing.Size(150, 20)
        Me.btnRIApriLeggiCatasto.TabIndex = 35
        Me.btnRIApriLeggiCatasto.Text = "APRI LEGGI CATASTO"
        Me.btnRIApriLeggiCatasto.UseVisualStyleBackColor = True
        '
        'grdRICatasto
        '
        Me.grdRICatasto.AllowUserToAddRows = False
        Me.grdRICatasto.AllowUserToDeleteRows = False
        Me.grdRICatasto.AllowUserToResizeRows = False
        DataGridViewCellStyle79.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.grdRICatasto.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle79
        Me.grdRICatasto.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdRICatasto.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdRICatasto.Location = New System.Drawing.Point(5, 6)
        Me.grdRICatasto.MultiSelect = False
        Me.grdRICatasto.Name = "grdRICatasto"
        Me.grdRICatasto.ReadOnly = True
        Me.grdRICatasto.RowHeadersVisible = False
        Me.grdRICatasto.RowTemplate.Height = 16
        Me.grdRICatasto.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdRICatasto.Size = New System.Drawing.Size(942, 113)
        Me.grdRICatasto.TabIndex = 32
        '
        'PictureBox3
        '
        Me.PictureBox3.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.PictureBox3.BackgroundImage = Global.Tares.My.Resources.Resources.catasto
        Me.PictureBox3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox3.Location = New System.Drawing.Point(388, 118)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(33, 21)
        Me.PictureBox3.TabIndex = 34
        Me.PictureBox3.TabStop = False
        '
        'tabRIDocfa
        '
        Me.tabRIDocfa.Controls.Add(Me.btnRIApriLeggiDocfa)
        Me.tabRIDocfa.Controls.Add(Me.grdRIDocfa)
        Me.tabRIDocfa.Controls.Add(Me.PictureBox4)
        Me.tabRIDocfa.Location = New System.Drawing.Point(4, 22)
        Me.tabRIDocfa.Name = "tabRIDocfa"
        Me.tabRIDocfa.Size = New System.Drawing.Size(953, 138)
        Me.tabRIDocfa.TabIndex = 2
        Me.tabRIDocfa.Text = "DOCFA"
        Me.tabRIDocfa.UseVisualStyleBackColor = True
        '
        'btnRIApriLeggiDocfa
        '
        Me.btnRIApriLeggiDocfa.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnRIApriLeggiDocfa.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRIApriLeggiDocfa.Location = New System.Drawing.Point(415, 119)
        Me.btnRIApriLeggiDocfa.Name = "btnRIApriLeggiDocfa"
        Me.btnRIApriLeggiDocfa.Size = New System.Drawing.Size(150, 20)
        Me.btnRIApriLeggiDocfa.TabIndex = 37
        Me.btnRIApriLeggiDocfa.Text = "APRI LEGGI DOCFA"
        Me.btnRIApriLeggiDocfa.UseVisualStyleBackColor = True
        '
        'grdRIDocfa
        '
        Me.grdRIDocfa.AllowUserToAddRows = False
        Me.grdRIDocfa.AllowUserToDeleteRows = False
        Me.grdRIDocfa.AllowUserToResizeRows = False
        DataGridViewCellStyle80.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.grdRIDocfa.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle80
        Me.grdRIDocfa.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdRIDocfa.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdRIDocfa.Location = New System.Drawing.Point(5, 6)
        Me.grdRIDocfa.MultiSelect = False
        Me.grdRIDocfa.Name = "grdRIDocfa"
        Me.grdRIDocfa.ReadOnly = True
        Me.grdRIDocfa.RowHeadersVisible = False
        Me.grdRIDocfa.RowTemplate.Height = 16
        Me.grdRIDocfa.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdRIDocfa.Size = New System.Drawing.Size(942, 113)
        Me.grdRIDocfa.TabIndex = 33
        '
        'PictureBox4
        '
        Me.PictureBox4.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.PictureBox4.BackgroundImage = Global.Tares.My.Resources.Resources.docfa
        Me.PictureBox4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox4.Location = New System.Drawing.Point(388, 118)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(33, 21)
        Me.PictureBox4.TabIndex = 36
        Me.PictureBox4.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.cmbRIIncrocioDocfa)
        Me.Panel1.Controls.Add(Me.cmbRIIncrocioCatasto)
        Me.Panel1.Controls.Add(Me.cmbRIIncrocioDatiMetrici)
        Me.Panel1.Controls.Add(Me.Label34)
        Me.Panel1.Controls.Add(Me.Label35)
        Me.Panel1.Controls.Add(Me.Label36)
        Me.Panel1.Controls.Add(Me.Label37)
        Me.Panel1.Controls.Add(Me.txtRIFiltroComuneResidenza)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.txtRIFiltroIndirizzoResidenza)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.txtRIFiltroPIVA)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.txtRIFiltroDataNascita)
        Me.Panel1.Controls.Add(Me.btnStampaGrigliaIntestatari)
        Me.Panel1.Controls.Add(Me.grdRIIntestatari)
        Me.Panel1.Controls.Add(Me.btnRICerca)
        Me.Panel1.Controls.Add(Me.btnRISvuotaFiltri)
        Me.Panel1.Controls.Add(Me.cmbRIFiltroTipoPersona)
        Me.Panel1.Controls.Add(Me.txtRIFiltroComuneNascita)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.txtRIFiltroCodFiscale)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.txtRIFiltroNome)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.txtRIFiltroDenominazione)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.lblRINumeroRisultati)
        Me.Panel1.Location = New System.Drawing.Point(4, 6)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(958, 324)
        Me.Panel1.TabIndex = 0
        '
        'txtRIFiltroComuneResidenza
        '
        Me.txtRIFiltroComuneResidenza.Location = New System.Drawing.Point(329, 73)
        Me.txtRIFiltroComuneResidenza.Name = "txtRIFiltroComuneResidenza"
        Me.txtRIFiltroComuneResidenza.Size = New System.Drawing.Size(157, 20)
        Me.txtRIFiltroComuneResidenza.TabIndex = 80
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(326, 59)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(110, 13)
        Me.Label11.TabIndex = 59
        Me.Label11.Text = "Comune residenza"
        '
        'txtRIFiltroIndirizzoResidenza
        '
        Me.txtRIFiltroIndirizzoResidenza.Location = New System.Drawing.Point(166, 73)
        Me.txtRIFiltroIndirizzoResidenza.Name = "txtRIFiltroIndirizzoResidenza"
        Me.txtRIFiltroIndirizzoResidenza.Size = New System.Drawing.Size(157, 20)
        Me.txtRIFiltroIndirizzoResidenza.TabIndex = 70
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(163, 59)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(112, 13)
        Me.Label10.TabIndex = 57
        Me.Label10.Text = "Indirizzo residenza"
        '
        'txtRIFiltroPIVA
        '
        Me.txtRIFiltroPIVA.Location = New System.Drawing.Point(149, 35)
        Me.txtRIFiltroPIVA.MaxLength = 16
        Me.txtRIFiltroPIVA.Name = "txtRIFiltroPIVA"
        Me.txtRIFiltroPIVA.Size = New System.Drawing.Size(100, 20)
        Me.txtRIFiltroPIVA.TabIndex = 20
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(146, 19)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(68, 13)
        Me.Label9.TabIndex = 55
        Me.Label9.Text = "Partita IVA"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(663, 19)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(81, 13)
        Me.Label7.TabIndex = 44
        Me.Label7.Text = "Tipo persona"
        '
        'txtRIFiltroDataNascita
        '
        Me.txtRIFiltroDataNascita.Location = New System.Drawing.Point(551, 32)
        Me.txtRIFiltroDataNascita.Name = "txtRIFiltroDataNascita"
        Me.txtRIFiltroDataNascita.Size = New System.Drawing.Size(119, 27)
        Me.txtRIFiltroDataNascita.TabIndex = 50
        '
        'btnStampaGrigliaIntestatari
        '
        Me.btnStampaGrigliaIntestatari.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStampaGrigliaIntestatari.Image = Global.Tares.My.Resources.Resources.Print_32
        Me.btnStampaGrigliaIntestatari.Location = New System.Drawing.Point(909, 73)
        Me.btnStampaGrigliaIntestatari.Name = "btnStampaGrigliaIntestatari"
        Me.btnStampaGrigliaIntestatari.Size = New System.Drawing.Size(45, 32)
        Me.btnStampaGrigliaIntestatari.TabIndex = 100
        Me.btnStampaGrigliaIntestatari.UseVisualStyleBackColor = True
        '
        'grdRIIntestatari
        '
        Me.grdRIIntestatari.AllowUserToAddRows = False
        Me.grdRIIntestatari.AllowUserToDeleteRows = False
        Me.grdRIIntestatari.AllowUserToResizeRows = False
        DataGridViewCellStyle81.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.grdRIIntestatari.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle81
        Me.grdRIIntestatari.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdRIIntestatari.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdRIIntestatari.ContextMenuStrip = Me.ctxMenuSoggetti
        Me.grdRIIntestatari.Location = New System.Drawing.Point(3, 111)
        Me.grdRIIntestatari.MultiSelect = False
        Me.grdRIIntestatari.Name = "grdRIIntestatari"
        Me.grdRIIntestatari.ReadOnly = True
        Me.grdRIIntestatari.RowHeadersVisible = False
        Me.grdRIIntestatari.RowTemplate.Height = 16
        Me.grdRIIntestatari.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdRIIntestatari.Size = New System.Drawing.Size(951, 204)
        Me.grdRIIntestatari.TabIndex = 47
        '
        'ctxMenuSoggetti
        '
        Me.ctxMenuSoggetti.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsitmSoggettiApriRicercaIncrociataGepraCF, Me.tsitmSoggettiApriRicercaIncrociataGepraPIVA})
        Me.ctxMenuSoggetti.Name = "ctxSoggettiMenu"
        Me.ctxMenuSoggetti.Size = New System.Drawing.Size(271, 48)
        '
        'tsitmSoggettiApriRicercaIncrociataGepraCF
        '
        Me.tsitmSoggettiApriRicercaIncrociataGepraCF.Image = Global.Tares.My.Resources.Resources.gallarex
        Me.tsitmSoggettiApriRicercaIncrociataGepraCF.Name = "tsitmSoggettiApriRicercaIncrociataGepraCF"
        Me.tsitmSoggettiApriRicercaIncrociataGepraCF.Size = New System.Drawing.Size(270, 22)
        Me.tsitmSoggettiApriRicercaIncrociataGepraCF.Text = "Apri ricerca codice fiscale in GE.DA.T."
        '
        'tsitmSoggettiApriRicercaIncrociataGepraPIVA
        '
        Me.tsitmSoggettiApriRicercaIncrociataGepraPIVA.Image = Global.Tares.My.Resources.Resources.gallarex
        Me.tsitmSoggettiApriRicercaIncrociataGepraPIVA.Name = "tsitmSoggettiApriRicercaIncrociataGepraPIVA"
        Me.tsitmSoggettiApriRicercaIncrociataGepraPIVA.Size = New System.Drawing.Size(270, 22)
        Me.tsitmSoggettiApriRicercaIncrociataGepraPIVA.Text = "Apri ricerca partita IVA in GE.DA.T."
        '
        'btnRICerca
        '
        Me.btnRICerca.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRICerca.Location = New System.Drawing.Point(816, 33)
        Me.btnRICerca.Name = "btnRICerca"
        Me.btnRICerca.Size = New System.Drawing.Size(100, 35)
        Me.btnRICerca.TabIndex = 120
        Me.btnRICerca.Text = "CERCA"
        Me.btnRICerca.UseVisualStyleBackColor = True
        '
        'btnRISvuotaFiltri
        '
        Me.btnRISvuotaFiltri.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnRISvuotaFiltri.Image = Global.Tares.My.Resources.Resources.erase1
        Me.btnRISvuotaFiltri.Location = New System.Drawing.Point(914, 33)
        Me.btnRISvuotaFiltri.Name = "btnRISvuotaFiltri"
        Me.btnRISvuotaFiltri.Size = New System.Drawing.Size(40, 35)
        Me.btnRISvuotaFiltri.TabIndex = 110
        Me.btnRISvuotaFiltri.UseVisualStyleBackColor = True
        '
        'cmbRIFiltroTipoPersona
        '
        Me.cmbRIFiltroTipoPersona.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRIFiltroTipoPersona.FormattingEnabled = True
        Me.cmbRIFiltroTipoPersona.Items.AddRange(New Object() {"", "Persona fisica", "Persona giuridica"})
        Me.cmbRIFiltroTipoPersona.Location = New System.Drawing.Point(666, 34)
        Me.cmbRIFiltroTipoPersona.Name = "cmbRIFiltroTipoPersona"
        Me.cmbRIFiltroTipoPersona.Size = New System.Drawing.Size(148, 21)
        Me.cmbRIFiltroTipoPersona.TabIndex = 90
        '
        'txtRIFiltroComuneNascita
        '
        Me.txtRIFiltroComuneNascita.Location = New System.Drawing.Point(3, 73)
        Me.txtRIFiltroComuneNascita.Name = "txtRIFiltroComuneNascita"
        Me.txtRIFiltroComuneNascita.Size = New System.Drawing.Size(157, 20)
        Me.txtRIFiltroComuneNascita.TabIndex = 60
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(0, 59)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(97, 13)
        Me.Label6.TabIndex = 41
        Me.Label6.Text = "Comune nascita"
        '
        'txtRIFiltroCodFiscale
        '
        Me.txtRIFiltroCodFiscale.Location = New System.Drawing.Point(3, 35)
        Me.txtRIFiltroCodFiscale.MaxLength = 16
        Me.txtRIFiltroCodFiscale.Name = "txtRIFiltroCodFiscale"
        Me.txtRIFiltroCodFiscale.Size = New System.Drawing.Size(134, 20)
        Me.txtRIFiltroCodFiscale.TabIndex = 10
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(0, 19)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(90, 13)
        Me.Label5.TabIndex = 39
        Me.Label5.Text = "Codice Fiscale"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(554, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(79, 13)
        Me.Label4.TabIndex = 38
        Me.Label4.Text = "Data nascita"
        '
        'txtRIFiltroNome
        '
        Me.txtRIFiltroNome.Location = New System.Drawing.Point(431, 35)
        Me.txtRIFiltroNome.Name = "txtRIFiltroNome"
        Me.txtRIFiltroNome.Size = New System.Drawing.Size(118, 20)
        Me.txtRIFiltroNome.TabIndex = 40
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(428, 19)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 36
        Me.Label3.Text = "Nome"
        '
        'txtRIFiltroDenominazione
        '
        Me.txtRIFiltroDenominazione.Location = New System.Drawing.Point(262, 35)
        Me.txtRIFiltroDenominazione.Name = "txtRIFiltroDenominazione"
        Me.txtRIFiltroDenominazione.Size = New System.Drawing.Size(157, 20)
        Me.txtRIFiltroDenominazione.TabIndex = 30
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(259, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(160, 13)
        Me.Label2.TabIndex = 34
        Me.Label2.Text = "Cognome o Denominazione"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(0, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 15)
        Me.Label1.TabIndex = 33
        Me.Label1.Text = "FILTRI"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.Red
        Me.Label8.Location = New System.Drawing.Point(0, 95)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(76, 15)
        Me.Label8.TabIndex = 48
        Me.Label8.Text = "RISULTATI"
        '
        'lblRINumeroRisultati
        '
        Me.lblRINumeroRisultati.AutoSize = True
        Me.lblRINumeroRisultati.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRINumeroRisultati.Location = New System.Drawing.Point(81, 97)
        Me.lblRINumeroRisultati.Name = "lblRINumeroRisultati"
        Me.lblRINumeroRisultati.Size = New System.Drawing.Size(131, 13)
        Me.lblRINumeroRisultati.TabIndex = 49
        Me.lblRINumeroRisultati.Text = "0 elementi visualizzati"
        '
        'GroupBox5
        '
        Me.GroupBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox5.Controls.Add(Me.lblRINumeroDenunceImmobili)
        Me.GroupBox5.Controls.Add(Me.grdRIDenunceImmobili)
        Me.GroupBox5.Controls.Add(Me.Label25)
        Me.GroupBox5.Location = New System.Drawing.Point(2, 330)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(962, 133)
        Me.GroupBox5.TabIndex = 13
        Me.GroupBox5.TabStop = False
        '
        'lblRINumeroDenunceImmobili
        '
        Me.lblRINumeroDenunceImmobili.AutoSize = True
        Me.lblRINumeroDenunceImmobili.BackColor = System.Drawing.Color.White
        Me.lblRINumeroDenunceImmobili.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRINumeroDenunceImmobili.Location = New System.Drawing.Point(219, 2)
        Me.lblRINumeroDenunceImmobili.Name = "lblRINumeroDenunceImmobili"
        Me.lblRINumeroDenunceImmobili.Size = New System.Drawing.Size(333, 13)
        Me.lblRINumeroDenunceImmobili.TabIndex = 31
        Me.lblRINumeroDenunceImmobili.Text = "Doppio click sulla riga dell'intestatario per scaricare i dati"
        '
        'grdRIDenunceImmobili
        '
        Me.grdRIDenunceImmobili.AllowUserToAddRows = False
        Me.grdRIDenunceImmobili.AllowUserToDeleteRows = False
        Me.grdRIDenunceImmobili.AllowUserToResizeRows = False
        DataGridViewCellStyle82.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.grdRIDenunceImmobili.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle82
        Me.grdRIDenunceImmobili.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdRIDenunceImmobili.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdRIDenunceImmobili.Location = New System.Drawing.Point(3, 19)
        Me.grdRIDenunceImmobili.MultiSelect = False
        Me.grdRIDenunceImmobili.Name = "grdRIDenunceImmobili"
        Me.grdRIDenunceImmobili.ReadOnly = True
        Me.grdRIDenunceImmobili.RowHeadersVisible = False
        Me.grdRIDenunceImmobili.RowTemplate.Height = 16
        Me.grdRIDenunceImmobili.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.grdRIDenunceImmobili.Size = New System.Drawing.Size(956, 108)
        Me.grdRIDenunceImmobili.TabIndex = 30
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.BackColor = System.Drawing.Color.White
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.ForeColor = System.Drawing.Color.Blue
        Me.Label25.Location = New System.Drawing.Point(6, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(200, 15)
        Me.Label25.TabIndex = 29
        Me.Label25.Text = "ELENCO DENUNCE/IMMOBILI"
        '
        'pnlCaricamento
        '
        Me.pnlCaricamento.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pnlCaricamento.BackColor = System.Drawing.Color.White
        Me.pnlCaricamento.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlCaricamento.Controls.Add(Me.Label52)
        Me.pnlCaricamento.Controls.Add(Me.PictureBox1)
        Me.pnlCaricamento.Location = New System.Drawing.Point(275, 278)
        Me.pnlCaricamento.Name = "pnlCaricamento"
        Me.pnlCaricamento.Size = New System.Drawing.Size(434, 106)
        Me.pnlCaricamento.TabIndex = 42
        Me.pnlCaricamento.Visible = False
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label52.Location = New System.Drawing.Point(108, 32)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(215, 36)
        Me.Label52.TabIndex = 0
        Me.Label52.Text = "CARICAMENTO IN CORSO" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ATTENDERE PREGO"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(313, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(119, 100)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 27
        Me.PictureBox1.TabStop = False
        '
        'lblSincronizzato
        '
        Me.lblSincronizzato.AutoSize = True
        Me.lblSincronizzato.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSincronizzato.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblSincronizzato.Location = New System.Drawing.Point(765, 6)
        Me.lblSincronizzato.Name = "lblSincronizzato"
        Me.lblSincronizzato.Size = New System.Drawing.Size(83, 13)
        Me.lblSincronizzato.TabIndex = 45
        Me.lblSincronizzato.Text = "Sincronizzato"
        Me.lblSincronizzato.Visible = False
        '
        'lblNonSincronizzato
        '
        Me.lblNonSincronizzato.AutoSize = True
        Me.lblNonSincronizzato.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNonSincronizzato.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblNonSincronizzato.Location = New System.Drawing.Point(765, 6)
        Me.lblNonSincronizzato.Name = "lblNonSincronizzato"
        Me.lblNonSincronizzato.Size = New System.Drawing.Size(108, 13)
        Me.lblNonSincronizzato.TabIndex = 44
        Me.lblNonSincronizzato.Text = "Non sincronizzato"
        Me.lblNonSincronizzato.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(726, 6)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(41, 13)
        Me.Label12.TabIndex = 43
        Me.Label12.Text = "Stato:"
        '
        'cmbRDIncrocioDatiMerici
        '
        Me.cmbRDIncrocioDatiMerici.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRDIncrocioDatiMerici.FormattingEnabled = True
        Me.cmbRDIncrocioDatiMerici.Items.AddRange(New Object() {"", "SI", "NO"})
        Me.cmbRDIncrocioDatiMerici.Location = New System.Drawing.Point(616, 70)
        Me.cmbRDIncrocioDatiMerici.Name = "cmbRDIncrocioDatiMerici"
        Me.cmbRDIncrocioDatiMerici.Size = New System.Drawing.Size(62, 21)
        Me.cmbRDIncrocioDatiMerici.TabIndex = 201
        '
        'cmbRDIncrocioCatasto
        '
        Me.cmbRDIncrocioCatasto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRDIncrocioCatasto.FormattingEnabled = True
        Me.cmbRDIncrocioCatasto.Items.AddRange(New Object() {"", "SI", "NO"})
        Me.cmbRDIncrocioCatasto.Location = New System.Drawing.Point(685, 70)
        Me.cmbRDIncrocioCatasto.Name = "cmbRDIncrocioCatasto"
        Me.cmbRDIncrocioCatasto.Size = New System.Drawing.Size(62, 21)
        Me.cmbRDIncrocioCatasto.TabIndex = 202
        '
        'cmbRDIncrocioDocfa
        '
        Me.cmbRDIncrocioDocfa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRDIncrocioDocfa.FormattingEnabled = True
        Me.cmbRDIncrocioDocfa.Items.AddRange(New Object() {"", "SI", "NO"})
        Me.cmbRDIncrocioDocfa.Location = New System.Drawing.Point(753, 70)
        Me.cmbRDIncrocioDocfa.Name = "cmbRDIncrocioDocfa"
        Me.cmbRDIncrocioDocfa.Size = New System.Drawing.Size(62, 21)
        Me.cmbRDIncrocioDocfa.TabIndex = 203
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(552, 77)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(66, 13)
        Me.Label18.TabIndex = 204
        Me.Label18.Text = "INCROCIA"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(612, 58)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(71, 13)
        Me.Label31.TabIndex = 205
        Me.Label31.Text = "Dati metrici"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(682, 58)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(50, 13)
        Me.Label32.TabIndex = 206
        Me.Label32.Text = "Catasto"
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(750, 58)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(41, 13)
        Me.Label33.TabIndex = 207
        Me.Label33.Text = "Docfa"
        '
        'cmbRIIncrocioDocfa
        '
        Me.cmbRIIncrocioDocfa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRIIncrocioDocfa.FormattingEnabled = True
        Me.cmbRIIncrocioDocfa.Items.AddRange(New Object() {"", "SI", "NO"})
        Me.cmbRIIncrocioDocfa.Location = New System.Drawing.Point(693, 73)
        Me.cmbRIIncrocioDocfa.Name = "cmbRIIncrocioDocfa"
        Me.cmbRIIncrocioDocfa.Size = New System.Drawing.Size(62, 21)
        Me.cmbRIIncrocioDocfa.TabIndex = 210
        '
        'cmbRIIncrocioCatasto
        '
        Me.cmbRIIncrocioCatasto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRIIncrocioCatasto.FormattingEnabled = True
        Me.cmbRIIncrocioCatasto.Items.AddRange(New Object() {"", "SI", "NO"})
        Me.cmbRIIncrocioCatasto.Location = New System.Drawing.Point(625, 73)
        Me.cmbRIIncrocioCatasto.Name = "cmbRIIncrocioCatasto"
        Me.cmbRIIncrocioCatasto.Size = New System.Drawing.Size(62, 21)
        Me.cmbRIIncrocioCatasto.TabIndex = 209
        '
        'cmbRIIncrocioDatiMetrici
        '
        Me.cmbRIIncrocioDatiMetrici.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRIIncrocioDatiMetrici.FormattingEnabled = True
        Me.cmbRIIncrocioDatiMetrici.Items.AddRange(New Object() {"", "SI", "NO"})
        Me.cmbRIIncrocioDatiMetrici.Location = New System.Drawing.Point(556, 73)
        Me.cmbRIIncrocioDatiMetrici.Name = "cmbRIIncrocioDatiMetrici"
        Me.cmbRIIncrocioDatiMetrici.Size = New System.Drawing.Size(62, 21)
        Me.cmbRIIncrocioDatiMetrici.TabIndex = 208
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.Location = New System.Drawing.Point(492, 80)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(66, 13)
        Me.Label34.TabIndex = 211
        Me.Label34.Text = "INCROCIA"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.Location = New System.Drawing.Point(690, 61)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(41, 13)
        Me.Label35.TabIndex = 214
        Me.Label35.Text = "Docfa"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(622, 61)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(50, 13)
        Me.Label36.TabIndex = 213
        Me.Label36.Text = "Catasto"
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(552, 61)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(71, 13)
        Me.Label37.TabIndex = 212
        Me.Label37.Text = "Dati metrici"
        '
        'frmEsploraGestionaleTarsu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 662)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.lblSincronizzato)
        Me.Controls.Add(Me.pnlCaricamento)
        Me.Controls.Add(Me.lblNonSincronizzato)
        Me.Controls.Add(Me.tabcGestionaleTarsu)
        Me.Icon = Global.Tares.My.Resources.Resources.TaresIcona
        Me.Name = "frmEsploraGestionaleTarsu"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Esplora gestionale Tarsu"
        Me.tabcGestionaleTarsu.ResumeLayout(False)
        Me.tabImmobile.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.tabRDDatiMetrici.ResumeLayout(False)
        CType(Me.grdRDDatiMetrici, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabRDCatasto.ResumeLayout(False)
        CType(Me.grdRDCatasto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabRDDocfa.ResumeLayout(False)
        CType(Me.grdRDDocfa, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.grdRDDenunceImmobili, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.grdRDIntestatari, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctxMenuImmobiliSoggetti.ResumeLayout(False)
        Me.tabRicercaIntestatario.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.tabRIDatiMetrici.ResumeLayout(False)
        CType(Me.grdRIDatiMetrici, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabRICatasto.ResumeLayout(False)
        CType(Me.grdRICatasto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabRIDocfa.ResumeLayout(False)
        CType(Me.grdRIDocfa, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.grdRIIntestatari, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctxMenuSoggetti.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.grdRIDenunceImmobili, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCaricamento.ResumeLayout(False)
        Me.pnlCaricamento.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
