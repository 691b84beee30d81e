''' <summary>
''' Runs a two-step synchronisation of DOCFA data on a background thread as soon as the form loads.
''' First it cross-matches FMD property records with DOCFA units and with common non-census goods.
''' Then it rebuilds the DocfaIndicizzazione table unit by unit, and finally it sets the
''' Sincronizzazione state. bckSincronizza calls the three steps in that order. Each step checks
''' annullaOperazione, which the cancel button sets on the UI thread. Progress reaches the bar and
''' labels through SettaProgresso, which marshals to the UI thread. RunWorkerCompleted reports
''' error, success or cancellation and then closes the form, which refuses to close while the worker
''' is busy.
''' </summary>
Public Class frmSincronizzaDocfa
    Inherits Tares.TaresForm


    ''' <summary>
    ''' Set only by the cancel button on the UI thread and read by the worker between rows. Once
    ''' True, each remaining step exits at its next check, and the completion handler shows the
    ''' cancelled message instead of success.
    ''' </summary>
    Private annullaOperazione As Boolean
    ''' <summary>
    ''' True only while the cancel button's confirmation dialog is open, and False again as soon as
    ''' it is answered.
    ''' </summary>
    Private pausaOperazione As Boolean

    ''' <summary>
    ''' Has the same signature as SettaProgresso, so a call from the worker thread can be posted
    ''' back to the UI thread through Control.Invoke.
    ''' </summary>
    Delegate Sub SettaProgressoDelegato(ByVal corrente As Integer, ByVal max As Integer, ByVal descrizione As String, ByVal passoCorrente As Integer, ByVal passoMax As Integer)
    ''' <summary>
    ''' Created once per form instance and reused for every Invoke made by SettaProgresso.
    ''' </summary>
    Dim mySettaProgressoDelegato As New SettaProgressoDelegato(AddressOf SettaProgresso)

    ''' <summary>
    ''' Does not stop the worker directly: it only sets the flag that the loops test after each row.
    ''' The worker keeps running while the question is on screen, so a few more rows may be
    ''' processed before the answer takes effect.
    ''' </summary>
    Private Sub btnAnnullaOperazione_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnullaOperazione.Click
        pausaOperazione = True
        If MessageBox.Show("Annullare l'operazione?", "Attenzione", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            annullaOperazione = True
        End If
        pausaOperazione = False
    End Sub
    ''' <summary>
    ''' While the worker is busy, every close request is cancelled. The form is then closed only by
    ''' Me.Close in RunWorkerCompleted, so the user has to cancel and wait for the worker to finish.
    ''' </summary>
    Private Sub frmSincronizzaDocfaFMD_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If bckSincronizza.IsBusy Then
            MessageBox.Show("E' in corso la procedura di sincronizzazione." & vbCrLf & _
                            "Fare click sul pulsante ANNULLA per terminare", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Both flags are reset before the worker starts, so the first check in each step sees False.
    ''' </summary>
    Private Sub frmSincronizzaTarsuRuolo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        annullaOperazione = False
        pausaOperazione = False
        bckSincronizza.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' The order matters: the indexing step copies the FMD columns that SincronizzaDocfaFMD writes
    ''' onto UnitaImmobiliari, and the completion flag is written last. The result is a two-element
    ''' array {hasError, message}. A cancelled run also yields {False, ""}. An exception skips the
    ''' remaining steps, and statements already executed are not undone here.
    ''' </summary>
    Private Sub bckSincronizza_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bckSincronizza.DoWork
        Try
            SincronizzaDocfaFMD()
            IndicizzaDatiDocfa()
            SincronizzazioneConclusa()
            e.Result = New Object() {False, ""}
        Catch ex As Exception
            e.Result = New Object() {True, ex.Message}
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after DoWork has returned, so the message boxes and Close are allowed.
    ''' IsBusy is already False at this point, so FormClosing lets the close through. The error text
    ''' is appended directly after the colon.
    ''' </summary>
    Private Sub bckSincronizza_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bckSincronizza.RunWorkerCompleted
        If e.Result(0) Then
            MessageBox.Show("Si è verificato il seguente errore durante l'incrocio dei dati:" & e.Result(1), "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' DoWork returns the same result for success and cancellation, so only the flag tells
            ' them apart.
            If Not annullaOperazione Then
                MessageBox.Show("Sincronizzazione avvenuta con successo", "Completato", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Sincronizzazione annullata", "Completato", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
        Me.Close()
    End Sub

    Public Sub IndicizzaDatiDocfa()
        If annullaOperazione Then Exit Sub

        Dim dt As DataTable = Nothing

        ' One connection is shared by the delete, the main query and every per-row lookup of this
        ' step.
        Dim cn As Data.Common.DbConnection = DBDocfa.OttieniConnesione

        ' Shows step 2 at 0 of 100 while the delete and the main query run, before the row count
        ' is known.
        SettaProgresso(0, 100, "Preparazione dei dati da indicizzare in corso", 2, 2)

        'Cancella tutti i dati presenti sull'indicizzazione
        DBDocfa.ExecQry("DELETE FROM DocfaIndicizzazione", cn)

        'Estrae tutte le U.I. con i dati collegati
        Dim s As String
        ' DISTINCT removes only rows identical in every selected column. Intestati columns are not
        ' selected, so several owners collapse into one row. A unit matching two sheets with
        ' different NomeFilePlanimetrico still yields two rows and is indexed twice.
        s = "  SELECT DISTINCT UnitaImmobiliari.fIDImport, UnitaImmobiliari.fIDImportIDDocfa,UnitaImmobiliari.IDUnitaImmobiliari,UnitaImmobiliari.FMD,"
        s += "                'D' AS Provenienza, UnitaImmobiliari.Sezione, UnitaImmobiliari.Foglio, UnitaImmobiliari.Numero,"
        s += "                UnitaImmobiliari.Denominatore, UnitaImmobiliari.Subalterno,UnitaImmobiliari.TipoOperazione, "
        s += "                Schede.NomeFilePlanimetrico,ImportDocfa.PeriodoRiferimento, DatiGenerali.fIDDocfa, UnitaImmobiliari.Categoria,"
        s += "                UnitaImmobiliari.Piano1, UnitaImmobiliari.Classe,UnitaImmobiliari.SuperficieCatastale,UnitaImmobiliari.RenditaCatastale, "
        s += "                UnitaImmobiliari.ProgressivoVariazione,UnitaImmobiliari.ProgressivoRecord, "
        s += "                UnitaImmobiliari.Indirizzo, UnitaImmobiliari.Civico1, DatiGenerali.DataRealizzazioneVariazione, DatiDichiarante.CognomeDichiarante, DatiDichiarante.NomeDichiarante,DatiGenerali.CFIntestatariAggregati,DatiGenerali.DenominazioneIntestatariAggregati,fIDFMDImmobile AS IDFMDImmobile, "
        s += "                UnitaImmobiliari.FMDOrigSez,UnitaImmobiliari.FMDOrigFog,UnitaImmobiliari.FMDOrigNum,UnitaImmobiliari.FMDPeriodoRiferimento,DatiGenerali.FlagFinanziaria2005,DatiGenerali.NumeroMappale,DatiGenerali.CausalePresentazione "
        s += " FROM ((((((UnitaImmobiliari"
        s += "        LEFT JOIN DatiGenerali    ON DatiGenerali.fIDImportIDDocfa = UnitaImmobiliari.fIDImportIDDocfa) "
        s += "        LEFT JOIN DatiDichiarante ON DatiGenerali.fIDImportIDDocfa = DatiDichiarante.fIDImportIDDocfa) "
        s += "        LEFT JOIN Intestati       ON UnitaImmobiliari.fIDImportIDDocfa = Intestati.fIDImportIDDocfa) "
        s += "        LEFT JOIN DatiCensuari    ON (UnitaImmobiliari.Sezione = DatiCensuari.SezioneUrbana) "
        s += "                                     AND (UnitaImmobiliari.Foglio = DatiCensuari.Foglio)"
        s += "                                     AND (UnitaImmobiliari.Numero = DatiCensuari.Numero) "
        ' When the unit's Denominatore is NULL, the join accepts any DatiCensuari denominator for
        ' the same coordinates, which can match more than one census row.
        s += "                                     AND (UnitaImmobiliari.Denominatore = DatiCensuari.Denominatore OR UnitaImmobiliari.Denominatore IS NULL) "
        s += "                                     AND (UnitaImmobiliari.Subalterno = DatiCensuari.Subalterno) "
        s += "                                     AND (UnitaImmobiliari.fIDImportIDDocfa = DatiCensuari.fIDImportIDDocfa)) "
        ' Schede is reached only through DatiCensuari. When no census row matches, the sheet
        ' columns are DBNull and Planimetria becomes "", because DBNull.ToString returns an empty
        ' string.
        s += "        LEFT JOIN Schede          ON (DatiCensuari.fIDImportIDDocfa = Schede.fIDImportIDDocfa) "
        s += "                                     AND (DatiCensuari.IdentificativoImmobile = Schede.IdentificativoImmobile)) "
        s += "        LEFT JOIN ImportDocfa ON UnitaImmobiliari.fIDImport=ImportDocfa.IDImport) "

        ' ExecQry fills dt here. With zero rows the loop does not run, and the index stays empty
        ' after the delete.
        DBDocfa.ExecQry(s, dt, cn)
        Dim i As Integer
        For i = 0 To dt.Rows.Count - 1


            ' The row index is shown 1-based. For example, index 0 of 250 rows is reported as
            ' 1/250, that is 0.4%.
            SettaProgresso(i + 1, dt.Rows.Count, "Indicizzazione dati in corso", 2, 2)

            ' A new object per unit, so no values carry over from the previous row.
            Dim ind As New DocfaIndicizzazione
            Dim dtAnnotazioni As DataTable = Nothing
            ' Ordered by IDAnnotazioni, so the concatenation further down keeps the annotations in
            ' that order.
            s = "  SELECT Annotazioni.Annotazioni "
            s += " FROM Annotazioni  "
            s += " WHERE Annotazioni.fIDImportIDDocfa= " & DBDocfa.fStr(dt.Rows(i).Item("fIDImportIDDocfa").ToString)
            s += " ORDER BY IDAnnotazioni "
            DBDocfa.ExecQry(s, dtAnnotazioni, cn)

            ' Matched on parcel, variation progressive and import, without Subalterno. Only the
            ' first returned row is used.
            Dim dtRecordB As New DataTable
            s = "  SELECT AnnoCostruzione,AnnoRistrutturazione "
            s += " FROM RecordB "
            s += " WHERE  RecordB.Sezione = " & DBDocfa.fStr(dt.Rows(i).Item("Sezione").ToString)
            s += "        AND RecordB.Foglio = " & DBDocfa.fStr(dt.Rows(i).Item("Foglio").ToString)
            s += "        AND RecordB.Numero = " & DBDocfa.fStr(dt.Rows(i).Item("Numero").ToString)
            ' The denominator filter is added only when the unit has one. With an empty
            ' denominator, RecordB rows with any denominator match.
            If dt.Rows(i).Item("Denominatore").ToString <> "" Then s += " AND RecordB.Denominatore = " & DBDocfa.fNum(dt.Rows(i).Item("Denominatore").ToString)
            s += "        AND RecordB.ProgressivoVariazione = " & DBDocfa.fNum(dt.Rows(i).Item("ProgressivoVariazione").ToString)
            s += "        AND RecordB.fIDImportIDDocfa = " & DBDocfa.fStr(dt.Rows(i).Item("fIDImportIDDocfa").ToString)
            DBDocfa.ExecQry(s, dtRecordB, cn)

            ' Keyed by import, variation and record progressive. It is used only for categories
            ' starting with "D".
            Dim dtRecordN As New DataTable
            s = "  SELECT AreaTotaleLorda "
            s += " FROM RecordN "
            s += " WHERE fIDImportIDDocfa=" & DBDocfa.fStr(dt.Rows(i).Item("fIDImportIDDocfa").ToString)
            s += "        AND ProgressivoVariazione= " & DBDocfa.fNum(dt.Rows(i).Item("ProgressivoVariazione").ToString)
            s += "        AND ProgressivoRecord=" & DBDocfa.fNum(dt.Rows(i).Item("ProgressivoRecord").ToString)
            DBDocfa.ExecQry(s, dtRecordN, cn)

            ' Matched on the first UIU coordinate slot, including Subalterno. The first returned
            ' row feeds most surface, height and appurtenance fields below.
            Dim dtRecordH As New DataTable
            s = "  SELECT  LocaliPrincipaliSuperficieLorda1,LocaliAccessoriDirettiSuperficieLorda1,LocaliAccessoriIndirettiSuperficieLorda1,"
            s += "    LocaliAccessoriIndirettiSuperficieLorda2,VaniPrincipaliSuperficieLorda,LocaliPrincipaliSuperficieUtile1,"
            s += "    LocaliAccessoriDirettiSuperficieUtile1,LocaliAccessoriIndirettiSuperficieUtile1,LocaliAccessoriIndirettiSuperficieUtile2,"
            s += "    VaniProncipaliSuperficie, AccessoriDirettiSuperficie1, AccessoriDirettiSuperficie2, AccessoriIndirettiSuperficieLorda,DipendenzeUsoEsclusivoSuperficieLorda1,DipendenzeUsoEsclusivoSuperficieLordaAltro1,  "
            s += "    PertinenzeUsoEsclusivoSuperficie,LocaliAccessoriDirettiSuperficieUtile1,LocaliAccessoriIndirettiSuperficieUtile1,LocaliAccessoriIndirettiSuperficieUtile2,PertinenzeUsoEsclusivoSuperficieLorda1, "
            s += "    AltezzaMediaLocaliPrincipali,AltezzaMediaUIU "
            s += " FROM RecordH "
            s += " WHERE  RecordH.UIUSezione1 = " & DBDocfa.fStr(dt.Rows(i).Item("Sezione").ToString)
            s += "        AND RecordH.UIUFoglio1 = " & DBDocfa.fStr(dt.Rows(i).Item("Foglio").ToString)
            s += "        AND RecordH.UIUNumero1 = " & DBDocfa.fStr(dt.Rows(i).Item("Numero").ToString)
            ' As in the RecordB lookup, the denominator condition is skipped when the unit's
            ' denominator is empty.
            If dt.Rows(i).Item("Denominatore").ToString <> "" Then s += " AND RecordH.UIUDenominatore1 = " & DBDocfa.fNum(dt.Rows(i).Item("Denominatore").ToString)
            s += "        AND RecordH.UIUSubalterno1 = " & DBDocfa.fStr(dt.Rows(i).Item("Subalterno").ToString)
            s += "        AND RecordH.ProgressivoVariazione = " & DBDocfa.fNum(dt.Rows(i).Item("ProgressivoVariazione").ToString)
            s += "        AND RecordH.fIDImportIDDocfa = " & DBDocfa.fStr(dt.Rows(i).Item("fIDImportIDDocfa").ToString)
            DBDocfa.ExecQry(s, dtRecordH, cn)

            ' Same keys as RecordN. Only the first row's DestinazioneUso is used.
            Dim dtRecordI As New DataTable
            s = "  SELECT DestinazioneUso "
            s += " FROM RecordI "
            s += " WHERE fIDImportIDDocfa=" & DBDocfa.fStr(dt.Rows(i).Item("fIDImportIDDocfa").ToString)
            s += "        AND ProgressivoVariazione= " & DBDocfa.fNum(dt.Rows(i).Item("ProgressivoVariazione").ToString)
            s += "        AND ProgressivoRecord=" & DBDocfa.fNum(dt.Rows(i).Item("ProgressivoRecord").ToString)
            DBDocfa.ExecQry(s, dtRecordI, cn)

            ' Keyed only by import and variation, so every unit of the same variation gets the
            ' same first RecordQ row. It is used only for categories starting with "E".
            Dim dtRecordQ As New DataTable
            s = "  SELECT SuperficieSviluppata,SuperficieCoperta "
            s += " FROM RecordQ "
            s += " WHERE fIDImportIDDocfa=" & DBDocfa.fStr(dt.Rows(i).Item("fIDImportIDDocfa").ToString)
            s += "        AND ProgressivoVariazione= " & DBDocfa.fNum(dt.Rows(i).Item("ProgressivoVariazione").ToString)
            DBDocfa.ExecQry(s, dtRecordQ, cn)


            With ind
                ' UnitaImmobiliari.FMD is 'S' only after SincronizzaDocfaFMD matched the unit.
                ' That value becomes "FMD", and anything else, including the NULL from the reset,
                ' becomes "".
                .FMD = IIf(dt.Rows(i).Item("FMD").ToString = "S", "FMD", "")
                .Sezione = dt.Rows(i).Item("Sezione").ToString
                .Foglio = dt.Rows(i).Item("Foglio").ToString
                .Numero = dt.Rows(i).Item("Numero").ToString
                .Denominatore = dt.Rows(i).Item("Denominatore").ToString
                .Subalterno = dt.Rows(i).Item("Subalterno").ToString
                .TipoOperazione = dt.Rows(i).Item("TipoOperazione").ToString
                .Planimetria = dt.Rows(i).Item("NomeFilePlanimetrico").ToString
                .PeriodoRiferimento = dt.Rows(i).Item("PeriodoRiferimento").ToString
                .ProtocolloDOCFA = dt.Rows(i).Item("fIDDocfa").ToString

                ' Without a RecordB match, AnnoCostruzione and AnnoRistrutturazione are not
                ' assigned at all.
                If dtRecordB.Rows.Count > 0 Then
                    .AnnoCostruzione = dtRecordB.Rows(0).Item("AnnoCostruzione").ToString
                    .AnnoRistrutturazione = dtRecordB.Rows(0).Item("AnnoRistrutturazione").ToString
                End If

                .Categoria = dt.Rows(i).Item("Categoria").ToString
                .Piano = dt.Rows(i).Item("Piano1").ToString
                .Classe = dt.Rows(i).Item("Classe").ToString
                .SuperficieCatastale = dt.Rows(i).Item("SuperficieCatastale").ToString
                .Rendita = dt.Rows(i).Item("RenditaCatastale").ToString

                ' Category rule: "D" takes RecordN.AreaTotaleLorda, "E" takes
                ' RecordQ.SuperficieSviluppata, and every other category stays "". StartsWith is
                ' case-sensitive, so a lowercase category matches none of the branches.
                .SupTotMod2NB = ""
                If .Categoria.StartsWith("D") Then
                    If dtRecordN.Rows.Count > 0 Then
                        .SupTotMod2NB = dtRecordN.Rows(0).Item("AreaTotaleLorda").ToString
                    End If
                ElseIf .Categoria.StartsWith("E") Then
                    If dtRecordQ.Rows.Count > 0 Then
                        .SupTotMod2NB = dtRecordQ.Rows(0).Item("SuperficieSviluppata").ToString
                    End If
                End If

                ' Gross surface by category. "C" adds four RecordH gross columns. "E" takes
                ' RecordQ.SuperficieCoperta. "D" stays "". Any other category takes
                ' VaniPrincipaliSuperficieLorda as it stands.
                .SupLordaA = ""
                If .Categoria.StartsWith("C") Then
                    If dtRecordH.Rows.Count > 0 Then
                        ' SupLordaA is rewritten after each non-empty term, so it stays "" only
                        ' when all four are empty, which tells "no data" apart from 0. For
                        ' example, 50, empty, 10 and 5 give "65". A non-numeric value makes CInt
                        ' throw, which aborts the whole run through the DoWork catch.
                        Dim supLordaTot As Integer = 0
                        If dtRecordH.Rows(0).Item("LocaliPrincipaliSuperficieLorda1").ToString <> "" Then
                            supLordaTot += CInt(dtRecordH.Rows(0).Item("LocaliPrincipaliSuperficieLorda1").ToString)
                            .SupLordaA = supLordaTot.ToString
                        End If
                        If dtRecordH.Rows(0).Item("LocaliAccessoriDirettiSuperficieLorda1").ToString <> "" Then
                            supLordaTot += CInt(dtRecordH.Rows(0).Item("LocaliAccessoriDirettiSuperficieLorda1").ToString)
                            .SupLordaA = supLordaTot.ToString
                        End If
                        If dtRecordH.Rows(0).Item("LocaliAccessoriIndirettiSuperficieLorda1").ToString <> "" Then
                            supLordaTot += CInt(dtRecordH.Rows(0).Item("LocaliAccessoriIndirettiSuperficieLorda1").ToString)
                            .SupLordaA = supLordaTot.ToString
                        End If
                        If dtRecordH.Rows(0).Item("LocaliAccessoriIndirettiSuperficieLorda2").ToString <> "" Then
                            supLordaTot += CInt(dtRecordH.Rows(0).Item("LocaliAccessoriIndirettiSuperficieLorda2").ToString)
                            .SupLordaA = supLordaTot.ToString
                        End If
                    End If

                ElseIf .Categoria.StartsWith("E") Then
                    If dtRecordQ.Rows.Count > 0 Then
                        .SupLordaA = dtRecordQ.Rows(0).Item("SuperficieCoperta").ToString
                    End If
                ElseIf .Categoria.StartsWith("D") Then
                    .SupLordaA = ""
                Else
                    If dtRecordH.Rows.Count > 0 Then
                        .SupLordaA = dtRecordH.Rows(0).Item("VaniPrincipaliSuperficieLorda").ToString
                    End If
                End If

                ' Net surface: "C" adds four RecordH net columns. Every other category, including
                ' "D" and "E", adds VaniProncipaliSuperficie and the two AccessoriDiretti columns.
                ' The same stays-empty-unless-a-term-exists rule applies.
                .SupNettaA = ""
                If .Categoria.StartsWith("C") Then
                    If dtRecordH.Rows.Count > 0 Then
                        Dim supNettaTot As Integer = 0
                        If dtRecordH.Rows(0).Item("LocaliPrincipaliSuperficieUtile1").ToString <> "" Then
                            supNettaTot += CInt(dtRecordH.Rows(0).Item("LocaliPrincipaliSuperficieUtile1").ToString)
                            .SupNettaA = supNettaTot.ToString
                        End If
                        If dtRecordH.Rows(0).Item("LocaliAccessoriDirettiSuperficieUtile1").ToString <> "" Then
                            ' CInt receives the field object rather than its text. The emptiness
                            ' test just above keeps DBNull from reaching it.
                            supNettaTot += CInt(dtRecordH.Rows(0).Item("LocaliAccessoriDirettiSuperficieUtile1"))
                            .SupNettaA = supNettaTot.ToString
                        End If
                        If dtRecordH.Rows(0).Item("LocaliAccessoriIndirettiSuperficieUtile1").ToString <> "" Then
                            supNettaTot += CInt(dtRecordH.Rows(0).Item("LocaliAccessoriIndirettiSuperficieUtile1"))
                            .SupNettaA = supNettaTot.ToString
                        End If
                        If dtRecordH.Rows(0).Item("LocaliAccessoriIndirettiSuperficieUtile2").ToString <> "" Then
                            supNettaTot += CInt(dtRecordH.Rows(0).Item("LocaliAccessoriIndirettiSuperficieUtile2").ToString)
                            .SupNettaA = supNettaTot.ToString
                        End If
                    End If
                Else
                    If dtRecordH.Rows.Count > 0 Then
                        Dim supNettaTot As Integer = 0
                        If dtRecordH.Rows(0).Item("VaniProncipaliSuperficie").ToString <> "" Then
                            supNettaTot += CInt(dtRecordH.Rows(0).Item("VaniProncipaliSuperficie").ToString)
                            .SupNettaA = supNettaTot.ToString
                        End If

                        If dtRecordH.Rows(0).Item("AccessoriDirettiSuperficie1").ToString <> "" Then
                            supNettaTot += CInt(dtRecordH.Rows(0).Item("AccessoriDirettiSuperficie1").ToString)
                            .SupNettaA = supNettaTot.ToString
                        End If
                        If dtRecordH.Rows(0).Item("AccessoriDirettiSuperficie2").ToString <> "" Then
                            supNettaTot += CInt(dtRecordH.Rows(0).Item("AccessoriDirettiSuperficie2").ToString)
                            .SupNettaA = supNettaTot.ToString
                        End If
                    End If
                End If

                ' "S" when net is at least 80% of gross. For example, gross 100 and net 80 gives
                ' 80 >= 80, so "S", while net 79 gives "N". The threshold is computed in floating
                ' point, so gross 55 gives 44. It stays "" when either surface is empty, which is
                ' always the case for "D".
                .SupNettaMagg80 = ""
                If .SupLordaA <> "" And .SupNettaA <> "" Then
                    If CInt(.SupNettaA) >= CInt(.SupLordaA) / 100 * 80 Then
                        .SupNettaMagg80 = "S"
                    Else
                        .SupNettaMagg80 = "N"
                    End If
                End If

                ' Indirect accessories: always "" for "C". Otherwise the value is taken from
                ' RecordH when a row exists.
                .AccIndBC = ""
                If .Categoria.StartsWith("C") Then
                    .AccIndBC = ""
                Else
                    If dtRecordH.Rows.Count > 0 Then
                        .AccIndBC = dtRecordH.Rows(0).Item("AccessoriIndirettiSuperficieLorda").ToString
                    End If
                End If

                ' "C" reads the LordaAltro1 column and every other category reads Lorda1.
                .DipEsclusiveDE = ""
                If .Categoria.StartsWith("C") Then
                    If dtRecordH.Rows.Count > 0 Then
                        .DipEsclusiveDE = dtRecordH.Rows(0).Item("DipendenzeUsoEsclusivoSuperficieLordaAltro1").ToString
                    End If
                Else
                    If dtRecordH.Rows.Count > 0 Then
                        .DipEsclusiveDE = dtRecordH.Rows(0).Item("DipendenzeUsoEsclusivoSuperficieLorda1").ToString
                    End If
                End If

                ' For "C", PertinenzeUsoEsclusivoSuperficie is added to the three accessory net
                ' columns that are also part of SupNettaA. Other categories take
                ' PertinenzeUsoEsclusivoSuperficieLorda1 as it stands.
                .PertinenzeEsclusiveFH = ""
                If .Categoria.StartsWith("C") Then
                    If dtRecordH.Rows.Count > 0 Then
                        Dim pertEscTot As Integer = 0
                        If dtRecordH.Rows(0).Item("PertinenzeUsoEsclusivoSuperficie").ToString <> "" Then
                            pertEscTot += CInt(dtRecordH.Rows(0).Item("PertinenzeUsoEsclusivoSuperficie").ToString)
                            .PertinenzeEsclusiveFH = pertEscTot.ToString
                        End If
                        If dtRecordH.Rows(0).Item("LocaliAccessoriDirettiSuperficieUtile1").ToString <> "" Then
                            pertEscTot += CInt(dtRecordH.Rows(0).Item("LocaliAccessoriDirettiSuperficieUtile1").ToString)
                            .PertinenzeEsclusiveFH = pertEscTot.ToString
                        End If
                        If dtRecordH.Rows(0).Item("LocaliAccessoriIndirettiSuperficieUtile1").ToString <> "" Then
                            pertEscTot += CInt(dtRecordH.Rows(0).Item("LocaliAccessoriIndirettiSuperficieUtile1").ToString)
                            .PertinenzeEsclusiveFH = pertEscTot.ToString
                        End If
                        If dtRecordH.Rows(0).Item("LocaliAccessoriIndirettiSuperficieUtile2").ToString <> "" Then
                            pertEscTot += CInt(dtRecordH.Rows(0).Item("LocaliAccessoriIndirettiSuperficieUtile2").ToString)
                            .PertinenzeEsclusiveFH = pertEscTot.ToString
                        End If
                    End If
                Else
                    If dtRecordH.Rows.Count > 0 Then
                        .PertinenzeEsclusiveFH = dtRecordH.Rows(0).Item("PertinenzeUsoEsclusivoSuperficieLorda1").ToString
                    End If
                End If

                ' "C" uses the average height of the main rooms, and other categories use the
                ' unit's average height.
                .Altezza = ""
                If .Categoria.StartsWith("C") Then
                    If dtRecordH.Rows.Count > 0 Then
                        .Altezza = dtRecordH.Rows(0).Item("AltezzaMediaLocaliPrincipali").ToString
                    End If
                Else
                    If dtRecordH.Rows.Count > 0 Then
                        .Altezza = dtRecordH.Rows(0).Item("AltezzaMediaUIU").ToString
                    End If
                End If

                ' Only "C" gets a value. For example, PertinenzeUsoEsclusivoSuperficie 20 and
                ' DipendenzeUsoEsclusivoSuperficieLordaAltro1 15 give "35". Every other category
                ' stays "".
                .AreeScoperte = ""
                If .Categoria.StartsWith("C") Then
                    If dtRecordH.Rows.Count > 0 Then
                        Dim areeScollTot As Integer = 0
                        If dtRecordH.Rows(0).Item("PertinenzeUsoEsclusivoSuperficie").ToString <> "" Then
                            areeScollTot += CInt(dtRecordH.Rows(0).Item("PertinenzeUsoEsclusivoSuperficie").ToString)
                            .AreeScoperte = areeScollTot.ToString
                        End If
                        If dtRecordH.Rows(0).Item("DipendenzeUsoEsclusivoSuperficieLordaAltro1").ToString <> "" Then
                            areeScollTot += CInt(dtRecordH.Rows(0).Item("DipendenzeUsoEsclusivoSuperficieLordaAltro1").ToString)
                            .AreeScoperte = areeScollTot.ToString
                        End If
                    End If
                Else
                    If dtRecordH.Rows.Count > 0 Then
                        .AreeScoperte = ""
                    End If
                End If

                ' Copied straight from the main query, where NULL columns from the LEFT JOINs
                ' become "".
                .Indirizzo = dt.Rows(i).Item("Indirizzo").ToString
                .Civico = dt.Rows(i).Item("Civico1").ToString

                .DataRealizzazione = dt.Rows(i).Item("DataRealizzazioneVariazione").ToString
                .DichiaranteCognome = dt.Rows(i).Item("CognomeDichiarante").ToString
                .DichiaranteNome = dt.Rows(i).Item("NomeDichiarante").ToString
                .IntestatariCF = dt.Rows(i).Item("CFIntestatariAggregati").ToString
                .IntestatariDenominazione = dt.Rows(i).Item("DenominazioneIntestatariAggregati").ToString
                .fIDImport = dt.Rows(i).Item("fIDImport").ToString
                .fIDDocfa = dt.Rows(i).Item("fIDDocfa").ToString
                .fIDImportIDDocfa = dt.Rows(i).Item("fIDImportIDDocfa").ToString
                .fIDFMDImmobile = dt.Rows(i).Item("IDFMDImmobile").ToString
                .FMDPeriodoRiferimento = dt.Rows(i).Item("FMDPeriodoRiferimento").ToString
                .FMDOrigSez = dt.Rows(i).Item("FMDOrigSez").ToString
                .FMDOrigFog = dt.Rows(i).Item("FMDOrigFog").ToString
                .FMDOrigNum = dt.Rows(i).Item("FMDOrigNum").ToString
                .FlagFinanziaria2005 = dt.Rows(i).Item("FlagFinanziaria2005").ToString
                .NumeroMappale = dt.Rows(i).Item("NumeroMappale").ToString

                ' Joined with no separator, so "ABC" and "DEF" become "ABCDEF".
                .Annotazioni = ""
                If dtAnnotazioni.Rows.Count > 0 Then
                    For Each rw As DataRow In dtAnnotazioni.Rows
                        .Annotazioni += rw("Annotazioni").ToString
                    Next
                End If

                .CausalePresentazione = dt.Rows(i).Item("CausalePresentazione").ToString

                .DestinazioneUso = ""
                If dtRecordI.Rows.Count > 0 Then
                    .DestinazioneUso = dtRecordI.Rows(0).Item("DestinazioneUso").ToString
                End If

                'per la bonifica
                .IDUnitaImmobiliari = dt.Rows(i).Item("IDUnitaImmobiliari").ToString
            End With

            'Salva i dati
            ind.Inserisci()

            ' The check runs after Inserisci, so the current unit is saved before leaving. Rows
            ' inserted so far remain after the earlier delete.
            If annullaOperazione Then Exit Sub

        Next
    End Sub

    ''' <summary>
    ''' The UPDATE has no WHERE, so every Sincronizzazione row gets Stato=1. It is skipped on
    ''' cancellation, so a cancelled run is never marked as complete.
    ''' </summary>
    Public Sub SincronizzazioneConclusa()
        If annullaOperazione Then Exit Sub
        '-------------------Aggiorna il flag per indicare che la sincronizzazione è stata completata
        Dim s As String = " UPDATE Sincronizzazione SET Stato=1"
        DBDocfa.ExecQry(s)
        '----------------------------------------

    End Sub

    ''' <summary>
    ''' Clears the FMD markers on every unit and the two flags on every FMD record. Then, for each
    ''' FMD record with an import, it looks for the DOCFA unit with the same fIDDocfa and the same
    ''' F-prefixed coordinates. When found, it copies the T-prefixed coordinates, the FMD id and the
    ''' period onto that unit and flags the FMD record. It then looks for the same coordinates among
    ''' the common non-census goods.
    ''' </summary>
    Public Sub SincronizzaDocfaFMD()
        If annullaOperazione Then Exit Sub

        '------------------------------------------
        'per le unita in DOCFA
        '------------------------------------------
        Dim dt As DataTable = Nothing
        Dim dtFMD As DataTable = Nothing
        Dim dtBeni As DataTable = Nothing
        Dim cn As Data.Common.DbConnection = DBDocfa.OttieniConnesione
        Dim s As String

        ' The reset is needed so that units that no longer match do not keep stale FMD data. A
        ' cancellation after this point leaves them cleared.
        s = " UPDATE UnitaImmobiliari SET FMD=NULL,FMDOrigSez=NULL,FMDOrigFog=NULL,FMDOrigNum=NULL,fIDFMDImmobile=NULL,FMDPeriodoRiferimento=NULL"
        DBDocfa.ExecQry(s, cn)
        s = " UPDATE FMDImmobili SET IncrociaDocfa=NULL"
        DBDocfa.ExecQry(s, cn)

        s = " UPDATE FMDImmobili SET BeneNonCensibile=NULL"
        DBDocfa.ExecQry(s, cn)
        ' INNER JOIN: FMD records whose fIDImport has no ImportDocfa row are not visited, so their
        ' flags stay NULL.
        s = "  SELECT FMDImmobili.*,ImportDocfa.PeriodoRiferimento "
        s += " FROM FMDImmobili "
        s += "        INNER JOIN ImportDocfa ON FMDImmobili.fIDImport=ImportDocfa.IDImport "
        DBDocfa.ExecQry(s, dt, cn)
        For i As Integer = 0 To dt.Rows.Count - 1
            ' Step 1 of 2, one tick per FMD record.
            SettaProgresso(i + 1, dt.Rows.Count, "Incrocio DOCFA/FMD in corso", 1, 2)

            'FMD
            s = "  SELECT * FROM UnitaImmobiliari "
            s += " WHERE fIDDocfa= " & DBDocfa.fStr(dt.Rows(i).Item("fIDDocfa").ToString)
            s += "    AND Sezione=" & DBDocfa.fStr(dt.Rows(i).Item("FSez").ToString)
            s += "    AND Foglio=" & DBDocfa.fStr(dt.Rows(i).Item("FFoglio").ToString)
            s += "    AND Numero=" & DBDocfa.fStr(dt.Rows(i).Item("FPart").ToString)
            s += "    AND Subalterno=" & DBDocfa.fStr(dt.Rows(i).Item("FSub").ToString)
            DBDocfa.ExecQry(s, dtFMD, cn)
            ' Only the first matching unit is updated. If two FMD records match the same unit, the
            ' later one in query order, which has no ORDER BY, overwrites its FMD columns.
            If dtFMD.Rows.Count > 0 Then
                s = "  UPDATE UnitaImmobiliari SET FMD='S',"
                s += "        FMDOrigSez=" & DBDocfa.fStr(dt.Rows(i).Item("TSez").ToString) & ","
                s += "        FMDOrigFog=" & DBDocfa.fStr(dt.Rows(i).Item("TFoglio").ToString) & ","
                s += "        FMDOrigNum=" & DBDocfa.fStr(dt.Rows(i).Item("TPart").ToString) & ","
                s += "        fIDFMDImmobile=" & DBDocfa.fStr(dt.Rows(i).Item("IDFMDImmobile").ToString) & ","
                s += "        FMDPeriodoRiferimento=" & DBDocfa.fStr(dt.Rows(i).Item("PeriodoRiferimento").ToString)
                s += " WHERE IDUnitaImmobiliari= " & DBDocfa.fNum(dtFMD.Rows(0).Item("IDUnitaImmobiliari").ToString)
                DBDocfa.ExecQry(s, cn)
                ' IncrociaDocfa marks the FMD record itself as matched, so matched records can be
                ' told apart from unmatched ones, which keep NULL.
                s = "  UPDATE FMDImmobili SET IncrociaDocfa='S' "
                s += " WHERE IDFMDImmobile=" & DBDocfa.fNum(dt.Rows(i).Item("IDFMDImmobile").ToString)
                DBDocfa.ExecQry(s, cn)
            End If

            'BENI COMUNI NON CENSIBILI FMD
            s = "  SELECT * FROM BeniComuniNonCensibili "
            ' The FMD record's F coordinates are compared with each of the six
            ' Sezione/Foglio/Numero/Subalterno slots. BeneNonCensibile is cleared at the start
            ' and set to 'S' here only when a match exists.
            s += " WHERE  (      Sezione1=" & DBDocfa.fStr(dt.Rows(i).Item("FSez").ToString)
            s += "  AND Foglio1=" & DBDocfa.fStr(dt.Rows(i).Item("FFoglio").ToString)
            s += "            AND Numero1=" & DBDocfa.fStr(dt.Rows(i).Item("FPart").ToString)
            s += " AND Subalterno1=" & DBDocfa.fStr(dt.Rows(i).Item("FSub").ToString)
            s += "        )"
            s += " OR    (       Sezione2=" & DBDocfa.fStr(dt.Rows(i).Item("FSez").ToString)
            s += "  AND Foglio2=" & DBDocfa.fStr(dt.Rows(i).Item("FFoglio").ToString)
            s += "            AND Numero2=" & DBDocfa.fStr(dt.Rows(i).Item("FPart").ToString)
            s += " AND Subalterno2=" & DBDocfa.fStr(dt.Rows(i).Item("FSub").ToString)
            s += "        )"
            s += " OR    (       Sezione3=" & DBDocfa.fStr(dt.Rows(i).Item("FSez").ToString)
            s += "  AND Foglio3=" & DBDocfa.fStr(dt.Rows(i).Item("FFoglio").ToString)
            s += "            AND Numero3=" & DBDocfa.fStr(dt.Rows(i).Item("FPart").ToString)
            s += " AND Subalterno3=" & DBDocfa.fStr(dt.Rows(i).Item("FSub").ToString)
            s += "        )"
            s += " OR    (       Sezione4=" & DBDocfa.fStr(dt.Rows(i).Item("FSez").ToString)
            s += "  AND Foglio4=" & DBDocfa.fStr(dt.Rows(i).Item("FFoglio").ToString)
            s += "            AND Numero4=" & DBDocfa.fStr(dt.Rows(i).Item("FPart").ToString)
            s += " AND Subalterno4=" & DBDocfa.fStr(dt.Rows(i).Item("FSub").ToString)
            s += "        )"
            s += " OR    (       Sezione5=" & DBDocfa.fStr(dt.Rows(i).Item("FSez").ToString)
            s += "  AND Foglio5=" & DBDocfa.fStr(dt.Rows(i).Item("FFoglio").ToString)
            s += "            AND Numero5=" & DBDocfa.fStr(dt.Rows(i).Item("FPart").ToString)
            s += " AND Subalterno5=" & DBDocfa.fStr(dt.Rows(i).Item("FSub").ToString)
            s += "        )"
            s += " OR    (       Sezione6=" & DBDocfa.fStr(dt.Rows(i).Item("FSez").ToString)
            s += "  AND Foglio6=" & DBDocfa.fStr(dt.Rows(i).Item("FFoglio").ToString)
            s += "            AND Numero6=" & DBDocfa.fStr(dt.Rows(i).Item("FPart").ToString)
            s += " AND Subalterno6=" & DBDocfa.fStr(dt.Rows(i).Item("FSub").ToString)
            s += "        )"
            DBDocfa.ExecQry(s, dtBeni, cn)
            ' Only the FMD record is flagged; the matching BeniComuniNonCensibili rows are not
            ' changed.
            If dtBeni.Rows.Count > 0 Then
                s = "  UPDATE FMDImmobili SET BeneNonCensibile='S' "
                s += " WHERE IDFMDImmobile=" & DBDocfa.fNum(dt.Rows(i).Item("IDFMDImmobile").ToString)
                DBDocfa.ExecQry(s, cn)
            End If
            ' Checked once per FMD record, after both updates for that record.
            If annullaOperazione Then Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Called from the worker, where InvokeRequired is True, so it re-enters itself on the UI
    ''' thread through Invoke. The worker waits until the controls are updated.
    ''' </summary>
    Sub SettaProgresso(ByVal corrente As Integer, ByVal max As Integer, ByVal descrizione As String, ByVal passoCorrente As Integer, ByVal passoMax As Integer)
        If Me.InvokeRequired Then
            Me.Invoke(mySettaProgressoDelegato, New Object() {corrente, max, descrizione, passoCorrente, passoMax})
        Else
            ' Maximum is set before Value, so the new value is checked against the new range. For
            ' example, moving from 0 of 100 to 1 of 250 would fail in the other order.
            pbarStatoIncroci.Maximum = max
            pbarStatoIncroci.Value = corrente
            ' Refresh repaints at once instead of waiting for the next paint message.
            pbarStatoIncroci.Refresh()
            lblPercentuale.Text = "Passo " & passoCorrente.ToString & " di " & passoMax.ToString & ": completamento " & Fn.FormattaVirgola(Math.Round(corrente / max * 100, 2).ToString) & " %"
            lblDescrizione.Text = descrizione
            lblDescrizione.Refresh()
        End If
    End Sub
End Class
