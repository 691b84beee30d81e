''' <summary>
''' Hidden-column layout of each row: 0 file name, 1 folder path, 2 status text, 3 import id.
''' Column 3 holds "" for a row still to import and the new IDImport once imported.
''' </summary>
Public Class frmImportDatiMetriciTarsu
    ''' <summary>
    ''' Set just before the worker starts and cleared in bwkImport_RunWorkerCompleted;
    ''' frmImport_FormClosing reads it to refuse closing while the batch runs.
    ''' </summary>
    Dim importInCorso As Boolean = False
    ''' <summary>
    ''' One instance serves the whole form; WithEvents hooks its MessaggioImport event to
    ''' myTarsu_MessaggioImport, and bwkImport_DoWork calls EseguiImport on it from the worker
    ''' thread.
    ''' </summary>
    Private WithEvents myTarsu As New Tarsu

#Region "Gestione Lista"
    Private Sub btnAggiungi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAggiungi.Click
        If fdlgDatiMetrici.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

        ' The start button stays disabled after a run, so adding files afterwards drops the
        ' finished rows and re-enables the button for a new batch.
        If btnAvviaImport.Enabled = False Then
            lstFileImport.Items.Clear()
            btnAvviaImport.Enabled = True
        End If

        For Each f As String In fdlgDatiMetrici.FileNames
            ' Duplicates are found by bare file name, so a file with the same name in another
            ' folder is skipped as well.
            If ControllaSeFilePresente(System.IO.Path.GetFileName(f)) = False Then
                AggiungiFile(f)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds one supply file to the list, to be imported.
    ''' </summary>
    Sub AggiungiFile(ByVal pathFile As String)
        ' The empty fourth column is what bwkImport_DoWork reads as "still to import".
        Dim x As ListViewItem = lstFileImport.Items.Add(New ListViewItem((New String() {System.IO.Path.GetFileName(pathFile), System.IO.Path.GetDirectoryName(pathFile), "Non importato", ""})))
        x.UseItemStyleForSubItems = False
        x.SubItems(2).ForeColor = Color.Blue
        x.SubItems(0).Font = New Font(x.Font, FontStyle.Bold)
        x.SubItems(1).Font = New Font(x.Font, FontStyle.Bold)
        x.SubItems(2).Font = New Font(x.Font, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Exact, case-sensitive match on column 0; AggiornaImportato depends on these names being
    ''' unique, since it updates the first row that matches.
    ''' </summary>
    Function ControllaSeFilePresente(ByVal nome As String) As Boolean
        For Each x As ListViewItem In lstFileImport.Items
            If x.SubItems(0).Text = nome Then Return True
        Next
        Return False
    End Function

    Private Sub btnRimuovi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRimuovi.Click
        If lstFileImport.SelectedItems.Count = 0 Then Exit Sub
        If MessageBox.Show("Rimuovere gli elementi selezionati?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            For Each x As ListViewItem In lstFileImport.SelectedItems
                lstFileImport.Items.Remove(x)
            Next
        End If
    End Sub
#End Region

#Region "BGW"
    Private Sub btnAvviaImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAvviaImport.Click

        ' No row is checked for being importable, so a list of rows already imported still starts
        ' the worker, which skips them all and then shows the completion message.
        If lstFileImport.Items.Count = 0 Then
            MessageBox.Show("Aggiungere alla lista almeno un file di cui eseguire l'import", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If MessageBox.Show("Avviare l'import dei dati?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            importInCorso = True
            btnAvviaImport.Enabled = False
            btnAggiungi.Enabled = False
            btnRimuovi.Enabled = False
            btnChiudi.Enabled = False
            ProgressBar1.Style = ProgressBarStyle.Marquee

            ' The batch is a snapshot of columns 0, 1 and 3 taken on the UI thread; the worker
            ' reads only this copy.
            Dim dt As New List(Of InformazioniFlusso)
            For Each item As ListViewItem In lstFileImport.Items
                Dim linea As New InformazioniFlusso
                linea.Path = item.SubItems(1).Text
                linea.NomeFile = item.SubItems(0).Text
                linea.IDImport = item.SubItems(3).Text
                dt.Add(linea)
            Next
            ' The list arrives in bwkImport_DoWork as e.Argument.
            bwkImport.RunWorkerAsync(dt)
        End If
    End Sub

    ''' <summary>
    ''' stato codes: -1 shows err as a progress message, 0 success (err holds the new IDImport), 2
    ''' failure with err appended.
    ''' </summary>
    Private Sub AggiornaImportato(ByVal fileName As String, ByVal stato As Integer, ByVal err As String)
        ' Called from the worker thread, so the update is marshalled to the UI thread.
        If Me.InvokeRequired Then
            ' Invoke blocks the worker until the UI thread has run this same method again, where
            ' InvokeRequired is False, so status updates appear in the order they were sent.
            Me.Invoke(agg, New Object() {fileName, stato, err})
        Else
            ' If no row has this name, or stato is none of the three codes, nothing changes. For
            ' example, stato 0 with err "57" gives "Import completato con successo (codice flusso
            ' 57)" in green and "57" in column 3.
            For Each linea As ListViewItem In lstFileImport.Items
                If linea.SubItems(0).Text = fileName Then
                    Select Case stato
                        Case -1
                            linea.SubItems(2).Text = err
                            linea.SubItems(2).ForeColor = Color.DimGray
                        Case 0
                            linea.SubItems(2).Text = "Import completato con successo (codice flusso " & err & ")"
                            linea.SubItems(2).ForeColor = Color.Green
                            ' A non-empty column 3 marks the row as imported for any later copy of
                            ' the list.
                            linea.SubItems(3).Text = err
                        Case 2
                            linea.SubItems(2).Text = "Import non riuscito: " & err
                            linea.SubItems(2).ForeColor = Color.Red
                    End Select
                    Exit For
                End If
            Next
        End If
    End Sub

    Public Delegate Sub AggiornaImportatoDelegato(ByVal fileName As String, ByVal stato As Integer, ByVal err As String)
    ''' <summary>
    ''' Invoke runs this delegate; its signature must match AggiornaImportato and the argument
    ''' array.
    ''' </summary>
    Private agg As New AggiornaImportatoDelegato(AddressOf AggiornaImportato)

    ''' <summary>
    ''' Plain copy of one row, so the worker never reads ListView items.
    ''' </summary>
    Public Structure InformazioniFlusso
        Public Path As String
        Public NomeFile As String
        Public IDImport As String
    End Structure

    Private Sub bwkImport_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwkImport.DoWork
        ' e.Argument is the List(Of InformazioniFlusso) from btnAvviaImport_Click; files are
        ' processed one after another in list order.
        For Each linea As InformazioniFlusso In e.Argument
            Try
                ' Rows already imported keep their status text.
                If linea.IDImport = "" Then
                    AggiornaImportato(linea.NomeFile, -1, "Import in corso...")
                    ' The full path is rebuilt from the folder and name columns; the Long returned
                    ' is the new import id.
                    Dim IDImport As Long = myTarsu.EseguiImport(System.IO.Path.Combine(linea.Path, linea.NomeFile))
                    ' The id travels in the err argument, which case 0 of AggiornaImportato shows
                    ' and stores.
                    AggiornaImportato(linea.NomeFile, 0, IDImport.ToString)
                End If
            Catch ex As Exception
                ' A failed file is marked in red, and the loop carries on with the next one.
                AggiornaImportato(linea.NomeFile, 2, ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Raised from inside EseguiImport on the worker thread.
    ''' </summary>
    Sub myTarsu_MessaggioImport(ByVal messaggio As String, ByVal nomeFile As String) Handles myTarsu.MessaggioImport
        ' Runs on the worker thread during EseguiImport; the message reaches the list only if
        ' nomeFile equals the name in column 0, without the folder.
        AggiornaImportato(nomeFile, -1, "Import in corso: " & messaggio)
    End Sub

    ''' <summary>
    ''' Raised on the UI thread once DoWork returns; btnAvviaImport is deliberately left disabled,
    ''' so the next btnAggiungi_Click clears the list.
    ''' </summary>
    Private Sub bwkImport_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwkImport.RunWorkerCompleted
        ProgressBar1.Style = ProgressBarStyle.Blocks
        btnAggiungi.Enabled = True
        btnRimuovi.Enabled = True
        btnChiudi.Enabled = True
        importInCorso = False
        MessageBox.Show("Procedura di import terminata", "Import avvenuto", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

#End Region

    Private Sub btnChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChiudi.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancels every close, whether from btnChiudi or the window's own close box, until the flag is
    ''' cleared.
    ''' </summary>
    Private Sub frmImport_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If importInCorso = True Then
            e.Cancel = True
        End If
    End Sub

End Class
