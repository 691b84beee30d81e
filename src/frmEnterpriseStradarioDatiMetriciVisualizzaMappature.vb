' Shows in a grid the metric-data mappings that the Stradario object finds for one street, and
' lets the user delete the selected one. The caller sets IDStrada, Specifica and Denominazione
' before the form loads. Load fills the labels and calls CaricaMappature, which binds the grid,
' formats it and shows the row count. A confirmed delete reloads the grid the same way.
Imports System.Data.OleDb

Public Class frmEnterpriseStradarioDatiMetriciVisualizzaMappature

    ''' <summary>
    ''' This is the key passed to the mapping lookup, so it must be set before Load runs.
    ''' </summary>
    Public IDStrada As String
    Public Specifica As String
    Public Denominazione As String
    Private mystr As New Stradario

    Private Sub frmEnterpriseStradarioVisualizzaMappature_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblSpecifica.Text = Specifica
        lblDenominazione.Text = Denominazione

        CaricaMappature()
    End Sub

    Public Sub CaricaMappature()
        grdDatiMetriciStradario.DataSource = mystr.DatiMetriciCercaMappature(IDStrada)
        SettaGriglia()

        lblDatiMetriciNumeroElementi.Text = grdDatiMetriciStradario.Rows.Count.ToString
    End Sub

    ''' <summary>
    ''' Each named column must exist in the bound data, or setting its properties fails.
    ''' </summary>
    Public Sub SettaGriglia()
        With grdDatiMetriciStradario
            .Columns("IDStrada").HeaderText = "Cod.Strada"
            .Columns("IDStrada").Width = 120
            .Columns("Specifica").HeaderText = "Specifica"
            .Columns("Specifica").Width = 150
            .Columns("Denominazione").HeaderText = "Denominazione"
            .Columns("Denominazione").Width = 240

            .Columns("Sugg_Sez").HeaderText = "Sez."
            .Columns("Sugg_Sez").Width = 83
            .Columns("Sugg_Fog").HeaderText = "Fog."
            .Columns("Sugg_Fog").Width = 84
            .Columns("Sugg_Num").HeaderText = "Num."
            .Columns("Sugg_Num").Width = 83
        End With
    End Sub

    Private Sub btnEliminaMappatura_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminaMappatura.Click
        If grdDatiMetriciStradario.SelectedRows.Count = 0 Then
            MessageBox.Show("Selezionare una strada dall'elenco", "Attenzione", MessageBoxButtons.OK)
            Exit Sub
        End If

        If MessageBox.Show("Eliminare la mappatura con la strada selezionata?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
            Exit Sub
        End If

        ' If several rows are selected, only the first selected row's IDStrada is sent for
        ' deletion.
        mystr.DatiMetriciEliminaMappatura(grdDatiMetriciStradario.SelectedRows.Item(0).Cells("IDStrada").Value.ToString)

        CaricaMappature()
    End Sub
End Class
