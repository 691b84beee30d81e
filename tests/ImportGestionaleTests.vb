''' <summary>
''' Tax-register imports (three layouts), the imported-data summary and the cross-check of the
''' databases, run through the program's own classes on the files in tests/data/gestionale.
''' </summary>
Public Class ImportGestionaleTests

    ''' <summary>
    ''' The data folder is three levels above the test output directory.
    ''' </summary>
    Private Shared ReadOnly Dati As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data", "gestionale"))

    Private Shared Function Valore(ByVal db As String, ByVal sql As String) As String
        Dim dt = Ambiente.Leggi(db, sql)
        ' Returns the first cell of the first row as text, or a marker when there are no rows, so
        ' that a failed assertion shows it instead of throwing.
        Return If(dt.Rows.Count = 0, "<nessuna riga>", dt.Rows(0)(0).ToString)
    End Function

    Private Shared Function Conteggi() As String
        ' One string of taxpayers/declarations/objects, for example 2/2/2.
        Return Valore("Tares", "SELECT (SELECT COUNT(*) FROM ENT_TARSUAnagraficheContribuenti) || '/' || (SELECT COUNT(*) FROM ENT_TARSUDenunce) || '/' || (SELECT COUNT(*) FROM ENT_TARSUOggetti)")
    End Function

    Private Shared Sub ImportaTesto(ByVal imp As TARSUGestionale, ByVal log As String)
        ' ImportaDati takes the log file first, then declarations, objects and taxpayers, in that
        ' order.
        imp.ImportaDati(log, Path.Combine(Dati, "denunce.txt"), Path.Combine(Dati, "oggetti.txt"), Path.Combine(Dati, "contribuenti.txt"))
    End Sub

    <Fact>
    Public Sub ImportaDati_TreFileTesto_CaricaTabelleERegistraRigaErrata()
        Ambiente.Prepara()
        Dim log = Path.Combine(Ambiente.Cartella, "import.log")
        Dim imp As New TARSUGestionale
        ImportaTesto(imp, log)

        Assert.Equal("2/2/2", Conteggi())
        ' The third taxpayer line repeats code 2: it is logged and counted, the others go in.
        Assert.Equal(1, imp.ImportNumeroErrori)
        Dim righe = File.ReadAllLines(log)
        Assert.Single(righe)
        ' Each log line begins with the file path, a pipe, the line number and another pipe.
        Assert.StartsWith(Path.Combine(Dati, "contribuenti.txt") & "|3|", righe(0))
        ' The date is stored as year-month-day and the surface as a decimal.
        Assert.Equal("2020-01-15|120.5|R1", Valore("Tares", "SELECT DataDenuncia || '|' || SuperficieDichiarata || '|' || TipoEsenzioneRiduzione FROM ENT_TARSUDenunce WHERE NumeroDenuncia=1"))
        Assert.Equal("12|345|2", Valore("Tares", "SELECT FoglioCatastale || '|' || NumeroMappaleCatastale || '|' || SubalternoCatastale FROM ENT_TARSUOggetti WHERE CodiceOggetto=1"))
        Assert.Equal("ALFA SRL|01234567890|1272", Valore("Tares", "SELECT RagioneSociale || '|' || PartitaIVA || '|' || ComuneIstat FROM ENT_TARSUAnagraficheContribuenti WHERE CodiceContribuente=2"))
        ' A code padded with zeros keeps them, though the field drops leading zeros by default.
        Assert.Equal("'00123'", New TARSUInfoField("Codice", TARSUInfoField.Tipo.Alfanumerico, 0, 0, True, Nothing, "0", {5, 8}).FormattaValoreDB("0123"))

        ' The summary counts the register; EliminaDati empties it.
        Dim riepilogo = TARSUGestionale.OttieniRiepilogoDati()
        ' The summary has one row with a column per table.
        Assert.Equal("2/2/2", riepilogo.Rows(0)("NContribuenti").ToString & "/" & riepilogo.Rows(0)("NDenunce").ToString & "/" & riepilogo.Rows(0)("NOggetti").ToString)
        TARSUGestionale.EliminaDati()
        Assert.Equal("0/0/0", Conteggi())
    End Sub

    <Fact>
    Public Sub ImportaDati_Annullato_FermaAlPrimoFileELasciaGliAltri()
        Ambiente.Prepara()
        Dim log = Path.Combine(Ambiente.Cartella, "import.log")
        ' A first, complete import leaves data that the cancelled run must partly keep.
        ImportaTesto(New TARSUGestionale, log)

        Dim imp As New TARSUGestionale
        ' The handler reads the progress message and cancels the import while the first line of
        ' the first file is being imported.
        AddHandler imp.MessaggioImport, Sub(m, c, mx, e) If m.StartsWith("Import in corso riga 1 ") Then imp.AnnullaImport()
        ' The cancellation surfaces as a plain Exception out of ImportaDati.
        Dim ex = Assert.Throws(Of Exception)(Sub() ImportaTesto(imp, log))

        Assert.Equal("Errore nell'import del file:Procedura d'import annullata", ex.Message)
        ' ImportAnnullato stays set after the cancellation.
        Assert.True(imp.ImportAnnullato)
        ' The declarations file was emptied and stopped after its first line; the other two tables
        ' keep the previous import.
        Assert.Equal("2/1/2", Conteggi())
    End Sub

    <Fact>
    Public Sub ImportExcel_TracciatoUnico_CaricaTabelleETipiEsenzione()
        Ambiente.Prepara()
        Dim log = Path.Combine(Ambiente.Cartella, "excel.log")
        Dim imp As New TARSUGestionaleImport2
        ' A single workbook holds all three tables; errors go to the given log.
        imp.EseguiImport(Path.Combine(Dati, "gestionale.xls"), log)

        ' Five sheet rows: three good ones, a blank one skipped, and one whose start date is not a
        ' date; its taxpayer (12) is already in when the declaration fails.
        Assert.Equal("3/3/3", Conteggi())
        ' Exactly one log line, for sheet row 5; only its first 14 characters are compared.
        Assert.Equal({"Errore riga 5:"}, File.ReadAllLines(log).Select(Function(r) r.Substring(0, 14)).ToArray)
        ' COUNT(*) proves taxpayer 10 was inserted only once.
        Assert.Equal("58091|1", Valore("Tares", "SELECT ComuneISTATNascita || '|' || COUNT(*) FROM ENT_TARSUAnagraficheContribuenti WHERE CodiceContribuente=10"))
        ' For company 11 the tax code equals the VAT number.
        Assert.Equal("01234567890|01234567890|1272", Valore("Tares", "SELECT CodiceFiscale || '|' || PartitaIVA || '|' || ComuneIstat FROM ENT_TARSUAnagraficheContribuenti WHERE CodiceContribuente=11"))
        Assert.Equal("2019|101|2019-01-15|95.0|1", Valore("Tares", "SELECT AnnoDenuncia || '|' || NumeroDenuncia || '|' || DataDenuncia || '|' || SuperficieDichiarata || '|' || CodiceOggetto FROM ENT_TARSUDenunce WHERE NumeroDenuncia=101"))
        ' Object 3's street code and object 2's cadastral data are checked in one string.
        Assert.Equal("S002|21|150|4", Valore("Tares", "SELECT (SELECT CodiceStradario FROM ENT_TARSUOggetti WHERE CodiceOggetto=3) || '|' || FoglioCatastale || '|' || NumeroMappaleCatastale || '|' || SubalternoCatastale FROM ENT_TARSUOggetti WHERE CodiceOggetto=2"))
        ' Exemption types are read from the workbook too, listed in the order of their first
        ' column.
        Assert.Equal("R1=Unico occupante;R2=Attivita stagionale", Valore("Tares", "SELECT GROUP_CONCAT(TipoEsenzioneRiduzione || '=' || DescrizioneEsenzioneRiduzione, ';') FROM (SELECT * FROM ENT_TARSUTipiEsenzione ORDER BY 1)"))
    End Sub

    <Fact>
    Public Sub ImportL290_RecordN0N2N4_UnaDenunciaPerN4EPartitaIvaDelleSocieta()
        Ambiente.Prepara()
        Dim imp As New TARSUGestionaleImport3
        ' A fixed-width file, read by record type.
        imp.EseguiImport(Path.Combine(Dati, "l290.txt"))

        ' Two taxpayers, three declarations and three objects.
        Assert.Equal("2/3/3", Conteggi())
        ' A person has no VAT number, so that field is empty.
        Assert.Equal("ROSSI|RSSMRA70A01F205X||15146|1272", Valore("Tares", "SELECT Cognome || '|' || CodiceFiscale || '|' || PartitaIVA || '|' || ComuneIstat || '|' || ComuneISTATNascita FROM ENT_TARSUAnagraficheContribuenti WHERE CodiceContribuente=1"))
        Assert.Equal("GAMMA SRL|01234567890|01234567890|1272", Valore("Tares", "SELECT RagioneSociale || '|' || CodiceFiscale || '|' || PartitaIVA || '|' || ComuneIstat FROM ENT_TARSUAnagraficheContribuenti WHERE CodiceContribuente=2"))
        Assert.Equal("2024|1|85.0|VIA ROMA|12|345|2", Valore("Tares", "SELECT d.AnnoDenuncia || '|' || d.CodiceContribuenteTARSU || '|' || d.SuperficieDichiarata || '|' || o.DescrizioneVia || '|' || o.FoglioCatastale || '|' || o.NumeroMappaleCatastale || '|' || o.SubalternoCatastale FROM ENT_TARSUDenunce d INNER JOIN ENT_TARSUOggetti o ON d.CodiceOggetto=o.CodiceOggetto WHERE d.NumeroDenuncia=1"))
        ' Declaration 3 belongs to the company, taxpayer 2.
        Assert.Equal("2", Valore("Tares", "SELECT CodiceContribuenteTARSU FROM ENT_TARSUDenunce WHERE NumeroDenuncia=3"))
        Assert.Equal("'00123'", New InfoField("Codice", InfoField.Tipo.Alfanumerico, 0, 0, True, Nothing, "0", {5, 8}).FormattaValoreDB("0123"))

        ' A tax of five cents keeps one digit once the zeros go, and the file still goes in.
        Dim centesimi = Path.Combine(Ambiente.Cartella, "centesimi.txt")
        Dim righe = File.ReadAllLines(Path.Combine(Dati, "l290.txt"))
        ' The 13 characters after the first 45 of the fourth line are replaced with a five-cent
        ' amount.
        righe(3) = righe(3).Substring(0, 45) & "0000000000005" & righe(3).Substring(58)
        File.WriteAllLines(centesimi, righe)
        imp.EseguiImport(centesimi)
        ' The second import of the same records leaves the counts unchanged.
        Assert.Equal("2/3/3", Conteggi())
    End Sub

    <Fact>
    Public Sub ImportL290_RigaErrata_AnnullaTuttoELasciaIDatiPrecedenti()
        Ambiente.Prepara()
        Dim imp As New TARSUGestionaleImport3
        ' This import leaves the data the failed one must not disturb.
        imp.EseguiImport(Path.Combine(Dati, "l290.txt"))

        ' A header with a submission date that is not a date stops the whole file.
        Dim errato = Path.Combine(Ambiente.Cartella, "errato.txt")
        Dim righe = File.ReadAllLines(Path.Combine(Dati, "l290.txt"))
        ' Eight characters after the first seven of the header are replaced with a value that is
        ' not a date.
        righe(0) = righe(0).Substring(0, 7) & "2024AB15" & righe(0).Substring(15)
        File.WriteAllLines(errato, righe)
        Dim ex = Assert.Throws(Of Exception)(Sub() imp.EseguiImport(errato))

        ' The error message starts with the number of the failing line.
        Assert.StartsWith("Riga 1: ", ex.Message)
        ' The failed file left the earlier import's counts intact.
        Assert.Equal("2/3/3", Conteggi())
    End Sub

    <Fact>
    Public Sub RiepilogoFlussi_ElenchiCatastoDatiMetriciDocfaSiCaricanoVuoti()
        Ambiente.Prepara()
        ' The columns frmRiepilogoFlussi.SettaGrigliaFlussi addresses by name.
        Dim elencoCatasto = Catasto.RicercaRiepilogoFlussi("*", "DataElaborazione DESC", "")
        Dim elencoMetrici = (New Tarsu).OttieniRiepilogoFlussi()
        Dim elencoDocfa = (New Docfa).OttieniRiepilogoFlussi()
        For Each c In {"IDImport", "ComuneRichiesta", "DataRichiesta", "DataElaborazione", "TipologiaEstrazione", "DateRegistrazione", "NumeroRecord"}
            Assert.True(elencoCatasto.Columns.Contains(c), c)
        Next
        For Each c In {"IDImport", "DataIniziale", "N_File", "N_File_Tot", "comune", "provincia", "cap"}
            Assert.True(elencoMetrici.Columns.Contains(c), c)
        Next
        For Each c In {"IDImport", "PeriodoRiferimento", "CodiceCatastale", "DataEstrazione", "NumeroUiuEstratte", "NumeroUiuDatiMetrici", "NumeroUiuSchedePlanimetriche", "NumeroRecordFileDM", "NumeroRecordFileSC", "NumeroFileArchivioPL", "DescrizioneTipoImport"}
            Assert.True(elencoDocfa.Columns.Contains(c), c)
        Next
    End Sub

    ''' <summary>
    ''' Shows frmSincronizzaDati (its Load starts the cross-check), closes the message box it
    ''' shows at the end and waits for the form to close itself. Returns the message box captions.
    ''' </summary>
    Private Shared Function EseguiIncrocio() As List(Of String)
        Dim titoli As New List(Of String)
        Dim frm As New frmSincronizzaDati
        ' Modal windows block the test thread, so a timer closes them from within their own
        ' message loop.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form).ToList
                                   ' Every modal window other than the cross-check form is
                                   ' recorded by its caption and closed.
                                   If f IsNot frm AndAlso f.Modal Then titoli.Add(f.Text) : f.Close()
                               Next
                           End Sub
        t.Start()
        frm.Show()
        Dim limite = Now.AddSeconds(60)
        ' Messages are pumped until the form disposes itself or 60 seconds pass; the short sleep
        ' keeps the loop from spinning.
        While Not frm.IsDisposed AndAlso Now < limite
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        ' Stopped, so that it cannot close windows opened later.
        t.Stop()
        Return titoli
    End Function

    Private Shared Sub PreparaBancheDati()
        ' Starts from the text import, then adds one matching record or more to each of the other
        ' databases.
        ImportaTesto(New TARSUGestionale, Path.Combine(Ambiente.Cartella, "import.log"))
        ' A metric-data subject whose code is the company's VAT number.
        Dichiarazioni.DBTarsu.ExecQry("INSERT INTO Pnf (IdSog, CF) VALUES (7, '01234567890')")
        ' Sheet, number and subordinate are zero-padded here; the assertions expect a match with
        ' object 1 (12, 345, 2) all the same.
        Dichiarazioni.DBTarsu.ExecQry("INSERT INTO Identificativo (SezUrb, Foglio, Numero, Sub) VALUES ('', '0012', '0345', '2')")
        ' A single Uiu row; the saved metric-data count becomes 1.
        Dichiarazioni.DBTarsu.ExecQry("INSERT INTO Uiu (IDImport) VALUES (1)")
        ' A cadastre person with the tax code the assertions expect to mark taxpayer 1.
        Dichiarazioni.DBCatasto.ExecQry("INSERT INTO CAT_SoggettiPF (IDSoggettoPF, CodiceFiscale) VALUES (3, 'RSSMRA70A01F205X')")
        ' Building 12/346/1, which the assertions expect to mark object 2 in the cadastre.
        Dichiarazioni.DBCatasto.ExecQry("INSERT INTO CAT_FabbricatiIdentificativi (SezioneUrbana, Foglio, Numero, Subalterno) VALUES (NULL, '12', '346', '1')")
        Dichiarazioni.DBCatasto.ExecQry("INSERT INTO CAT_Titolarita (fIDImport) VALUES (1)")
        ' Two title rows; the saved cadastre count becomes 2.
        Dichiarazioni.DBCatasto.ExecQry("INSERT INTO CAT_Titolarita (fIDImport) VALUES (1)")
        ' IntestatariCF is a list separated by semicolons; it names taxpayer 1, and its cadastral
        ' data match object 1.
        Dichiarazioni.DBDocfa.ExecQry("INSERT INTO DocfaIndicizzazione (Sezione, Foglio, Numero, Subalterno, IntestatariCF) VALUES ('', '12', '345', '2', 'XX; RSSMRA70A01F205X')")
    End Sub

    <Fact>
    Public Sub Incrocio_SegnaContribuentiEImmobiliESalvaIConteggi()
        Ambiente.Prepara()
        PreparaBancheDati()
        ' Before any cross-check the data are reported as not synchronized.
        Assert.False(TARSUGestionale.DatiSincronizzati())

        ' The cross-check ends with a single message box, captioned Completato.
        Assert.Equal({"Completato"}, EseguiIncrocio().ToArray)

        ' IncrociaCatasto|IncrociaDocfa|IncrociaDatiMetrici
        Assert.Equal("1:S|S|;2:||S", Valore("Tares", "SELECT GROUP_CONCAT(CodiceContribuente || ':' || IncrociaCatasto || '|' || IncrociaDocfa || '|' || IncrociaDatiMetrici, ';') FROM (SELECT * FROM ENT_TARSUAnagraficheContribuenti ORDER BY 1)"))
        Assert.Equal("1:|S|S;2:S||", Valore("Tares", "SELECT GROUP_CONCAT(CodiceOggetto || ':' || IncrociaCatasto || '|' || IncrociaDocfa || '|' || IncrociaDatiMetrici, ';') FROM (SELECT * FROM ENT_TARSUOggetti ORDER BY CodiceOggetto)"))
        ' The record counts of the three databases are saved in Sincronizzazione.
        Assert.Equal("1|0|2", Valore("Tares", "SELECT TarsuNumeroRecord || '|' || DocfaNumeroRecord || '|' || CatastoNumeroRecord FROM Sincronizzazione"))
        Assert.True(TARSUGestionale.DatiSincronizzati())
        Dichiarazioni.DBTarsu.ExecQry("INSERT INTO Uiu (IDImport) VALUES (2)")
        ' One more Uiu row makes the data report as not synchronized again.
        Assert.False(TARSUGestionale.DatiSincronizzati())
    End Sub

    <Fact>
    Public Sub Incrocio_SenzaDatiMetriciConnessi_IncrociaGliAltriSenzaErrore()
        Ambiente.Prepara()
        PreparaBancheDati()
        ' The metric-data connection now points at no file.
        File.AppendAllText(LicenseManager.ProductConfiguration.NomeFile, "Connessione.Tarsu=" & Path.Combine(Ambiente.Cartella, "assente.db") & vbLf)
        LicenseManager.ProductConfiguration.Init()
        ' The configuration is reloaded and the connections reopened, so the new path takes
        ' effect.
        Dichiarazioni.InizializzaConnessioneDatabaseProdotti()

        ' The cross-check still completes with its single message box.
        Assert.Equal({"Completato"}, EseguiIncrocio().ToArray)
        Assert.Equal("1:S|S|;2:||", Valore("Tares", "SELECT GROUP_CONCAT(CodiceContribuente || ':' || IncrociaCatasto || '|' || IncrociaDocfa || '|' || IncrociaDatiMetrici, ';') FROM (SELECT * FROM ENT_TARSUAnagraficheContribuenti ORDER BY 1)"))
        ' No metric-data record is counted; the other two counts are unchanged.
        Assert.Equal("0|0|2", Valore("Tares", "SELECT TarsuNumeroRecord || '|' || DocfaNumeroRecord || '|' || CatastoNumeroRecord FROM Sincronizzazione"))
    End Sub

End Class
