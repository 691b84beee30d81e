' Main window of the program. On load it applies version updates, extracts the PDF converter
' archive when its folder is missing, deletes a local Temp folder, builds the license menu and
' fills the user and license labels, then starts a background worker that reads a command through
' ProductLink. Each recognised command runs on its own new thread, which marshals back to the UI
' thread with Invoke to bring the window forward or open the data explorer with a search already
' run. Most other handlers open modal dialogs for imports, synchronization, configuration and
' backup. The Disconnetti flag, set only by the logout button, decides in FormClosing whether the
' login form reappears or the whole application exits.
Imports System.Threading
Imports System.IO
Imports Updater
Imports Backup
Imports LicenseManager
Imports System.Reflection
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Runtime.InteropServices

Public Class frmMain
    Inherits TaresForm

    ''' <summary>
    ''' Set only by Esci_Click after the user answers Yes; FormClosing reads it to tell a logout
    ''' apart from every other way of closing.
    ''' </summary>
    Private Disconnetti As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' The handler is attached in the constructor because frmMain_Load starts the worker, and
        ' the constructor always runs before Load.
        AddHandler bckComandi.DoWork, AddressOf bckComandi_DoWork
    End Sub

    Private Sub EsciToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EsciToolStripMenuItem.Click
        Me.Close()
    End Sub



    Public Sub EstraiConvertitorePDF()
        Try
            ' Extraction happens only when the target folder does not exist yet; once the folder
            ' is there, later starts leave its contents untouched.
            If Not Directory.Exists(Docfa.PathConverterPdf) Then
                'Estraiamo il Convertitore pdf
                Dim zip As FastZip = New FastZip()
                ' The archive is looked for next to the running executable: with the executable in
                ' C:\App the path becomes C:\App\Tools\PDFConverter.zip.
                zip.ExtractZip(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location) & "\Tools\PDFConverter.zip", Docfa.PathConverterPdf, "")
            End If
        Catch ex As Exception
            ' A failure is only reported, and loading carries on with the next step.
            MessageBox.Show(ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub EliminaFileTemporanei()
        Try
            ' "Temp" is a relative path, so it resolves against the current working directory, not
            ' the executable's folder. Any error, such as a locked file, is swallowed and may
            ' leave the folder partly deleted.
            If Directory.Exists("Temp") Then
                Directory.Delete("Temp", True)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The license menu is built before the info labels are filled, and building it may switch the
    ''' license, rebuild the connections and rerun the updates. The command worker starts last,
    ''' after the UI is ready.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        EseguiAggiornamentiVersione()
        EstraiConvertitorePDF()
        EliminaFileTemporanei()

        InizializzaLicenzeComuni()

        InizializzaInformazioniVersioneLicenzaUtente()

        ' By the time Load runs, the window handle exists, and the Invoke calls in the
        ' EvadiRuolo_CMD_* methods need it.
        bckComandi.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Called at load and after every license switch. Application.Exit returns to its caller, so
    ''' after a failure the caller's remaining steps still run before the message loop ends.
    ''' FormClosing then sees ApplicationExitCall and does not call Exit again.
    ''' </summary>
    Public Sub EseguiAggiornamentiVersione()
        Try
            AggiornamentiVersione.Applica()
            AggiornamentiVersione.ApplicaPrimaLogin()
        Catch ex As Exception
            MessageBox.Show("La procedura di applicazione degli aggiornamenti non è riuscita, il software verrà chiuso, dettagli:" & ex.Message)
            Application.Exit()
        End Try
    End Sub

    Public Sub InizializzaInformazioniVersioneLicenzaUtente()

        ' The date and time use the current culture's default format.
        lblDescrizioneLogIn.Text = "Utente attualmente connesso:" & Sicurezza.Username & " in data " & Date.Now.ToString()

        ' The integer literals are converted to text by concatenation, which gives a title ending
        ' in "v. 1.5 Build 7".
        Me.Text = "Facility Tares v. " & 1 & "." & 5 & " Build " & 7

        ' Only the wording depends on whether license entries exist. Both branches uppercase
        ' CurrentSerialInfo.Comune, so a Nothing value there raises NullReferenceException.
        If LicenseManager.ProductConfiguration.Current.ElencoLicenzeComune.Count > 0 Then
            Me.lblInfoLicenza.Text = "Prodotto concesso in licenza a: " & LicenseManager.License.CurrentSerialInfo.Comune.ToUpper
        Else
            Me.lblInfoLicenza.Text = "Prodotto concesso in licenza al Comune di: " & LicenseManager.License.CurrentSerialInfo.Comune.ToUpper
        End If

    End Sub

    ''' <summary>
    ''' Attached by code in InizializzaLicenzeComuni, not through Handles. It checks items like
    ''' radio buttons: everything in the dropdown is unchecked, then only the sender is checked. The
    ''' loop variable is typed ToolStripMenuItem, so the dropdown must hold nothing but menu items,
    ''' and each item's Tag must be a LicenzaComune for the DirectCast to succeed.
    ''' </summary>
    Private Sub itemLicenza_Sub_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim i_sub As ToolStripMenuItem

        For Each i_sub In Me.tlsiLicenza.DropDownItems
            i_sub.Checked = False
        Next
        CType(sender, ToolStripMenuItem).Checked = True

        'applichiamo la modifica
        DirectCast(CType(sender, ToolStripMenuItem).Tag, LicenseManager.ProductConfiguration.LicenzaComune).Utilizza()

        'Ricarichiamo in memoria le risorse 
        Dichiarazioni.InizializzaConnessioneDatabase()
        Dichiarazioni.InizializzaConnessioneDatabaseProdotti()
        ' Runs after Utilizza and both reconnections, so the label shows LicenzaUtilizzata as it
        ' stands once the switch is done.
        SettaInformazioniLicenzaSelezionata()

        ' The updates run again after every switch; if they fail here, the application closes as
        ' it does at load.
        EseguiAggiornamentiVersione()

    End Sub

    ''' <summary>
    ''' When a license's NomeDataBase equals the current Dichiarazioni.DB.NomeDataBase, that license
    ''' is applied at once, before its item is added to the dropdown. If two licenses match, the
    ''' second apply unchecks the first, which is already in the dropdown, so the last match stays
    ''' checked and applied. If none match, this method never sets lblLicenzaSelezionata.
    ''' </summary>
    Public Sub InizializzaLicenzeComuni()

        '' se l'elenco delle licenze è vuoto, rimuoviamo la visibilita dei menu', altrimenti proseguiamo
        If ProductConfiguration.Current.ElencoLicenzeComune.Count = 0 Then
            Me.tlsiLicenza.Visible = False
            Me.lblLicenzaSelezionata.Visible = False
            Exit Sub
        Else
            Me.tlsiLicenza.Visible = True
            Me.lblLicenzaSelezionata.Visible = True
        End If

        '' creiamo i voci di menu per selezionare la licenza da utilizzare
        For Each lic As Global.LicenseManager.ProductConfiguration.LicenzaComune In LicenseManager.ProductConfiguration.Current.ElencoLicenzeComune
            Dim i As New ToolStripMenuItem
            i.Text = lic.NomeComune
            i.Tag = lic
            If Dichiarazioni.DB.NomeDataBase = lic.NomeDataBase Then
                i.Checked = True
                itemLicenza_Sub_Click(i, New EventArgs) 'dessendo la prima va applicata
            End If
            ' The item is added to the dropdown only after the optional direct apply, so during
            ' that apply the unchecking loop sees only the items added earlier.
            AddHandler i.Click, AddressOf itemLicenza_Sub_Click
            Me.tlsiLicenza.DropDownItems.AddRange(New ToolStripItem() {i})
        Next
    End Sub

    ''' <summary>
    ''' With no license in use, the label is emptied rather than hidden; otherwise it shows the
    ''' municipality name in upper case.
    ''' </summary>
    Public Sub SettaInformazioniLicenzaSelezionata()
        '' imposto la label per il comune selezionato
        If ProductConfiguration.Current.LicenzaUtilizzata Is Nothing Then
            Me.lblLicenzaSelezionata.Text = ""
        Else
            Me.lblLicenzaSelezionata.Text = "Licenza Selezionata: " & ProductConfiguration.Current.LicenzaUtilizzata.NomeComune.ToUpper
        End If
    End Sub

    Private Sub Esci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEsci.Click
        ' Only a Yes sets the flag. Close then raises FormClosing, which shows the login form
        ' instead of exiting.
        If MessageBox.Show("Si è sicuri di voler disconnettere?", "Attezione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Disconnetti = True
            Me.Close()
        End If
    End Sub

    Private Sub CambioPasswordToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CambioPasswordToolStripMenuItem.Click
        Dim mp As New frmModificaPassword
        mp.ShowDialog()
    End Sub

    Private Sub InformazioniSulProgrammaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InformazioniSulProgrammaToolStripMenuItem.Click
        Dim info As New frmInfo
        info.ShowDialog()
    End Sub

    ''' <summary>
    ''' There are three outcomes. After a logout the login form is shown again. A close already
    ''' caused by Application.Exit needs nothing more. Any other close, including the Esci menu
    ''' item, ends the whole application.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Disconnetti Then
            RisorseGlobali.frmLogIn.Visible = True
        ElseIf e.CloseReason <> CloseReason.ApplicationExitCall Then
            Application.Exit()
        End If
    End Sub

    Private Sub btnControllaAggiornamenti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnControllaAggiornamenti.Click
        Try
            Dim check As New Updater.Classi.Aggiornamento
            ' Any exception from creating or running the check is shown as a warning with a
            ' manual-download hint, and the program keeps running.
            check.ControllaAggiornamento(7, True)
        Catch ex As Exception
            MessageBox.Show("Impossibile controllare la presenza di aggiornamenti." & vbNewLine & "-" & ex.Message & vbNewLine & vbNewLine & "Scaricare il pacchetto 'Live update' sul sito http://www.fornitore.example", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub btnRiepilogoFlussi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRiepilogoFlussi.Click

        Dim RiepilogoFlussi As New frmRiepilogoFlussi
        RiepilogoFlussi.ShowDialog()

    End Sub

    Private Sub btnEsploraDati_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEsploraDati.Click

        Dim IstanzaEsploraGestionaleTarsu As New frmEsploraGestionaleTarsu
        IstanzaEsploraGestionaleTarsu.ShowDialog(Me)

    End Sub

    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click
        Dim info As New frmInfoVersione
        info.ShowDialog()
    End Sub

    Private Sub ToolStripMenuItemBackupDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemBackupDB.Click

        Dim frmBackupDB As New frmBackup
        ' The backup dialog is set up for the TARES product type before it is shown.
        frmBackupDB.Init(LicenseManager.ProductInfo.ProductType.TARES)
        frmBackupDB.ShowDialog()

    End Sub

    Private Sub ToolStripConfigurazioneIniziale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfigurazioneIniziale.Click

        Dim cfg As New LicenseManager.frmConfigurazione
        cfg.Icon = My.Resources.TaresIcona
        ' Only after OK is the configuration reloaded and the main connection rebuilt. Unlike a
        ' license switch, the products connection and the license menu are left as they were.
        If cfg.ShowDialog = Windows.Forms.DialogResult.OK Then
            ProductConfiguration.Init()
            Dichiarazioni.InizializzaConnessioneDatabase()
        End If

    End Sub

    Private Sub ToolStripMenuItemConfigurazioneConnession_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemConfigurazioneConnession.Click

        Dim cfg As New LicenseManager.frmConfigureConnection
        cfg.Icon = My.Resources.TaresIcona
        cfg.ShowDialog()

    End Sub

    Private Sub btnEsportaCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEsportaCSV.Click
        Dim frmEsporta As New frmReportBonificaBancaDatiDenunceTarsu
        frmEsporta.ShowDialog()
    End Sub

    Private Sub btnImportFlussiTarsu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Import is refused with an information message unless the LeggiTarsu product connection
        ' is valid.
        If Not LicenseManager.ProductConnection.ProductConnectionIsValid(ProductInfo.ProductType.LeggiTarsu) Then
            MessageBox.Show("Per poter importare i dati è necessario connettere Leggi Tarsu." & vbNewLine & "Andare nel menù File->Configurazione connessione prodotti", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim frmImportDati As New frmImportDatiMetriciTarsu
        frmImportDati.ShowDialog()
    End Sub

    Private Sub ToolStripMenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem5.Click

        Dim cfg As New LicenseManager.frmConfigureLink
        cfg.Icon = My.Resources.TaresIcona
        cfg.ShowDialog()

    End Sub

#Region "ESPLORA_DATI"

    ''' <summary>
    ''' Reached on a thread started by AvviaThread, so InvokeRequired is true and the method
    ''' re-invokes itself on the UI thread with the same par. Invoke blocks the calling thread until
    ''' the UI work finishes. par is converted to text implicitly, and PerformClick runs the search
    ''' right away.
    ''' </summary>
    Public Sub EvadiRuolo_CMD_ESPLORA_DATI_CF(ByVal par As Object)

        If Me.InvokeRequired Then
            Me.Invoke(New ParameterizedThreadStart(AddressOf EvadiRuolo_CMD_ESPLORA_DATI_CF), par)
        Else
            Dim frm As frmEsploraGestionaleTarsu = ApriEsploraDati()
            frm.txtRIFiltroCodFiscale.Text = par
            frm.btnRICerca.PerformClick()
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the tax-code command, but the value goes into the name filter.
    ''' </summary>
    Public Sub EvadiRuolo_CMD_ESPLORA_DATI_DENOMINAZIONE(ByVal par As Object)

        If Me.InvokeRequired Then
            Me.Invoke(New ParameterizedThreadStart(AddressOf EvadiRuolo_CMD_ESPLORA_DATI_DENOMINAZIONE), par)
        Else
            Dim frm As frmEsploraGestionaleTarsu = ApriEsploraDati()
            frm.txtRIFiltroDenominazione.Text = par
            frm.btnRICerca.PerformClick()
        End If

    End Sub

    ''' <summary>
    ''' Opens the data explorer owned by this window on its taxpayer search, closing one already open.
    ''' </summary>
    Private Function ApriEsploraDati() As frmEsploraGestionaleTarsu
        ' The new, not yet shown instance serves as the type sample for ChiudiFormFiglio. Because
        ' it is not among OwnedForms yet, only older explorers of that type are disposed. Show(Me)
        ' leaves it modeless and owned by this window.
        Dim frm As New frmEsploraGestionaleTarsu
        ChiudiFormFiglio(frm)
        frm.Show(Me)
        frm.tabcGestionaleTarsu.SelectedTab = frm.tabRicercaIntestatario
        Return frm
    End Function

#End Region

    ''' <summary>
    ''' Run for the APRI command: after marshalling to the UI thread, this window is activated and
    ''' raised above the others.
    ''' </summary>
    Public Sub EvadiRuolo_CMD_APRI(ByVal par As Object)

        If Me.InvokeRequired Then
            Me.Invoke(New ParameterizedThreadStart(AddressOf EvadiRuolo_CMD_APRI), par)
        Else
            Me.Activate()
            Me.BringToFront()
        End If

    End Sub

    ''' <summary>
    ''' Receives the action that a linked product started this program with (/C_ command,
    ''' /A_ parameters separated by |).
    ''' </summary>
    Private Sub bckComandi_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' Runs on the worker's thread; both values go straight to EvadiComando, which handles a
        ' missing command.
        EvadiComando(ProductLink.GetParams("/C_"), ProductLink.GetParams("/A_"))
    End Sub

    ''' <summary>
    ''' Hands a command to the matching EvadiRuolo_CMD_*; with no command nothing happens.
    ''' </summary>
    Public Sub EvadiComando(ByVal comando As String, ByVal par As String)
        ' A Nothing command becomes "" and matches no case. Uppercasing makes matching
        ' case-insensitive, so "apri" selects APRI, and unknown commands are silently ignored.
        Select Case If(comando, "").ToUpper
            Case "APRI"
                ' Each command gets its own new thread instead of running on the worker thread;
                ' the target method then marshals itself to the UI thread.
                AvviaThread(AddressOf EvadiRuolo_CMD_APRI, par)
            Case "ESPLORADATI_CF"
                AvviaThread(AddressOf EvadiRuolo_CMD_ESPLORA_DATI_CF, par)
            Case "ESPLORADATI_DENOMINAZIONE"
                AvviaThread(AddressOf EvadiRuolo_CMD_ESPLORA_DATI_DENOMINAZIONE, par)
        End Select
    End Sub

    ''' <summary>
    ''' Threads are foreground by default, so this one keeps the process alive until its Invoke
    ''' returns. par is handed to the delegate through Start.
    ''' </summary>
    Public Sub AvviaThread(ByRef del As ParameterizedThreadStart, ByVal par As Object)
        Dim th As New Thread(del)
        th.Start(par)
    End Sub

    ''' <summary>
    ''' Owned forms are matched by full type name, not by instance, so every owned form of the
    ''' sample's type is disposed, whatever its state.
    ''' </summary>
    Public Sub ChiudiFormFiglio(ByVal formChiudere As Object)

        For Each frm As Form In Me.OwnedForms
            If frm.GetType.ToString = formChiudere.GetType.ToString Then
                frm.Dispose()
            End If
        Next

    End Sub

    Private Sub btnSuggerimenti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSuggerimenti.Click

        ' The suggestions page opens through the shell in the system's default handler.
        Process.Start("http://www.associazione.example/index.php?option=com_resource&view=article&article=19143&Itemid=353")

    End Sub

    Private Sub btnImportFlussi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportFlussi.Click

        ' The menu position is given in toolbar coordinates and converted to screen coordinates.
        ' With 16×16 icons it opens 80 pixels right of and 16 pixels below the toolbar's top-left
        ' corner.
        ctxImportazioneFile.Show(tlsMenu.PointToScreen(New Point(tlsMenu.ImageScalingSize.Width * 5, tlsMenu.ImageScalingSize.Height)))

    End Sub

    Private Sub btnImportDatiMetrici_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportDatiMetrici.Click

        Dim frmImportDatiMetrici As New frmImportDatiMetriciTarsu
        frmImportDatiMetrici.ShowDialog()

    End Sub

    Private Sub btnImportCatasto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportCatasto.Click

        Dim frmImportCatasto As New frmImportCatasto
        frmImportCatasto.ShowDialog()

    End Sub

    Private Sub btnImportaDocfa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportaDocfa.Click

        Dim frmImportDocfa As New frmImportDocfa
        frmImportDocfa.ShowDialog()

    End Sub

    Private Sub btnSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSync.Click

        ' Both item captions are refreshed every time the menu opens. DOCFA has three states: not
        ' connected, not synchronized or synchronized. The databanks caption reflects
        ' TARSUGestionale's state whether or not DOCFA is connected.
        If LicenseManager.ProductConnection.ProductConnectionIsValid(ProductInfo.ProductType.Docfa) Then
            If Not Docfa.DatiSincronizzati() Then
                btnSincronizzaDOCFA.Text = "Sincronizzazione DOCFA (dati non sincronizzati)"
            Else
                btnSincronizzaDOCFA.Text = "Sincronizzazione DOCFA (dati sincronizzati)"
            End If
        Else
            btnSincronizzaDOCFA.Text = "Sincronizzazione DOCFA (dati non connessi)"
        End If

        If Not TARSUGestionale.DatiSincronizzati Then
            btnSincronizzaBancheDati.Text = "Sincronizza banche dati (dati non sincronizzati)"
        Else
            btnSincronizzaBancheDati.Text = "Sincronizza banche dati (dati sincronizzati)"
        End If

        ctxSincronizzazioneDati.Show(tlsMenu.PointToScreen(New Point(tlsMenu.ImageScalingSize.Width * 6, tlsMenu.ImageScalingSize.Height)))

    End Sub

    Private Sub btnSincronizzaDOCFA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSincronizzaDOCFA.Click
        If LicenseManager.ProductConnection.ProductConnectionIsValid(ProductInfo.ProductType.Docfa) Then
            If Not Docfa.DatiSincronizzati() Then
                If MessageBox.Show("La sincronizzazione per i dati Docfa non risulta aggiornata." & vbNewLine & "Avviare la sincronizzazione ora?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Dim frmSincronizzaDocfa As New frmSincronizzaDocfa
                    frmSincronizzaDocfa.ShowDialog()
                End If
            Else
                MessageBox.Show("La sincronizzazione per i Docfa è aggiornata", "Completato", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Impossibile controllare lo stato della sincronizzazione:" & vbNewLine & "Non è stata trovata una connessione con i dati Docfa o Leggi Docfa", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub btnSincronizzaBancheDati_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSincronizzaBancheDati.Click

        ' The DOCFA synchronization must be current first, but only when a DOCFA connection is
        ' valid. Because And evaluates both operands, Docfa.DatiSincronizzati is still called when
        ' there is no connection.
        If (LicenseManager.ProductConnection.ProductConnectionIsValid(ProductInfo.ProductType.Docfa) And Not Docfa.DatiSincronizzati) Then
            MessageBox.Show("Effettuare prima la sincronizzazione dei dati DOCFA", "Completato", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' A dialog opens only when the data is out of date and the user answers Yes; when it is
        ' current, only a confirmation is shown.
        If Not TARSUGestionale.DatiSincronizzati Then
            If MessageBox.Show("La sincronizzazione per i dati non risulta aggiornata." & vbNewLine & "Avviare la sincronizzazione ora?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Dim frm As New frmSincronizzaDati
                frm.ShowDialog()
            End If
        Else
            MessageBox.Show("La sincronizzazione dei dati è aggiornata", "Completato", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Opens the same summary dialog as the btnRiepilogoFlussi toolbar button.
    ''' </summary>
    Private Sub RiepToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RiepToolStripMenuItem.Click
        Dim RiepilogoFlussi As New frmRiepilogoFlussi
        RiepilogoFlussi.ShowDialog()
    End Sub

    Private Sub btnImportGestionaleTarsuTracciato1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportGestionaleTarsuTracciato1.Click
        Dim frmImportGestionaleTarsu As New frmImportGestionaleTarsu
        frmImportGestionaleTarsu.ShowDialog()
    End Sub

    Private Sub btnImportGestionaleTarsuTracciato2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportGestionaleTarsuTracciato2.Click
        Dim frmImportGestionaleTarsu2 As New frmImportGestionaleTarsu2
        frmImportGestionaleTarsu2.ShowDialog()
    End Sub

    ''' <summary>
    ''' The btnMenu* handlers repeat the toolbar import buttons, each opening a fresh modal instance
    ''' of the same dialog.
    ''' </summary>
    Private Sub btnMenuImportDatiMetrici_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenuImportDatiMetrici.Click
        Dim frmImportDatiMetrici As New frmImportDatiMetriciTarsu
        frmImportDatiMetrici.ShowDialog()
    End Sub

    Private Sub btnMenuImportDocfa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenuImportDocfa.Click
        Dim frmImportDocfa As New frmImportDocfa
        frmImportDocfa.ShowDialog()
    End Sub

    Private Sub btnMenuImportCatasto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenuImportCatasto.Click
        Dim frmImportCatasto As New frmImportCatasto
        frmImportCatasto.ShowDialog()
    End Sub

    Private Sub btnMenuImportGestionaleTarsuTracciato1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenuImportGestionaleTarsuTracciato1.Click
        Dim frmImportGestionaleTarsu As New frmImportGestionaleTarsu
        frmImportGestionaleTarsu.ShowDialog()
    End Sub

    Private Sub btnMenuImportGestionaleTarsuTracciato2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenuImportGestionaleTarsuTracciato2.Click
        Dim frmImportGestionaleTarsu2 As New frmImportGestionaleTarsu2
        frmImportGestionaleTarsu2.ShowDialog()
    End Sub

    Private Sub btnStradario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStradario.Click
        Dim frm As New frmEnterpriseStradarioBonifica
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Opens the third import variant of the gestionale data, reachable only from this menu item.
    ''' </summary>
    Private Sub TracciatoL290ModificatoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TracciatoL290ModificatoToolStripMenuItem.Click
        Dim frm As New frmImportGestionaleTarsu3
        frm.ShowDialog()
    End Sub

    Private Sub ToolStripMenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click
        ' Opens the parent of the database's folder through the shell: D:\Data\Db\main.db gives
        ' D:\Data\Db and then D:\Data. A name with no folder part gives an empty directory, and
        ' GetParent throws on it.
        Process.Start(Directory.GetParent(Path.GetDirectoryName(ProductConfiguration.Current.NomeDatabase)).FullName)
    End Sub
End Class
