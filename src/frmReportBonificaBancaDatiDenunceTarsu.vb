''' <summary>
''' A Windows Forms screen that drives two independent runs of myElab, each with its own filter
''' controls, category grid, BackgroundWorker, cancel button and progress display. Starting a run
''' checks that an output file name is set, locks that run's inputs, and packs the filter values
''' into an object array for the worker. DoWork unpacks the array by position into
''' Elaborazione1Avvia or Elaborazione2Avvia and returns a two-element result: a success flag and an
''' exception message. Progress events raised by myElab on the worker thread are marshalled to the
''' UI thread before the bar and labels change. On completion the inputs are unlocked, the file name
''' is cleared and a success, cancellation or error message is shown.
''' </summary>
Public Class frmReportBonificaBancaDatiDenunceTarsu

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on the progress handlers bind to it. The one
    ''' instance serves both runs, and its counters and cancel flags are read after each worker
    ''' ends.
    ''' </summary>
    Private WithEvents myElab As New ReportBonificaBancaDatiDenunceTarsu

    ''' <summary>
    ''' Set on the first tab change, so the second grid's checkboxes are ticked only once and later
    ''' tab switches keep the user's choices.
    ''' </summary>
    Private caricamentoInizialeCompletato As Boolean = False
    ''' <summary>
    ''' Toggle state for SelezionaDeseleziona, passed ByRef so the method flips it. True means the
    ''' next toggle unchecks every row, matching the grid being fully ticked at load.
    ''' </summary>
    Private selezionate As Boolean = True
    ''' <summary>
    ''' Same toggle flag as selezionate, kept separately for the second grid so the two grids toggle
    ''' independently.
    ''' </summary>
    Private elaborazione2Selezionate As Boolean = True

    Private Sub frmEnterpriseReport15_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RiempiCombo()
    End Sub

    ''' <summary>
    ''' Both combos receive the same flow list, labelled as TipologiaEstrazione, " del " or " al "
    ''' plus a date, then the record count in parentheses. The date is DataElaborazione when
    ''' DataSelezione is null and DataSelezione otherwise.
    ''' </summary>
    Public Sub RiempiCombo()

        'Elaborazione 1
        Fn.ComboRiempi(cmbPVFlussoCatastoFabbricati, Catasto.RicercaRiepilogoFlussi("IDImport," & DB.Concat("TipologiaEstrazione", DB.IIf("DataSelezione IS NULL", DB.Concat("' del '", DB.fCnStr(DB.fDateR("DataElaborazione"))), DB.Concat("' al '", DB.fCnStr(DB.fDateR("DataSelezione")))), "' ('", DB.fCnStr("NumeroRecord"), "' record)'") & " AS Descrizione", "DataSelezione,DataElaborazione", "fabb"), "Descrizione", "IDImport", False, True)
        ' Pre-selects the last entry; the count guard avoids setting SelectedIndex on an empty
        ' list.
        If cmbPVFlussoCatastoFabbricati.Items.Count > 0 Then cmbPVFlussoCatastoFabbricati.SelectedIndex = cmbPVFlussoCatastoFabbricati.Items.Count - 1

        'Elaborazione 2
        Fn.ComboRiempi(cmbPVElaborazione2FlussoCatastoFabbricati, Catasto.RicercaRiepilogoFlussi("IDImport," & DB.Concat("TipologiaEstrazione", DB.IIf("DataSelezione IS NULL", DB.Concat("' del '", DB.fCnStr(DB.fDateR("DataElaborazione"))), DB.Concat("' al '", DB.fCnStr(DB.fDateR("DataSelezione")))), "' ('", DB.fCnStr("NumeroRecord"), "' record)'") & " AS Descrizione", "DataSelezione,DataElaborazione", "fabb"), "Descrizione", "IDImport", False, True)
        If cmbPVElaborazione2FlussoCatastoFabbricati.Items.Count > 0 Then cmbPVElaborazione2FlussoCatastoFabbricati.SelectedIndex = cmbPVElaborazione2FlussoCatastoFabbricati.Items.Count - 1

        'Categorie
        Fn.GrigliaRiempi(grdElaborazione1FiltroCategorie, Catasto.OttieniFabbricatiCategorie("", True))
        ' The ID column is hidden but must stay in the grid, because OttieniCategorieFiltro reads
        ' it to build the filter.
        grdElaborazione1FiltroCategorie.Columns("ID").Visible = False
        grdElaborazione1FiltroCategorie.Columns("DescCategoria").Width = 145
        grdElaborazione1FiltroCategorie.Columns("DescCategoria").HeaderText = "Categoria"
        grdElaborazione1FiltroCategorie.Columns("DescCategoria").SortMode = DataGridViewColumnSortMode.NotSortable
        grdElaborazione1FiltroCategorie.Columns("DescCategoria").ReadOnly = True

        ' Cells(0) is treated as the checkbox column throughout the form. Ticking every row makes
        ' the default filter "all categories", which OttieniCategorieFiltro returns as an empty
        ' string.
        For Each riga As DataGridViewRow In grdElaborazione1FiltroCategorie.Rows
            riga.Cells(0).Value = True
        Next

        ' Unlike the first grid, this grid's rows are not ticked here; the tab-change handler
        ' ticks them the first time it runs.
        Fn.GrigliaRiempi(grdElaborazione2FiltroCategorie, Catasto.OttieniFabbricatiCategorie("", True))
        grdElaborazione2FiltroCategorie.Columns("ID").Visible = False
        grdElaborazione2FiltroCategorie.Columns("DescCategoria").Width = 232
        grdElaborazione2FiltroCategorie.Columns("DescCategoria").HeaderText = "Categoria"
        grdElaborazione2FiltroCategorie.Columns("DescCategoria").SortMode = DataGridViewColumnSortMode.NotSortable
        grdElaborazione2FiltroCategorie.Columns("DescCategoria").ReadOnly = True

    End Sub

    Private Sub tabSelezionaElaborazione_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabSelezionaElaborazione.SelectedIndexChanged
        ' Runs only once, guarded by caricamentoInizialeCompletato.
        If caricamentoInizialeCompletato = False Then
            For Each riga As DataGridViewRow In grdElaborazione2FiltroCategorie.Rows
                riga.Cells(0).Value = True
            Next
            caricamentoInizialeCompletato = True
        End If
    End Sub

    ''' <summary>
    ''' Builds a comma-separated list of quoted IDs from the checked rows. Example: rows A and C
    ''' checked and B unchecked give "'A','C'". If every row is checked it returns "" (no category
    ''' restriction). If none is checked it returns a quoted placeholder, so the result is never
    ''' empty while the selection is partial.
    ''' </summary>
    Public Function OttieniCategorieFiltro(ByVal grdCategoria As DataGridView) As String

        Dim risultato As String
        Dim TutteSelezionate As Boolean = True

        risultato = ""

        For Each riga As DataGridViewRow In grdCategoria.Rows
            If riga.Cells(0).Value = False Then
                TutteSelezionate = False
            Else
                risultato &= "'" & riga.Cells("ID").Value.ToString & "',"
            End If
        Next

        If TutteSelezionate Then Return ""
        If risultato = "" Then Return "'ççççççç'"
        ' Drops the trailing comma left by the loop.
        Return risultato.Substring(0, risultato.Length - 1)

    End Function

    Private Sub btnSelezionaDeseleziona_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelezionaDeseleziona.Click
        SelezionaDeseleziona(grdElaborazione1FiltroCategorie, selezionate)
    End Sub

    ''' <summary>
    ''' RowIndex -1 is the column header, so double-clicking the header acts like the
    ''' select/deselect button.
    ''' </summary>
    Private Sub grdFiltroCategorie_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdElaborazione1FiltroCategorie.CellDoubleClick
        If e.RowIndex = -1 Then
            SelezionaDeseleziona(grdElaborazione1FiltroCategorie, selezionate)
        End If
    End Sub

    ''' <summary>
    ''' Sets every row to the opposite of statoSel, then inverts statoSel. Example: with statoSel
    ''' True, all rows become unchecked and statoSel becomes False. The flag is not recomputed from
    ''' the cells, so after manual edits the next toggle still follows the flag.
    ''' </summary>
    Public Sub SelezionaDeseleziona(ByVal grdFiltroCategoriaCorrente As DataGridView, ByRef statoSel As Boolean)

        grdFiltroCategoriaCorrente.ClearSelection()
        For Each row As DataGridViewRow In grdFiltroCategoriaCorrente.Rows
            If statoSel = True Then
                row.Cells(0).Value = False
            Else
                row.Cells(0).Value = True
            End If
        Next
        statoSel = Not statoSel
        ' Refreshes the cell being edited so a checkbox in edit mode shows the value just written.
        grdFiltroCategoriaCorrente.RefreshEdit()

    End Sub

    ''' <summary>
    ''' dlgSalvaFile is shared with the second run's save button; only the target text box differs.
    ''' </summary>
    Private Sub btnSalvaNome_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalvaNome.Click
        If dlgSalvaFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtNomeFile.Text = dlgSalvaFile.FileName
        End If
    End Sub

    ''' <summary>
    ''' Argument positions must match the array built in btnAvviaElaborazione1_Click. Exceptions are
    ''' caught and turned into {False, message}, so the completed handler always reads e.Result
    ''' rather than e.Error.
    ''' </summary>
    Private Sub bckElaborazione1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bckElaborazione1.DoWork
        Try
            myElab.Elaborazione1Avvia(e.Argument(0), e.Argument(1), e.Argument(2), e.Argument(3), e.Argument(4), e.Argument(5), e.Argument(6), e.Argument(7), e.Argument(8), e.Argument(9), e.Argument(10))
            e.Result = {True, ""}
        Catch ex As Exception
            e.Result = {False, ex.Message}
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread and re-enables exactly the controls disabled when the run started.
    ''' </summary>
    Private Sub bckElaborazione1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bckElaborazione1.RunWorkerCompleted

        btnAnnullaElaborazione1.Visible = False
        btnAvviaElaborazione1.Visible = True
        btnSalvaNome.Enabled = True
        txtFiltroSezione.Enabled = True
        txtFiltroFoglio.Enabled = True
        txtFiltroNumero.Enabled = True
        chkFiltroSoloAttive.Enabled = True
        chkElaborazione1IncludiSoloFoglioNumero.Enabled = True
        grdElaborazione1FiltroCategorie.Enabled = True
        cmbPVFlussoCatastoFabbricati.Enabled = True
        cmbElaborazione1TipoConfrontoIndirizzo.Enabled = True
        chkElaborazione1IncludiCivico.Enabled = True
        txtElaborazione1MarginePercentualeSup80.Enabled = True

        txtNomeFile.Clear()
        lblPercentuale.Text = ""
        pbxStatoElaborazione.Value = 0
        lblMessaggio.Text = ""

        ' A cancelled run also arrives here with a True flag, since Elaborazione1Avvia returns
        ' normally; the Elaborazione1Annullata flag tells cancellation apart from completion.
        If e.Result(0) Then
            If myElab.Elaborazione1Annullata Then
                MessageBox.Show("Elaborazione annullata", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("Elaborazione conclusa con successo:" & vbCrLf & " - Verificate " & myElab.Elaborazione1NumeroRecordElaborare & " immobili " & " - Generati " & myElab.Elaborazione1NumeroErrori & " errori ", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Errore durante l'elaborazione: " & e.Result(1).ToString, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    ''' <summary>
    ''' Only the output file name is checked; the other filters are passed through as entered.
    ''' </summary>
    Public Function Elaborazione1ControllaParametri() As Boolean
        If txtNomeFile.Text.Trim = "" Then
            MessageBox.Show("Selezionare il percorso ed il nome del file", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
            btnSalvaNome.Focus()
            Return False
        End If

        Return True

    End Function

    Private Sub btnAvviaElaborazione1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAvviaElaborazione1.Click

        If Not Elaborazione1ControllaParametri() Then Exit Sub

        btnAnnullaElaborazione1.Visible = True
        btnAvviaElaborazione1.Visible = False

        btnSalvaNome.Enabled = False
        txtFiltroSezione.Enabled = False
        txtFiltroFoglio.Enabled = False
        txtFiltroNumero.Enabled = False
        chkFiltroSoloAttive.Enabled = False
        chkElaborazione1IncludiSoloFoglioNumero.Enabled = False
        grdElaborazione1FiltroCategorie.Enabled = False
        cmbPVFlussoCatastoFabbricati.Enabled = False
        cmbElaborazione1TipoConfrontoIndirizzo.Enabled = False
        chkElaborazione1IncludiCivico.Enabled = False
        txtElaborazione1MarginePercentualeSup80.Enabled = False

        ' Index map: 0-2 section, sheet and number text; 3 active-only flag; 4 category list; 5
        ' selected flow value; 6 address comparison index; 7 include civic number; 8
        ' sheet/number-only flag; 9 margin as raw text; 10 file name.
        bckElaborazione1.RunWorkerAsync({txtFiltroSezione.Text, txtFiltroFoglio.Text, txtFiltroNumero.Text, chkFiltroSoloAttive.Checked, OttieniCategorieFiltro(grdElaborazione1FiltroCategorie), Fn.ComboOttieniValore(cmbPVFlussoCatastoFabbricati), cmbElaborazione1TipoConfrontoIndirizzo.SelectedIndex, chkElaborazione1IncludiCivico.Checked, chkElaborazione1IncludiSoloFoglioNumero.Checked, txtElaborazione1MarginePercentualeSup80.Text, txtNomeFile.Text})

    End Sub

    Private Sub btnAnnullaElaborazione1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnullaElaborazione1.Click
        If MessageBox.Show("Annullare l'elaborazione?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' Only requests cancellation from the UI thread; the controls stay locked until the
            ' worker finishes and the completed handler runs.
            myElab.Elaborazione1Annulla()
            lblMessaggio.Text = "Annullamento in corso"
        End If
    End Sub

    ''' <summary>
    ''' Invoke is synchronous, so the worker waits while the UI updates. Maximum is set before Value
    ''' so the value stays within the bar's range. Example: 37 of 200 shows 18.50%.
    ''' </summary>
    Public Sub myElab_AvanzamentoElaborazione1() Handles myElab.AvanzamentoElaborazione1
        If Me.InvokeRequired Then
            Me.Invoke(New ReportBonificaBancaDatiDenunceTarsu.AvanzamentoElaborazione1Delegato(AddressOf myElab_AvanzamentoElaborazione1))
        Else
            pbxStatoElaborazione.Maximum = myElab.Elaborazione1NumeroRecordElaborare
            pbxStatoElaborazione.Value = myElab.Elaborazione1ProgressoCorrente
            lblMessaggio.Text = "Analisi in corso del dettaglio " & myElab.Elaborazione1ProgressoCorrente.ToString & " di " & myElab.Elaborazione1NumeroRecordElaborare.ToString & " con " & myElab.Elaborazione1NumeroErrori.ToString & " errori"
            lblPercentuale.Text = String.Format("{0:F2}%", Math.Round((myElab.Elaborazione1ProgressoCorrente / myElab.Elaborazione1NumeroRecordElaborare * 100), 2))
        End If
    End Sub

    'Elaborazione2
    Private Sub btnElaborazione2SelezionaDeseleziona_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnElaborazione2SelezionaDeseleziona.Click
        ' Uses elaborazione2Selezionate, so toggling here does not affect the first grid's flag.
        SelezionaDeseleziona(grdElaborazione2FiltroCategorie, elaborazione2Selezionate)
    End Sub

    Private Sub btnElaborazione2SalvaNome_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnElaborazione2SalvaNome.Click
        If dlgSalvaFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtElaborazione2NomeFile.Text = dlgSalvaFile.FileName
        End If
    End Sub

    Public Function Elaborazione2ControllaParametri() As Boolean
        If txtElaborazione2NomeFile.Text.Trim = "" Then
            MessageBox.Show("Selezionare il percorso ed il nome del file", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
            btnElaborazione2SalvaNome.Focus()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The second run has no section, sheet, number or margin inputs and passes seven arguments
    ''' instead of eleven.
    ''' </summary>
    Private Sub btnElaborazione2Avvia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnElaborazione2Avvia.Click
        If Not Elaborazione2ControllaParametri() Then Exit Sub

        btnElaborazione2Annulla.Visible = True
        btnElaborazione2Avvia.Visible = False

        btnElaborazione2SalvaNome.Enabled = False
        chkElaborazione2FiltroSoloAttive.Enabled = False
        chkElaborazione2EscludiSoloFoglioNumero.Enabled = False
        grdElaborazione2FiltroCategorie.Enabled = False
        cmbPVElaborazione2FlussoCatastoFabbricati.Enabled = False
        cmbElaborazione2TipoConfrontoIndirizzo.Enabled = False
        chkElaborazione2IncludiCivico.Enabled = False

        ' Index map: 0 active-only flag; 1 category list; 2 selected flow value; 3 address
        ' comparison index; 4 include civic number; 5 exclude sheet/number-only flag; 6 file name.
        bckElaborazione2.RunWorkerAsync({chkElaborazione2FiltroSoloAttive.Checked, OttieniCategorieFiltro(grdElaborazione2FiltroCategorie), Fn.ComboOttieniValore(cmbPVElaborazione2FlussoCatastoFabbricati), cmbElaborazione2TipoConfrontoIndirizzo.SelectedIndex, chkElaborazione2IncludiCivico.Checked, chkElaborazione2EscludiSoloFoglioNumero.Checked, txtElaborazione2NomeFile.Text})
    End Sub

    Private Sub btnElaborazione2Annulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnElaborazione2Annulla.Click
        If MessageBox.Show("Annullare l'elaborazione?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' Cancels only the second run; the first run's state is untouched.
            myElab.Elaborazione2Annulla()
            lblElaborazione2Messaggio.Text = "Annullamento in corso"
        End If
    End Sub

    Private Sub grdElaborazione2FiltroCategorie_CellDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdElaborazione2FiltroCategorie.CellDoubleClick
        If e.RowIndex = -1 Then
            SelezionaDeseleziona(grdElaborazione2FiltroCategorie, elaborazione2Selezionate)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the first worker: arguments are read by position, and any exception becomes
    ''' {False, message}.
    ''' </summary>
    Private Sub bckElaborazione2_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bckElaborazione2.DoWork
        Try
            myElab.Elaborazione2Avvia(e.Argument(0), e.Argument(1), e.Argument(2), e.Argument(3), e.Argument(4), e.Argument(5), e.Argument(6))
            e.Result = {True, ""}
        Catch ex As Exception
            e.Result = {False, ex.Message}
        End Try
    End Sub

    ''' <summary>
    ''' Re-enables the controls locked in btnElaborazione2Avvia_Click and resets the progress
    ''' display before reporting the outcome.
    ''' </summary>
    Private Sub bckElaborazione2_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bckElaborazione2.RunWorkerCompleted

        btnElaborazione2Annulla.Visible = False
        btnElaborazione2Avvia.Visible = True

        btnElaborazione2SalvaNome.Enabled = True
        chkElaborazione2FiltroSoloAttive.Enabled = True
        chkElaborazione2EscludiSoloFoglioNumero.Enabled = True
        grdElaborazione2FiltroCategorie.Enabled = True
        cmbPVElaborazione2FlussoCatastoFabbricati.Enabled = True
        cmbElaborazione2TipoConfrontoIndirizzo.Enabled = True
        chkElaborazione2IncludiCivico.Enabled = True

        txtElaborazione2NomeFile.Clear()
        lblPercentualeElaborazione2.Text = ""
        pbxStatoElaborazione2.Value = 0
        lblElaborazione2Messaggio.Text = ""

        If e.Result(0) Then
            If myElab.Elaborazione2Annullata Then
                MessageBox.Show("Elaborazione annullata", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                ' The counter here is reported as subjects, while the first run reports
                ' properties.
                MessageBox.Show("Elaborazione conclusa con successo:" & vbCrLf & " - Verificate " & myElab.Elaborazione2NumeroRecordElaborare & " soggetti " & " - Generati " & myElab.Elaborazione2NumeroErrori & " errori ", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Errore durante l'elaborazione: " & e.Result(1).ToString, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    ''' <summary>
    ''' Mirrors the first progress handler using the second run's counters and controls, again
    ''' setting Maximum before Value.
    ''' </summary>
    Public Sub myElab_AvanzamentoElaborazione2() Handles myElab.AvanzamentoElaborazione2
        If Me.InvokeRequired Then
            Me.Invoke(New ReportBonificaBancaDatiDenunceTarsu.AvanzamentoElaborazione2Delegato(AddressOf myElab_AvanzamentoElaborazione2))
        Else
            pbxStatoElaborazione2.Maximum = myElab.Elaborazione2NumeroRecordElaborare
            pbxStatoElaborazione2.Value = myElab.Elaborazione2ProgressoCorrente
            lblElaborazione2Messaggio.Text = "Analisi in corso del dettaglio " & myElab.Elaborazione2ProgressoCorrente.ToString & " di " & myElab.Elaborazione2NumeroRecordElaborare.ToString & " con " & myElab.Elaborazione2NumeroErrori.ToString & " errori"
            lblPercentualeElaborazione2.Text = String.Format("{0:F2}%", Math.Round((myElab.Elaborazione2ProgressoCorrente / myElab.Elaborazione2NumeroRecordElaborare * 100), 2))
        End If
    End Sub

End Class
