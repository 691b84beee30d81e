''' <summary>
''' Cadastre, DOCFA and FMD supplies (tests/data/catastodocfa): import, refusal of a second
''' import, summary lists and deletion, DOCFA synchronisation.
''' </summary>
Public Class CatastoDocfaTests

    ''' <summary>
    ''' File-name prefixes shared by each supply's files in the test data: a complete cadastre
    ''' supply, one lacking its .TER file, a DOCFA supply and an FMD supply. The form list and the
    ''' import calls identify a supply by this prefix alone.
    ''' </summary>
    Private Const PREF_CATASTO As String = "A00120230115"
    Private Const PREF_SENZA_TER As String = "A00120230301"
    Private Const PREF_DOCFA As String = "A0012023D01"
    Private Const PREF_FMD As String = "A001FMD20230131"

    ''' <summary>Copies one supply folder of the test data into the test's temp folder.</summary>
    Private Function CopiaDati(ByVal nome As String) As String
        ' Resolves from the test binaries three folders up to the tests folder. Copying leaves the
        ' shipped files untouched, which matters because Catasto_ImportInterrotto appends a broken
        ' record to its copy.
        Dim origine = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data", "catastodocfa", nome))
        ' Sits under Ambiente.Cartella, so Prepara must run first. Each name gets its own folder;
        ' copying the same name twice in one test would stop at File.Copy, which does not
        ' overwrite.
        Dim destinazione = Path.Combine(Ambiente.Cartella, "fornitura_" & nome)
        Directory.CreateDirectory(destinazione)
        For Each f In Directory.GetFiles(origine)
            File.Copy(f, Path.Combine(destinazione, Path.GetFileName(f)))
        Next
        Return destinazione
    End Function

    ''' <summary>
    ''' The default filter 1=1 keeps the WHERE clause valid when no condition is given; for example,
    ''' Conta("Docfa", "Schede") runs SELECT COUNT(*) FROM Schede WHERE 1=1.
    ''' </summary>
    Private Function Conta(ByVal db As String, ByVal tabella As String, Optional ByVal filtro As String = "1=1") As Integer
        Return CInt(Ambiente.Leggi(db, "SELECT COUNT(*) FROM " & tabella & " WHERE " & filtro).Rows(0)(0))
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, so the query must return at least one row or
    ''' Rows(0) throws.
    ''' </summary>
    Private Function Valore(ByVal db As String, ByVal sql As String) As Object
        Return Ambiente.Leggi(db, sql).Rows(0)(0)
    End Function

    ''' <summary>
    ''' Single fails when no row, or more than one row, has the prefix, so each lookup also checks
    ''' that the list holds the supply once. Column 3 holds the import state: empty when importable,
    ''' - when incomplete, 1 once imported.
    ''' </summary>
    Private Function StatoLista(ByVal frm As frmImportCatasto, ByVal prefisso As String) As ListViewItem
        Return frm.lstFileImport.Items.Cast(Of ListViewItem).Single(Function(x) x.SubItems(0).Text = prefisso)
    End Function

    <Fact>
    Public Sub Catasto_ImportDallaLista_RifiutatoDopo_ElencatoEdEliminato()
        ' This class has no constructor: each test prepares its own temp folder and databases
        ' before copying data into it.
        Ambiente.Prepara()
        Dim cartella = CopiaDati("catasto")

        Using frm As New frmImportCatasto
            ' All files of the folder go in, and the form groups them into one row per supply, two
            ' here.
            frm.AggiungiFile(Directory.GetFiles(cartella))
            Assert.Equal(2, frm.lstFileImport.Items.Count)
            Assert.Equal("", StatoLista(frm, PREF_CATASTO).SubItems(3).Text)
            ' The supply without its .TER file is listed as incomplete and is not importable.
            Assert.Equal("-", StatoLista(frm, PREF_SENZA_TER).SubItems(3).Text)
            Assert.Contains("non sono presenti tutti i file", StatoLista(frm, PREF_SENZA_TER).SubItems(2).Text)
        End Using

        Dim cat As New Catasto
        cat.EseguiImport(cartella, PREF_CATASTO)

        Assert.Equal(2, Conta("Catasto", "CAT_FabbricatiDati"))
        Assert.Equal(542.28, CDbl(Valore("Catasto", "SELECT RenditaEuro FROM CAT_FabbricatiDati WHERE Categoria='A02'")))
        Assert.Equal(2, Conta("Catasto", "CAT_FabbricatiIdentificativi"))
        Assert.Equal(1, Conta("Catasto", "CAT_FabbricatiIndirizzi"))
        Assert.Equal(1, Conta("Catasto", "CAT_TerrenoDati"))
        Assert.Equal(2, Conta("Catasto", "CAT_TerrenoDeduzioni"))
        Assert.Equal(2, Conta("Catasto", "CAT_TerrenoRiserve"))
        ' Each porzione keeps its own are and centiare (fields 10 and 11 of each group of six).
        Assert.Equal(1, Conta("Catasto", "CAT_TerrenoPorzioni", "PorzioneIndentificativo='AA' AND PorzioneAre=5 AND PorzioneCentiare=25"))
        Assert.Equal(1, Conta("Catasto", "CAT_TerrenoPorzioni", "PorzioneIndentificativo='AB' AND PorzioneAre=4 AND PorzioneCentiare=75"))
        Assert.Equal(1, Conta("Catasto", "CAT_SoggettiPF", "CodiceFiscale='RSSMRA80A01F205X'"))
        Assert.Equal(1, Conta("Catasto", "CAT_SoggettiPG", "CodiceFiscale='01234567890'"))
        Assert.Equal(3, Conta("Catasto", "CAT_Titolarita"))

        Using frm As New frmImportCatasto
            ' Passing only the supply's .PRM file still yields its row, whose state now marks it
            ' as already imported.
            frm.AggiungiFile({Path.Combine(cartella, PREF_CATASTO & ".PRM")})
            Assert.Equal("1", StatoLista(frm, PREF_CATASTO).SubItems(3).Text)
        End Using

        ' Lists the imported cadastre supplies; one is expected, and its IDImport drives the
        ' deletion below.
        Dim elenco = Catasto.RicercaRiepilogoFlussi("*", "DataElaborazione DESC", "")
        Assert.Equal(1, elenco.Rows.Count)
        Catasto.EliminaFlusso(elenco.Rows(0)("IDImport").ToString)
        ' Deletion must clear every cadastre table, including CAT_FabbricatiUtilitaComuni and
        ' CAT_FabbricatiRecordRiserve, whose counts are not checked after the import.
        For Each tabella In {"CAT_ImportParametri", "CAT_FabbricatiDati", "CAT_FabbricatiIdentificativi", "CAT_FabbricatiIndirizzi", "CAT_FabbricatiUtilitaComuni", "CAT_FabbricatiRecordRiserve", "CAT_TerrenoDati", "CAT_TerrenoDeduzioni", "CAT_TerrenoRiserve", "CAT_TerrenoPorzioni", "CAT_SoggettiPF", "CAT_SoggettiPG", "CAT_Titolarita"}
            Assert.Equal(0, Conta("Catasto", tabella))
        Next
    End Sub

    <Fact>
    Public Sub Catasto_ImportInterrotto_NonLasciaRighe()
        Ambiente.Prepara()
        Dim cartella = CopiaDati("catasto")
        ' A record cut short stops the import after PRM and TIT are written.
        File.AppendAllText(Path.Combine(cartella, PREF_CATASTO & ".FAB"), "A001||5009" & vbCrLf)

        ' Call is needed because a Visual Basic statement cannot begin with New; ThrowsAny accepts
        ' whatever exception type the import raises.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() Call New Catasto().EseguiImport(cartella, PREF_CATASTO))
        Assert.Contains("fabbricati, riga 8", ex.Message)
        ' Empty parameter and ownership tables show that the writes made before the failure are
        ' rolled back together, not only the failing table.
        Assert.Equal(0, Conta("Catasto", "CAT_ImportParametri"))
        Assert.Equal(0, Conta("Catasto", "CAT_Titolarita"))
        Assert.Equal(0, Conta("Catasto", "CAT_FabbricatiDati"))
    End Sub

    <Fact>
    Public Sub Docfa_Import_RifiutatoDopo_ElencatoEdEliminato()
        ' Prepara returns the temp folder, also written as PathFile, under which the import files
        ' the plans in Archivio/<IDImport>/Planimetrie.
        Dim archivio = Ambiente.Prepara()
        Dim cartella = CopiaDati("docfa")
        Dim imp As New DocfaImport
        ' ControllaFile fills id with the supply's IDImport when it reports Importato; while the
        ' supply is still importable, id stays empty.
        Dim id As String = ""

        Assert.Equal({PREF_DOCFA}, imp.NomiFileImportDistinti(Directory.GetFiles(cartella)))
        Assert.Equal(DocfaImport.StatoControllo.Ok, imp.ControllaFile(id, PREF_DOCFA, cartella))
        imp.EseguiImport(cartella, PREF_DOCFA, DocfaImport.TipoImport.File)

        ' DataEstrazione is cast to text so the comparison does not depend on how the provider
        ' types the column. fIDTipoImport is 0 for a DOCFA file import and 2 for FMD, as the next
        ' test shows.
        Dim riga = Ambiente.Leggi("Docfa", "SELECT IDImport,fIDTipoImport,PeriodoRiferimento,CodiceCatastale,CAST(DataEstrazione AS TEXT),NumeroUiuEstratte,NumeroRecordFileDM FROM ImportDocfa").Rows(0)
        Assert.Equal({"1", "0", "1/2023", "A001", "2023-01-31", "3", "4"}, riga.ItemArray.Select(Function(v) v.ToString).ToArray)
        Assert.Equal(2, Conta("Docfa", "DatiGenerali"))
        ' The owners' codes of one DOCFA are joined with commas into a single field.
        Assert.Equal("BNCNNA75B42H501Z,01234567890", Valore("Docfa", "SELECT CFIntestatariAggregati FROM DatiGenerali WHERE fIDDocfa='VA0123457'"))
        Assert.Equal(3, Conta("Docfa", "UnitaImmobiliari"))
        Assert.Equal(542.28, CDbl(Valore("Docfa", "SELECT RenditaCatastale FROM UnitaImmobiliari WHERE Subalterno='1'")))
        Assert.Equal(2, Conta("Docfa", "RecordH"))
        ' The other covered spaces are read after the pool surface, not over the surfaces.
        Assert.Equal("12|CANTINA", Valore("Docfa", "SELECT SuperficieLavatoio || '|' || AltraDestinazioniSpaziCoperti FROM RecordB"))
        ' Decimal values with a comma reach the tables (rendita, consistenza, polygon surfaces).
        Assert.Equal(542.28, CDbl(Valore("Docfa", "SELECT RenditaEuro FROM DatiCensuari WHERE IdentificativoImmobile='1001'")))
        Assert.Equal(5.5, CDbl(Valore("Docfa", "SELECT Consistenza FROM DatiCensuari WHERE IdentificativoImmobile='1001'")))
        Assert.Equal(25.3, CDbl(Valore("Docfa", "SELECT PoligonoSuperficie FROM DatiMetrici WHERE PoligonoAmbiente='CUCINA'")))
        Assert.Equal(3, Conta("Docfa", "Schede"))
        ' Plans go under the supply's IDImport, 1 here, keeping the file names shown.
        Dim planimetrie = Path.Combine(archivio, "Archivio", "1", "Planimetrie")
        Assert.True(File.Exists(Path.Combine(planimetrie, "PL0000001.001.tif")))
        Assert.True(File.Exists(Path.Combine(planimetrie, "PL0000003.001.tif")))
        ' The import writes a Sincronizzazione row with Stato 0; in the synchronisation test,
        ' DatiSincronizzati is still false at that point.
        Assert.Equal(0, CInt(Valore("Docfa", "SELECT Stato FROM Sincronizzazione")))

        ' Checking the same prefix again is refused as already imported and hands back its
        ' IDImport.
        Assert.Equal(DocfaImport.StatoControllo.Importato, imp.ControllaFile(id, PREF_DOCFA, cartella))
        Assert.Equal("1", id)

        Dim elenco = New Docfa().OttieniRiepilogoFlussi()
        Assert.Equal("DOCFA", elenco.Rows.Cast(Of DataRow).Single()("DescrizioneTipoImport"))
        Call New Docfa().EliminaFlusso("1")
        For Each tabella In {"ImportDocfa", "DatiGenerali", "Intestati", "UnitaImmobiliari", "DatiDichiarante", "RecordB", "RecordH", "RecordI", "RecordN", "Annotazioni", "DatiCensuari", "DatiMetrici", "Schede"}
            Assert.Equal(0, Conta("Docfa", tabella))
        Next
        ' Deleting the supply also removes its folder from the archive, plans included.
        Assert.False(Directory.Exists(Path.Combine(archivio, "Archivio", "1")))
    End Sub

    <Fact>
    Public Sub Fmd_ImportNelDatabaseDocfa_RifiutatoDopo_ElencatoEdEliminato()
        Dim archivio = Ambiente.Prepara()
        Dim cartellaDocfa = CopiaDati("docfa")
        Dim cartella = CopiaDati("fmd")
        ' DOCFA is loaded first, and as a result the FMD rows checked below carry fIDImport 2.
        Call New DocfaImport().EseguiImport(cartellaDocfa, PREF_DOCFA, DocfaImport.TipoImport.File)
        Dim imp As New FMDImport
        Dim id As String = ""

        ' Only the .csv files are passed in, and they share one prefix.
        Assert.Equal({PREF_FMD}, imp.NomiFileImportDistinti(Directory.GetFiles(cartella, "*.csv")))
        Assert.Equal(FMDImport.StatoControllo.Ok, imp.ControllaFile(id, PREF_FMD, cartella))
        imp.EseguiImport(cartella, PREF_FMD)

        ' The FMD supply takes the next IDImport of the same ImportDocfa table.
        Assert.Equal(1, Conta("Docfa", "ImportDocfa", "IDImport=2 AND fIDTipoImport=2 AND PeriodoRiferimento='12/2022'"))
        Assert.Equal(2, Conta("Docfa", "FMDImmobili", "fIDImport=2"))
        Assert.Equal(2, Conta("Docfa", "FMDDatiCensuari"))
        Assert.Equal(2, Conta("Docfa", "FMDDatiMetrici"))
        Assert.Equal(2, Conta("Docfa", "FMDSchede"))
        Assert.Equal("VA0999999", Valore("Docfa", "SELECT fIDDocfa FROM DocfaMessaggi WHERE fIDImport=2"))
        ' The FMD summary file is kept in the archive under the supply's IDImport.
        Assert.True(File.Exists(Path.Combine(archivio, "Archivio", "2", PREF_FMD & "_RIEP.csv")))

        Assert.Equal(FMDImport.StatoControllo.Importato, imp.ControllaFile(id, PREF_FMD, cartella))
        Assert.Equal("2", id)
        Assert.Equal(2, New Docfa().OttieniRiepilogoFlussi().Rows.Count)

        ' Deleting supply 2 removes its FMD rows and archive folder but leaves DOCFA supply 1 in
        ' ImportDocfa.
        Call New Docfa().EliminaFlusso("2")
        For Each tabella In {"FMDImmobili", "FMDDatiCensuari", "FMDDatiMetrici", "FMDSchede", "DocfaMessaggi"}
            Assert.Equal(0, Conta("Docfa", tabella))
        Next
        Assert.Equal(1, Conta("Docfa", "ImportDocfa", "IDImport=1"))
        Assert.False(Directory.Exists(Path.Combine(archivio, "Archivio", "2")))
    End Sub

    <Fact>
    Public Sub SincronizzaDocfa_IncrociaFmdEdIndicizzaLeUnita()
        Ambiente.Prepara()
        Call New DocfaImport().EseguiImport(CopiaDati("docfa"), PREF_DOCFA, DocfaImport.TipoImport.File)
        Call New FMDImport().EseguiImport(CopiaDati("fmd"), PREF_FMD)
        ' Both supplies are loaded but not yet crossed, so the data reads as not synchronised.
        Assert.False(Docfa.DatiSincronizzati())

        Using frm As New frmSincronizzaDocfa
            ' The form's three steps run in order without showing the form: cross FMD units with
            ' DOCFA, build the DocfaIndicizzazione index, then record the end, after which
            ' DatiSincronizzati is true.
            frm.SincronizzaDocfaFMD()
            frm.IndicizzaDatiDocfa()
            frm.SincronizzazioneConclusa()
        End Using

        Assert.True(Docfa.DatiSincronizzati())
        ' The FMD unit matched to DOCFA VA0123456 is flagged S.
        Assert.Equal(1, Conta("Docfa", "FMDImmobili", "IncrociaDocfa='S' AND fIDDocfa='VA0123456'"))
        Assert.Equal(3, Conta("Docfa", "DocfaIndicizzazione"))
        Dim abitazione = Ambiente.Leggi("Docfa", "SELECT FMD,FMDOrigFog,Planimetria,Rendita,SupLordaA,SupNettaA,SupNettaMagg80,IntestatariCF FROM DocfaIndicizzazione WHERE Categoria='A02'").Rows(0)
        ' InvariantCulture prints 542.28 with a dot whatever the system culture; SupNettaMagg80 is
        ' S for this dwelling.
        Assert.Equal({"FMD", "12", "PL0000001", "542.28", "95", "90", "S", "RSSMRA80A01F205X"}, abitazione.ItemArray.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)).ToArray)
        Dim box = Ambiente.Leggi("Docfa", "SELECT FMD,SupLordaA,SupNettaA,PertinenzeEsclusiveFH,AreeScoperte,Altezza FROM DocfaIndicizzazione WHERE Categoria='C06'").Rows(0)
        ' The C06 unit has no FMD link, so its FMD value prints as an empty string.
        Assert.Equal({"", "18", "15", "6", "10", "250"}, box.ItemArray.Select(Function(v) v.ToString).ToArray)
        Assert.Equal(1200, CDbl(Valore("Docfa", "SELECT SupTotMod2NB FROM DocfaIndicizzazione WHERE Categoria='D01'")))
    End Sub

End Class
