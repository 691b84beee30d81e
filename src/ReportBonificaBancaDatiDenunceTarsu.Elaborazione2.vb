' Runs the second processing pass, which sorts TARSU declaration subjects by how they match the
' cadastral metric data, and builds the SQL lookups it needs against the Docfa, TARSU, ICI and
' cadastral databases. Elaborazione2Avvia opens three report writers and an error log, loads the
' subjects, then for each row gathers its fiscal code and VAT number, its properties and holders,
' and its metric-data and ICI matches. It then sends the row to one of three report printers. The
' mElaborazione2 fields behind the public properties are shared run state: counters reset at the
' start, progress raised by event on each row, and a cancel flag checked after each row.
Imports System.IO
Imports System.Text
Imports System.Data.Common
Imports Orm

Partial Public Class ReportBonificaBancaDatiDenunceTarsu

  ''' <summary>
  ''' Builds a SELECT DISTINCT over DocfaIndicizzazione, left-joined to TipoVariazione by operation
  ''' code and to Intestati by import id, so Docfa rows with no holder or variation still appear
  ''' with empty columns. Each parameter adds a filter only when it is not blank after trimming, so
  ''' all-blank input returns every row. The result is whatever ExecQry leaves in tblDocfa.
  ''' </summary>
  Function Elaborazione1DocfaRicercaIdentificativo(ByVal sez As String, fog As String, num As String, denomin As String, subAlt As String) As DataTable
    Dim sSQL As String = Nothing
    Dim tblDocfa As DataTable = Nothing
    Dim NomeTabellaDocfa As String = Nothing
    Dim NomeTabellaTipoVariazione As String = Nothing
    Dim NomeTabellaIntestati As String = Nothing

    NomeTabellaDocfa = "DocfaIndicizzazione"
    NomeTabellaTipoVariazione = "TipoVariazione"
    NomeTabellaIntestati = "Intestati"

    ' A null Denominatore is returned as an empty string, and IndirizzoIncrocio joins the address
    ' and civic number with a space, using an empty string when the number is null.
    sSQL = "  SELECT DISTINCT " &
           NomeTabellaDocfa & ".Sezione, " & NomeTabellaDocfa & ".Foglio, " & NomeTabellaDocfa & ".Numero," & Dichiarazioni.DBDocfa.ValoreSeNullo(NomeTabellaDocfa & ".Denominatore", "''", False) & ", " & NomeTabellaDocfa & ".Subalterno, " &
                Dichiarazioni.DBDocfa.Concat(NomeTabellaDocfa & ".Indirizzo", "' '", Dichiarazioni.DBDocfa.ValoreSeNullo(NomeTabellaDocfa & ".Civico", "''", True)) & " AS IndirizzoIncrocio ," &
                 NomeTabellaIntestati & ".CodiceFiscale AS CFPIVA," & NomeTabellaIntestati & ".Denominazione," &
                 NomeTabellaTipoVariazione & ".DescrizioneVariazione, " &
                 NomeTabellaDocfa & ".Categoria," & NomeTabellaDocfa & ".SuperficieCatastale," & NomeTabellaDocfa & ".PeriodoRiferimento," & NomeTabellaDocfa & ".ProtocolloDOCFA "
    sSQL &= " FROM ( " & NomeTabellaDocfa
    sSQL &= "        LEFT JOIN " & NomeTabellaTipoVariazione & "  ON " & NomeTabellaDocfa & ".TipoOperazione = " & NomeTabellaTipoVariazione & ".CodiceVariazione) "
    sSQL &= "        LEFT JOIN " & NomeTabellaIntestati & "       ON " & NomeTabellaDocfa & ".fIDImportIDDocfa = " & NomeTabellaIntestati & ".fIDImportIDDocfa "
    ' The always-true 1=1 lets every optional filter below begin with AND, whichever ones are
    ' present.
    sSQL &= " WHERE 1=1 "
    If sez.Trim <> "" Then
      sSQL &= " AND " & NomeTabellaDocfa & ".Sezione = " & Dichiarazioni.DBDocfa.fStr(sez.Trim)
    End If
    If fog.Trim <> "" Then
      sSQL &= " AND " & NomeTabellaDocfa & ".Foglio = " & Dichiarazioni.DBDocfa.fStr(fog.Trim)
    End If
    If num.Trim <> "" Then
      sSQL &= " AND " & NomeTabellaDocfa & ".Numero = " & Dichiarazioni.DBDocfa.fStr(num.Trim)
    End If
    If denomin.Trim <> "" Then
      ' Unlike the other parts of the identifier, Denominatore goes through fNum rather than fStr.
      sSQL &= " AND " & NomeTabellaDocfa & ".Denominatore = " & Dichiarazioni.DBDocfa.fNum(denomin.Trim)
    End If
    If subAlt.Trim <> "" Then
      sSQL &= " AND " & NomeTabellaDocfa & ".Subalterno = " & Dichiarazioni.DBDocfa.fStr(subAlt.Trim)
    End If

    Dichiarazioni.DBDocfa.ExecQry(sSQL, tblDocfa)

    Elaborazione1DocfaRicercaIdentificativo = tblDocfa

  End Function


