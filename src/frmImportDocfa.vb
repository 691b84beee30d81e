' Builds a queue of import jobs in a ListView and runs them one after another on a
' BackgroundWorker. The three add buttons append rows: files checked by DocfaImport with type 0, a
' folder with an empty name column and type 1, and files checked by FMDImport with type 2. Each
' row holds the name, folder, status text, an import ID and the type in subitems 0 to 4. An empty
' ID marks the row as one to import. Start copies the rows into InformazioniFlusso values for the
' worker, and progress is marshalled back to the rows through AggiornaImportato. The importInCorso
' flag blocks closing while the worker runs.
Imports Tares.DocfaImport

Public Class frmImportDocfa
    ''' <summary>
    ''' Set just before the worker starts and cleared in RunWorkerCompleted; FormClosing cancels the
    ''' close while it is True.
    ''' </summary>
    Dim importInCorso As Boolean = False
    ''' <summary>
    ''' One instance of each importer serves both the checks made when rows are added and the
    ''' imports run on the worker thread, and the worker subscribes to their MessaggioImport events.
    ''' </summary>
    Dim myDocfaImport As New DocfaImport
    Dim myFMDImport As New FMDImport

#Region "Gestione Lista"
    Private Sub btnAggiungi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAggiungiDocfa.Click
        If fdlgDocfa.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

        ' Every row added in this call gets the folder of the first selected file.
        Dim pathAppoggio As String = System.IO.Path.GetDirectoryName((fdlgDocfa.FileNames(0)))
        Dim files() As String = fdlgDocfa.FileNames
        ' The start button stays disabled after a run completes, so the next addition first clears
        ' the finished rows and re-enables the button.
        If btnAvviaImport.Enabled = False Then
            lstFileImport.Items.Clear()
            btnAvviaImport.Enabled = True
        End If
        ' Only the names returned by NomiFileImportDistinti are listed, not the raw selection.
        files = myDocfaImport.NomiFileImportDistinti(files)

        ' Declared once outside the loop; whatever value it holds after ControllaFile is written
        ' into the ID column in the Importato case.
        Dim nomeFileDistinto As String = String.Empty
        For Each f As String In files

            ' Duplicates are detected by exact file name alone, so a same-named file from another
            ' folder is skipped.
            If ControllaSeFilePresente(f) = False Then
                Select Case myDocfaImport.ControllaFile(nomeFileDistinto, f, pathAppoggio)
                    Case DocfaImport.StatoControllo.Importato
                        ' The existing ID in column 3 makes FileImportabiliInLista ignore this row
                        ' and makes DoWork skip it.
                        Dim x As ListViewItem = lstFileImport.Items.Add(New ListViewItem((New String() {f, pathAppoggio, "File già importato, impossibile importare", nomeFileDistinto, 0})))
                        ' Without this, the ListViewItem's own style overrides the per-subitem
                        ' colour and fonts set below.
                        x.UseItemStyleForSubItems = False
                        x.SubItems(2).ForeColor = Color.Orange
                        x.SubItems(0).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(1).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(2).Font = New Font(x.Font, FontStyle.Bold)
                    Case DocfaImport.StatoControllo.Ok
                        Dim x As ListViewItem = lstFileImport.Items.Add(New ListViewItem((New String() {f, pathAppoggio, "Non importato", "", 0})))
                        x.UseItemStyleForSubItems = False
                        x.SubItems(2).ForeColor = Color.Blue
                        x.SubItems(0).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(1).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(2).Font = New Font(x.Font, FontStyle.Bold)
                    Case DocfaImport.StatoControllo.FileNonImportabile
                        ' A "-" in the ID column is non-empty, so unimportable rows are skipped by
                        ' the worker exactly like already-imported ones.
                        Dim x As ListViewItem = lstFileImport.Items.Add(New ListViewItem((New String() {f, pathAppoggio, "Impossibile importare il file", "-", 0})))
                        x.UseItemStyleForSubItems = False
                        x.SubItems(2).ForeColor = Color.Red
                        x.SubItems(0).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(1).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(2).Font = New Font(x.Font, FontStyle.Bold)
                    Case DocfaImport.StatoControllo.FileMancanti
                        Dim x As ListViewItem = lstFileImport.Items.Add(New ListViewItem((New String() {f, pathAppoggio, "Impossibile caricare i dati: non sono presenti tutti i file .ZIP, verificare che ci siano tutti e 3 i tipi di file.", "-", 0})))
                        x.UseItemStyleForSubItems = False
                        x.SubItems(2).ForeColor = Color.Red
                        x.SubItems(0).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(1).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(2).Font = New Font(x.Font, FontStyle.Bold)
                End Select

            End If

        Next
    End Sub
    ''' <summary>
    ''' Case-sensitive comparison against the name column of every row; True on the first match.
    ''' </summary>
    Function ControllaSeFilePresente(ByVal nome As String) As Boolean
        For Each x As ListViewItem In lstFileImport.Items
            If x.SubItems(0).Text = nome Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Only folder rows have an empty name column, so this finds an already queued folder without
    ''' confusing it with file rows from the same directory.
    ''' </summary>
    Function ControllaSeCartellaPresente(ByVal cartella As String) As Boolean
        For Each x As ListViewItem In lstFileImport.Items
            If x.SubItems(1).Text = cartella And x.SubItems(0).Text = "" Then Return True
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
    ''' True if at least one row has an empty ID column, meaning DoWork would actually import
    ''' something; rows with an ID or "-" do not count.
    ''' </summary>
    Private Function FileImportabiliInLista() As Boolean
        Dim contaFile As Integer = 0
        For Each x As ListViewItem In lstFileImport.Items
            If x.SubItems(3).Text = "" Then contaFile += 1
        Next
        Return contaFile > 0
    End Function
