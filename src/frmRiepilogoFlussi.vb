''' <summary>
''' A Windows Forms window that summarises imported data: totals from the TARSU management data,
''' plus three grids of imported flows (cadastre, metric data, Docfa), each with a label showing its
''' row count. CaricaRiepilogo fills everything and then calls SettaGrigliaFlussi to label and size
''' columns. Each delete button asks for confirmation, removes the chosen flows (or all TARSU
''' management data) through its own class, and then calls CaricaRiepilogo again so counts and grids
''' match the stored data.
''' </summary>
Public Class frmRiepilogoFlussi

    Public Sub CaricaRiepilogo()
        Try
            'Carico dati fornitura della tarsu
            Dim dt As DataTable = TARSUGestionale.OttieniRiepilogoDati()
            lblNumContribuenti.Text = dt.Rows(0)("NContribuenti").ToString()
            lblNumDenunce.Text = dt.Rows(0)("NDenunce").ToString()
            lblNumOggetti.Text = dt.Rows(0)("NOggetti").ToString()

            'Carico flussi del catasto
            Fn.GrigliaRiempi(grdCatastoRiepilogoFlussi, Catasto.RicercaRiepilogoFlussi("*", "DataElaborazione DESC", ""))
            ' The count is read from the grid after filling, so the label always matches what the
            ' user sees in the grid.
            lblCatastoNumeroFlussiImportati.Text = grdCatastoRiepilogoFlussi.Rows.Count.ToString()

            'Carico flussi dei dati metrici
            Dim imp As New Tarsu()
            ' Metric-data flows come from an instance method of Tarsu, while cadastre flows use a
            ' shared call on Catasto.
            Fn.GrigliaRiempi(grdIDatiMetriciFlusso, imp.OttieniRiepilogoFlussi())
            lblDatiMetriciNumeroFlussiImportati.Text = grdIDatiMetriciFlusso.Rows.Count.ToString()

            'Carico flussi Docfa
            Dim doc As New Docfa()
            Fn.GrigliaRiempi(grdDocfaFlussi, doc.OttieniRiepilogoFlussi())
            lblDocfaNumeroFlussiImportati.Text = grdDocfaFlussi.Rows.Count.ToString()

            ' This has to run after all three grids are filled, because the columns it configures
            ' come from the loaded data; a column name that is absent returns Nothing and throws,
            ' which the catch below reports.
            SettaGrigliaFlussi()
        Catch ex As Exception
            ' An exception at any step stops the steps after it, while grids and labels already
            ' loaded keep their new values.
            MessageBox.Show("Errore: " & ex.Message, "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Column names must match the fields returned by each loader; width and header are set per
    ''' column, so a column added by a loader but not listed here keeps its default look.
    ''' </summary>
    Public Sub SettaGrigliaFlussi()
        'Griglia flussi catasto
        With grdCatastoRiepilogoFlussi
            .Columns("IDImport").HeaderText = "Codice flusso"
            .Columns("IDImport").Width = 110

            .Columns("ComuneRichiesta").HeaderText = "Comune richiesta"
            .Columns("ComuneRichiesta").Width = 130

            .Columns("DataRichiesta").HeaderText = "Data richiesta"
            .Columns("DataRichiesta").Width = 150

            .Columns("DataElaborazione").HeaderText = "Data elaborazione"
            .Columns("DataElaborazione").Width = 150

            .Columns("TipologiaEstrazione").HeaderText = "Tipologia estrazione"
            .Columns("TipologiaEstrazione").Width = 150

            .Columns("DateRegistrazione").HeaderText = "Date registrazione"
            .Columns("DateRegistrazione").Width = 220

            .Columns("NumeroRecord").HeaderText = "Numero record"
            .Columns("NumeroRecord").Width = 150
        End With

        'Griglia dati metrici
        With grdIDatiMetriciFlusso
            .Columns("IDImport").Width = 110
            .Columns("IDImport").HeaderText = "Codice Flusso"

            .Columns("DataIniziale").Width = 100
            .Columns("DataIniziale").HeaderText = "Data iniziale"

            .Columns("N_File").Width = 115
            .Columns("N_File").HeaderText = "N° File"

            .Columns("N_File_Tot").Width = 115
            .Columns("N_File_Tot").HeaderText = "N° Files Totali"

            .Columns("comune").Width = 250
            .Columns("comune").HeaderText = "Comune"

            .Columns("provincia").Width = 70
            .Columns("provincia").HeaderText = "Prov."

            .Columns("cap").Width = 70
            .Columns("cap").HeaderText = "CAP"
        End With

        'Griglia flussi docfa
        With grdDocfaFlussi
            .Columns("IDImport").Width = 100
            .Columns("IDImport").HeaderText = "Codice Flusso"

            .Columns("PeriodoRiferimento").Width = 80
            .Columns("PeriodoRiferimento").HeaderText = "Periodo riferimento"

            .Columns("CodiceCatastale").Width = 100
            .Columns("CodiceCatastale").HeaderText = "Codice comune"

            .Columns("DataEstrazione").Width = 80
            .Columns("DataEstrazione").HeaderText = "Data estrazione"

            .Columns("NumeroUiuEstratte").Width = 95
            .Columns("NumeroUiuEstratte").HeaderText = "N°Uiu Estratte"

            .Columns("NumeroUiuDatiMetrici").Width = 105
            .Columns("NumeroUiuDatiMetrici").HeaderText = "N°Dati metrici Uiu "

            .Columns("NumeroUiuSchedePlanimetriche").Width = 120
            .Columns("NumeroUiuSchedePlanimetriche").HeaderText = "N°Schede planimetriche Uiu"

            ' Hidden columns stay in the grid with their values, so they can still be read from a
            ' row while not being shown.
            .Columns("NumeroRecordFileDM").Visible = False
            .Columns("NumeroRecordFileSC").Visible = False
            .Columns("NumeroFileArchivioPL").Visible = False

            .Columns("DescrizioneTipoImport").Width = 150
            .Columns("DescrizioneTipoImport").HeaderText = "Tipo import"

        End With
    End Sub
    Private Sub btnChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChiudi.Click
        Me.Close()
    End Sub

    Private Sub btnEliminaFlusso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCatastoEliminaFlusso.Click
        ' With AndAlso, no confirmation is asked when nothing is selected, and nothing happens.
        If grdCatastoRiepilogoFlussi.SelectedRows.Count > 0 AndAlso MessageBox.Show("Eliminare il flusso/i selezionati?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            For Each d As DataGridViewRow In grdCatastoRiepilogoFlussi.SelectedRows
                ' Each selected row is deleted separately by its IDImport value; an exception here
                ' is not caught, and rows already deleted stay deleted.
                Catasto.EliminaFlusso(d.Cells("IDImport").Value.ToString())
            Next

            ' One reload after the loop refreshes all three grids and their counts, not only the
            ' cadastre grid.
            CaricaRiepilogo()
        End If
    End Sub

    Private Sub frmCatastoRiepilogoFlussi_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The first load happens when the form opens; after that, only the delete buttons reload
        ' the data.
        CaricaRiepilogo()
    End Sub

    Private Sub btnImmobiliFantasmaEliminaFlusso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDatiMetriciEliminaFlusso.Click
        If grdIDatiMetriciFlusso.SelectedRows.Count > 0 AndAlso MessageBox.Show("Eliminare il flusso/i selezionati?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' One Tarsu instance is shared for every deletion in the loop below.
            Dim imp As New Tarsu()

            For Each d As DataGridViewRow In grdIDatiMetriciFlusso.SelectedRows
                imp.EliminaFlusso(d.Cells("IDImport").Value.ToString())
            Next

            CaricaRiepilogo()
        End If
    End Sub

    Private Sub btnGestionaleEliminaFlusso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGestionaleEliminaFlusso.Click
        ' No row selection is checked here, because the TARSU management data is deleted as a
        ' whole and not per flow.
        If MessageBox.Show("Eliminare i dati del gestionale TARSU importati?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            TARSUGestionale.EliminaDati()
            CaricaRiepilogo()
        End If
    End Sub

    Private Sub btnDocfaEliminaFlusso_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDocfaEliminaFlusso.Click
        If grdDocfaFlussi.SelectedRows.Count > 0 AndAlso MessageBox.Show("Eliminare il flusso/i selezionati?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' One Docfa instance handles every selected flow; as with the other grids, all data is
            ' reloaded once after the loop.
            Dim doc As New Docfa()

            For Each d As DataGridViewRow In grdDocfaFlussi.SelectedRows
                doc.EliminaFlusso(d.Cells("IDImport").Value.ToString())
            Next

            CaricaRiepilogo()
        End If
    End Sub
End Class
