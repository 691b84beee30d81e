''' <summary>
''' A form that checks user-chosen files, lists each with a colored status and then imports the
''' eligible ones on a background worker. Every method finds a row by rebuilding its full path from
''' the directory column and the name column, and the worker's status reports are matched back to
''' rows this way. AggiornaImportato moves each status update from the worker thread to the UI
''' thread through the agg delegate. importInCorso is set before the worker starts and cleared when
''' it completes, and closing the form is refused while it is set.
''' </summary>
Public Class frmImportGestionaleTarsu3

#Region "Campi/Classi Privati"

    ''' <summary>
    ''' True from the start of a run until RunWorkerCompleted; FormClosing cancels any close while
    ''' it is set.
    ''' </summary>
    Private importInCorso As Boolean = False
    ''' <summary>
    ''' One instance serves both the check done when files are added and every import in the worker
    ''' loop.
    ''' </summary>
    Private WithEvents impFlus As New TARSUGestionaleImport3
    ''' <summary>
    ''' Lets AggiornaImportato call itself again on the UI thread when the worker calls it.
    ''' </summary>
    Private agg As AggiornaImportatoDelegato = AddressOf AggiornaImportato

    Public Delegate Sub AggiornaImportatoDelegato(ByVal path As String, ByVal stato As Integer, ByVal err As String)

    ''' <summary>
    ''' Carries one list row to the worker; a non-empty IDImport makes the worker skip that file.
    ''' </summary>
    Public Structure InformazioniFlusso

        Dim Path As String
        Dim IDImport As String

    End Structure

#End Region

#Region "Eventi della Form"

    Private Sub frmEnterpriseTarsuImporta3_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

    End Sub

#End Region