#Region " Elaborazione1 e Elaborazione2 "

  ''' <summary>
  ''' Only Elaborazione2Annulla sets this to True, and Elaborazione2Avvia clears it again once its
  ''' subjects are loaded.
  ''' </summary>
  Public ReadOnly Property Elaborazione2Annullata As Boolean
    Get
      Return mElaborazione2Annullata
    End Get
  End Property

  ''' <summary>
  ''' Elaborazione2Avvia resets this to zero and adds one for each row that throws, so it counts
  ''' failed rows, not failed queries.
  ''' </summary>
  Public Property Elaborazione2NumeroErrori As Integer
    Get
      Return mElaborazione2NumeroErrori
    End Get
    Set(value As Integer)
      mElaborazione2NumeroErrori = value
    End Set
  End Property

  ''' <summary>
  ''' The flag is read only after a row finishes, so the row in progress is completed and written
  ''' before the writers close.
  ''' </summary>
  Public Sub Elaborazione2Annulla()
    mElaborazione2Annullata = True
  End Sub

  ''' <summary>
  ''' Incremented before a row is processed, so during work on row index 4 it reads 5. Together with
  ''' Elaborazione2NumeroRecordElaborare it gives the progress fraction.
  ''' </summary>
  Public Property Elaborazione2ProgressoCorrente As Integer
    Get
      Return mElaborazione2ProgressoCorrente
    End Get
    Set(value As Integer)
      mElaborazione2ProgressoCorrente = value
    End Set
  End Property

  Public Property Elaborazione2NumeroRecordElaborare As Integer
    Get
      Return mElaborazione2NumeroRecordElaborare
    End Get
    Set(value As Integer)
      mElaborazione2NumeroRecordElaborare = value
    End Set
  End Property

  ''' <summary>
  ''' The three report counters are incremented before their print call, so a row whose printing
  ''' throws is counted both here and in Elaborazione2NumeroErrori.
  ''' </summary>
  Public Property Elaborazione2NumeroVerificheReport1 As Integer
    Get
      Return mElaborazione2NumeroVerificheReport1
    End Get
    Set(value As Integer)
      mElaborazione2NumeroVerificheReport1 = value
    End Set
  End Property

  Public Property Elaborazione2NumeroVerificheReport2 As Integer
    Get
      Return mElaborazione2NumeroVerificheReport2
    End Get
    Set(value As Integer)
      mElaborazione2NumeroVerificheReport2 = value
    End Set
  End Property

  Public Property Elaborazione2NumeroVerificheReport3 As Integer
    Get
      Return mElaborazione2NumeroVerificheReport3
    End Get
    Set(value As Integer)
      mElaborazione2NumeroVerificheReport3 = value
    End Set
  End Property

  ''' <summary>
  ''' The result depends only on the metric-data table: Nothing or zero rows means the subject is
  ''' absent. Otherwise Elaborazione2DatiMetriciVerificaPiuImmobili decides between the one-match
  ''' case and the many-match case.
  ''' </summary>
  Public Function Elaborazione2OttieniCasisticaReport(ByVal tblIntestatariDenunceTarsu As DataTable, ByVal tblIntestatariDatiMetrici As DataTable) As Elaborazione2CasisticaReport
    'verifica che il soggetto sia nella tabella dei dati metrici

    If tblIntestatariDatiMetrici Is Nothing OrElse tblIntestatariDatiMetrici.Rows.Count = 0 Then
      Return Elaborazione2CasisticaReport.SoggettoNonPresenteDatiMetrici
    End If

    If Elaborazione2DatiMetriciVerificaPiuImmobili(tblIntestatariDatiMetrici) Then
      Return Elaborazione2CasisticaReport.SoggettoPresentePiuVolteDatiMetrici
    Else
      Return Elaborazione2CasisticaReport.SoggettoPresenteUnaVoltaDatiMetrici
    End If

  End Function

  ''' <summary>
  ''' Loads the properties of every Uiu_Id in the table and counts them into three groups. A
  ''' category containing the letter A is residential unless it is exactly A10. C02, C06 and C07 are
  ''' appurtenances, and anything else is other. Example: A02 plus C06 gives 1,1,0 and returns True.
  ''' A02 plus A03 plus C06 gives 2,1,0 and returns False, and A02 alone returns False.
  ''' </summary>
  Public Function Elaborazione2VerificaCasisticaPertinenza(ByVal tblIntestatariDatiMetriciSister As DataTable) As Boolean

    Dim contaCategoriaAbitativa As Integer = 0
    Dim contaCategoriaPertinenziale As Integer = 0
    Dim contaAltro As Integer = 0
    Dim dtbImmobili As DataTable
    Dim rwImmobile As DataRow

    'conteggi
    For k As Integer = 0 To tblIntestatariDatiMetriciSister.Rows.Count - 1
      'elenco beni
      dtbImmobili = Elaborazione2OttieniImmobileDatiMetriciTarsu(tblIntestatariDatiMetriciSister.Rows(k)("Uiu_Id").ToString)

      For Each rwImmobile In dtbImmobili.Rows
        ' Contains tests the untrimmed category, while the A10 and C comparisons use the trimmed
        ' value.
        If rwImmobile("Categoria").ToString.ToUpper.Contains("A") And (rwImmobile("Categoria").ToString.ToUpper.Trim <> "A10") Then
          contaCategoriaAbitativa += 1
        ElseIf rwImmobile("Categoria").ToString.ToUpper.Trim = "C02" Or
         rwImmobile("Categoria").ToString.ToUpper.Trim = "C06" Or
         rwImmobile("Categoria").ToString.ToUpper.Trim = "C07" Then
          contaCategoriaPertinenziale += 1
        Else
          contaAltro += 1
        End If
      Next
    Next

    Return contaCategoriaAbitativa = 1 And contaCategoriaPertinenziale > 0 And contaAltro = 0

  End Function

  ''' <summary>
  ''' Counts distinct rows of cadastral identifier plus declaration fields. A declaration covering
  ''' several objects or identifiers therefore adds several to the count. The conditions start from
  ''' 1=0 and add one OR each for the fiscal code and the VAT number. When both are made only of
  ''' spaces and zeros, for example "00000000000", nothing matches and the result is 0.
  ''' </summary>
  Public Function NumeroDenunceSoggetto(ByVal filtroCF As String, ByVal filtroPIVA As String, ByVal filtroSoloPosizioniAttive As String) As Integer

    Dim sSQL As String = Nothing
    Dim tblDenunce As DataTable = Nothing

    sSQL = "  SELECT DISTINCT eto.SezioneCatastale,eto.FoglioCatastale,eto.NumeroMappaleCatastale,eto.SubalternoCatastale, etd.NumeroDenuncia,etd.CodiceContribuenteTARSU,etd.DataDenuncia,etd.DataVariazioneDenuncia,etd.DataFineDenuncia,etd.CodiceOggetto "
    sSQL &= "  FROM ((ENT_TARSUDenunce etd"
    sSQL &= "        INNER JOIN ENT_TARSUAnagraficheContribuenti etc ON etd.CodiceContribuenteTARSU=etc.CodiceContribuente) "
    sSQL &= "        INNER JOIN ENT_TARSUOggetti eto ON etd.AnnoDenuncia = eto.AnnoDichiarazione  "
    sSQL &= "                                       AND etd.NumeroDenuncia = eto.NumeroDichiarazione"
    sSQL &= "                                       AND etd.CodiceContribuenteTARSU = eto.CodiceContribuente "
    sSQL &= "                                       AND etd.CodiceOggetto= eto.CodiceOggetto) "
    sSQL &= " WHERE 1=0 "
    If filtroCF.Trim(" "c, "0"c) <> "" Then
      sSQL &= " OR etc.CodiceFiscale=" & Dichiarazioni.DB.fStr(filtroCF)
    End If
    If filtroPIVA.Trim(" "c, "0"c) <> "" Then
      sSQL &= " OR etc.PartitaIVA=" & Dichiarazioni.DB.fStr(filtroPIVA)
    End If

    Dichiarazioni.DB.ExecQry(sSQL, tblDenunce)

    Return tblDenunce.Rows.Count

  End Function

  Public Sub Elaborazione2Avvia(ByVal filtroSoloAttive As Boolean, filtroCategoria As String, ByVal fIDCatastoSister As String, ByVal tipoConfrontoIndirizzo As Integer, includiConfrontoCivico As Boolean, ByVal escludiIdentificativiSoloFoglioNumero As Boolean, ByVal fileOutput As String)

    Dim repStream1 As StreamWriter = Nothing
    Dim repStream2 As StreamWriter = Nothing
    Dim repStream3 As StreamWriter = Nothing
    Dim streamerror As StreamWriter = Nothing
    Try
      ' Each report name is made by inserting a suffix before the last four characters of
      ' fileOutput, so "out.csv" becomes
      ' "out_E2_Rep1_IncrocioCodFiscaleUnaCorrispondenzaDatiMetrici.csv". A name shorter than four
      ' characters makes Insert throw. Existing files are overwritten (append False).
      repStream1 = New StreamWriter(fileOutput.Insert(fileOutput.Length - 4, "_E2_Rep1_IncrocioCodFiscaleUnaCorrispondenzaDatiMetrici"), False, System.Text.Encoding.Default)
      repStream2 = New StreamWriter(fileOutput.Insert(fileOutput.Length - 4, "_E2_Rep2_IncrocioCodFiscalePiuCorrispondenzaDatiMetrici"), False, System.Text.Encoding.Default)
      repStream3 = New StreamWriter(fileOutput.Insert(fileOutput.Length - 4, "_E2_Rep3_IncrocioCodFiscaleNessunaCorrispondenzaDatiMetrici"), False, System.Text.Encoding.Default)

      ' The error log has a fixed relative name, so it lands in the current working directory and
      ' is overwritten on each run.
      streamerror = New StreamWriter("report15Err.log")
    Catch
      ' ChiudiStream skips writers that were never created, so the ones opened before the failure
      ' are released before the exception is rethrown.
      ChiudiStream(repStream1, repStream2, repStream3, streamerror)
      Throw
    End Try

    Dim lstCodiceFiscale As List(Of String)

    Dim tblDenunceTarsu As DataTable
    Dim tblIntestatariDenunceTarsu As DataTable
    Dim dtbImmobiliDenunceTarsu As DataTable
    Dim tblSuccessioni As DataTable
    Dim tblLocazioni As DataTable
    Dim tblImmobiliDatiMetriciTarsu As DataTable
    Dim tblOggettiICISuccessioniLocazioni As DataTable

    ' The connection is stored in the class-level field before any query of this run.
    ConnessionUtilizzare = Dichiarazioni.DB.OttieniConnesione

    'Fase preparazione dati

    Try
      ' A failure while loading subjects closes all four writers and rethrows, before any counter
      ' is reset.
      tblDenunceTarsu = Elaborazione2OttieniSoggettiAnalizzareDenunceTarsu(filtroSoloAttive, filtroCategoria, escludiIdentificativiSoloFoglioNumero)
    Catch
      ChiudiStream(repStream1, repStream2, repStream3, streamerror)
      Throw
    End Try

    'Fase esecuzione
    mElaborazione2Annullata = False

    ' The cancel flag is cleared just above, after data preparation, so only cancellations
    ' requested during the loop take effect.
    Elaborazione2ProgressoCorrente = 0
    Elaborazione2NumeroErrori = 0
    Elaborazione2NumeroVerificheReport1 = 0
    Elaborazione2NumeroVerificheReport2 = 0
    Elaborazione2NumeroVerificheReport3 = 0

    ' Set once, before the loop, so listeners know the total before the first progress event.
    Elaborazione2NumeroRecordElaborare = tblDenunceTarsu.Rows.Count

    For riga As Integer = 0 To tblDenunceTarsu.Rows.Count - 1
      Try
        ' The counter is raised and the event fired before the row's work, so a listener sees the
        ' row about to be processed.
        Elaborazione2ProgressoCorrente += 1
        RaiseEvent AvanzamentoElaborazione2()

        ' Every per-row table is reset so nothing from the previous row reaches its
        ' classification. If no properties are found, for example, the holders table stays
        ' Nothing.
        tblIntestatariDenunceTarsu = Nothing
        dtbImmobiliDenunceTarsu = Nothing
        tblImmobiliDatiMetriciTarsu = Nothing
        lstCodiceFiscale = New List(Of String)
        tblSuccessioni = Nothing
        tblLocazioni = Nothing
        tblOggettiICISuccessioniLocazioni = Nothing

        ' Values made only of spaces and zeros are left out, so the list holds zero, one or two
        ' entries. Kept values are added untrimmed.
        If tblDenunceTarsu.Rows(riga)("CodiceFiscale").ToString.Trim(" "c, "0"c) <> "" Then
          lstCodiceFiscale.Add(tblDenunceTarsu.Rows(riga)("CodiceFiscale").ToString)
        End If
        If tblDenunceTarsu.Rows(riga)("PartitaIVA").ToString.Trim(" "c, "0"c) <> "" Then
          lstCodiceFiscale.Add(tblDenunceTarsu.Rows(riga)("PartitaIVA").ToString)
        End If

        ' Holders are looked up from the CodiceContribuente of the first property row only.
        dtbImmobiliDenunceTarsu = Elaborazione2OttieniImmobiliDenunceTarsu(tblDenunceTarsu.Rows(riga)("AnnoDenuncia").ToString, tblDenunceTarsu.Rows(riga)("NumeroDenuncia").ToString, tblDenunceTarsu.Rows(riga)("CodiceContribuenteTARSU").ToString, tblDenunceTarsu.Rows(riga)("CodiceOggetto").ToString)
        If dtbImmobiliDenunceTarsu.Rows.Count > 0 Then
          tblIntestatariDenunceTarsu = Elaborazione2OttieniIntestatariDenunceTarsu(dtbImmobiliDenunceTarsu.Rows(0)("CodiceContribuente").ToString)
        End If

        '1 e 2
        tblImmobiliDatiMetriciTarsu = Elaborazione2OttieniImmobiliDatiMetriciTarsu(lstCodiceFiscale)
        ' The ICI objects found by the same fiscal code and VAT list are passed to whichever
        ' report is chosen.
        tblOggettiICISuccessioniLocazioni = Elaborazione2OggettiICIRicercaCodiceFiscale(lstCodiceFiscale)

        ' No metric-data match leads to report 3, one match to report 1, and several matches to
        ' report 2.
        Select Case Elaborazione2OttieniCasisticaReport(tblIntestatariDenunceTarsu, tblImmobiliDatiMetriciTarsu)
          Case Elaborazione2CasisticaReport.SoggettoPresenteUnaVoltaDatiMetrici

            Elaborazione2NumeroVerificheReport1 += 1
            Elaborazione2StampaReport1(repStream1, dtbImmobiliDenunceTarsu, tblIntestatariDenunceTarsu, tblImmobiliDatiMetriciTarsu, fIDCatastoSister, tblOggettiICISuccessioniLocazioni, tipoConfrontoIndirizzo, includiConfrontoCivico)

          Case Elaborazione2CasisticaReport.SoggettoPresentePiuVolteDatiMetrici

            Elaborazione2NumeroVerificheReport2 += 1
            Elaborazione2StampaReport2(repStream2, lstCodiceFiscale, dtbImmobiliDenunceTarsu, tblIntestatariDenunceTarsu, tblImmobiliDatiMetriciTarsu, fIDCatastoSister, filtroSoloAttive, tblOggettiICISuccessioniLocazioni)

          Case Elaborazione2CasisticaReport.SoggettoNonPresenteDatiMetrici

            '3
            tblSuccessioni = Elaborazione2OttieniSuccessioni(lstCodiceFiscale)
            ' Only for report 3 are successions and leases fetched, and the metric-data table is
            ' replaced by the properties reached through them. It is Nothing when both are empty.
            tblLocazioni = Elaborazione2OttieniLocazione(lstCodiceFiscale)
            tblImmobiliDatiMetriciTarsu = Elaborazione2SuccessioniLocazioniOttieniImmobiliDatiMetriciTarsu(tblSuccessioni, tblLocazioni)

            Elaborazione2NumeroVerificheReport3 += 1
            Elaborazione2StampaReport3(repStream3, lstCodiceFiscale, dtbImmobiliDenunceTarsu, tblIntestatariDenunceTarsu, fIDCatastoSister, tblSuccessioni, tblLocazioni, tblOggettiICISuccessioniLocazioni, tblImmobiliDatiMetriciTarsu)

          Case Else
        End Select

        ' On cancellation all writers are closed and the remaining rows are skipped. Lines already
        ' written stay in the files.
        If Elaborazione2Annullata Then
          streamerror.Close()
          repStream1.Close()
          repStream2.Close()
          repStream3.Close()
          Exit Sub
        End If

      Catch ex As Exception
        ' A failing row is counted and logged with its zero-based index and its fiscal code and
        ' VAT number, then the loop moves to the next row. Its progress step has already been
        ' counted.
        Elaborazione2NumeroErrori += 1
        streamerror.WriteLine("Errore durante l'elaborazione del dettaglio " & riga.ToString & " Cod.Fiscale:'" & tblDenunceTarsu.Rows(riga)("CodiceFiscale").ToString & "',P.IVA:'" & tblDenunceTarsu.Rows(riga)("PartitaIVA").ToString & "', Err:" & ex.Message)
      End Try

    Next

    ' Closing the writers flushes their buffered output to the files.
    streamerror.Close()
    repStream1.Close()
    repStream2.Close()
    repStream3.Close()

  End Sub

  ''' <summary>
  ''' Nothing entries are skipped, so this can run after only some writers were created.
  ''' </summary>
  Private Sub ChiudiStream(ByVal ParamArray writers() As StreamWriter)
    For Each w As StreamWriter In writers
      If w IsNot Nothing Then w.Close()
    Next
  End Sub

  ''' <summary>
  ''' Returns Nothing when both inputs are Nothing or empty. Otherwise it collects fiscal codes from
  ''' the deceased, the heirs and lease parties, and cadastral identifiers from succession
  ''' properties and telematic lease properties. It returns the Uiu_Id values that match either the
  ''' identifiers or the codes. UNION removes duplicate Uiu_Id values.
  ''' </summary>
  Public Function Elaborazione2SuccessioniLocazioniOttieniImmobiliDatiMetriciTarsu(ByVal tblSuccessioni As DataTable, ByVal tblLocazioni As DataTable)

    If (tblSuccessioni Is Nothing OrElse tblSuccessioni.Rows.Count = 0) And (tblLocazioni Is Nothing OrElse tblLocazioni.Rows.Count = 0) Then Return Nothing

    Dim lstCodiceFiscale As New List(Of String)
    Dim lstCatastoFiltro As New List(Of IdentificativoCatastale)

    Dim sSQL As String
    Dim tblDefunto As DataTable
    Dim tblSoggettiCoinvolti As DataTable
    Dim tblImmobiliSoggetto As DataTable
    Dim rwSoggettiCoinvolti As DataRow
    Dim rwImmobiliSoggetto As DataRow

    If Not tblSuccessioni Is Nothing AndAlso tblSuccessioni.Rows.Count > 0 Then
      'successioni
      For i As Integer = 0 To tblSuccessioni.Rows.Count - 1
        tblDefunto = Successioni.DettaglioDefunto(tblSuccessioni.Rows(i)("fiddefunto").ToString)
        tblImmobiliSoggetto = Successioni.DettaglioImmobili(tblSuccessioni.Rows(i)("fiddefunto").ToString)
        tblSoggettiCoinvolti = Successioni.DettaglioEredi(tblSuccessioni.Rows(i)("fiddefunto").ToString)

        ' Rows(0) throws when the deceased detail is empty. The exception reaches
        ' Elaborazione2Avvia, which logs it as a row error.
        lstCodiceFiscale.Add(tblDefunto.Rows(0)("CFDefunto").ToString)
        For Each rwSoggettiCoinvolti In tblSoggettiCoinvolti.Rows
          lstCodiceFiscale.Add(rwSoggettiCoinvolti("CFErede").ToString)
        Next

        For Each rwImmobiliSoggetto In tblImmobiliSoggetto.Rows
          ' The denominator is always passed as an empty string, and only Particella1 and
          ' Subalterno1 are used.
          lstCatastoFiltro.Add(New IdentificativoCatastale(rwImmobiliSoggetto("Sezione").ToString, rwImmobiliSoggetto("Foglio").ToString, rwImmobiliSoggetto("Particella1").ToString, "", rwImmobiliSoggetto("Subalterno1").ToString))
        Next
      Next
    End If

    If Not tblLocazioni Is Nothing AndAlso tblLocazioni.Rows.Count > 0 Then
      'locazioni e atti di locazione manuale
      Dim tblSoggettiCoinvoltiAttiLocazione As DataTable
      For i As Integer = 0 To tblLocazioni.Rows.Count - 1
        ' TipoFlusso is compared as text with the string form of the TipoImport values. Manual
        ' lease acts contribute only subjects, not identifiers.
        Select Case tblLocazioni.Rows(i)("TipoFlusso").ToString
          Case Fn.cnInt(Locazioni.TipoImport.ContrattiTelematici).ToString, Fn.cnInt(Locazioni.TipoImport.ContrattiTelematiciConIdentificativi).ToString

            tblSoggettiCoinvolti = Locazioni.LocazioneTelematicaDettaglioSoggetto(tblLocazioni.Rows(i)("IDDati").ToString)
            tblImmobiliSoggetto = Locazioni.LocazioneTelematicaDettaglioImmobili(tblLocazioni.Rows(i)("IDDati").ToString)

            For Each rwSoggettiCoinvolti In tblSoggettiCoinvolti.Rows
              lstCodiceFiscale.Add(rwSoggettiCoinvolti("CodiceFiscale").ToString)
            Next

            For Each rwImmobiliSoggetto In tblImmobiliSoggetto.Rows
              lstCatastoFiltro.Add(New IdentificativoCatastale(rwImmobiliSoggetto("SezioneUrbana").ToString, rwImmobiliSoggetto("Foglio").ToString, rwImmobiliSoggetto("Particella").ToString, "", rwImmobiliSoggetto("Subalterno").ToString))
            Next

          Case Fn.cnInt(Locazioni.TipoImport.AttiLocazioneManuali).ToString
            tblSoggettiCoinvoltiAttiLocazione = Locazioni.AttiLocazioneSoggetto(tblLocazioni.Rows(i)("IDDati").ToString)
            For Each rwSoggettiCoinvolti In tblSoggettiCoinvoltiAttiLocazione.Rows
              lstCodiceFiscale.Add(rwSoggettiCoinvolti("CodiceFiscale").ToString)
            Next
        End Select
      Next
    End If

    'immobili associati ai soggetti coinvolti
    'immobili catastali intestati ai soggetti coinvolti nella successione
    tblImmobiliSoggetto = Nothing

    ' Each identifier adds one OR group after 1=0, so with no identifiers this branch selects
    ' nothing. IsNULL turns null columns into empty strings, so an empty part such as a blank
    ' Subalterno matches a null Sub.
    sSQL = "  SELECT Identificativo.Uiu_Id "
    sSQL &= " FROM Identificativo "
    sSQL &= " WHERE (1=0 "
    For Each nuovoIC As IdentificativoCatastale In lstCatastoFiltro
      sSQL &= "     OR (   " & Dichiarazioni.DB.IsNULL("SezUrb", "''") & "=" & Dichiarazioni.DB.fStr(nuovoIC.Sezione)
      sSQL &= "        AND " & Dichiarazioni.DB.IsNULL("Foglio", "''") & "= " & Dichiarazioni.DB.fStr(nuovoIC.Foglio)
      sSQL &= "        AND " & Dichiarazioni.DB.IsNULL("Numero", "''") & "= " & Dichiarazioni.DB.fStr(nuovoIC.Numero)
      sSQL &= "        AND " & Dichiarazioni.DB.IsNULL("Sub", "''") & "=" & Dichiarazioni.DB.fStr(nuovoIC.Subalterno) & ")"
    Next
    sSQL &= "       )"
    sSQL &= " UNION "
    sSQL &= " SELECT Soggetti.Uiu_Id "
    sSQL &= " FROM Soggetti "
    sSQL &= "    INNER JOIN Pf ON Soggetti.IDImport=Pf.IDImport AND Soggetti.Soggetti_Id=Pf.Soggetti_Id "
    sSQL &= " WHERE " & Dichiarazioni.DB.PreparaFiltroIn(lstCodiceFiscale, "Pf.CF", False, False)
    sSQL &= " UNION "
    sSQL &= " SELECT  Soggetti.Uiu_Id "
    sSQL &= " FROM Soggetti "
    sSQL &= "    INNER JOIN Pnf ON Soggetti.IDImport=Pnf.IDImport AND Soggetti.Soggetti_Id=Pnf.Soggetti_Id "
    sSQL &= " WHERE " & Dichiarazioni.DB.PreparaFiltroIn(lstCodiceFiscale, "Pnf.CF", False, False)

    ' The SQL text is built with the DB helpers but executed on DBTarsu.
    Dichiarazioni.DBTarsu.ExecQry(sSQL, tblImmobiliSoggetto)

    Return tblImmobiliSoggetto

  End Function

  ''' <summary>
  ''' Finds ICI objects whose contributor's fiscal code or VAT number is in the list, keeping each
  ''' object only from its latest declaration. The subquery takes the first year-number-object key
  ''' for that CodiceOggetto, ordered by year and then number descending. Example: object 55,
  ''' declared in 2010 as number 3 and in 2012 as number 1, keeps only key 2012-1-55.
  ''' </summary>
  Public Function Elaborazione2OggettiICIRicercaCodiceFiscale(ByVal lstCFPIVA As List(Of String)) As DataTable

    Dim tblOggetti As DataTable = Nothing
    Dim sSQL As String = Nothing

    sSQL = "  SELECT eio.AnnoDichiarazione, eio.NumeroDichiarazione, eio.CodiceOggetto,eio.AbitazionePrincipale,'RicercaCodiceFiscalePIVA' AS TipoRicerca "
    sSQL &= " FROM ((ENT_ICIOggetti eio "
    sSQL &= "     INNER JOIN ENT_ICIDichiarazioni eid ON eio.AnnoDichiarazione=eid.AnnoDichiarazione "
    sSQL &= "                                        AND eio.NumeroDichiarazione=eid.NumeroDichiarazione) "
    sSQL &= "     INNER JOIN ENT_ICIAnagraficheContribuenti eiac ON eid.AnnoDichiarazione= eiac.AnnoDichiarazione "
    sSQL &= "                                              AND eid.NumeroDichiarazione=eiac.NumeroDichiarazione "
    sSQL &= "                                              AND eid.CodiceContribuenteICI=eiac.CodiceContribuenteICI) "
    sSQL &= " WHERE 1=1 "

    sSQL &= " AND ( "
    ' The list mixes fiscal codes and VAT numbers, so each value is checked against both columns.
    sSQL &= Dichiarazioni.DBCatasto.PreparaFiltroIn(lstCFPIVA, "eiac.CodiceFiscale", False, False)
    sSQL &= " OR "
    sSQL &= Dichiarazioni.DBCatasto.PreparaFiltroIn(lstCFPIVA, "eiac.PartitaIVA", False, False)
    sSQL &= "     ) "

    ' A row must both match the list and be the latest declaration of its object. If the latest
    ' declaration belongs to another contributor, the object is not returned at all.
    sSQL &= " AND  " & Dichiarazioni.DBCatasto.Concat("eio.AnnoDichiarazione", "'-'", "eio.NumeroDichiarazione", "'-'", "eio.CodiceOggetto") & " IN "
    sSQL &= "( SELECT TOP 1 " & Dichiarazioni.DBCatasto.Concat("eiov.AnnoDichiarazione", "'-'", "eiov.NumeroDichiarazione", "'-'", "eiov.CodiceOggetto")
    sSQL &= "  FROM ENT_ICIOggetti eiov "
    sSQL &= "  WHERE eiov.CodiceOggetto=eio.CodiceOggetto"
    sSQL &= "  ORDER BY eiov.AnnoDichiarazione DESC,eiov.NumeroDichiarazione DESC)"

    Dichiarazioni.DBCatasto.ExecQry(sSQL, tblOggetti)

    Return tblOggetti

  End Function

#End Region

End Class
