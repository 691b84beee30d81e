''' <summary>
''' Lets the user build a list of spreadsheet import files, check each one against the importer, run
''' the import on a background worker and show per-file results in the list view. Rows added by
''' btnAggiungi_Click carry the directory and file name, which are joined back into a full path to
''' match rows. btnAvviaImport_Click passes a list of InformazioniFlusso plus a log path to
''' bwkImport_DoWork. The worker reports through AggiornaImportato, which marshals onto the UI
''' thread. The importInCorso flag locks buttons and blocks closing until RunWorkerCompleted clears
''' it.
''' </summary>
Public Class frmImportGestionaleTarsu2

    Private WithEvents impFlus As New TARSUGestionaleImport2
    Private importInCorso As Boolean = False

    ''' <summary>
    ''' Prebuilt delegate that AggiornaImportato passes to Invoke when it is called from the worker
    ''' thread.
    ''' </summary>
    Private agg As New AggiornaImportatoDelegato(AddressOf AggiornaImportato)

    Public Delegate Sub AggiornaImportatoDelegato(ByVal path As String, ByVal stato As Integer, ByVal err As String)


    Private Sub frmEnterpriseTarsuImporta2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Private Sub btnAggiungi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAggiungi.Click
        If ofdFlussi.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The completion handler does not re-enable the start button. So adding files after a
            ' finished run first clears the old rows and results.
            If Not btnAvviaImport.Enabled Then
                lstFileImport.Items.Clear()
                btnAvviaImport.Enabled = True
            End If

            For Each File As String In ofdFlussi.FileNames
                ' Paths already in the list are skipped silently, so picking the same file twice
                ' adds one row.
                If Not ControllaSeFilePresente(File) Then
                    Dim mess As String = String.Empty
                    ' ControllaFile classifies the file and may fill mess by reference. Only the
                    ' Importato case stores mess, in a fourth column that DoWork later reads as an
                    ' import ID.
                    Select Case impFlus.ControllaFile(mess, File)
                        Case TARSUGestionaleImport2.StatoControllo.Ok
                            Dim lvItem As ListViewItem = lstFileImport.Items.Add(New ListViewItem(New String() {IO.Path.GetFileName(File), IO.Path.GetDirectoryName(File), "Non importato", ""}))
                            lvItem.UseItemStyleForSubItems = False

                            lvItem.SubItems(2).ForeColor = Color.Blue
                            lvItem.SubItems(0).Font = New Font(lvItem.Font, FontStyle.Bold)
                            lvItem.SubItems(1).Font = New Font(lvItem.Font, FontStyle.Bold)
                            lvItem.SubItems(2).Font = New Font(lvItem.Font, FontStyle.Bold)

                        Case TARSUGestionaleImport2.StatoControllo.Importato
                            Dim lvItem As ListViewItem = lstFileImport.Items.Add(New ListViewItem(New String() {IO.Path.GetFileName(File), IO.Path.GetDirectoryName(File), "File già importato, impossibile importare", mess}))
                            lvItem.UseItemStyleForSubItems = False

                            lvItem.SubItems(2).ForeColor = Color.Orange
                            lvItem.SubItems(0).Font = New Font(lvItem.Font, FontStyle.Bold)
                            lvItem.SubItems(1).Font = New Font(lvItem.Font, FontStyle.Bold)
                            lvItem.SubItems(2).Font = New Font(lvItem.Font, FontStyle.Bold)

                        Case TARSUGestionaleImport2.StatoControllo.FileNonImportabile
                            ' This row gets only three columns, so btnAvviaImport_Click leaves it
                            ' out of the import.
                            Dim lvItem As ListViewItem = lstFileImport.Items.Add(New ListViewItem(New String() {IO.Path.GetFileName(File), IO.Path.GetDirectoryName(File), "File non importabile"}))
                            lvItem.UseItemStyleForSubItems = False

                            lvItem.SubItems(2).ForeColor = Color.Red
                            lvItem.SubItems(0).Font = New Font(lvItem.Font, FontStyle.Bold)
                            lvItem.SubItems(1).Font = New Font(lvItem.Font, FontStyle.Bold)
                            lvItem.SubItems(2).Font = New Font(lvItem.Font, FontStyle.Bold)
                    End Select
                End If
            Next
        End If
    End Sub
    Function ControllaSeFilePresente(ByVal nome As String) As Boolean
        For Each lvItem As ListViewItem In lstFileImport.Items
            ' Rebuilds the full path from the directory and name columns. For example "C:\dati" &
            ' "\" & "a.xls" gives "C:\dati\a.xls". The comparison is an exact, case-sensitive
            ' string match.
            If lvItem.SubItems(1).Text & "\" & lvItem.SubItems(0).Text = nome Then
                Return True
            End If
        Next

        Return False
    End Function
    Private Sub btnRimuovi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRimuovi.Click
        If lstFileImport.SelectedItems.Count = 0 Then Return
        If MessageBox.Show("Rimuovere gli elementi selezionati?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            For Each lvItem As ListViewItem In lstFileImport.SelectedItems
                lstFileImport.Items.Remove(lvItem)
            Next
        End If
    End Sub
    Private Sub btnAvviaImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAvviaImport.Click
        If lstFileImport.Items.Count = 0 Then
            MessageBox.Show("Aggiungere alla lista almeno un file di cui eseguire l'import", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim save As New SaveFileDialog
        save.Title = "Salvataggio file di LOG per gli eventuali errori d'importazione"
        save.Filter = "Log errori (*.log)|*.log"

        ' The log path is chosen before the confirmation prompt. Cancelling here returns before
        ' any state changes.
        If Not save.ShowDialog = Windows.Forms.DialogResult.OK Then Return


        If MessageBox.Show("Avviare l'import dei dati?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' While this flag is True, frmImport_FormClosing cancels every close attempt.
            importInCorso = True
            btnAvviaImport.Enabled = False
            btnAggiungi.Enabled = False
            btnRimuovi.Enabled = False
            btnChiudi.Enabled = False
            ProgressBar1.Style = ProgressBarStyle.Marquee

            Dim InfFlussi As New List(Of InformazioniFlusso)
            For Each lvItem As ListViewItem In lstFileImport.Items
                ' Rows for files that cannot be imported have only three columns and are left out.
                If lvItem.SubItems.Count < 4 Then Continue For
                Dim Inf As New InformazioniFlusso

                ' Uses the same directory-plus-name join as ControllaSeFilePresente, so
                ' AggiornaImportato can find this row again by path.
                Inf.Path = lvItem.SubItems(1).Text & "\" & lvItem.SubItems(0).Text

                ' An empty fourth column leaves IDImport as Nothing. In VB string comparison,
                ' Nothing <> "" is False, so such files are still imported.
                If lvItem.SubItems(3).Text <> "" Then
                    Inf.IDImport = lvItem.SubItems(3).Text
                End If

                InfFlussi.Add(Inf)
            Next

            ' DoWork reads this array by position: index 0 is the file list and index 1 is the log
            ' file path.
            bwkImport.RunWorkerAsync(New Object() {InfFlussi, save.FileName})
        End If
    End Sub
    Private Sub AggiornaImportato(ByVal path As String, ByVal stato As Integer, ByVal mess As String)
        If InvokeRequired Then
            ' Invoke is synchronous. It reruns this method on the UI thread, where InvokeRequired
            ' is False, and the worker waits until the list view is updated.
            Me.Invoke(agg, path, stato, mess)
        Else
            Dim newItem As ListViewItem = Nothing
            For Each lvItem As ListViewItem In lstFileImport.Items
                If lvItem.SubItems(1).Text & "\" & lvItem.SubItems(0).Text = path Then
                    newItem = lvItem
                    Exit For
                End If
            Next

            If Not newItem Is Nothing Then
                ' State codes are -1 for in progress with an optional message, 0 for success, 1
                ' for done with errors, 2 for failure with an optional reason and 3 for deleting
                ' an old stream. Unknown codes leave the row unchanged.
                Select Case stato
                    Case -1
                        If mess.Trim <> "" Then
                            newItem.SubItems(2).Text = mess
                        Else
                            newItem.SubItems(2).Text = "Import in corso..."
                        End If


                        newItem.SubItems(2).ForeColor = Color.DimGray
                    Case 0
                        newItem.SubItems(2).Text = "Import completato con successo"
                        newItem.SubItems(2).ForeColor = Color.Green
                    Case 1
                        newItem.SubItems(2).Text = "Import completato con errori"
                        newItem.SubItems(2).ForeColor = Color.Yellow
                    Case 2
                        newItem.SubItems(2).Text = "Import non riuscito"
                        If mess.Trim <> "" Then

                            ' For example, a failure with message "foglio mancante" shows "Import
                            ' non riuscito: foglio mancante".
                            newItem.SubItems(2).Text += ": " & mess
                        End If
                        newItem.SubItems(2).ForeColor = Color.Red
                    Case 3
                        newItem.SubItems(2).Text = "Cancellazione vecchio flusso in corso..."
                        newItem.SubItems(2).ForeColor = Color.DimGray

                End Select
            End If
        End If
    End Sub

    Private Sub bwkImport_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwkImport.DoWork
        ' Runs on the worker thread, so every UI change goes through AggiornaImportato. The
        ' argument is read late-bound as the list built in btnAvviaImport_Click.
        For Each inf As InformazioniFlusso In e.Argument(0)
            Try
                ' Rows holding a value in the fourth column (files reported as already imported)
                ' are skipped without any status change.
                If inf.IDImport <> "" Then
                    Continue For
                End If

                AggiornaImportato(inf.Path, -1, "")
                ' Removing before adding keeps exactly one subscription, so progress messages are
                ' not shown twice across files or repeated runs.
                RemoveHandler impFlus.MessaggioImport, AddressOf Import_MessaggioImport
                AddHandler impFlus.MessaggioImport, AddressOf Import_MessaggioImport

                ' The check trims the path and ignores case, so "C:\x\Dati.XLSX " qualifies.
                If inf.Path.Trim.ToLower.EndsWith(".xls") Or inf.Path.Trim.ToLower.EndsWith(".xlsx") Then

                    impFlus.EseguiImport( _
                          inf.Path, _
                          CStr(e.Argument(1)) _
                    )

                End If

                ' Reached only when no exception was thrown for this file.
                AggiornaImportato(inf.Path, 0, "")
            Catch ex As Exception
                ' Exceptions are caught per file, so one failed file is marked red and the loop
                ' goes on with the next.
                AggiornaImportato(inf.Path, 2, ex.Message)
            End Try
        Next


    End Sub

    ''' <summary>
    ''' Handles the importer's MessaggioImport event, raised during EseguiImport on the worker
    ''' thread. It shows the text as an in-progress status on the row that matches path.
    ''' </summary>
    Public Sub Import_MessaggioImport(ByVal messaggio As String, ByVal path As String)
        AggiornaImportato(path, -1, messaggio)
    End Sub

    Private Sub bwkImport_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwkImport.RunWorkerCompleted
        ' Runs on the UI thread after DoWork ends. It unlocks the controls except the start
        ' button, then clears the flag so the form can close.
        ProgressBar1.Style = ProgressBarStyle.Blocks
        btnAggiungi.Enabled = True
        btnRimuovi.Enabled = True
        btnChiudi.Enabled = True
        importInCorso = False
        MessageBox.Show("Procedura di import terminata", "Import avvenuto", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub btnChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChiudi.Click
        Me.Close()
    End Sub

    Private Sub frmImport_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If importInCorso Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' A value type, so the copy added to InfFlussi is independent of the local Inf.
    ''' </summary>
    Public Structure InformazioniFlusso
        Public Path As String
        Public IDImport As String
    End Structure
End Class