#Region "Eventi dei Controlli"

    Private Sub btnAggiungi_Click(sender As System.Object, e As System.EventArgs) Handles btnAggiungi.Click

        Dim ris As DialogResult = OpenFileDialog1.ShowDialog

        If ris <> Windows.Forms.DialogResult.OK Then Exit Sub

        ' The start button stays disabled after a run, so the first add after a run clears the
        ' previous results and enables it again.
        If Me.btnAvviaImport.Enabled = False Then
            Me.lstFileImport.Items.Clear()
            Me.btnAvviaImport.Enabled = True
        End If

        Dim f As String
        Dim dep As String
        Dim s As TARSUGestionaleImport3.StatoControllo

        For Each f In OpenFileDialog1.FileNames

            ' Skips any file whose rebuilt path already exists in the list, for example directory
            ' "C:\dati" plus name "a.txt" against "C:\dati\a.txt". The test is an exact string
            ' match.
            If ControllaSeFilePresente(f) Then Continue For

            ' Resets dep for each file, so an earlier file's value cannot carry into this row's
            ' fourth column.
            dep = String.Empty
            s = impFlus.ControllaFile(dep, f)
            If s = TARSUGestionaleImport3.StatoControllo.Ok Then
                ' The empty fourth column marks the file as importable: the start step includes it
                ' and leaves IDImport unset.
                Dim Item As ListViewItem = lstFileImport.Items.Add(New ListViewItem(New String() {IO.Path.GetFileName(f), IO.Path.GetDirectoryName(f), "Non importato", ""})) 'aggiunto un elemento vuoto per IDImport
                Item.UseItemStyleForSubItems = False
                Item.SubItems(2).ForeColor = Color.Blue
                Item.SubItems(0).Font = New Font(Item.Font, FontStyle.Bold)
                Item.SubItems(1).Font = New Font(Item.Font, FontStyle.Bold)
                Item.SubItems(2).Font = New Font(Item.Font, FontStyle.Bold)
            ElseIf s = TARSUGestionaleImport3.StatoControllo.Importato Then
                ' Puts dep in the fourth column, where the start step reads it as IDImport and the
                ' worker skips the file.
                Dim ItemE As ListViewItem = lstFileImport.Items.Add(New ListViewItem(New String() {IO.Path.GetFileName(f), IO.Path.GetDirectoryName(f), "File già importato, impossibile importare", dep}))
                ItemE.UseItemStyleForSubItems = False
                ItemE.SubItems(2).ForeColor = Color.Orange
                ItemE.SubItems(0).Font = New Font(ItemE.Font, FontStyle.Bold)
                ItemE.SubItems(1).Font = New Font(ItemE.Font, FontStyle.Bold)
                ItemE.SubItems(2).Font = New Font(ItemE.Font, FontStyle.Bold)
            ElseIf s = TARSUGestionaleImport3.StatoControllo.FileNonImportabile Then
                ' This row has only three columns, so the start step's column-count test leaves
                ' the file out of the import.
                Dim ItemE As ListViewItem = lstFileImport.Items.Add(New ListViewItem(New String() {IO.Path.GetFileName(f), IO.Path.GetDirectoryName(f), "File non importabile"}))
                ItemE.UseItemStyleForSubItems = False
                ItemE.SubItems(2).ForeColor = Color.Red
                ItemE.SubItems(0).Font = New Font(ItemE.Font, FontStyle.Bold)
                ItemE.SubItems(1).Font = New Font(ItemE.Font, FontStyle.Bold)
                ItemE.SubItems(2).Font = New Font(ItemE.Font, FontStyle.Bold)
            End If

        Next f


    End Sub

    Public Function ControllaSeFilePresente(ByVal nome As String) As Boolean

        Dim i As ListViewItem

        For Each i In lstFileImport.Items

            ' Uses the same path rebuild as the start step and AggiornaImportato.
            If i.SubItems(1).Text & "\" & i.SubItems(0).Text = nome Then Return True

        Next

        Return False

    End Function

    Private Sub btnRimuovi_Click(sender As System.Object, e As System.EventArgs) Handles btnRimuovi.Click

        If lstFileImport.SelectedItems.Count = 0 Then Exit Sub

        Dim ris As DialogResult = MessageBox.Show("Rimuovere gli elementi selezionati?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If ris <> Windows.Forms.DialogResult.Yes Then Exit Sub

        For Each i As ListViewItem In lstFileImport.SelectedItems

            lstFileImport.Items.Remove(i)

        Next

    End Sub

    Private Sub btnAvviaImport_Click(sender As System.Object, e As System.EventArgs) Handles btnAvviaImport.Click

        If lstFileImport.Items.Count = 0 Then

            MessageBox.Show("Aggiungere alla lista almeno un file di cui eseguire l'import", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub

        End If

        Dim ris As DialogResult = MessageBox.Show("Avviare l'import dei dati?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If ris <> Windows.Forms.DialogResult.Yes Then Exit Sub

        ' All buttons are disabled before the worker starts, so the list cannot change while the
        ' worker reports by path.
        importInCorso = True
        btnAvviaImport.Enabled = False
        btnAggiungi.Enabled = False
        btnRimuovi.Enabled = False
        btnChiudi.Enabled = False
        ProgressBar1.Style = ProgressBarStyle.Marquee

        Dim files As New List(Of InformazioniFlusso)
        Dim inf As InformazioniFlusso

        For Each LVitem As ListViewItem In lstFileImport.Items

            ' Rows with fewer than four columns were found unimportable when added.
            If LVitem.SubItems.Count < 4 Then Continue For
            inf = New InformazioniFlusso
            inf.Path = LVitem.SubItems(1).Text & "\" & LVitem.SubItems(0).Text
            ' An empty fourth column leaves IDImport as Nothing, and VB string comparison treats
            ' Nothing as "", so the worker imports the file.
            If LVitem.SubItems(3).Text <> "" Then inf.IDImport = LVitem.SubItems(3).Text
            files.Add(inf)

        Next
        ' The worker gets a snapshot list and does not read the list view itself.
        Me.bwkImport.RunWorkerAsync(files)

    End Sub

    Private Sub AggiornaImportato(ByVal path As String, ByVal stato As Integer, ByVal mess As String)

        ' From the worker thread, Invoke blocks until the UI thread has run this method again,
        ' this time with InvokeRequired false.
        If Me.InvokeRequired = True Then

            Me.Invoke(agg, path, stato, mess)

        Else

            Dim itm As ListViewItem = Nothing
            ' Uses the first row whose rebuilt path matches; if no row matches, the update is
            ' dropped.
            For Each lvitem As ListViewItem In lstFileImport.Items

                If lvitem.SubItems(1).Text & "\" & lvitem.SubItems(0).Text = path Then

                    itm = lvitem
                    Exit For

                End If

            Next

            If itm IsNot Nothing Then
                ' Codes: -1 progress, with the message or a default text; 0 success; 1 done with
                ' errors; 2 failure, with any message appended; 3 old flow being deleted. This
                ' form's worker sends only -1, 0 and 2, and any other code changes nothing.
                Select Case stato
                    Case -1
                        If mess.Trim <> "" Then
                            itm.SubItems(2).Text = mess
                        Else
                            itm.SubItems(2).Text = "Import in corso..."
                        End If
                        itm.SubItems(2).ForeColor = Color.DimGray
                    Case 0
                        itm.SubItems(2).Text = "Import completato con successo"
                        itm.SubItems(2).ForeColor = Color.Green
                    Case 1
                        itm.SubItems(2).Text = "Import completato con errori"
                        itm.SubItems(2).ForeColor = Color.Yellow
                    Case 2
                        itm.SubItems(2).Text = "Import non riuscito"
                        If mess.Trim <> "" Then itm.SubItems(2).Text &= ": " & mess
                        itm.SubItems(2).ForeColor = Color.Red
                    Case 3
                        itm.SubItems(2).Text = "Cancellazione vecchio flusso in corso..."
                        itm.SubItems(2).ForeColor = Color.DimGray
                End Select

            End If

        End If

    End Sub

    Private Sub bwkImport_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwkImport.DoWork

        Dim inf As InformazioniFlusso
        For Each inf In e.Argument
            Try
                ' Files already imported keep their orange status and are not sent to the
                ' importer.
                If inf.IDImport <> "" Then Continue For
                AggiornaImportato(inf.Path, -1, "")
                ' Removing before adding keeps a single subscription across iterations, so each
                ' message updates the row once.
                RemoveHandler impFlus.MessaggioImport, AddressOf Import_MessaggioImport
                AddHandler impFlus.MessaggioImport, AddressOf Import_MessaggioImport
                ' Messages raised during the import arrive through Import_MessaggioImport while
                ' this call runs.
                impFlus.EseguiImport(inf.Path)
                AggiornaImportato(inf.Path, 0, "")

            Catch ex As Exception
                ' A failure marks only this file, and the loop goes on with the next one.
                AggiornaImportato(inf.Path, 2, ex.Message)
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Sent as code -1, so the row shows the message in gray.
    ''' </summary>
    Public Sub Import_MessaggioImport(ByVal messaggio As String, ByVal path As String)

        AggiornaImportato(path, -1, messaggio)

    End Sub

    Private Sub bwkImport_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwkImport.RunWorkerCompleted

        ' Runs on the UI thread. The start button stays disabled, which makes the next add clear
        ' the results.
        ProgressBar1.Style = ProgressBarStyle.Blocks
        btnAggiungi.Enabled = True
        btnRimuovi.Enabled = True
        btnChiudi.Enabled = True
        importInCorso = False
        MessageBox.Show("Procedura di import terminata", "Import avvenuto", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    Private Sub btnChiudi_Click(sender As System.Object, e As System.EventArgs) Handles btnChiudi.Click

        Me.Close()

    End Sub

    Private Sub frmImport_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Refuses the close while the worker is still processing files.
        If importInCorso = True Then

            e.Cancel = True
            Exit Sub

        End If

    End Sub

#End Region

End Class
