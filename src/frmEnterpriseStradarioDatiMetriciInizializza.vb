''' <summary>
''' Runs three street-register operations on one shared Stradario instance: regenerating the
''' register, checking for similar streets, and associating identifiers with addresses. Regeneration
''' and association run synchronously on the UI thread behind confirmation prompts, then report
''' completion or the exception message. The similarity check runs on a BackgroundWorker. While it
''' runs, both group boxes are disabled and progress events from the Stradario are marshalled to the
''' UI thread to drive the progress bar. The completion handler then re-enables the groups and
''' reports any error.
''' </summary>
Public Class frmEnterpriseStradarioDatiMetriciInizializza

    ''' <summary>
    ''' WithEvents is what lets the Handles clause on the progress method subscribe to this
    ''' instance's event.
    ''' </summary>
    Private WithEvents myStr As New Stradario

    Private Sub frmEnterpriseStradarioCatastoInizializza_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btnDatiMetriciAvviaGenerazione_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDatiMetriciAvviaGenerazione.Click
        ' Two successive confirmations are required, and answering No to either one leaves the
        ' register untouched.
        If MessageBox.Show("Avviando la generazione verrà completamente eliminato lo stradario corrente, si è sicuri di voler proseguire?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
        If MessageBox.Show("Eliminare e rigenerare lo stradario?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

        ' Generation runs synchronously, so the form stays unresponsive until it ends, and any
        ' exception is shown rather than propagated.
        Try
            'Genero lo stradario
            myStr.DatiMetriciGeneraStradario()

            'Ritorno un messaggio di avvenuta modifica
            MessageBox.Show("Operazione completata", "Completo", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("Errore durante l'esecuzione: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnDatiMetriciVerificaSomiglianze_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDatiMetriciVerificaSomiglianze.Click
        If MessageBox.Show("Avviando la procedura, l'operazione potrebbe durare alcuni minuti e non sarà possibili interromperla. Continuare?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

        'Disabilito i gruppi
        gbxAvviaCreazioneStradario.Enabled = False
        ' Both groups stay disabled until RunWorkerCompleted re-enables them.
        gbxAssociazioneIdentificativi.Enabled = False
        'Avvio la ricerca in modalità background
        bckDatiMetriciControllaSomiglianze.RunWorkerAsync()
    End Sub

    Private Sub bckDatiMetriciControllaSomiglianze_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bckDatiMetriciControllaSomiglianze.DoWork
        ' This runs on the worker thread, and an exception here is not caught locally but arrives
        ' as e.Error in RunWorkerCompleted.
        myStr.DatiMetriciVerificaSomiglianze()
    End Sub

    'Progresso 
    Sub myStr_DatiMetriciVerificaSomiglianze_Progresso(ByVal corrente As Integer, ByVal numEle As Integer) Handles myStr.DatiMetriciVerificaSomiglianze_Progresso
        'Faccio invocare il progresso, funziona perchè è in background
        If Me.InvokeRequired Then
            ' The event is raised from the worker thread, so the handler re-invokes itself on the
            ' UI thread with the same arguments, and that second call takes the Else branch;
            ' Invoke blocks the worker until the bar is updated.
            Me.Invoke(New Stradario.DatiMetriciVerificaSomiglianze_Progresso_Delego(AddressOf myStr_DatiMetriciVerificaSomiglianze_Progresso), New Object() {corrente, numEle})
        Else
            ' Maximum is set before Value because a Value above Maximum throws; for example,
            ' corrente 40 with numEle 120 fills a third of the bar.
            pbarCalcoloStradeSimili.Maximum = numEle
            pbarCalcoloStradeSimili.Value = corrente
        End If
    End Sub

    Private Sub bckDatiMetriciControllaSomiglianze_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bckDatiMetriciControllaSomiglianze.RunWorkerCompleted
        'Riabilito i gruppi
        gbxAvviaCreazioneStradario.Enabled = True
        gbxAssociazioneIdentificativi.Enabled = True
        ' The groups are re-enabled on success and on failure alike, and on success no message is
        ' shown.
        If e.Error IsNot Nothing Then
            MessageBox.Show("Errore durante l'esecuzione: " & e.Error.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub btnDatiMetriciStradarioAssociaIdentificativi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDatiMetriciStradarioAssociaIdentificativi.Click
        If MessageBox.Show("Avviando la procedura, l'operazione potrebbe durare alcuni minuti e non sarà possibili interromperla. Continuare?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

        ' Unlike the similarity check, association runs on the UI thread after a single
        ' confirmation.
        Try
            'Associo gli identificativi agli indirizzi dello stradario
            myStr.DatiMetriciInizializzaIdentificativi()

            'Ritorno un messaggio di avvenuta modifica
            MessageBox.Show("Operazione completata", "Completo", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("Errore durante l'esecuzione: " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
