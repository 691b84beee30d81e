''' <summary>
''' Runs the street-index metric finalization of a Stradario on a background worker after user
''' confirmation, mirroring its progress events into a progress bar and re-enabling the start button
''' when the work ends.
''' </summary>
Public Class frmEnterpriseStradarioDatiMetriciFinalizza

    ''' <summary>
    ''' WithEvents lets the progress handler below receive events that this instance raises while
    ''' the worker thread runs.
    ''' </summary>
    Private WithEvents myStr As New Stradario

    Private Sub btnDatiMetriciVerificaSomiglianze_Click(sender As Object, e As System.EventArgs) Handles btnDatiMetriciAvviaFinalizzazione.Click
        If MessageBox.Show("Avviando la procedura, l'operazione potrebbe durare alcuni minuti e non sarà possibili interromperla. Continuare?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
            Exit Sub
        End If

        ' Disabling the button blocks a second RunWorkerAsync call while the worker is busy; the
        ' completion handler enables it again.
        btnDatiMetriciAvviaFinalizzazione.Enabled = False
        bckDatiMetriciFinalizzaStradario.RunWorkerAsync()

    End Sub

    Private Sub bckDatiMetriciFinalizzaStradario_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bckDatiMetriciFinalizzaStradario.DoWork
        myStr.DatiMetriciStradarioFinalizza()
    End Sub

    Public Sub myStr_DatiMetriciFinalizzazioneStradario_Progresso(ByVal corrente As Integer, ByVal numEle As Integer) Handles myStr.DatiMetriciFinalizzazioneStradario_Progresso
        ' The event arrives on the worker thread, so this re-invokes itself on the UI thread with
        ' the same arguments.
        If Me.InvokeRequired Then
            Me.Invoke(New Stradario.DatiMetriciFinalizzazioneStradario_Progresso_Delego(AddressOf myStr_DatiMetriciFinalizzazioneStradario_Progresso), corrente, numEle)
        Else
            ' Maximum is set before Value because Value must stay within 0..Maximum; for example,
            ' 5 of 10 fills half the bar.
            pbarFinalizzazione.Maximum = numEle
            pbarFinalizzazione.Value = corrente
        End If
    End Sub

    Private Sub bckDatiMetriciFinalizzaStradario_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bckDatiMetriciFinalizzaStradario.RunWorkerCompleted
        ' Any exception thrown during the work arrives here in e.Error, and the button is enabled
        ' again whether or not the work failed.
        btnDatiMetriciAvviaFinalizzazione.Enabled = True
        If e.Error IsNot Nothing Then
            MessageBox.Show(e.Error.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub
End Class
