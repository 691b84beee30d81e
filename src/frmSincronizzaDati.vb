' On opening, the form checks which of three external sources (Tarsu, Catasto, Docfa) have a valid
' connection and shows one of two labels for each. It then starts a background worker that
' cross-checks every taxpayer row, then every property row, against each connected source and
' writes the "S" match flags back. Once both passes finish it records the synchronisation. The
' visibility of the "connected" labels is the only switch the worker reads to decide which sources
' to query. The cancel flag is shared between the UI thread and the worker, and the worker checks
' it between rows. Progress reaches the UI through SettaProgresso.
Imports LicenseManager

Public Class frmSincronizzaDati

    ' -----------------------------------------------------
    ' Proprietà
    ' -----------------------------------------------------

    Dim annullaOperazione As Boolean
    ''' <summary>
    ''' Raised only while the cancel confirmation dialog is open, and cleared at load.
    ''' </summary>
    Dim pausaOperazione As Boolean
    ''' <summary>
    ''' Built once with the form and reused whenever SettaProgresso is called off the UI thread, so
    ''' it can re-enter itself on the UI thread.
    ''' </summary>
    Dim mySettaProgressoDelegato As New SettaProgressoDelegato(AddressOf SettaProgresso)

    ' -----------------------------------------------------
    ' Imposta il fatto che l'utente ha richiesto l'annullamento 
    ' della procedura
    ' -----------------------------------------------------

    Private Sub btnAnnullaOperazione_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnullaOperazione.Click
        'Metto in pausa l'operazione
        pausaOperazione = True

        ' The worker keeps running while this dialog is open, and it only sees the flag after it
        ' has written the current row, so that row is still completed.
        If MessageBox.Show("Annullare l'operazione?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            annullaOperazione = True
        End If

        pausaOperazione = False

    End Sub

    ' -----------------------------------------------------
    ' Gestisce close form
    ' -----------------------------------------------------

    Private Sub frmSincronizzaDocfaFMD_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Closing is refused while the worker runs, so the user can only stop it through the
        ' cancel button; RunWorkerCompleted closes the form once IsBusy has turned false.
        If bckSincronizza.IsBusy = True Then

            MessageBox.Show("E' in corso la procedura di sincronizzazione." & vbCrLf & _
                            "Fare click sul pulsante ANNULLA per terminare", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            ' Setting Cancel keeps the form open after the warning.
            e.Cancel = True

        End If

    End Sub

    ''' <summary>
    ''' The three connection checks run once, here on the UI thread; the visibility they set must be
    ''' in place before RunWorkerAsync, because both sync passes read it.
    ''' </summary>
    Private Sub frmSincronizzaTarsuRuolo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Sincronizzazione Tares-Ruolo
        '-----------------------------
        If ProductConnection.ProductConnectionIsValid(LicenseManager.ProductInfo.ProductType.Tarsu) = True Then
            lblTarsuConnesso.Visible = True
            lblTarsuNonConnesso.Visible = False
        Else
            lblTarsuConnesso.Visible = False
            lblTarsuNonConnesso.Visible = True
        End If

        'Sincronizzazione Tares-Catasto
        '-----------------------------
        If ProductConnection.ProductConnectionIsValid(LicenseManager.ProductInfo.ProductType.Catasto) = True Then
            lblCatastoConnesso.Visible = True
            lblCatastoNonConnesso.Visible = False
        Else
            lblCatastoConnesso.Visible = False
            lblCatastoNonConnesso.Visible = True
        End If

        'Sincronizzazione Tares-Docfa
        '-----------------------------
        If ProductConnection.ProductConnectionIsValid(LicenseManager.ProductInfo.ProductType.Docfa) = True Then
            lblDocfaConnesso.Visible = True
            lblDocfaNonConnesso.Visible = False
        Else
            lblDocfaConnesso.Visible = False
            lblDocfaNonConnesso.Visible = True
        End If

        ' Both flags are cleared before the worker starts, so a new run does not begin already
        ' cancelled.
        annullaOperazione = False
        pausaOperazione = False

        'Avvio il thread
        bckSincronizza.RunWorkerAsync()

    End Sub

    ' -----------------------------------------------------
    ' Thread che gestisce la sincronizzazione
    ' -----------------------------------------------------

    Private Sub bckSincronizza_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bckSincronizza.DoWork

        ' Any exception from either pass skips the remaining steps, but flags already written for
        ' earlier rows are left in the database.
        Try

            ' Taxpayers come first (progress step 1 of 2) and properties second (step 2 of 2);
            ' each pass returns at once if a cancel was requested.
            SincronizzaContribuenti()

            SincronizzaImmobili()

            ' Runs only after both passes, and does nothing itself if the run was cancelled.
            SincronizzazioneConclusa()

            ' Element 0 is the error flag and element 1 the message; RunWorkerCompleted reads them
            ' by position, so the shapes here and in the Catch must match.
            e.Result = New Object() {False, ""}

        Catch ex As Exception

            ' The exception text travels back to the UI thread through Result rather than through
            ' the event's Error property.
            e.Result = New Object() {True, ex.Message}

        End Try

    End Sub

    ' -----------------------------------------------------
    ' Gestisce la conclusione del thread
    ' -----------------------------------------------------

    Private Sub bckSincronizza_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bckSincronizza.RunWorkerCompleted

        'Se errore
        If e.Result(0) Then
            ' The index 0 value is tested directly as the condition, and on an error the message
            ' at index 1 is appended to the text shown.
            MessageBox.Show("Si è verificato il seguente errore durante l'incrocio dei dati:" & e.Result(1), "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else

            ' A cancelled run ends normally with a False error flag, so the shared flag is the
            ' only way to tell it apart from success.
            If annullaOperazione = False Then
                MessageBox.Show("Sincronizzazione avvenuta con successo", "Completato", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Sincronizzazione annullata", "Completato", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If

        ' IsBusy is already false here, so FormClosing lets this close go through.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Runs on the worker thread: it clears the three match flags on every property row, then for
    ''' each row with a full cadastral reference queries each connected source by section, sheet,
    ''' parcel and sub-unit and writes "S" where a row is found.
    ''' </summary>
    Public Sub SincronizzaImmobili()
        Dim cn, cnDocfa, cnTarsu, cnCatasto As Data.Common.DbConnection
        Dim QRY As String
        Dim dr, drCerca As DataTable
        Dim stIncrociaDocfa, stIncrociaDatiMetrici, stIncrociaCatasto As String

        ' If the taxpayer pass was cancelled, this pass is skipped entirely.
        If annullaOperazione = True Then Exit Sub

        dr = Nothing
        drCerca = Nothing
        cn = DB.OttieniConnesione
        cnDocfa = Nothing
        cnTarsu = Nothing
        cnCatasto = Nothing

        ' A connection is opened only when its label shows connected; the other connections stay
        ' Nothing, and the same label tests below skip their queries, so the two checks must stay
        ' in step.
        If lblDocfaConnesso.Visible = True Then cnDocfa = DBDocfa.OttieniConnesione
        If lblTarsuConnesso.Visible = True Then cnTarsu = DBTarsu.OttieniConnesione
        If lblCatastoConnesso.Visible = True Then cnCatasto = DBCatasto.OttieniConnesione

        '***************************************
        'CENSIMENTO


        SettaProgresso(0, 100, "Preparazione dei dati da indicizzare in corso", 2, 2)

        'Resetto tutto
        '--------------------------------------------------
        QRY = " UPDATE ENT_TARSUOggetti SET IncrociaCatasto=NULL,IncrociaDocfa=NULL,IncrociaDatiMetrici=NULL "
        ' Every row is reset first, so rows skipped below for a missing reference, or not reached
        ' after a cancel, end with NULL flags and keep no stale result from a previous run.
        DB.ExecQry(QRY, cn)

        'Estraggo gli immobili che vanno sincronizzati
        '--------------------------------------------------
        QRY = "  SELECT * "
        QRY += " FROM ENT_TARSUOggetti "
        ' The whole table is loaded at once; if it is empty the loop below does not run.
        DB.ExecQry(QRY, dr, cn)

        For i As Integer = 0 To dr.Rows.Count - 1

            ' The bar maximum is the row count, so row 50 of 200 shows 25% of step 2.
            SettaProgresso(i + 1, dr.Rows.Count, "Incrocio degli immobili", 2, 2)

            'Se il foglio è a "" non posso incrociare
            '------------------------------------------
            If dr.Rows(i).Item("FoglioCatastale").ToString.Trim = "" _
                Or dr.Rows(i).Item("NumeroMappaleCatastale").ToString.Trim = "" _
                Or dr.Rows(i).Item("SubalternoCatastale").ToString.Trim = "" Then Continue For

            ' Rows with an empty sheet, parcel or sub-unit were skipped above; the flags are reset
            ' for each row so that a match from the previous row cannot carry over.
            stIncrociaDocfa = ""
            stIncrociaDatiMetrici = ""
            stIncrociaCatasto = ""

            'Cerco in Docfa
            '--------------------------------------------------
            If lblDocfaConnesso.Visible = True Then

                QRY = "  SELECT * "
                QRY += " FROM DocfaIndicizzazione "
                QRY += " WHERE 1=1 "
                ' An empty section on the property matches rows whose section is either NULL or an
                ' empty string.
                If dr.Rows(i).Item("SezioneCatastale").ToString.Trim.Trim = "" Then
                    QRY += " AND (Sezione IS NULL OR Sezione='')"
                Else
                    QRY += " AND Sezione=" & DBDocfa.fStr(dr.Rows(i).Item("SezioneCatastale").ToString.Trim.Trim)
                End If
                QRY += " AND Foglio=" & DBDocfa.fStr(dr.Rows(i).Item("FoglioCatastale").ToString.Trim.Trim)
                QRY += " AND Numero=" & DBDocfa.fStr(dr.Rows(i).Item("NumeroMappaleCatastale").ToString.Trim.Trim)
                QRY += " AND Subalterno=" & DBDocfa.fStr(dr.Rows(i).Item("SubalternoCatastale").ToString.Trim.Trim)

                ' drCerca is reused for every source and overwritten by each query; only whether
                ' it has rows matters.
                DBDocfa.ExecQry(QRY, drCerca, cnDocfa)

                ' One matching row is enough to set the flag, and extra matches change nothing.
                If drCerca.Rows.Count > 0 Then stIncrociaDocfa = "S"

            End If

            'Cerco in Tarsu/Ruolo
            '--------------------------------------------------
            If lblTarsuConnesso.Visible = True Then

                QRY = "  SELECT * "
                QRY += " FROM Identificativo "
                QRY += " WHERE 1=1 "
                If dr.Rows(i).Item("SezioneCatastale").ToString.Trim.Trim = "" Then
                    QRY += " AND (SezUrb IS NULL OR SezUrb='')"
                Else
                    ' In the Identificativo table the columns are named SezUrb, Foglio, Numero and
                    ' Sub, and each column side of the comparison is wrapped in a conditional
                    ' expression before it is compared with the trimmed value.
                    QRY += " AND " & _
                        DB.IIf(DB.IsNumeric("Identificativo.SezUrb"), DB.fCnStr(DB.fCnLng("Identificativo.SezUrb")), "Identificativo.SezUrb") _
                        & "=" & DBDocfa.fStr(dr.Rows(i).Item("SezioneCatastale").ToString.Trim.Trim)
                End If
                QRY += " AND " & DB.IIf(DB.IsNumeric("Identificativo.Foglio"), DB.fCnStr(DB.fCnLng("Identificativo.Foglio")), "Identificativo.Foglio") & "=" & DBDocfa.fStr(dr.Rows(i).Item("FoglioCatastale").ToString.Trim.Trim)
                QRY += " AND " & DB.IIf(DB.IsNumeric("Identificativo.Numero"), DB.fCnStr(DB.fCnLng("Identificativo.Numero")), "Identificativo.Numero") & "=" & DBDocfa.fStr(dr.Rows(i).Item("NumeroMappaleCatastale").ToString.Trim.Trim)
                QRY += " AND " & DB.IIf(DB.IsNumeric("Identificativo.Sub"), DB.fCnStr(DB.fCnLng("Identificativo.Sub")), "Identificativo.Sub") & "=" & DBDocfa.fStr(dr.Rows(i).Item("SubalternoCatastale").ToString.Trim.Trim)

                DBTarsu.ExecQry(QRY, drCerca, cnTarsu)

                ' A match in this source is stored in IncrociaDatiMetrici, not in a column named
                ' after it.
                If drCerca.Rows.Count > 0 Then stIncrociaDatiMetrici = "S"

            End If

            'Cerco in Catasto
            '--------------------------------------------------
            If lblCatastoConnesso.Visible = True Then

                ' In the cadastral buildings table the section column is SezioneUrbana; the sheet,
                ' parcel and sub-unit are matched exactly, as in the Docfa query.
                QRY = "  SELECT * "
                QRY += " FROM CAT_FabbricatiIdentificativi "
                QRY += " WHERE 1=1 "
                If dr.Rows(i).Item("SezioneCatastale").ToString.Trim.Trim = "" Then
                    QRY += " AND (SezioneUrbana IS NULL OR SezioneUrbana='')"
                Else
                    QRY += " AND SezioneUrbana=" & DBDocfa.fStr(dr.Rows(i).Item("SezioneCatastale").ToString.Trim.Trim)
                End If
                QRY += " AND Foglio=" & DBDocfa.fStr(dr.Rows(i).Item("FoglioCatastale").ToString.Trim.Trim)
                QRY += " AND Numero=" & DBDocfa.fStr(dr.Rows(i).Item("NumeroMappaleCatastale").ToString.Trim.Trim)
                QRY += " AND Subalterno=" & DBDocfa.fStr(dr.Rows(i).Item("SubalternoCatastale").ToString.Trim.Trim)

                DBCatasto.ExecQry(QRY, drCerca, cnCatasto)

                ' A match here sets IncrociaCatasto.
                If drCerca.Rows.Count > 0 Then stIncrociaCatasto = "S"

            End If

            'Aggiorno il database TARSU
            '--------------------------------------------------
            QRY = " UPDATE ENT_TARSUOggetti SET "
            ' All three flags are written together for this row; sources that are not connected
            ' leave their flag empty.
            QRY += "IncrociaCatasto=" & DB.fStr(stIncrociaCatasto)
            QRY += ",IncrociaDocfa=" & DB.fStr(stIncrociaDocfa)
            QRY += ",IncrociaDatiMetrici=" & DB.fStr(stIncrociaDatiMetrici)
            ' The row is identified by the four columns taken from the loaded data: declaration
            ' year, declaration number, taxpayer and object code.
            QRY += " WHERE AnnoDichiarazione=" & DB.fNum(dr.Rows(i).Item("AnnoDichiarazione").ToString)
            QRY += " AND NumeroDichiarazione=" & DB.fNum(dr.Rows(i).Item("NumeroDichiarazione").ToString)
            QRY += " AND CodiceContribuente=" & DB.fNum(dr.Rows(i).Item("CodiceContribuente").ToString)
            QRY += " AND CodiceOggetto=" & DB.fNum(dr.Rows(i).Item("CodiceOggetto").ToString)
            ' The cancel check comes after the update, so each row that is started is fully
            ' written before the pass stops.
            DB.ExecQry(QRY, cn)

            'Verifico se annullare
            '------------------------
            If annullaOperazione = True Then Exit Sub

        Next

    End Sub

    ''' <summary>
    ''' Final step of the worker; a cancelled run is not recorded as synchronised.
    ''' </summary>
    Public Sub SincronizzazioneConclusa()

        If annullaOperazione = True Then Exit Sub

        'Indico nella variabile generale che la sincronizzazione è avvenuta
        '------------------------------------------------------------------
        TARSUGestionale.AggiornaSincronizzazione()

    End Sub

    ''' <summary>
    ''' Taxpayer pass, run first on the worker thread: it clears the flags on every taxpayer row,
    ''' then looks up the tax code and VAT number in each connected source and writes "S" for each
    ''' source that returns at least one row.
    ''' </summary>
    Public Sub SincronizzaContribuenti()
        Dim cn, cnDocfa, cnTarsu, cnCatasto As Data.Common.DbConnection
        Dim QRY As String
        Dim dr, drCerca As DataTable
        Dim stIncrociaDocfa, stIncrociaDatiMetrici, stIncrociaCatasto As String

        'Verifico se annullare
        '------------------------
        If annullaOperazione = True Then Exit Sub

        ' The setup matches the property pass: the main connection is always opened, and the
        ' others only for sources shown as connected.
        dr = Nothing
        drCerca = Nothing
        cn = DB.OttieniConnesione
        cnDocfa = Nothing
        cnTarsu = Nothing
        cnCatasto = Nothing

        If lblDocfaConnesso.Visible = True Then cnDocfa = DBDocfa.OttieniConnesione
        If lblTarsuConnesso.Visible = True Then cnTarsu = DBTarsu.OttieniConnesione
        If lblCatastoConnesso.Visible = True Then cnCatasto = DBCatasto.OttieniConnesione

        '***************************************
        'CENSIMENTO


        SettaProgresso(0, 100, "Preparazione dei dati da indicizzare in corso", 1, 2)

        'Resetto tutto
        '--------------------------------------------------
        QRY = " UPDATE ENT_TARSUAnagraficheContribuenti SET IncrociaCatasto=NULL,IncrociaDocfa=NULL,IncrociaDatiMetrici=NULL "
        ' The reset covers all taxpayer rows, so rows not reached after a cancel are left with
        ' NULL flags.
        DB.ExecQry(QRY, cn)

        'Estraggo le anagrafiche che vanno sincronizzate
        '--------------------------------------------------
        QRY = "  SELECT * "
        QRY += " FROM ENT_TARSUAnagraficheContribuenti "
        DB.ExecQry(QRY, dr, cn)

        For i As Integer = 0 To dr.Rows.Count - 1

            ' Progress for step 1 of 2, with the bar maximum set to the number of taxpayer rows.
            SettaProgresso(i + 1, dr.Rows.Count, "Incrocio dei contribuenti", 1, 2)

            stIncrociaDocfa = ""
            stIncrociaDatiMetrici = ""
            stIncrociaCatasto = ""

            'Cerco in Docfa
            '--------------------------------------------------
            If lblDocfaConnesso.Visible = True Then

                QRY = "  SELECT * "
                QRY += " FROM DocfaIndicizzazione "
                ' WHERE 1=0 returns nothing unless an OR clause is added; an identifier shorter
                ' than 11 characters adds no clause, so a taxpayer with neither identifier never
                ' matches (for example a 16-character tax code with an empty VAT number adds only
                ' one clause).
                QRY += " WHERE 1=0 "
                If dr.Rows(i).Item("CodiceFiscale").ToString.Length >= 11 Then
                    ' The identifier is wrapped in % on both sides, so it matches when it appears
                    ' anywhere inside the IntestatariCF text, not only as the whole value.
                    QRY += "  OR IntestatariCF LIKE " & DBDocfa.fStr("%" & dr.Rows(i).Item("CodiceFiscale").ToString & "%")
                End If
                If dr.Rows(i).Item("PartitaIVA").ToString.Length >= 11 Then
                    QRY += "  OR IntestatariCF LIKE " & DBDocfa.fStr("%" & dr.Rows(i).Item("PartitaIVA").ToString & "%")
                End If

                DBDocfa.ExecQry(QRY, drCerca, cnDocfa)

                If drCerca.Rows.Count > 0 Then stIncrociaDocfa = "S"

            End If

            'Cerco in Tarsu/Ruolo
            '--------------------------------------------------
            If lblTarsuConnesso.Visible = True Then

                ' The identifier is checked by exact equality in both Pf and Pnf, and the UNION
                ' merges the IdSog values found in either table.
                QRY = "  SELECT IdSog "
                QRY += " FROM Pf "
                QRY += " WHERE 1=0 "
                If dr.Rows(i).Item("CodiceFiscale").ToString.Length >= 11 Then
                    QRY += "  OR CF = " & DBDocfa.fStr(dr.Rows(i).Item("CodiceFiscale").ToString)
                End If
                If dr.Rows(i).Item("PartitaIVA").ToString.Length >= 11 Then
                    QRY += "  OR CF = " & DBDocfa.fStr(dr.Rows(i).Item("PartitaIVA").ToString)
                End If
                QRY += " UNION "
                QRY += " SELECT IdSog "
                QRY += " FROM Pnf "
                ' The Pnf half repeats the same 1=0 guard and the same clauses, so an identifier
                ' that is too short adds nothing to either half.
                QRY += " WHERE 1=0 "
                If dr.Rows(i).Item("CodiceFiscale").ToString.Length >= 11 Then
                    QRY += "  OR CF = " & DBDocfa.fStr(dr.Rows(i).Item("CodiceFiscale").ToString)
                End If
                If dr.Rows(i).Item("PartitaIVA").ToString.Length >= 11 Then
                    QRY += "  OR CF = " & DBDocfa.fStr(dr.Rows(i).Item("PartitaIVA").ToString)
                End If

                DBTarsu.ExecQry(QRY, drCerca, cnTarsu)

                ' As in the property pass, a match in this source goes into IncrociaDatiMetrici.
                If drCerca.Rows.Count > 0 Then stIncrociaDatiMetrici = "S"

            End If

            'Cerco in Catasto
            '--------------------------------------------------
            If lblCatastoConnesso.Visible = True Then

                ' CAT_SoggettiPF and CAT_SoggettiPG are searched on CodiceFiscale, and the VAT
                ' number is compared against that same column.
                QRY = "  SELECT IDSoggettoPF "
                QRY += " FROM CAT_SoggettiPF "
                QRY += " WHERE 1=0 "
                If dr.Rows(i).Item("CodiceFiscale").ToString.Length >= 11 Then
                    QRY += "  OR CodiceFiscale = " & DBDocfa.fStr(dr.Rows(i).Item("CodiceFiscale").ToString)
                End If
                If dr.Rows(i).Item("PartitaIVA").ToString.Length >= 11 Then
                    QRY += "  OR CodiceFiscale = " & DBDocfa.fStr(dr.Rows(i).Item("PartitaIVA").ToString)
                End If
                QRY += " UNION "
                QRY += " SELECT IDSoggettoPG "
                QRY += " FROM CAT_SoggettiPG "
                QRY += " WHERE 1=0 "
                If dr.Rows(i).Item("CodiceFiscale").ToString.Length >= 11 Then
                    QRY += "  OR CodiceFiscale = " & DBDocfa.fStr(dr.Rows(i).Item("CodiceFiscale").ToString)
                End If
                If dr.Rows(i).Item("PartitaIVA").ToString.Length >= 11 Then
                    QRY += "  OR CodiceFiscale = " & DBDocfa.fStr(dr.Rows(i).Item("PartitaIVA").ToString)
                End If

                DBCatasto.ExecQry(QRY, drCerca, cnCatasto)

                If drCerca.Rows.Count > 0 Then stIncrociaCatasto = "S"

            End If

            'Aggiorno il database TARSU
            '--------------------------------------------------
            QRY = " UPDATE ENT_TARSUAnagraficheContribuenti SET "
            QRY += "IncrociaCatasto=" & DB.fStr(stIncrociaCatasto)
            QRY += ",IncrociaDocfa=" & DB.fStr(stIncrociaDocfa)
            QRY += ",IncrociaDatiMetrici=" & DB.fStr(stIncrociaDatiMetrici)
            ' Taxpayer rows are keyed on CodiceContribuente alone.
            QRY += " WHERE CodiceContribuente=" & DB.fNum(dr.Rows(i).Item("CodiceContribuente").ToString)
            DB.ExecQry(QRY, cn)

            'Verifico se annullare
            '------------------------
            If annullaOperazione = True Then Exit Sub

        Next

    End Sub

    ' -----------------------------------------------------
    ' Setta le variabili di progresso
    ' -----------------------------------------------------

    Delegate Sub SettaProgressoDelegato(ByVal corrente As Integer, ByVal max As Integer, ByVal descrizione As String, ByVal passoCorrente As Integer, ByVal passoMax As Integer)

    ''' <summary>
    ''' Callable from any thread; on the worker thread it re-enters itself through Invoke, which
    ''' waits until the UI has been updated, so the worker never runs ahead of the display.
    ''' </summary>
    Sub SettaProgresso(ByVal corrente As Integer, ByVal max As Integer, ByVal descrizione As String, ByVal passoCorrente As Integer, ByVal passoMax As Integer)

        If Me.InvokeRequired Then

            Me.Invoke(mySettaProgressoDelegato, corrente, max, descrizione, passoCorrente, passoMax)

        Else

            ' Maximum is set before Value so that the new Value falls within range; each shown
            ' call passes a max of at least 1 (100 for preparation, or a row count inside a
            ' non-empty loop), so the division below never sees zero.
            pbarStatoIncroci.Maximum = max
            pbarStatoIncroci.Value = corrente
            ' The immediate Refresh makes the bar repaint at each row.
            pbarStatoIncroci.Refresh()

            ' The percentage is rounded to two decimals: corrente 1 with max 3 gives
            ' Math.Round(33.333…, 2) = 33.33, shown as step 1 of 2.
            lblPercentuale.Text = "Passo " & passoCorrente.ToString & " di " & passoMax.ToString & ": completamento " & Fn.FormattaVirgola(Math.Round(corrente / max * 100, 2).ToString) & " %"

            lblDescrizione.Text = descrizione
            ' Refreshing the label makes the new description appear right away, alongside the bar.
            lblDescrizione.Refresh()

        End If


    End Sub
End Class
