''' <summary>
''' Writes the grid handed over in DatiExport to a CSV file chosen by the user: the visible
''' columns in their display order, a header line with their captions, then one line per visible
''' row, fields separated by ';' and quoted by Fn.FormattaValoreCsv, as in the reports.
''' </summary>
Public Class frmEsportCSV

    Public Property DatiExport As DataGridView

    Private Sub btnEsporta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEsporta.Click
        If sfdlgCsv.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

        Try
            Esporta(sfdlgCsv.FileName)
            MessageBox.Show("Esportazione completata nel file:" & vbNewLine & sfdlgCsv.FileName, "Completo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Errore durante l'esportazione: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub Esporta(ByVal nomeFile As String)
        Dim colonne As List(Of DataGridViewColumn) = DatiExport.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList

        Using sw As New IO.StreamWriter(nomeFile, False, System.Text.Encoding.Default)
            ' Header captions go out as raw text, as in the reports.
            sw.WriteLine(String.Join(";", colonne.Select(Function(c) c.HeaderText)))
            For Each riga As DataGridViewRow In DatiExport.Rows
                If riga.IsNewRow OrElse Not riga.Visible Then Continue For
                sw.WriteLine(String.Join(";", colonne.Select(Function(c) Fn.FormattaValoreCsv(Convert.ToString(riga.Cells(c.Index).Value)))))
            Next
        End Using
    End Sub

    Private Sub btnChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChiudi.Click
        Me.Close()
    End Sub
End Class