#End Region

#Region "BGW"
    ''' <summary>
    ''' Checks that the list is not empty and holds an importable row, then asks for confirmation
    ''' before locking the form and starting the worker.
    ''' </summary>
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
            ' Every button that could change the list or close the form is disabled while the
            ' worker runs.
            importInCorso = True
            btnAvviaImport.Enabled = False
            btnAggiungiDocfa.Enabled = False
            btnAggiungiFabbricatoMaiDichiarato.Enabled = False
            btnAggiungiVecchi.Enabled = False
            btnRimuovi.Enabled = False
            btnChiudi.Enabled = False
            ProgressBar1.Style = ProgressBarStyle.Marquee

            ' The worker gets this snapshot of the rows so that it never reads the ListView from
            ' its own thread.
            Dim dt As New List(Of InformazioniFlusso)
            For Each item As ListViewItem In lstFileImport.Items
                Dim linea As New InformazioniFlusso
                linea.Path = item.SubItems(1).Text
                linea.NomeFile = item.SubItems(0).Text
                ' When the column is empty, IDImport stays Nothing, and DoWork's comparison with
                ' "" is still True because VB string equality treats Nothing as empty.
                If item.SubItems(3).Text <> "" Then linea.IDImport = item.SubItems(3).Text

                ' The type stored as text ("0", "1" or "2") by the add buttons is converted back
                ' to the enum here.
                linea.Tipo = CType(item.SubItems(4).Text, DocfaImport.TipoImport)

                dt.Add(linea)
            Next
            bwkImport.RunWorkerAsync(dt)
        End If
    End Sub
    ''' <summary>
    ''' Finds the row to update and sets its status text and colour according to stato. Codes: -1
    ''' writes err as-is, 0 is success, 1 is partial success, 2 is failure with err appended, and 3
    ''' is old-flow deletion. A named row matches on fileName, and a folder row matches on path. For
    ''' example, a call with path "C:\x" and a name found in no row updates a queued folder row
    ''' whose path is "C:\x".
    ''' </summary>
    Private Sub AggiornaImportato(ByVal path As String, ByVal fileName As String, ByVal stato As Integer, ByVal err As String)
        If Me.InvokeRequired Then
            ' Invoke is synchronous, so the worker waits until the UI thread has updated the row.
            Me.Invoke(agg, New Object() {path, fileName, stato, err})
        Else
            Dim linea As ListViewItem = Nothing
            For Each riga As ListViewItem In lstFileImport.Items
                ' The first matching row wins, and the non-empty check keeps an empty fileName
                ' from matching file rows.
                If (riga.SubItems(0).Text = fileName And riga.SubItems(0).Text <> "") Or (riga.SubItems(0).Text = "" And riga.SubItems(1).Text = path) Then
                    linea = riga
                    Exit For
                End If
            Next
            ' An update that matches no row, for example because the row was removed, is dropped
            ' without error.
            If linea IsNot Nothing Then
                Select Case stato
                    Case -1
                        linea.SubItems(2).Text = err
                        linea.SubItems(2).ForeColor = Color.DimGray
                    Case 0
                        linea.SubItems(2).Text = "Import completato con successo"
                        linea.SubItems(2).ForeColor = Color.Green
                    Case 1
                        linea.SubItems(2).Text = "Import completato con errori"
                        linea.SubItems(2).ForeColor = Color.Yellow
                    Case 2
                        linea.SubItems(2).Text = "Import non riuscito: " & err
                        linea.SubItems(2).ForeColor = Color.Red
                    Case 3
                        linea.SubItems(2).Text = "Cancellazione vecchio flusso in corso..."
                        linea.SubItems(2).ForeColor = Color.DimGray
                End Select
            End If
        End If
    End Sub

    Public Delegate Sub AggiornaImportatoDelegato(ByVal path As String, ByVal fileName As String, ByVal stato As Integer, ByVal err As String)
    ''' <summary>
    ''' The delegate that Invoke uses to re-enter AggiornaImportato on the UI thread.
    ''' </summary>
    Private agg As New AggiornaImportatoDelegato(AddressOf AggiornaImportato)

    ''' <summary>
    ''' A per-row snapshot passed to the worker: the folder, the file name (empty for folder rows),
    ''' the existing import ID (Nothing when importable) and the import kind.
    ''' </summary>
    Public Structure InformazioniFlusso
        Public Path As String
        Public NomeFile As String
        Public IDImport As String
        Public Tipo As DocfaImport.TipoImport
    End Structure

    ''' <summary>
    ''' Runs on the worker thread. It processes the rows in list order and imports only those with
    ''' no ID. Each row has its own Try, so an exception marks that row as failed and the loop moves
    ''' on to the next one.
    ''' </summary>
    Private Sub bwkImport_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bwkImport.DoWork
        Dim linea As InformazioniFlusso
        ' e.Argument is typed Object, so this loop relies on late binding over the List passed to
        ' RunWorkerAsync.
        For Each linea In e.Argument
            Try
                If linea.IDImport = "" Then
                    AggiornaImportato(linea.Path, linea.NomeFile, -1, "Import in corso...")
                    ' Removing before adding keeps exactly one subscription per importer; adding
                    ' alone would attach another handler on every row and repeat each progress
                    ' message.
                    RemoveHandler myDocfaImport.MessaggioImport, AddressOf Import_MessaggioImport
                    RemoveHandler myFMDImport.MessaggioImport, AddressOf Import_MessaggioImport
                    AddHandler myDocfaImport.MessaggioImport, AddressOf Import_MessaggioImport
                    AddHandler myFMDImport.MessaggioImport, AddressOf Import_MessaggioImport
                    ' Cartella and File go to DocfaImport and FabbricatiMaiDichiarati goes to
                    ' FMDImport; any other type runs nothing but is still reported as successful
                    ' below.
                    If linea.Tipo = DocfaImport.TipoImport.Cartella Or linea.Tipo = DocfaImport.TipoImport.File Then
                        myDocfaImport.EseguiImport(linea.Path, linea.NomeFile, linea.Tipo)
                    ElseIf linea.Tipo = DocfaImport.TipoImport.FabbricatiMaiDichiarati Then
                        myFMDImport.EseguiImport(linea.Path, linea.NomeFile)
                    End If
                    ' Reached only if EseguiImport returned without throwing.
                    AggiornaImportato(linea.Path, linea.NomeFile, 0, "")
                End If
            Catch ex As Exception
                AggiornaImportato(linea.Path, linea.NomeFile, 2, ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Runs on whichever thread raises the event; AggiornaImportato marshals to the UI thread. The
    ''' row is found by fileNameParteIniziale, so it updates a file row only when that value equals
    ''' the listed name, or a folder row with the same path.
    ''' </summary>
    Sub Import_MessaggioImport(ByVal messaggio As String, ByVal fileNameParteIniziale As String, ByVal path As String)
        AggiornaImportato(path, fileNameParteIniziale, -1, "Import in corso: " & messaggio)
    End Sub

    ''' <summary>
    ''' Raised on the UI thread once the worker has finished. It re-enables every button except
    ''' start, which stays off so the next addition clears the list.
    ''' </summary>
    Private Sub bwkImport_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwkImport.RunWorkerCompleted
        ProgressBar1.Style = ProgressBarStyle.Blocks
        btnAggiungiDocfa.Enabled = True
        btnAggiungiVecchi.Enabled = True
        btnAggiungiFabbricatoMaiDichiarato.Enabled = True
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
    ''' Any close, including the window's own close box, is cancelled while an import is running.
    ''' </summary>
    Private Sub frmImport_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If importInCorso = True Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Queues a whole folder as one type-1 row with an empty name and no ControllaFile check; a
    ''' folder already queued is not added again.
    ''' </summary>
    Private Sub btnAggiungiVecchi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAggiungiVecchi.Click
        If flddlgVecchiePlanimetrie.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

        Dim pathAppoggio As String = flddlgVecchiePlanimetrie.SelectedPath
        If btnAvviaImport.Enabled = False Then
            lstFileImport.Items.Clear()
            btnAvviaImport.Enabled = True
        End If
        If ControllaSeCartellaPresente(pathAppoggio) = False Then
            Dim x As ListViewItem = lstFileImport.Items.Add(New ListViewItem((New String() {"", pathAppoggio, "Non importato", "", 1})))
            x.UseItemStyleForSubItems = False
            x.SubItems(2).ForeColor = Color.Blue
            x.SubItems(0).Font = New Font(x.Font, FontStyle.Bold)
            x.SubItems(1).Font = New Font(x.Font, FontStyle.Bold)
            x.SubItems(2).Font = New Font(x.Font, FontStyle.Bold)
        End If
    End Sub

    ''' <summary>
    ''' Works the same way as the DOCFA add handler, but the checks come from FMDImport and every
    ''' row is stored with type 2.
    ''' </summary>
    Private Sub btnAggiungiFabbricatoMaiDichiarato_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAggiungiFabbricatoMaiDichiarato.Click
        If fdlgFMD.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

        ' Every row added in this call gets the folder of the first selected file.
        Dim pathAppoggio As String = System.IO.Path.GetDirectoryName((fdlgFMD.FileNames(0)))
        Dim files() As String = fdlgFMD.FileNames
        If btnAvviaImport.Enabled = False Then
            lstFileImport.Items.Clear()
            btnAvviaImport.Enabled = True
        End If
        files = myFMDImport.NomiFileImportDistinti(files)

        Dim nomeFileDistinto As String = String.Empty
        For Each f As String In files

            If ControllaSeFilePresente(f) = False Then
                Select Case myFMDImport.ControllaFile(nomeFileDistinto, f, pathAppoggio)
                    Case FMDImport.StatoControllo.Importato
                        ' The stored ID keeps this already-imported file from being counted as
                        ' importable or processed by the worker.
                        Dim x As ListViewItem = lstFileImport.Items.Add(New ListViewItem((New String() {f, pathAppoggio, "File già importato, impossibile importare", nomeFileDistinto, 2})))
                        x.UseItemStyleForSubItems = False
                        x.SubItems(2).ForeColor = Color.Orange
                        x.SubItems(0).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(1).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(2).Font = New Font(x.Font, FontStyle.Bold)
                    Case FMDImport.StatoControllo.Ok
                        Dim x As ListViewItem = lstFileImport.Items.Add(New ListViewItem((New String() {f, pathAppoggio, "Non importato", "", 2})))
                        x.UseItemStyleForSubItems = False
                        x.SubItems(2).ForeColor = Color.Blue
                        x.SubItems(0).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(1).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(2).Font = New Font(x.Font, FontStyle.Bold)
                    Case FMDImport.StatoControllo.FileNonImportabile
                        Dim x As ListViewItem = lstFileImport.Items.Add(New ListViewItem((New String() {f, pathAppoggio, "Impossibile importare il file", "-", 2})))
                        x.UseItemStyleForSubItems = False
                        x.SubItems(2).ForeColor = Color.Red
                        x.SubItems(0).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(1).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(2).Font = New Font(x.Font, FontStyle.Bold)
                    Case FMDImport.StatoControllo.FileMancanti
                        Dim x As ListViewItem = lstFileImport.Items.Add(New ListViewItem((New String() {f, pathAppoggio, "Impossibile caricare i dati: non sono presenti tutti i file .ZIP, verificare che ci siano tutti e 3 i tipi di file.", "-", 2})))
                        x.UseItemStyleForSubItems = False
                        x.SubItems(2).ForeColor = Color.Red
                        x.SubItems(0).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(1).Font = New Font(x.Font, FontStyle.Bold)
                        x.SubItems(2).Font = New Font(x.Font, FontStyle.Bold)
                End Select

            End If

        Next
    End Sub

    Private Sub frmImport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
