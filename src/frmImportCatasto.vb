''' <summary>
''' Import of the cadastre supplies, the Catasto twin of frmImportDocfa. A supply is the .PRM,
''' .FAB, .TER, .SOG and .TIT files sharing one prefix. Hidden-column layout of each row: 0
''' supply prefix, 1 folder path, 2 status text, 3 import id ("" for an importable row, "-" for a
''' rejected one and the existing id for one already imported).
''' </summary>
Public Class frmImportCatasto
    ''' <summary>
    ''' True while the background worker runs. FormClosing reads it to keep the form open.
    ''' </summary>
    Dim importInCorso As Boolean = False
    Dim WithEvents myCatasto As New Catasto
    ''' <summary>
    ''' The files of one supply, each named prefix*.extension.
    ''' </summary>
    Private ReadOnly estensioniFornitura As String() = {".PRM", ".FAB", ".TER", ".SOG", ".TIT"}

#Region "Gestione Lista"
    Private Sub btnAggiungi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAggiungi.Click
        If fdlgCatasto.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
        AggiungiFile(fdlgCatasto.FileNames)
    End Sub

    ''' <summary>
    ''' Adds one row per supply of the picked files, with its state.
    ''' </summary>
    Friend Sub AggiungiFile(ByVal files() As String)
        ' Every file picked in one dialog shares a folder.
        Dim pathAppoggio As String = System.IO.Path.GetDirectoryName(files(0))
        ' A disabled start button means the last batch has finished: the list starts again.
        If btnAvviaImport.Enabled = False Then
            lstFileImport.Items.Clear()
            btnAvviaImport.Enabled = True
        End If
        files = myCatasto.NomiFileImportDistinti(files)

        For Each f As String In files
            If ControllaSeFilePresente(f) = False Then
                Dim idImport As String = String.Empty
                Dim stato As Catasto.StatoControllo
                If Not ControllaFornituraCompleta(f, pathAppoggio) Then
                    stato = Catasto.StatoControllo.FileMancanti
                Else
                    stato = myCatasto.ControllaFile(idImport, f, pathAppoggio)
                End If
                Select Case stato
                    Case Catasto.StatoControllo.Importato
                        AggiungiRiga(f, pathAppoggio, "Fornitura già importata (IDImport " & idImport & "), impossibile importare", idImport, Color.Orange)
                    Case Catasto.StatoControllo.Ok
                        AggiungiRiga(f, pathAppoggio, "Non importato", "", Color.Blue)
                    Case Catasto.StatoControllo.FileNonImportabile
                        AggiungiRiga(f, pathAppoggio, "Impossibile importare il file", "-", Color.Red)
                    Case Catasto.StatoControllo.FileMancanti
                        AggiungiRiga(f, pathAppoggio, "Impossibile caricare i dati: non sono presenti tutti i file della fornitura (.PRM, .FAB, .TER, .SOG, .TIT)", "-", Color.Red)
                End Select
            End If
        Next
    End Sub

    Private Sub AggiungiRiga(ByVal nomeFile As String, ByVal path As String, ByVal stato As String, ByVal idImport As String, ByVal colore As Color)
        Dim x As ListViewItem = lstFileImport.Items.Add(New ListViewItem(New String() {nomeFile, path, stato, idImport}))
        x.UseItemStyleForSubItems = False
        x.SubItems(2).ForeColor = colore
        x.SubItems(0).Font = New Font(x.Font, FontStyle.Bold)
        x.SubItems(1).Font = New Font(x.Font, FontStyle.Bold)
        x.SubItems(2).Font = New Font(x.Font, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' True when the folder holds a file of every kind of the supply with this prefix.
    ''' </summary>
    Private Function ControllaFornituraCompleta(ByVal fileNameParteIniziale As String, ByVal path As String) As Boolean
        Dim dir As New IO.DirectoryInfo(path)
        For Each estensione As String In estensioniFornitura
            If dir.GetFiles(fileNameParteIniziale & "*" & estensione).Length = 0 Then Return False
        Next
        Return True
    End Function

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

    ''' <summary>
    ''' True when at least one row has an empty id column, i.e. something to import.
    ''' </summary>
    Private Function FileImportabiliInLista() As Boolean
        For Each x As ListViewItem In lstFileImport.Items
            If x.SubItems(3).Text = "" Then Return True
        Next
        Return False
    End Function
#End Region

#Region "BGW"
    Private Sub btnAvviaImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAvviaImport.Click

        If lstFileImport.Items.Count = 0 Then
            MessageBox.Show("Aggiungere alla lista almeno un file di cui eseguire l'import", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If FileImportabiliInLista() = False Then
            MessageBox.Show("Non sono presenti file importabili in lista", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If MessageBox.Show("Avviare l'import dei dati?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            importInCorso = True
            btnAvviaImport.Enabled = False
            btnAggiungi.Enabled = False
            btnRimuovi.Enabled = False
            btnChiudi.Enabled = False
            ProgressBar1.Style = ProgressBarStyle.Marquee

            ' The worker thread must not read the ListView, so the rows are copied here.
            Dim dt As New List(Of InformazioniFlusso)
            For Each item As ListViewItem In lstFileImport.Items
                Dim linea As New InformazioniFlusso
                linea.Path = item.SubItems(1).Text
                linea.NomeFile = item.SubItems(0).Text
                linea.IDImport = item.SubItems(3).Text
                dt.Add(linea)
            Next
            bwkImport.RunWorkerAsync(dt)
        End If
    End Sub

    ''' <summary>
    ''' stato codes: -1 shows err as a progress message, 0 success, 2 failure with err appended.
    ''' </summary>
    Private Sub AggiornaImportato(ByVal fileName As String, ByVal stato As Integer, ByVal err As String)
        If Me.InvokeRequired Then
            Me.Invoke(agg, New Object() {fileName, stato, err})
        Else
            For Each linea As ListViewItem In lstFileImport.Items
                If linea.SubItems(0).Text = fileName Then
                    Select Case stato
                        Case -1
                            linea.SubItems(2).Text = err
                            linea.SubItems(2).ForeColor = Color.DimGray
                        Case 0
                            linea.SubItems(2).Text = "Import completato con successo"
                            linea.SubItems(2).ForeColor = Color.Green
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
    Private agg As New AggiornaImportatoDelegato(AddressOf AggiornaImportato)

    Public Structure InformazioniFlusso
        Public Path As String
        Public NomeFile As String
        Public IDImport As String
    End Structure

    Private Sub bwkImport_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwkImport.DoWork
        ' Rows with an id, already imported or rejected, are skipped and keep their status text.
        For Each linea As InformazioniFlusso In e.Argument
            If linea.IDImport <> "" Then Continue For
            Try
                AggiornaImportato(linea.NomeFile, -1, "Import in corso...")
                myCatasto.EseguiImport(linea.Path, linea.NomeFile)
                AggiornaImportato(linea.NomeFile, 0, "")
            Catch ex As Exception
                AggiornaImportato(linea.NomeFile, 2, ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Raised from inside EseguiImport on the worker thread; the row is found by the prefix.
    ''' </summary>
    Private Sub myCatasto_MessaggioImport(ByVal messaggio As String, ByVal fileNameParteIniziale As String, ByVal path As String) Handles myCatasto.MessaggioImport
        AggiornaImportato(fileNameParteIniziale, -1, "Import in corso: " & messaggio)
    End Sub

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

    Private Sub frmImportCatasto_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Blocks every way of closing while the worker is running.
        If importInCorso = True Then
            e.Cancel = True
        End If
    End Sub

End Class
