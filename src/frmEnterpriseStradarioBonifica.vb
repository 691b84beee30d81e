''' <summary>
''' A Windows Forms screen for reviewing street records and the similarities computed for them. A
''' search sends the filter fields to the shared Stradario instance and binds the returned rows to
''' the grid, and only then is the grid laid out, because the layout looks up columns by name. Row
''' actions always act on the first selected row, passing its IDStrada and other cells to myStr or
''' to modal dialogs. Only the CodStradaEnte cell can be edited, and each finished edit is saved at
''' once through myStr. Rows whose StradaPredefinita value is "S" are painted green.
''' </summary>
Public Class frmEnterpriseStradarioBonifica

    Private WithEvents myStr As New Stradario

    Private Sub frmEnterpriseStradarioBonifica_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' F2, F3 and F5 call the button handlers with Nothing arguments, which works because those
    ''' handlers never read sender or e.
    ''' </summary>
    Private Sub frmEnterpriseStradarioBonifica_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode

            Case Keys.F2

                btnDatiMetriciMappaCon_Click(Nothing, Nothing)

            Case Keys.F3

                btnDatiMetriciVisualizzaMappature_Click(Nothing, Nothing)

            Case Keys.F5

                btnDatiMetriciEliminaSomiglianze_Click(Nothing, Nothing)

            Case Else

        End Select

    End Sub

    Private Sub btnDatiMetriciMappaSomiglianzeRicerca_Click(sender As Object, e As System.EventArgs) Handles btnDatiMetriciMappaSomiglianzeRicerca.Click

        Try

            ' The filter texts and checkboxes go through in the method's parameter order, with a
            ' fixed empty string and True in fifth and sixth place. The returned object becomes
            ' the grid's DataSource as it is.
            grdDatiMetriciStradario.DataSource = myStr.DatiMetriciCercaStradario(txtDatiMetriciFiltroSpecifica.Text, _
                                                                                 txtDatiMetriciFiltroDenominazione.Text, _
                                                                                 chkDatiMetriciStradeConSomiglianze.Checked, _
                                                                                 chkDatiMetriciStradeMappature.Checked, _
                                                                                 "", _
                                                                                 True, _
                                                                                 txtDatiMetriciFiltroSezione.Text, _
                                                                                 txtDatiMetriciFiltroFoglio.Text, _
                                                                                 txtDatiMetriciFiltroNumero.Text, _
                                                                                 txtDatiMetriciFiltroCodStradaEnte.Text, _
                                                                                 chkDatiMetriciConCodStradaEnte.Checked)
            ' This must follow the binding, since it reads columns by name. If the returned data
            ' lacks any of those columns, the lookup yields Nothing and the property access
            ' throws, which the Catch below reports.
            DatiMetriciSettaGriglia()
            lblDatiMetriciNumeroElementi.Text = grdDatiMetriciStradario.Rows.Count.ToString()

        Catch ex As Exception

            ' Any failure in the search, the binding or the layout lands here, and the grid keeps
            ' whatever was last assigned.
            MessageBox.Show("Errore durante l'esecuzione: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)


        End Try


    End Sub

    Private Sub btnDatiMetriciEsportaCsv_Click(sender As Object, e As System.EventArgs) Handles btnDatiMetriciEsportaCsv.Click

        ' The export dialog gets the grid itself rather than a copy of its data, and is disposed
        ' once the modal dialog closes.
        Dim myEx As New frmEsportCSV
        myEx.DatiExport = grdDatiMetriciStradario
        myEx.ShowDialog()
        myEx.Dispose()

    End Sub

    Private Sub btnDatiMetriciCambiaPredefinita_Click(sender As Object, e As System.EventArgs) Handles btnDatiMetriciCambiaPredefinita.Click

        ' This handler and the others below act only on SelectedRows(0), even when several rows
        ' are selected.
        If grdDatiMetriciStradario.SelectedRows.Count = 0 Then

            MessageBox.Show("Selezionare una strada dall'elenco", "Attenzione", MessageBoxButtons.OK)
            Exit Sub

        End If

        If MessageBox.Show("Cambiare lo stato di strada predefinita?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
        ' The stored flag is toggled before the grid is touched. The grid then flips its own copy
        ' based on the row's current colour, not on a fresh read of the stored state.
        myStr.DatiMetriciStradaPredefinitaCambia(grdDatiMetriciStradario.SelectedRows(0).Cells("IDStrada").Value.ToString())


        Dim myCol As Color = grdDatiMetriciStradario.SelectedRows(0).DefaultCellStyle.BackColor

        ' ToArgb compares only the colour values. Color.FromArgb(200, 254, 229) has alpha 255, so
        ' a green row has that same ARGB and switches to white with an empty flag. Any other
        ' colour switches to green with "S".
        If myCol.ToArgb() = Color.FromArgb(200, 254, 229).ToArgb Then
            grdDatiMetriciStradario.SelectedRows(0).DefaultCellStyle.BackColor = Color.White
            ' The cell is updated together with the colour because RowPostPaint recolours each row
            ' from this cell on every repaint. Changing only the colour would be undone.
            grdDatiMetriciStradario.SelectedRows(0).Cells("StradaPredefinita").Value = ""
        Else
            grdDatiMetriciStradario.SelectedRows(0).DefaultCellStyle.BackColor = Color.FromArgb(200, 254, 229)
            grdDatiMetriciStradario.SelectedRows(0).Cells("StradaPredefinita").Value = "S"
        End If

    End Sub

    Private Sub btnDatiMetriciMappaCon_Click(sender As Object, e As System.EventArgs) Handles btnDatiMetriciMappaCon.Click

        If grdDatiMetriciStradario.SelectedRows.Count = 0 Then

            MessageBox.Show("Selezionare una strada dall'elenco", "Attenzione", MessageBoxButtons.OK)
            Exit Sub

        End If

        ' The dialog's properties are set from the selected row before ShowDialog, so it opens
        ' with the chosen street. CodStrada takes the CodStradaEnte cell.
        Dim myStrDatiMetrici As New frmEnterpriseStradarioDatiMetriciMappaCon
        With myStrDatiMetrici
            .IDStrada = grdDatiMetriciStradario.SelectedRows(0).Cells("IDStrada").Value.ToString()
            .Specifica = grdDatiMetriciStradario.SelectedRows(0).Cells("Specifica").Value.ToString()
            .Denominazione = grdDatiMetriciStradario.SelectedRows(0).Cells("Denominazione").Value.ToString()
            .CodStrada = grdDatiMetriciStradario.SelectedRows(0).Cells("CodStradaEnte").Value.ToString()
            .ShowDialog()
        End With
        myStrDatiMetrici.Dispose()

    End Sub

    Private Sub btnDatiMetriciVisualizzaMappature_Click(sender As Object, e As System.EventArgs) Handles btnDatiMetriciVisualizzaMappature.Click
        If grdDatiMetriciStradario.SelectedRows.Count = 0 Then

            MessageBox.Show("Selezionare una strada dall'elenco", "Attenzione", MessageBoxButtons.OK)
            Exit Sub

        End If

        ' Same pattern as the mapping dialog, but without the entity street code.
        Dim myStrDatiMetrici As New frmEnterpriseStradarioDatiMetriciVisualizzaMappature
        With myStrDatiMetrici
            .IDStrada = grdDatiMetriciStradario.SelectedRows(0).Cells("IDStrada").Value.ToString()
            .Specifica = grdDatiMetriciStradario.SelectedRows(0).Cells("Specifica").Value.ToString()
            .Denominazione = grdDatiMetriciStradario.SelectedRows(0).Cells("Denominazione").Value.ToString()
            .ShowDialog()
        End With
        myStrDatiMetrici.Dispose()
    End Sub

    Private Sub btnDatiMetriciEliminaSomiglianze_Click(sender As Object, e As System.EventArgs) Handles btnDatiMetriciEliminaSomiglianze.Click
        If grdDatiMetriciStradario.SelectedRows.Count = 0 Then

            MessageBox.Show("Selezionare una strada dall'elenco", "Attenzione", MessageBoxButtons.OK)
            Exit Sub

        End If
        If MessageBox.Show("Eliminare le somiglianze calcolate per la strada selezionata?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
        ' The grid is not reloaded, so the similarity counts shown stay as they were until the
        ' next search.
        myStr.DatiMetriciEliminaSomiglianzeStrada(grdDatiMetriciStradario.SelectedRows(0).Cells("IDStrada").Value.ToString())
    End Sub

    Private Sub tlsmnDatiMetriciInizializzaStradario_Click(sender As Object, e As System.EventArgs) Handles tlsmnDatiMetriciInizializzaStradario.Click
        ' Opens modally, and the grid is not refreshed when it closes.
        Dim myFrm As New frmEnterpriseStradarioDatiMetriciInizializza
        myFrm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Every column is first made read-only, and then CodStradaEnte is reopened. That makes it the
    ''' only cell that can reach CellEndEdit. Priorita, Sugg_Occorrenze and StradaPredefinita stay
    ''' in the data but are hidden. StradaPredefinita is still read for row colouring and for the
    ''' default-street toggle.
    ''' </summary>
    Public Sub DatiMetriciSettaGriglia()

        For Each ct As DataGridViewColumn In grdDatiMetriciStradario.Columns
            ct.ReadOnly = True
        Next

        With grdDatiMetriciStradario

            .Columns("Priorita").Visible = False
            .Columns("IDStrada").HeaderText = "Cod.Strada"
            .Columns("IDStrada").Width = 95
            .Columns("Specifica").HeaderText = "Specifica"
            .Columns("Specifica").Width = 97
            .Columns("Denominazione").HeaderText = "Denominazione"
            .Columns("Denominazione").Width = 300
            .Columns("NumeroSomiglianze").HeaderText = "N°Somiglianze"
            .Columns("NumeroSomiglianze").Width = 80
            .Columns("SomiglianzeAzzerateUtente").HeaderText = "Som.azz.utente"
            .Columns("SomiglianzeAzzerateUtente").Width = 85
            .Columns("Sugg_Sez").HeaderText = "Sezione"
            .Columns("Sugg_Sez").Width = 55
            .Columns("Sugg_Fog").HeaderText = "Foglio"
            .Columns("Sugg_Fog").Width = 55
            .Columns("Sugg_Num").HeaderText = "Numero"
            .Columns("Sugg_Num").Width = 55
            .Columns("Sugg_Occorrenze").Visible = False
            .Columns("StradaPredefinita").Visible = False
            .Columns("CodStradaEnte").HeaderText = "Cod.StradaEnte"
            .Columns("CodStradaEnte").Width = 85

            .Columns("CodStradaEnte").ReadOnly = False


        End With


    End Sub

    Private Sub grdDatiMetriciStradario_CellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grdDatiMetriciStradario.CellBeginEdit

    End Sub

    Private Sub grdDatiMetriciStradario_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDatiMetriciStradario.CellEndEdit

        ' Runs when any cell edit ends, but only CodStradaEnte is editable. The row's IDStrada and
        ' the new code go straight to myStr, with no check or confirmation.
        myStr.DatiMetriciAssociaCodiceStradaInterna(grdDatiMetriciStradario.Rows(e.RowIndex).Cells("IDStrada").Value.ToString(), _
                                                    grdDatiMetriciStradario.Rows(e.RowIndex).Cells("CodStradaEnte").Value.ToString())

    End Sub

    ''' <summary>
    ''' Because a handler is attached, the grid's default data-error dialog is not shown, and
    ''' conversion errors pass silently.
    ''' </summary>
    Private Sub grdDatiMetriciStradario_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles grdDatiMetriciStradario.DataError

    End Sub

    Private Sub grdDatiMetriciStradario_RowPostPaint(sender As Object, e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles grdDatiMetriciStradario.RowPostPaint

        ' The colour is worked out again on every row paint from the StradaPredefinita cell. "S"
        ' gives green (200, 254, 229), and any other value gives white.
        If grdDatiMetriciStradario.Rows(e.RowIndex).Cells("StradaPredefinita").Value.ToString() = "S" Then
            grdDatiMetriciStradario.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.FromArgb(200, 254, 229)
        Else
            grdDatiMetriciStradario.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.White

        End If

    End Sub

    Private Sub tlsmnDatiMetriciFinalizzaStradario_Click(sender As System.Object, e As System.EventArgs) Handles tlsmnDatiMetriciFinalizzaStradario.Click
        ' Opens modally, and the grid is not refreshed when it closes.
        Dim myFrm As New frmEnterpriseStradarioDatiMetriciFinalizza
        myFrm.ShowDialog()
    End Sub
End Class
