''' <summary>
''' A form that collects the paths of three input tables and an error-log file, then runs the import
''' on a BackgroundWorker through the myTarsuGestionale instance. The worker receives every path and
''' the separator as a string array, so it never reads the form's controls. Progress events raised
''' during ImportaDati are marshalled back to the UI thread to update the progress bar and label.
''' Cancelling only goes through the importer's AnnullaImport, and the completion handler reads
''' ImportAnnullato and the worker's {success, message} result to choose its report. Closing the
''' form is refused while the worker runs.
''' </summary>
Public Class frmImportGestionaleTarsu
    Private WithEvents myTarsuGestionale As New TARSUGestionale

    ''' <summary>
    ''' The "*.*" filter accepts any file. Only the chosen path is stored; ControllaFileImportare
    ''' checks it when the import starts.
    ''' </summary>
    Private Sub btnSfogliaTARSUDenunce_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSfogliaTARSUDenunce.Click
        Dim myOpenFile As New OpenFileDialog

        myOpenFile.Filter = "File tabella denunce|*.*"
        myOpenFile.Title = "Selezionare il file contenente la tabella delle denunce"
        myOpenFile.Multiselect = False

        If myOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.txtPathTARSUDenunce.Text = myOpenFile.FileName
        End If
    End Sub
    Private Sub btnSfogliaTARSUOggetti_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSfogliaTARSUOggetti.Click
        Dim myOpenFile As New OpenFileDialog

        myOpenFile.Filter = "File tabella oggetti|*.*"
        myOpenFile.Title = "Selezionare il file contenente la tabella degli oggetti"

        If myOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.txtPathTARSUOggetti.Text = myOpenFile.FileName
        End If
    End Sub
    Private Sub btnSfogliaTARSUContribuenti_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSfogliaTARSUContribuenti.Click
        Dim myOpenFile As New OpenFileDialog

        myOpenFile.Filter = "File tabella contribuenti|*.*"
        myOpenFile.Title = "Selezionare il file contenente la tabella dei contribuenti"
        myOpenFile.Multiselect = False

        If myOpenFile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.txtPathTARSUContribuenti.Text = myOpenFile.FileName
        End If
    End Sub

    ''' <summary>
    ''' Checks the three tables in a fixed order: denunce, oggetti, contribuenti. It stops at the
    ''' first failure, shows a warning, focuses the offending box and returns False. For example,
    ''' with an empty denunce path and a missing oggetti file, only the denunce message appears. The
    ''' log path is not checked here.
    ''' </summary>
    Function ControllaFileImportare()
        If Me.txtPathTARSUDenunce.Text = "" Then
            MessageBox.Show("Selezionare il file TABELLA DENUNCE da importare", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtPathTARSUDenunce.Focus()
            Return False
        End If

        ' This runs after the empty check, so a blank box gets the "select" message rather than
        ' "not found".
        If Not IO.File.Exists(Me.txtPathTARSUDenunce.Text) Then
            MessageBox.Show("Il file TABELLA DENUNCE da importare non è stato trovato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtPathTARSUDenunce.Focus()
            Return False
        End If

        If Me.txtPathTARSUOggetti.Text = "" Then
            MessageBox.Show("Selezionare il file TABELLA OGGETTI da importare", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtPathTARSUOggetti.Focus()
            Return False
        End If

        If Not IO.File.Exists(Me.txtPathTARSUOggetti.Text) Then
            MessageBox.Show("Il file TABELLA OGGETTI da importare non è stato trovato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtPathTARSUOggetti.Focus()
            Return False
        End If

        If Me.txtPathTARSUContribuenti.Text = "" Then
            MessageBox.Show("Selezionare il file TABELLA CONTRIBUENTI da importare", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtPathTARSUContribuenti.Focus()
            Return False
        End If

        If Not IO.File.Exists(Me.txtPathTARSUContribuenti.Text) Then
            MessageBox.Show("Il file TABELLA CONTRIBUENTI da importare non è stato trovato", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.txtPathTARSUContribuenti.Focus()
            Return False
        End If

        Return True
    End Function

    Private Sub btnAvviaImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAvviaImport.Click
        If Not ControllaFileImportare() Then
            Exit Sub
        End If

        ' The confirmation comes after validation, so the user is never asked to start an import
        ' that would fail on a missing file.
        If MessageBox.Show("Avviare l'import dei file?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Me.lblMessaggioImport.Text = "Caricamento in corso..."

        'Carica in BackgroundWorker 
        'all'interno del progress viene messaggio.
        ' The worker gets the separator and the paths as its argument, since it may not read the text boxes.
        bckImport.RunWorkerAsync(New String() {Me.txtSeparatoreCampi.Text, Me.txtFileLog.Text, Me.txtPathTARSUDenunce.Text, Me.txtPathTARSUOggetti.Text, Me.txtPathTARSUContribuenti.Text})

        ' The worker already holds the text box values, so the Start and Browse buttons are
        ' swapped or disabled only to block a second run; RunWorkerCompleted restores them.
        btnAnnullaImport.Visible = True
        btnAvviaImport.Visible = False

        btnSfogliaTARSUContribuenti.Enabled = False
        btnSfogliaTARSUDenunce.Enabled = False
        btnSfogliaTARSUOggetti.Enabled = False

    End Sub
    Private Sub btnAnnullaImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnullaImport.Click
        If MessageBox.Show("Annullare l'importazione in corso?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If

        ' This only asks the importer to stop. The outcome is read back through ImportAnnullato
        ' when the worker completes.
        Me.myTarsuGestionale.AnnullaImport()

    End Sub

    ' VARIE PER DEL BACKGROUND WORKER
    Private Sub bckImport_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bckImport.DoWork
        ' The argument indexes follow the array built in btnAvviaImport_Click: 0 is the separator,
        ' 1 the log path, and 2 to 4 the denunce, oggetti and contribuenti tables.
        Try
            ' TracciatoSeparatore is set on the type, not the instance, so the value is shared by
            ' every TARSUGestionale.
            TARSUGestionale.TracciatoSeparatore = e.Argument(0)
            Me.myTarsuGestionale.ImportaDati(e.Argument(1), e.Argument(2), e.Argument(3), e.Argument(4))

            ' The result is always a two-element array, a success flag and a message. A thrown
            ' exception becomes {False, message} instead of reaching e.Error, so the completion
            ' handler can always index e.Result.
            e.Result = New Object() {True, ""}
        Catch ex As Exception
            e.Result = New Object() {False, ex.Message}
        End Try
    End Sub

    Public Sub myTarsuGestionale_MessaggioImport(ByVal messaggio As String, ByVal corrente As Integer, ByVal max As Integer, ByVal numErrori As Integer) Handles myTarsuGestionale.MessaggioImport

        'Questo è perchè non si può cambiare thread al form...
        If Me.InvokeRequired Then
            ' Events raised on the worker thread re-enter this method on the UI thread with the
            ' same arguments. The worker blocks until the update is done, and the second pass
            ' takes the Else branch.
            Me.Invoke(New TARSUGestionale.MessaggioImportDelegato(AddressOf myTarsuGestionale_MessaggioImport), New Object() {messaggio, corrente, max, numErrori})
        Else
            ' Maximum is set before Value, so a step such as max 500 and corrente 120 stays within
            ' the bar's range.
            pbarImport.Maximum = max
            pbarImport.Value = corrente
            ' A messaggio "X" with numErrori 3 is shown as "X con 3 errori".
            Me.lblMessaggioImport.Text = messaggio & " con " & numErrori.ToString() & " errori"
        End If
    End Sub

    Private Sub bckImport_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bckImport.RunWorkerCompleted
        Me.btnAnnullaImport.Visible = False
        Me.btnAvviaImport.Visible = True
        btnSfogliaTARSUContribuenti.Enabled = True
        btnSfogliaTARSUDenunce.Enabled = True
        btnSfogliaTARSUOggetti.Enabled = True
        ' Setting Maximum and Value both to 1 shows a full bar whatever the last reported step
        ' was.
        pbarImport.Maximum = 1
        pbarImport.Value = 1

        ' Cancellation is tested first, so a cancelled run reports "annullata" regardless of the
        ' worker's result.
        If Me.myTarsuGestionale.ImportAnnullato Then
            Me.lblMessaggioImport.Text = "Importazione annullata"
            MessageBox.Show("Importazione annullata", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Me.lblMessaggioImport.Text = "Sincronizzazione completata"
            ' Element 0 is the Boolean set in bckImport_DoWork, and element 1 carries the
            ' exception message on failure.
            If e.Result(0) Then
                MessageBox.Show("Importazione completata con successo", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Importazione completata con errori:" & e.Result(1), "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    ' EVENTUALE DOMANDA PER CHIUSURA IN CORSO 
    Private Sub frmEnterpriseICIImporta_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is cancelled while the worker runs, because its progress events still update
        ' this form's controls.
        If bckImport.IsBusy Then
            MessageBox.Show("Impossibile chiudere, importazione in corso", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
            e.Cancel = True
        End If
    End Sub

    ' LOG
    Private Sub btnSalvaIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalvaIn.Click
        ' This only picks the log path. It reaches the importer as argument 1 when the import
        ' starts.
        Dim saveLog As New SaveFileDialog

        saveLog.Filter = "File log errori|*.log"
        saveLog.Title = "Salvare il file log con nome"

        If saveLog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtFileLog.Text = saveLog.FileName
        End If
    End Sub
End Class
