' Cross-checks local waste-tax (TARSU) property declarations against several other sources and
' sorts each property into one of five text reports. Elaborazione1Avvia loads the properties
' selected by the filters. For each one it collects the declaration and its holder, the metric
' data, the SISTER cadastre, DOCFA and ICI records, and in some cases successions and leases. It
' then calls Elaborazione1OttieniCasisticaReport to choose a report and writes the record to that
' file. Callers follow the run through the progress, total and per-report counters and the
' AvanzamentoElaborazione1 event, and stop it with Elaborazione1Annulla, which sets a flag the
' loop checks after each record.
Partial Public Class ReportBonificaBancaDatiDenunceTarsu

#Region "Dichiarazioni"

    'pubblica la connessione da utilizzare per l'intera oggetto della classe...se non viene lavorata nulla se non e' nothing
    Private mConnessioneUtilizzare As System.Data.Common.DbConnection


    ''' <summary>
    ''' Set only by Elaborazione1Annulla and cleared at the start of each Elaborazione1Avvia run;
    ''' the loop reads it only after a record has been fully processed.
    ''' </summary>
    Private mElaborazione1Annullata As Boolean
    ''' <summary>
    ''' Backing field of Elaborazione1NumeroErrori; it goes up by one for each record whose
    ''' processing throws, so one bad record counts once however many lookups it reached.
    ''' </summary>
    Private mElaborazioneNumeroErrori As Integer
    ''' <summary>
    ''' Counts records started, not records finished: it is incremented before a record's lookups,
    ''' so it reaches Elaborazione1NumeroRecordElaborare when the last record begins.
    ''' </summary>
    Private mElaborazione1ProgressoCorrente As Integer
    Private mElaborazione1NumeroRecordElaborare As Integer
    ''' <summary>
    ''' One counter per report file, numbered like the _E1_RepN suffixes; each record adds one to at
    ''' most one of them, so their sum can be lower than the processed count.
    ''' </summary>
    Private mElaborazione1NumeroVerificheReport1 As Integer
    Private mElaborazione1NumeroVerificheReport2 As Integer
    Private mElaborazione1NumeroVerificheReport3 As Integer
    Private mElaborazione1NumeroVerificheReport4 As Integer
    Private mElaborazione1NumeroVerificheReport5 As Integer

    Private Const ICI_TIPO_RicercaIdent As String = "RicercaIdentificativo"
    Private Const ICI_TIPO_RicercaCFPIVA As String = "RicercaCodiceFiscalePIVA"

    ''' <summary>
    ''' Raised with no arguments once per record; handlers get the position by reading
    ''' Elaborazione1ProgressoCorrente against Elaborazione1NumeroRecordElaborare, e.g. 30 of 120 is
    ''' 25%.
    ''' </summary>
    Public Event AvanzamentoElaborazione1 As AvanzamentoElaborazione1Delegato

    'connessione visibile alla classe ma che puo' essere impostata dall'esterno
    Public Property ConnessionUtilizzare() As System.Data.Common.DbConnection
        Set(ByVal value As System.Data.Common.DbConnection)
            ' Elaborazione1Avvia overwrites this with a fresh connection at the start of each run,
            ' so a value set from outside lasts only until the next run.
            mConnessioneUtilizzare = value
        End Set
        Get
            Return mConnessioneUtilizzare
        End Get
    End Property

    Private mElaborazione2Annullata As Boolean
    Private mElaborazione2NumeroErrori As Integer
    Private mElaborazione2ProgressoCorrente As Integer
    Private mElaborazione2NumeroRecordElaborare As Integer
    Private mElaborazione2NumeroVerificheReport1 As Integer
    Private mElaborazione2NumeroVerificheReport2 As Integer
    Private mElaborazione2NumeroVerificheReport3 As Integer

    ''' <summary>
    ''' Declared with the same delegate type as AvanzamentoElaborazione1, so a handler written for
    ''' one fits the other.
    ''' </summary>
    Public Event AvanzamentoElaborazione2 As AvanzamentoElaborazione1Delegato
#End Region

#Region "ROUTINE COMUNI"

    Public ReadOnly Property Elaborazione1Annullata() As Boolean
        Get
            Return mElaborazione1Annullata
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes mElaborazioneNumeroErrori; Elaborazione1Avvia resets it to zero and raises
    ''' it through this property.
    ''' </summary>
    Public Property Elaborazione1NumeroErrori() As Integer
        Get
            Return mElaborazioneNumeroErrori
        End Get
        Set(ByVal value As Integer)
            mElaborazioneNumeroErrori = value
        End Set
    End Property

    ''' <summary>
    ''' Only sets the flag: the record being processed runs to its end, then the loop closes the
    ''' output files and returns; the counters keep the values reached so far.
    ''' </summary>
    Public Sub Elaborazione1Annulla()
        mElaborazione1Annullata = True
    End Sub

    Public Property Elaborazione1ProgressoCorrente() As Integer
        Get
            Return mElaborazione1ProgressoCorrente
        End Get
        Set(ByVal value As Integer)
            mElaborazione1ProgressoCorrente = value
        End Set
    End Property

    Public Property Elaborazione1NumeroRecordElaborare() As Integer
        Get
            Return mElaborazione1NumeroRecordElaborare
        End Get
        Set(ByVal value As Integer)
            mElaborazione1NumeroRecordElaborare = value
        End Set
    End Property

    Public Property Elaborazione1NumeroVerificheReport1() As Integer
        Get
            Return mElaborazione1NumeroVerificheReport1
        End Get
        Set(ByVal value As Integer)
            mElaborazione1NumeroVerificheReport1 = value
        End Set
    End Property

    Public Property Elaborazione1NumeroVerificheReport2() As Integer
        Get
            Return mElaborazione1NumeroVerificheReport2
        End Get
        Set(ByVal value As Integer)
            mElaborazione1NumeroVerificheReport2 = value
        End Set
    End Property

    Public Property Elaborazione1NumeroVerificheReport3() As Integer
        Get
            Return mElaborazione1NumeroVerificheReport3
        End Get
        Set(ByVal value As Integer)
            mElaborazione1NumeroVerificheReport3 = value
        End Set
    End Property

    Public Property Elaborazione1NumeroVerificheReport4() As Integer
        Get
            Return mElaborazione1NumeroVerificheReport4
        End Get
        Set(ByVal value As Integer)
            mElaborazione1NumeroVerificheReport4 = value
        End Set
    End Property

    Public Property Elaborazione1NumeroVerificheReport5() As Integer
        Get
            Return mElaborazione1NumeroVerificheReport5
        End Get
        Set(ByVal value As Integer)
            mElaborazione1NumeroVerificheReport5 = value
        End Set
    End Property


    ''' <summary>
    ''' Chooses the report for one property from the metric data and the declared surface; the
    ''' cadastre table is accepted but not read. The margin is a percentage string: if
    ''' Elaborazione1ImmobiliDifferenzaSupPerc gives a difference of 7 and the margin is "5", 7-5
    ''' &gt; 0 selects Sup80; -7 gives -7+5 &lt; 0 and selects Inf80; any value from -5 to 5
    ''' inclusive selects Uguale80.
    ''' </summary>
    Public Function Elaborazione1OttieniCasisticaReport(ByVal tblImmobiliDenunceTarsu As DataTable, ByVal tblImmobiliDatiMetriciSister As DataTable, ByVal tblImmobiliCatastoSister As DataTable, ByVal Elaborazione1MarginePercentualeSup80 As String) As Elaborazione1CasisticaReport
        ' With an empty margin the test becomes a plain sign check: any positive difference is
        ' Sup80, any negative one Inf80, and only exactly 0 is Uguale80.
        If Elaborazione1MarginePercentualeSup80 = "" Then Elaborazione1MarginePercentualeSup80 = "0"

        ' No metric row at all means only the declaration exists; this is the one case that makes
        ' Elaborazione1Avvia go on to search by tax code, successions and leases.
        If tblImmobiliDatiMetriciSister Is Nothing OrElse tblImmobiliDatiMetriciSister.Rows.Count = 0 Then
            Return Elaborazione1CasisticaReport.ImmobiliSoloDenunceTarsu
        End If


        ' Only the first metric row is looked at, and only the exact texts "" and "0" count as a
        ' missing surface; any other text goes on to the numeric comparison.
        If tblImmobiliDatiMetriciSister IsNot Nothing AndAlso tblImmobiliDatiMetriciSister.Rows.Count > 0 AndAlso (tblImmobiliDatiMetriciSister.Rows(0)("Superficie").ToString = "" Or tblImmobiliDatiMetriciSister.Rows(0)("Superficie").ToString = "0") Then
            Return Elaborazione1CasisticaReport.ImmobiliDenunceDatiMetriciSuperficie0
        End If

        If tblImmobiliDatiMetriciSister IsNot Nothing AndAlso tblImmobiliDatiMetriciSister.Rows.Count > 0 Then
            ' The minimum surface is worked out from the metric rows by
            ' Elaborazione1ImmobiliSupArt15D1201, then compared as a percentage with the surface
            ' on the declaration.
            Dim Dif As Double = cnDbl(Elaborazione1ImmobiliDifferenzaSupPerc(tblImmobiliDenunceTarsu, Elaborazione1ImmobiliSupArt15D1201(tblImmobiliDatiMetriciSister)))
            ' Strictly greater than zero, so a difference exactly equal to the margin is not
            ' classed as higher.
            If Dif - cnDbl(Elaborazione1MarginePercentualeSup80) > 0 Then
                'SUP. DICH SUP. SUP. MIN. da CATASTO (art.15) + perc.
                Return Elaborazione1CasisticaReport.ImmobiliDenunceDatiMetriciSuperficieSup80
            Else
                ' Reached only when Dif is at most the margin; adding the margin tests the lower
                ' bound, and a difference exactly equal to minus the margin is not classed as
                ' lower.
                If Dif + cnDbl(Elaborazione1MarginePercentualeSup80) < 0 Then
                    'SUP. DICH INF. (SUP. MIN. da CATASTO (art.15) - perc.)
                    Return Elaborazione1CasisticaReport.ImmobiliDenunceDatiMetriciSuperficieInf80
                Else
                    'SUP.DICH >= 
                    '(SUP. MIN. da CATASTO (art.15) - perc.)
                    '<= 
                    '(SUP. MIN. da CATASTO (art.15) + perc.)
                    Return Elaborazione1CasisticaReport.ImmobiliDenunceDatiMetriciSuperficieUguale80
                End If
            End If
        Else
            Return Elaborazione1CasisticaReport.AltreCasistiche
        End If

    End Function

    ''' <summary>
    ''' Runs the whole comparison: it opens the five report files and an error log, loads the
    ''' properties to analyse, resets the counters, then handles each property inside its own Try. A
    ''' failing record is logged and counted, and the loop moves on. fileOutput must end in a
    ''' four-character extension such as ".txt", because each report name is made by inserting a
    ''' suffix before its last four characters.
    ''' </summary>
    Public Sub Elaborazione1Avvia(ByVal filtroSezione As String, ByVal filtroFoglio As String, ByVal filtroNumero As String, ByVal filtroSoloAttive As Boolean, ByVal filtroCategoria As String, ByVal fIDCatastoSister As String, ByVal tipoConfrontoIndirizzo As Integer, ByVal includiConfrontoCivico As Boolean, ByVal includiIdentificativiSoloFoglioNumero As Boolean, ByVal Elaborazione1MarginePercentualeSup80 As String, ByVal fileOutput As String)
        ' Tax codes and VAT numbers of the current declaration's holder, used by the ICI, metric,
        ' succession and lease searches that look up by code.
        Dim lstCFPIVAVerificare As New List(Of String)

        'apro un file di output e li scarico i dettagli
        Dim fOutput1 As IO.StreamWriter = Nothing, fOutput2 As IO.StreamWriter = Nothing, fOutput3 As IO.StreamWriter = Nothing
        Dim fOutput4 As IO.StreamWriter = Nothing, fOutput5 As IO.StreamWriter = Nothing, fError As IO.StreamWriter = Nothing
        Try
        ' Example: "C:\out\res.txt" becomes "C:\out\res_E1_Rep1_DatiMetriciSup0.txt"; with False
        ' each run overwrites the file instead of appending.
        fOutput1 = New IO.StreamWriter(fileOutput.Insert(fileOutput.Length - 4, "_E1_Rep1_DatiMetriciSup0"), False, System.Text.Encoding.Default)
        fOutput2 = New IO.StreamWriter(fileOutput.Insert(fileOutput.Length - 4, "_E1_Rep2_DenunceSupDatiMetrici"), False, System.Text.Encoding.Default)
        fOutput3 = New IO.StreamWriter(fileOutput.Insert(fileOutput.Length - 4, "_E1_Rep3_DenunceInfDatiMetrici"), False, System.Text.Encoding.Default)
        fOutput4 = New IO.StreamWriter(fileOutput.Insert(fileOutput.Length - 4, "_E1_Rep4_DenunceUgualeDatiMetrici"), False, System.Text.Encoding.Default)
        fOutput5 = New IO.StreamWriter(fileOutput.Insert(fileOutput.Length - 4, "_E1_Rep5_NonTrovatoDatiMetrici"), False, System.Text.Encoding.Default)
        ' A relative path, so the log is written in the process's current directory and replaced
        ' on every run.
        fError = New IO.StreamWriter("report15Err.log")

        ' Set before any lookup, because the data queries below run after this point.
        ConnessionUtilizzare = Dichiarazioni.DB.OttieniConnesione

        ' Runs before the counters are reset; if it throws, the outer Finally closes the files and
        ' the exception reaches the caller, with nothing counted as a record error.
        Dim tblIdentificativiImmobiliAnalizzare As DataTable = CType(Me.Elaborazione1OttieniIdentificativiImmobiliAnalizzare(filtroSezione, filtroFoglio, filtroNumero, "", filtroCategoria, filtroSoloAttive, includiIdentificativiSoloFoglioNumero), DataTable)

        'prima di tutto azzero i contatori
        mElaborazione1Annullata = False
        ' Counters are cleared only here, so after a run the caller can still read the results of
        ' that run until the next start.
        Elaborazione1ProgressoCorrente = 0
        Elaborazione1NumeroErrori = 0
        Elaborazione1NumeroVerificheReport1 = 0
        Elaborazione1NumeroVerificheReport2 = 0
        Elaborazione1NumeroVerificheReport3 = 0
        Elaborazione1NumeroVerificheReport4 = 0
        Elaborazione1NumeroVerificheReport5 = 0
        'stimo il numero degli elementi da elaborare
        Elaborazione1NumeroRecordElaborare = tblIdentificativiImmobiliAnalizzare.Rows.Count

        ' Each row supplies the declaration keys (NumeroDenuncia, CodiceContribuenteTARSU,
        ' CodiceOggetto) and the cadastral identifier (sezione, foglio, mappale, subalterno) used
        ' by every lookup below.
        For idxRecordAnalizzare As Integer = 0 To tblIdentificativiImmobiliAnalizzare.Rows.Count - 1
            Try
                'scateno l'evento che segnala l'avanzamento in percentuale
                Elaborazione1ProgressoCorrente += 1
                RaiseEvent AvanzamentoElaborazione1()

                Dim tblImmobiliDenunceTarsu As DataTable = Nothing
                Dim tblImmobiliDenunceTarsuIntestatari As DataTable = Nothing
                Dim tblImmobiliDatiMetriciSister As DataTable = Nothing
                Dim tblImmobiliDatiMetriciSisterIntestatari As DataTable = Nothing
                Dim tblImmobiliCatastoSister As DataTable = Nothing
                Dim tblImmobiliCatastoSisterIntestatari As DataTable = Nothing
                Dim tblImmobiliDocfa As DataTable = Nothing
                Dim tblOggettiICI As DataTable
                Dim tblSuccessioni As DataTable
                Dim tblLocazioni As DataTable
                Dim tblImmobiliDatiMetriciCodiceFiscale As DataTable


                'reinizializzo la lista
                lstCFPIVAVerificare.Clear()

                ' Locals declared without an initializer in a VB loop body keep their value from
                ' the previous pass, so these four are cleared by hand; the list is cleared for
                ' the same reason, and without this a record could report a previous record's
                ' successions, leases or codes.
                tblImmobiliDatiMetriciCodiceFiscale = Nothing
                tblLocazioni = Nothing
                tblSuccessioni = Nothing
                tblOggettiICI = Nothing


                '*****ESEGUO LE RICERCHE SUL DB TARSU *****
                'Richiamo la stored procedure per il recupero dell'immobile della denuncia tarsu.
                tblImmobiliDenunceTarsu = Elaborazione1OttieniImmobiliDenunceTarsu(tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("NumeroDenuncia").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("CodiceContribuenteTARSU").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("CodiceOggetto").ToString)

                'Richiamo la stored procedure per il recupero dell'intestatario collegato alla denuncia e al codice oggetto.
                If tblImmobiliDenunceTarsu.Rows.Count > 0 Then
                    ' Only the first declaration row is used, and its CodiceContribuente is what
                    ' identifies the holder.
                    tblImmobiliDenunceTarsuIntestatari = Elaborazione1OttieniIntestatariDenunceTarsu(tblImmobiliDenunceTarsu.Rows(0)("CodiceContribuente").ToString)
                End If

                'acquisisco le codfi e le pi per la ricerca
                If tblImmobiliDenunceTarsuIntestatari.Rows.Count > 0 Then
                    ' Only the first holder row is used; a blank code is skipped, while a
                    ' non-blank one is added untrimmed, and the tax code and VAT number can both
                    ' be added.
                    If tblImmobiliDenunceTarsuIntestatari.Rows(0)("CodiceFiscale").ToString.Trim() <> "" Then
                        lstCFPIVAVerificare.Add(tblImmobiliDenunceTarsuIntestatari.Rows(0)("CodiceFiscale").ToString)
                    End If

                    If tblImmobiliDenunceTarsuIntestatari.Rows(0)("PartitaIVA").ToString.Trim() <> "" Then
                        lstCFPIVAVerificare.Add(tblImmobiliDenunceTarsuIntestatari.Rows(0)("PartitaIVA").ToString)
                    End If
                End If

                '*************************************************
                '*****ESEGUO LE RICERCHE SUL DB TARSU_DATIMETRICI*****
                'Richiamo la stored procedure per il recupero dell'immobile presente nella banca dati datimetrici TARSU
                tblImmobiliDatiMetriciSister = Elaborazione1OttieniImmobileDatiMetriciTarsu(tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SezioneCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("FoglioCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("NumeroMappaleCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SubalternoCatastale").ToString, True)
                ' Searched first with True as the last argument, and again with False only when
                ' that finds nothing.
                If tblImmobiliDatiMetriciSister.Rows.Count = 0 Then
                    tblImmobiliDatiMetriciSister = Elaborazione1OttieniImmobileDatiMetriciTarsu(tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SezioneCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("FoglioCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("NumeroMappaleCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SubalternoCatastale").ToString, False)
                End If
                'API TEMPORANEA PER GLI INTESTATARI DELLA BANCA DATI DATI METRICI
                If tblImmobiliDatiMetriciSister.Rows.Count > 0 Then
                    ' Holders are looked up from the Uiu_Id of the first metric row only.
                    tblImmobiliDatiMetriciSisterIntestatari = CType(Elaborazione1OttieniIntestatarioDatiMetriciTarsu(tblImmobiliDatiMetriciSister.Rows(0)("Uiu_Id").ToString), DataTable)
                End If

                '**********************************************
                'Richiamo la stored procedure per il recupero dell'immobile presente nella banca dati CATASTO SISTER
                tblImmobiliCatastoSister = CType(Elaborazione1OttieniImmobiliCatastoSISTER(fIDCatastoSister, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SezioneCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("FoglioCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("NumeroMappaleCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SubalternoCatastale").ToString, True), DataTable)
                ' Same two-step search as the metric data, with True first and then False.
                If tblImmobiliCatastoSister.Rows.Count = 0 Then
                    tblImmobiliCatastoSister = CType(Elaborazione1OttieniImmobiliCatastoSISTER(fIDCatastoSister, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SezioneCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("FoglioCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("NumeroMappaleCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SubalternoCatastale").ToString, False), DataTable)
                End If

                If tblImmobiliCatastoSister.Rows.Count > 0 Then
                    ' Uses the first cadastre row's import id and property identifier; this table
                    ' is filled here but is not passed to any report below.
                    tblImmobiliCatastoSisterIntestatari = CType(Elaborazione1OttieniIntestatariCatastoSISTER(tblImmobiliCatastoSister.Rows(0)("fIDImport").ToString, tblImmobiliCatastoSister.Rows(0)("IdentificativoImmobile").ToString), DataTable)
                End If


                '**********************************************
                'ricerco il documento DOCFA
                tblImmobiliDocfa = Elaborazione1DocfaRicercaIdentificativo(tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SezioneCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("FoglioCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("NumeroMappaleCatastale").ToString, "", tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SubalternoCatastale").ToString)

                '**********************************************
                'ricerco l'oggetto in ICI (ricerco prima per identificativi e poi con il codice 
                'fiscale partendo dagli intestatari trovati per l'Identificativo)
                tblOggettiICI = Elaborazione1OggettiICIRicercaIdentificativo(tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SezioneCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("FoglioCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("NumeroMappaleCatastale").ToString, tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SubalternoCatastale").ToString)
                'se non ho trovato oggetti ICI con il criterio di ricerca per identificativo allora provo con il codice fiscale

                If tblOggettiICI.Rows.Count = 0 Then
                    ' Fallback search by the holder's codes; if the holder had neither code, the
                    ' list is empty when this runs.
                    tblOggettiICI = Elaborazione1OggettiICIRicercaCodiceFiscale(lstCFPIVAVerificare)
                End If

                '*************************************************
                'analizzo se manca il catasto, il datimetrici od e' ok
                Select Case Elaborazione1OttieniCasisticaReport(tblImmobiliDenunceTarsu, tblImmobiliDatiMetriciSister, tblImmobiliCatastoSister, Elaborazione1MarginePercentualeSup80)
                    ' A record classed as AltreCasistiche matches no Case, so nothing is written
                    ' and no report counter moves for it.
                    Case Elaborazione1CasisticaReport.ImmobiliDenunceDatiMetriciSuperficie0
                        Elaborazione1NumeroVerificheReport1 += 1
                        Elaborazione1StampaReport1(fOutput1, tblImmobiliDenunceTarsu, tblImmobiliDenunceTarsuIntestatari, tblImmobiliDatiMetriciSister, tblImmobiliDatiMetriciSisterIntestatari, tblImmobiliDocfa, tblOggettiICI, tipoConfrontoIndirizzo, includiConfrontoCivico)

                    Case Elaborazione1CasisticaReport.ImmobiliDenunceDatiMetriciSuperficieSup80
                        'scrive il report in formato testo
                        Elaborazione1NumeroVerificheReport2 += 1

                        Elaborazione1StampaReport2(fOutput2, tblImmobiliDenunceTarsu, tblImmobiliDenunceTarsuIntestatari, tblImmobiliDatiMetriciSister, tblImmobiliDatiMetriciSisterIntestatari, tblImmobiliDocfa, tblOggettiICI, tipoConfrontoIndirizzo, includiConfrontoCivico)
                    Case Elaborazione1CasisticaReport.ImmobiliDenunceDatiMetriciSuperficieInf80
                        Elaborazione1NumeroVerificheReport3 += 1

                        Elaborazione1StampaReport3(fOutput3, tblImmobiliDenunceTarsu, tblImmobiliDenunceTarsuIntestatari, tblImmobiliDatiMetriciSister, tblImmobiliDatiMetriciSisterIntestatari, tblImmobiliDocfa, tblOggettiICI, tipoConfrontoIndirizzo, includiConfrontoCivico)

                    Case Elaborazione1CasisticaReport.ImmobiliDenunceDatiMetriciSuperficieUguale80
                        Elaborazione1NumeroVerificheReport4 += 1

                        Elaborazione1StampaReport4(fOutput4, tblImmobiliDenunceTarsu, tblImmobiliDenunceTarsuIntestatari, tblImmobiliDatiMetriciSister, tblImmobiliDatiMetriciSisterIntestatari, tblImmobiliDocfa, tblOggettiICI, tipoConfrontoIndirizzo, includiConfrontoCivico)

                    ' Reached when no metric row was found for the identifier: the holder's codes
                    ' are tried first, and only if they find nothing are successions and leases
                    ' searched.
                    Case Elaborazione1CasisticaReport.ImmobiliSoloDenunceTarsu
                        'ricerco le informazioni datimetrici per codice fiscale;
                        'se non trovo nulla passo alle successioni e alle locazioni
                        tblImmobiliDatiMetriciCodiceFiscale = CType(Elaborazione1OttieniImmobiliDatiMetriciTarsu(lstCFPIVAVerificare), DataTable)
                        ' When the search by code finds rows, tblSuccessioni and tblLocazioni stay
                        ' Nothing and are passed to report 5 that way.
                        If tblImmobiliDatiMetriciCodiceFiscale.Rows.Count = 0 Then
                            'cerco con le successioni e le locazioni
                            tblSuccessioni = Elaborazione1OttieniSuccessioni(lstCFPIVAVerificare)

                            tblLocazioni = Elaborazione1OttieniLocazione(lstCFPIVAVerificare)

                            ' Returns Nothing when neither successions nor leases were found, so
                            ' report 5 can receive a Nothing metric table.
                            tblImmobiliDatiMetriciCodiceFiscale = CType(Elaborazione1SuccessioniLocazioniOttieniImmobiliDatiMetriciTarsu(tblSuccessioni, tblLocazioni), DataTable)
                        End If

                        'scrive il report in formato testo
                        Elaborazione1NumeroVerificheReport5 += 1

                        ' Report 5 also receives the cadastre table and the succession and lease
                        ' tables, which reports 1 to 4 do not get.
                        Elaborazione1StampaReport5(fOutput5, tblImmobiliDenunceTarsu, tblImmobiliDenunceTarsuIntestatari, tblImmobiliDocfa, tblImmobiliCatastoSister, tblSuccessioni, tblLocazioni, tblOggettiICI, tblImmobiliDatiMetriciCodiceFiscale)

                End Select

                ' Checked only after a record has been processed successfully; if the record
                ' throws, control skips to the Catch and the check waits for the end of the next
                ' record.
                If Elaborazione1Annullata Then
                    fError.Close()
                    fOutput1.Close()
                    fOutput2.Close()
                    fOutput3.Close()
                    fOutput4.Close()
                    fOutput5.Close()
                    Exit Sub
                End If

            Catch ex As Exception
                ' The log line gives the zero-based row index and the four cadastral fields, so
                ' the failing property can be found again without the other tables.
                Elaborazione1NumeroErrori += 1
                fError.WriteLine("Errore durante l'elaborazione del dettaglio " & idxRecordAnalizzare.ToString & ",Sez:'" & tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SezioneCatastale").ToString & "',Fog:'" & tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("FoglioCatastale").ToString & "',Num:'" & tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("NumeroMappaleCatastale").ToString & "',Sub:'" & tblIdentificativiImmobiliAnalizzare.Rows(idxRecordAnalizzare)("SubalternoCatastale").ToString & "' Err:" & ex.Message)
            End Try
        Next

        Finally
            ' Runs on normal end, on cancellation after the explicit Close calls above, and when
            ' an exception leaves the loop setup.
            ChiudiStream(fError, fOutput1, fOutput2, fOutput3, fOutput4, fOutput5)
        End Try

    End Sub

    ''' <summary>
    ''' Gathers tax codes and cadastral identifiers from the given successions and leases, then
    ''' returns the Uiu_Id values of metric units that match either an identifier or a holder's
    ''' code. It returns Nothing when both inputs are missing or empty; the result is a DataTable
    ''' typed as Object, which the caller converts with CType.
    ''' </summary>
    Public Function Elaborazione1SuccessioniLocazioniOttieniImmobiliDatiMetriciTarsu(ByVal tblSuccessioni As DataTable, ByVal tblLocazioni As DataTable) As Object

        'se non trovo le successioni ne locazioni appartenenti alla denuncia in analisi allora le tarsu non sono pagate
        If (tblSuccessioni Is Nothing OrElse tblSuccessioni.Rows.Count = 0) And (tblLocazioni Is Nothing OrElse tblLocazioni.Rows.Count = 0) Then Return Nothing


        'ricompongo i cf partendo dagli intestatari delle successioni e delle locazioni
        Dim lstConCodiceFiscale As New List(Of String)
        ' Duplicates are allowed in both lists; the SQL UNION below returns each Uiu_Id once
        ' anyway.
        Dim lstConIDImmobili As New List(Of IdentificativoCatastale)

        Dim tblSuccessioniDefunti As DataTable
        Dim tblSuccessioniImmobili As DataTable
        Dim tblSuccessioniEredi As DataTable

        Dim tblLocazioniImmobili As DataTable
        Dim tblLocazioniTitolari As DataTable


        Dim sqlRicercaCodice As String
        Dim tbl As DataTable

        'prima cerco nelle Successioni
        If tblSuccessioni IsNot Nothing AndAlso tblSuccessioni.Rows.Count > 0 Then
            For idxSuccessione As Integer = 0 To tblSuccessioni.Rows.Count - 1

                ' Defunct person, properties and heirs are all fetched by the same fiddefunto of
                ' the succession row.
                tblSuccessioniDefunti = Successioni.DettaglioDefunto(tblSuccessioni.Rows(idxSuccessione)("fiddefunto").ToString)
                tblSuccessioniImmobili = Successioni.DettaglioImmobili(tblSuccessioni.Rows(idxSuccessione)("fiddefunto").ToString)
                tblSuccessioniEredi = CType(Successioni.DettaglioEredi(tblSuccessioni.Rows(idxSuccessione)("fiddefunto").ToString), DataTable)

                'aggiungo il codice fiscale del defunto
                lstConCodiceFiscale.Add(tblSuccessioniDefunti.Rows(0)("CFDefunto").ToString)

                'aggiungo anche i codici fiscali degli eredi
                For Each rEredi As DataRow In tblSuccessioniEredi.Rows
                    ' The deceased's tax code, taken from the first row of the detail, is added
                    ' before the heirs' codes; a detail with no rows throws and leaves this
                    ' method.
                    lstConCodiceFiscale.Add(rEredi("CFErede").ToString)
                Next

                'aggiungo gli immobili della successione alla lista degli immobili
                For Each rImmobile As DataRow In tblSuccessioniImmobili.Rows
                    ' Succession properties use Particella1 and Subalterno1 with an empty fourth
                    ' part, the same shape as the lease identifiers below.
                    lstConIDImmobili.Add(New IdentificativoCatastale(rImmobile("Sezione").ToString, rImmobile("Foglio").ToString, rImmobile("Particella1").ToString, "", rImmobile("Subalterno1").ToString))
                Next
            Next
        End If

        If tblLocazioni IsNot Nothing AndAlso tblLocazioni.Rows.Count > 0 Then
            ' TipoFlusso holds the integer value of a Locazioni.TipoImport member as text, as
            ' tagged by Elaborazione1OttieniLocazione, so the Case labels compare strings, not
            ' numbers.
            For idxLocazione As Integer = 0 To tblLocazioni.Rows.Count - 1

                'determino che tipo di flusso di locazione devo analizzare
                Dim tipoFlusso As String = tblLocazioni.Rows(idxLocazione)("TipoFlusso").ToString

                'per le locazioni telematiche chiamo le classi di gestione diverse 
                'nb le locazioni manuali hanno dei record di oggetti collegati 
                'tramite ldp_al2,ldpsub_al2 che sara' un record separato
                Select Case tipoFlusso

                    ' Both telematic flows add every subject's code and every property identifier
                    ' found under the row's IDDati.
                    Case Fn.cnInt(Locazioni.TipoImport.ContrattiTelematici).ToString,
                        Fn.cnInt(Locazioni.TipoImport.ContrattiTelematiciConIdentificativi).ToString

                        tblLocazioniTitolari = Locazioni.LocazioneTelematicaDettaglioSoggetto(tblLocazioni.Rows(idxLocazione)("IDDati").ToString)
                        tblLocazioniImmobili = Locazioni.LocazioneTelematicaDettaglioImmobili(tblLocazioni.Rows(idxLocazione)("IDDati").ToString)

                        For Each rLoctitolari As DataRow In tblLocazioniTitolari.Rows
                            lstConCodiceFiscale.Add(rLoctitolari("CodiceFiscale").ToString)
                        Next

                        For Each rImmLoc As DataRow In tblLocazioniImmobili.Rows
                            lstConIDImmobili.Add(New IdentificativoCatastale(rImmLoc("SezioneUrbana").ToString, rImmLoc("Foglio").ToString, rImmLoc("Particella").ToString, "", rImmLoc("Subalterno").ToString))
                        Next

                    ' Manual lease acts add only their subjects' codes; no property identifier is
                    ' taken from them here, and flow types not listed add nothing.
                    Case Fn.cnInt(Locazioni.TipoImport.AttiLocazioneManuali).ToString

                        Dim tblAttiLocazioneSoggetto As DataTable = Locazioni.AttiLocazioneSoggetto(tblLocazioni.Rows(idxLocazione)("IDDati").ToString)

                        For Each rLoctitolari As DataRow In tblAttiLocazioneSoggetto.Rows
                            lstConCodiceFiscale.Add(rLoctitolari("CodiceFiscale").ToString)
                        Next

                End Select
            Next
        End If

        tbl = Nothing
        ' Three SELECTs joined by UNION: units matching a collected identifier, then units of
        ' natural-person subjects (Pf) and of Pnf subjects whose CF is in the code list.
        sqlRicercaCodice = "  SELECT Identificativo.Uiu_Id "
        sqlRicercaCodice &= " FROM Identificativo "
        ' Starting from 1=0 lets every identifier be appended as "OR (...)"; with no identifiers
        ' this part matches no row.
        sqlRicercaCodice &= " WHERE (1=0 "

        For Each identificativoCatastale As IdentificativoCatastale In lstConIDImmobili
            ' Each column is wrapped by DB.IsNULL with '' as the fallback, so an empty sezione or
            ' subalterno also matches rows where that column is NULL.
            sqlRicercaCodice &= "     OR (   " & DB.IsNULL("SezUrb", "''") & "=" & DB.fStr(identificativoCatastale.Sezione)
            sqlRicercaCodice &= "        AND " & DB.IsNULL("Foglio", "''") & "= " & DB.fStr(identificativoCatastale.Foglio)
            sqlRicercaCodice &= "        AND " & DB.IsNULL("Numero", "''") & "= " & DB.fStr(identificativoCatastale.Numero)
            sqlRicercaCodice &= "        AND " & DB.IsNULL("Sub", "''") & "=" & DB.fStr(identificativoCatastale.Subalterno) & ")"
        Next

        sqlRicercaCodice &= "       )"
        sqlRicercaCodice &= " UNION "
        sqlRicercaCodice &= " SELECT Soggetti.Uiu_Id "
        sqlRicercaCodice &= " FROM Soggetti "
        sqlRicercaCodice &= "    INNER JOIN Pf ON Soggetti.IDImport=Pf.IDImport AND Soggetti.Soggetti_Id=Pf.Soggetti_Id "
        ' The same code list filters both the Pf and the Pnf branch, so a code can match a subject
        ' in either.
        sqlRicercaCodice &= " WHERE " & DB.PreparaFiltroIn(lstConCodiceFiscale, "Pf.CF", False, False)
        sqlRicercaCodice &= " UNION "
        sqlRicercaCodice &= " SELECT  Soggetti.Uiu_Id "
        sqlRicercaCodice &= " FROM Soggetti "
        sqlRicercaCodice &= "    INNER JOIN Pnf ON Soggetti.IDImport=Pnf.IDImport AND Soggetti.Soggetti_Id=Pnf.Soggetti_Id "
        sqlRicercaCodice &= " WHERE " & DB.PreparaFiltroIn(lstConCodiceFiscale, "Pnf.CF", False, False)

        ' The result table comes back through tbl, which starts as Nothing, and is returned as it
        ' is.
        DBTarsu.ExecQry(sqlRicercaCodice, tbl)
        Return tbl

    End Function

    ''' <summary>
    ''' Finds the telematic contracts and the manual lease acts linked to the given codes. Each row
    ''' is tagged with TipoFlusso (the enum value as text) and IDDati, which
    ''' Elaborazione1SuccessioniLocazioniOttieniImmobiliDatiMetriciTarsu uses to choose how to read
    ''' the details.
    ''' </summary>
    Public Function Elaborazione1OttieniLocazione(ByVal lstCFPIVAVerificare As List(Of String)) As DataTable
        Dim tbl As DataTable

        '*****AGGIORNAMENTO DEL 12-02-2013, AGGIUNTI I CODICI FISCALI AL1
        Dim sTableLoc As String = "locazionicontrattitelematicidati"
        ' These names prefix IDDati in the select clauses, so they must match the tables queried
        ' by Locazioni.Ricerca.
        Dim sTableLocAl As String = "locazioniattimanualidati"


        'vista che unisce i dati relativi a locazioni telematiche e atti manuali
        tbl = Locazioni.Ricerca(
                                    " DISTINCT '" & Fn.cnInt(Locazioni.TipoImport.ContrattiTelematici).ToString & "' AS TipoFlusso," &
                                    "'LT' AS DescFlusso," &
                                    sTableLoc & ".IDDati ",
                                    " DISTINCT '" & Fn.cnInt(Locazioni.TipoImport.ContrattiTelematiciConIdentificativi).ToString & "' AS TipoFlusso," &
                                    "'LTI' AS DescFlusso," &
                                    sTableLoc & ".IDDati  ",
                                     " DISTINCT '" & Fn.cnInt(Locazioni.TipoImport.AttiLocazioneManuali).ToString & "' AS TipoFlusso," &
                                    "'AL' AS DescFlusso," &
                                     sTableLocAl & ".IDDati ", "", "", "", "", "", "", False _
                                    , True, "", "", "", "", "", "", lstCFPIVAVerificare)

        ' One select clause per flow, in the order telematic, telematic with identifiers, manual,
        ' with DescFlusso 'LT', 'LTI' and 'AL' alongside the numeric type.
        Return tbl

    End Function

#End Region

End Class
