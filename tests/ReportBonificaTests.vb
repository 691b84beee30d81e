Imports Mono.Data.Sqlite

''' <summary>
''' Clean-up reports (frmReportBonificaBancaDatiDenunceTarsu, ReportBonificaBancaDatiDenunceTarsu) on a small
''' data set built across the five databases: declared area above, below and equal to the metric one, metric
''' area 0, an object not found in the metric data (taxpayer with an inheritance and two leases), ICI data, and
''' three declarations with incomplete identifiers for Elaborazione 2.
''' </summary>
Public Class ReportBonificaTests

    ''' <summary>
    ''' Tares data has eight taxpayers and nine declared objects. Declaration 8 ended in 2019, so
    ''' eight object rows stay active. Objects 5/2, 6 and 7 have a NULL or empty subalterno, which
    ''' leaves five complete identifiers for Elaborazione 1 and three for Elaborazione 2. Taxpayer 6
    ''' has only a VAT number.
    ''' </summary>
    Private Const DatiTares As String = "
INSERT INTO ENT_TARSUAnagraficheContribuenti (CodiceContribuente, CodiceFiscale, PartitaIVA, Cognome, Nome, RagioneSociale, DescrizioneVia, NumeroCivico) VALUES
 (1, 'RSSMRA70A01F205X', '', 'ROSSI', 'MARIO', '', 'VIA ROMA', '1'), (2, 'BNCLGU60B02F205Y', '', 'BIANCHI', 'LUIGI', '', 'VIA ROMA', '2'),
 (3, 'VRDNNA80C43F205Z', '', 'VERDI', 'ANNA', '', 'VIA PO', '3'), (4, 'NRECRL75D04F205W', '', 'NERI', 'CARLO', '', 'VIA PO', '4'),
 (5, 'GLLPLA85E45F205V', '', 'GIALLI', 'PAOLA', '', 'VIA MILANO', '5'), (6, NULL, '01234567890', '', '', 'BLU SRL', 'VIA DANTE', '6'),
 (7, 'VLIMRC70A01F205T', '', 'VIOLA', 'MARCO', '', 'VIA VERDI', '7'), (8, 'RNCGNN65A01F205Q', '', 'ARANCIO', 'GIANNI', '', 'VIA PO', '8');
INSERT INTO ENT_TARSUDenunce (AnnoDenuncia, NumeroDenuncia, CodiceContribuenteTARSU, CodiceOggetto, DataDenuncia, DataFineDenuncia, SuperficieDichiarata) VALUES
 (2020, 1, 1, 1, '2020-01-10', NULL, 120), (2020, 2, 2, 1, '2020-01-10', NULL, 60), (2020, 3, 3, 1, '2020-01-10', NULL, 80),
 (2020, 4, 4, 1, '2020-01-10', NULL, 50), (2020, 5, 5, 1, '2020-01-10', NULL, 70), (2020, 5, 5, 2, '2020-01-10', NULL, 15),
 (2020, 6, 6, 1, '2020-01-10', NULL, 200), (2020, 7, 7, 1, '2020-01-10', NULL, 90), (2018, 8, 8, 1, '2018-01-10', '2019-12-31', 40);
INSERT INTO ENT_TARSUOggetti (AnnoDichiarazione, NumeroDichiarazione, CodiceContribuente, CodiceOggetto, DescrizioneVia, NumeroCivico, SezioneCatastale, FoglioCatastale, NumeroMappaleCatastale, SubalternoCatastale, CodiceCategoriaCatastale) VALUES
 (2020, 1, 1, 1, 'VIA ROMA', '1', NULL, '1', '10', '1', 'A02'), (2020, 2, 2, 1, 'VIA ROMA', '2', NULL, '1', '11', '1', 'A02'),
 (2020, 3, 3, 1, 'VIA PO', '3', NULL, '1', '12', '2', 'A03'), (2020, 4, 4, 1, 'VIA PO', '4', NULL, '2', '20', '3', 'C02'),
 (2020, 5, 5, 1, 'VIA MILANO', '5', NULL, '3', '30', '4', 'A02'), (2020, 5, 5, 2, 'VIA MILANO', '5', NULL, '3', '31', NULL, 'C06'),
 (2020, 6, 6, 1, 'VIA DANTE', '6', NULL, '5', '50', '', 'C01'), (2020, 7, 7, 1, 'VIA VERDI', '7', NULL, '6', '60', NULL, 'A03'),
 (2018, 8, 8, 1, 'VIA PO', '8', NULL, '1', '13', '1', 'A02');"

    ''' <summary>
    ''' Metric data is import 1. Units U1–U3 measure 100 and U4 measures 0, against declared objects
    ''' 1–4. No unit has foglio 3, mappale 30, subalterno 4, so object 5/1 is not found. U6 lies on
    ''' the deceased's parcel, and U8 and U9 share one tax code. The holder of U2 has a different
    ''' tax code and surname from taxpayer 2.
    ''' </summary>
    Private Const DatiTarsu As String = "
INSERT INTO Identificativo (IDImport, Uiu_Id, SezUrb, Foglio, Numero, Sub) VALUES
 (1, 'U1', NULL, '1', '10', '1'), (1, 'U2', NULL, '1', '11', '1'), (1, 'U3', NULL, '1', '12', '2'), (1, 'U4', NULL, '2', '20', '3'),
 (1, 'U6', NULL, '4', '40', '1'), (1, 'U7', NULL, '5', '50', '1'), (1, 'U8', NULL, '6', '60', '1'), (1, 'U9', NULL, '6', '61', '1');
INSERT INTO Uiu (IDImport, Uiu_Id, Categoria, Superficie) VALUES
 (1, 'U1', 'A02', '100'), (1, 'U2', 'A02', '100'), (1, 'U3', 'A03', '100'), (1, 'U4', 'C02', '0'),
 (1, 'U6', 'A02', '90'), (1, 'U7', 'C01', '250'), (1, 'U8', 'A03', '95'), (1, 'U9', 'C06', '20');
INSERT INTO Indirizzo (IDImport, Uiu_Id, Toponimo, Denom, Civico) VALUES
 (1, 'U1', 'VIA', 'ROMA', '01'), (1, 'U2', 'VIA', 'ROMA', '2'), (1, 'U3', 'VIA', 'PO', '3'), (1, 'U4', 'VIA', 'PO', '4'),
 (1, 'U6', 'VIA', 'TORINO', '8'), (1, 'U7', 'VIA', 'DANTE', '6'), (1, 'U8', 'VIA', 'VERDI', '7'), (1, 'U9', 'VIA', 'VERDI', '7');
INSERT INTO Soggetti (IDImport, Soggetti_Id, Uiu_Id) VALUES
 (1, 'S1', 'U1'), (1, 'S2', 'U2'), (1, 'S3', 'U3'), (1, 'S4', 'U4'), (1, 'S6', 'U6'), (1, 'S7', 'U7'), (1, 'S8', 'U8'), (1, 'S9', 'U9');
INSERT INTO Pf (IDImport, Pf_Id, Soggetti_Id, CF, Cognome, Nome, Sesso, DataNascita, Comune) VALUES
 (1, 'P1', 'S1', 'RSSMRA70A01F205X', 'ROSSI', 'MARIO', 1, '1970-01-01', 'F205'), (1, 'P2', 'S2', 'XXXXXX60B02F205Y', 'BIANCO', 'LUIGI', 1, '1960-02-02', 'F205'),
 (1, 'P3', 'S3', 'VRDNNA80C43F205Z', 'VERDI', 'ANNA', 2, '1980-03-03', 'F205'), (1, 'P4', 'S4', 'NRECRL75D04F205W', 'NERI', 'CARLO', 1, '1975-04-04', 'F205'),
 (1, 'P6', 'S6', 'GLLBRN40A01F205U', 'GIALLI', 'BRUNO', 1, '1940-01-01', 'F205'), (1, 'P8', 'S8', 'VLIMRC70A01F205T', 'VIOLA', 'MARCO', 1, '1970-01-01', 'F205'),
 (1, 'P9', 'S9', 'VLIMRC70A01F205T', 'VIOLA', 'MARCO', 1, '1970-01-01', 'F205');
INSERT INTO Pnf (IDImport, Pnf_Id, Soggetti_Id, CF, Denominazione, Sede) VALUES (1, 'N7', 'S7', '01234567890', 'BLU SRL', 'F205');
INSERT INTO Comuni (codice_catastale, comune, provincia) VALUES ('F205', 'MILANO', 'MI');"

    ''' <summary>
    ''' Only imports 1 and 2 are Fabbricati, which gives the combo its two entries, and import 2 is
    ''' the newest and holds every building row. The ICI part has two declarations by taxpayer 30 on
    ''' foglio 1, mappale 12, subalterno 2, and only the 2012 one is marked as main residence.
    ''' </summary>
    Private Const DatiCatasto As String = "
INSERT INTO CAT_ImportParametri (IDImport, TipologiaEstrazione, DataSelezione, DataElaborazione, NumeroRecord) VALUES
 (1, 'Fabbricati', NULL, '2019-05-01', 10), (2, 'Fabbricati', NULL, '2020-05-01', 4), (3, 'Terreni', NULL, '2021-05-01', 7);
INSERT INTO CAT_FabbricatiIdentificativi (fIDImport, IdentificativoImmobile, SezioneUrbana, Foglio, Numero, Subalterno) VALUES
 (2, 100, NULL, '1', '10', '1'), (2, 103, NULL, '3', '30', '4'), (2, 105, NULL, '5', '50', '1'), (2, 106, NULL, '6', '60', '1');
INSERT INTO CAT_FabbricatiDati (fIDImport, IdentificativoImmobile, Categoria, Classe, Consistenza, Superficie, RenditaLire, RenditaEuro, Annotazione) VALUES
 (2, 100, 'A02', '2', '5', '110', '', '500,00', ''), (2, 103, 'A02', '1', '4', '85', '', '400,00', ''),
 (2, 105, 'C01', '3', '240', '250', '', '3000,00', ''), (2, 106, 'A03', '2', '5', '95', '', '450,00', '');
INSERT INTO CAT_FabbricatiIndirizzi (fIDImport, IdentificativoImmobile, Toponimo, Indirizzo, Civico1) VALUES
 (2, 100, 1, 'ROMA', '1'), (2, 103, 1, 'MILANO', '5'), (2, 105, 1, 'DANTE', '6'), (2, 106, 1, 'VERDI', '7');
INSERT INTO CAT_Toponimi (CodToponimo, DescrizioneToponimo) VALUES (1, 'VIA');
INSERT INTO CAT_DirittiTipi (CodDiritto, DescrizioneDirittto) VALUES ('1', 'Proprieta');
INSERT INTO CAT_SoggettiPF (fIDImport, IdentificativoSoggetto, Cognome, Nome, DataNascita, CodiceFiscale) VALUES
 (2, 500, 'ROSSI', 'MARIO', '1970-01-01', 'RSSMRA70A01F205X'), (2, 503, 'GIALLI', 'PAOLA', '1985-05-05', 'GLLPLA85E45F205V'),
 (2, 506, 'VIOLA', 'MARCO', '1970-01-01', 'VLIMRC70A01F205T');
INSERT INTO CAT_SoggettiPG (fIDImport, IdentificativoSoggetto, Denominazione, CodiceFiscale) VALUES (2, 505, 'BLU SRL', '01234567890');
INSERT INTO CAT_Titolarita (fIDImport, IdentificativoSoggetto, IdentificativoImmobile, CodiceDiritto, QuotaNumeratore, QuotaDenominatore, DataRegistrazioneAtti1, NumeroNota1) VALUES
 (2, 500, 100, '1', 1, 1, '2005-06-01', '123'), (2, 503, 103, '1', 1, 2, '2018-02-01', '77'), (2, 505, 105, '1', 1, 1, '2010-01-01', '9'),
 (2, 506, 106, '1', 1, 1, '2001-01-01', '5');
INSERT INTO ENT_ICIDichiarazioni (AnnoDichiarazione, NumeroDichiarazione, CodiceContribuenteICI) VALUES (2010, 1, 30), (2012, 4, 30), (2011, 2, 70);
INSERT INTO ENT_ICIAnagraficheContribuenti (AnnoDichiarazione, NumeroDichiarazione, CodiceContribuenteICI, CodiceFiscale, PartitaIVA, Cognome, Nome, RagioneSociale) VALUES
 (2010, 1, 30, 'VRDNNA80C43F205Z', '', 'VERDI', 'ANNA', ''), (2012, 4, 30, 'VRDNNA80C43F205Z', '', 'VERDI', 'ANNA', ''),
 (2011, 2, 70, 'VLIMRC70A01F205T', '', 'VIOLA', 'MARCO', '');
INSERT INTO ENT_ICIOggetti (AnnoDichiarazione, NumeroDichiarazione, CodiceOggetto, AbitazionePrincipale, SezioneCatastale, FoglioCatastale, Mappale, Subalterno, DenominazioneVia, NumeroCivico) VALUES
 (2010, 1, 31, 'N', NULL, '1', '12', '2', 'VIA PO', '3'), (2012, 4, 31, 'S', NULL, '1', '12', '2', 'VIA PO', '3'),
 (2011, 2, 71, 'S', NULL, '6', '60', '1', 'VIA VERDI', '7');"

    ''' <summary>
    ''' The first DOCFA filing matches declared object 3. The second matches U9 on foglio 6, mappale
    ''' 61, held by taxpayer 7's tax code.
    ''' </summary>
    Private Const DatiDocfa As String = "
INSERT INTO DocfaIndicizzazione (fIDImportIDDocfa, Sezione, Foglio, Numero, Subalterno, Indirizzo, Civico, TipoOperazione, Categoria, SuperficieCatastale, PeriodoRiferimento, ProtocolloDOCFA, IntestatariCF) VALUES
 ('1-1', '', '1', '12', '2', 'VIA PO', '3', 'V', 'A03', '98', '2015', 'MI0001234', 'VRDNNA80C43F205Z'),
 ('1-2', '', '6', '61', '1', 'VIA VERDI', '7', 'N', 'C06', '20', '2016', 'MI0005678', 'VLIMRC70A01F205T');
INSERT INTO TipoVariazione (CodiceVariazione, DescrizioneVariazione) VALUES ('V', 'Variazione'), ('N', 'Nuova costruzione');
INSERT INTO Intestati (fIDImportIDDocfa, CodiceFiscale, Denominazione) VALUES ('1-1', 'VRDNNA80C43F205Z', 'VERDI ANNA'), ('1-2', 'VLIMRC70A01F205T', 'VIOLA MARCO');"

    ''' <summary>
    ''' The deceased's unit is foglio 4, particella 40, subalterno 1, the same parcel as metric unit
    ''' U6. The heir has taxpayer 5's tax code. That code is also the tenant (B) in one telematic
    ''' lease and in one manual lease.
    ''' </summary>
    Private Const DatiGallarex As String = "
INSERT INTO comuni (codice_catastale, comune, provincia) VALUES ('F205', 'MILANO', 'MI');
INSERT INTO successionidefunti (IDDefunto, Anno, Numero, DataApertura, TipoDichiarazione, CFDefunto, CognomeDefunto, NomeDefunto, DataNascitaDefunto, IndirizzoResidenzaDefunto, CittaResidenzaDefunto, Comune) VALUES
 (1, '15', '321', '2015-03-01', 1, 'GLLBRN40A01F205U', 'GIALLI', 'BRUNO', '1940-01-01', 'VIA TORINO 8', 'MILANO', 'F205');
INSERT INTO successionitipidichiarazioni (IDTipoDichiarazione, DescrizioneTipoDichiarazione) VALUES (1, 'Dichiarazione principale');
INSERT INTO successionieredi (IDErede, fIDSuccessione, fIDDefunto, ProgressivoErede, fIDSuccessioneCategoria, CFErede, Denominazione, DataNascita, Indirizzo, CittaResidenza) VALUES
 (1, 1, 1, 1, 1, 'GLLPLA85E45F205V', 'GIALLI PAOLA', '1985-05-05', 'VIA MILANO 5', 'MILANO');
INSERT INTO successionieredicategorie (IDCategoria, Descrizione) VALUES (1, 'Figlio');
INSERT INTO successioniimmobili (IDImmobile, fIDSuccessione, fIDDefunto, ProgressivoImmobile, IndirizzoImmobile, Comune, fIDCodiceDirittoTrasferito, fIDTipoDatiCatastali, Sezione, Foglio, Particella1, Subalterno1, QuotaDefuntoNumeratore, QuotaDefuntoDenominatore) VALUES
 (1, 1, 1, 1, 'VIA TORINO 8', 'F205', 1, 1, '', '4', '40', '1', 1, 2);
INSERT INTO successionidiritti (IDDiritto, DescrizioneDiritto) VALUES (1, 'Proprieta');
INSERT INTO successionitipodaticatastali (IDTipoDatiCatastali, DescrizioneTipoDatiCatastali) VALUES (1, 'Urbano');
INSERT INTO successionidevoluzioni (fIDSuccessione, fIDDefunto, ProgressivoErede, ProgressivoImmobile, Comune, QuotaDevoluzioneNumeratore, QuotaDevoluzioneDenominatore, AgevolazionePrimaCasa) VALUES
 (1, 1, 1, 1, 'F205', 1, 2, '1');
INSERT INTO locazioniimport (IDImport, fIDLocazioniTipoImport, DataFile) VALUES (1, 1, '2020-01-01'), (2, 4, '2020-01-01');
INSERT INTO locazionicontrattitelematicidati (IDDati, fIDImport, Ufficio, Anno, Serie, Numero, SottoNumero, ProgressivoNegozio, Comune, Indirizzo, CodiceOggetto, TipoCanone, Importocanone, DataRegistrazione, DataStipula, DataInizio, DataFine) VALUES
 (1, 1, 'TMI', 2019, '3T', 1234, 0, 1, 'F205', 'VIA PAVIA 9', '1', '1', 80000, '2019-02-01', '2019-01-20', '2019-02-01', '2023-01-31');
INSERT INTO locazionicontrattitelematicisoggetti (fIDDati, Anno, Serie, Numero, TipoSoggetto, ProgressivoSoggetto, CodiceFiscale, DataNascita, IndirizzoResidenza, Civico, CittaResidenza) VALUES
 (1, 2019, '3T', 1234, 'A', 1, 'BRNGNN50A01F205K', '1950-01-01', 'VIA PAVIA', '9', 'MILANO'), (1, 2019, '3T', 1234, 'B', 2, 'GLLPLA85E45F205V', '1985-05-05', 'VIA MILANO', '5', 'MILANO');
INSERT INTO locazionicontrattitelematiciimmobili (fIDDati, SezioneUrbana, Foglio, Particella, Subalterno, Indirizzo) VALUES (1, '', '4', '41', '2', 'VIA PAVIA 9');
INSERT INTO locazionitipisoggetti (CodiceSoggetto, DescrizioneTipoSoggetto) VALUES ('A', 'Locatore'), ('B', 'Conduttore');
INSERT INTO locazionitipicanoni (CodiceCanone, Descrizione) VALUES ('1', 'Mensile');
INSERT INTO locazionioggetti (CodiceOggetto, DescrizioneOggetto) VALUES ('1', 'Abitazione');
INSERT INTO locazioniattimanualidati (IDDati, fIDImport, Ufficio, Anno, Serie, Numero, Importocanone, DataRegistrazione, DataStipula, DataInizio, DataFine) VALUES
 (1, 2, 'TMI', 2010, '3', 55, 60000, '2010-03-01', '2010-02-20', '2010-03-01', '2014-02-28');
INSERT INTO locazioniattimanualisoggetti (fIDImport, fIDDati, TipoSoggetto, ProgressivoSoggetto, CodiceFiscale, DataSubentro) VALUES (2, 1, 'B', 1, 'GLLPLA85E45F205V', NULL);"

    ''' <summary>Builds the five test databases and fills them with the data set above.</summary>
    Private Shared Function PreparaDati() As String
        ' Only INSERT statements run below, so the folder returned here must already hold the five
        ' databases with their tables.
        Dim cartella As String = Ambiente.Prepara()
        ' Each element is a pair of database name and script. The name gives the file, for example
        ' "Catasto" opens Catasto.db in the folder.
        For Each dati In {({"Tares", DatiTares}), ({"Tarsu", DatiTarsu}), ({"Catasto", DatiCatasto}), ({"Docfa", DatiDocfa}), ({"Gallarex", DatiGallarex})}
            Using conn As New SqliteConnection("Data Source=" & Path.Combine(cartella, dati(0) & ".db"))
                conn.Open()
                Using cmd = conn.CreateCommand()
                    ' The whole script, with several INSERT statements, is sent as one command.
                    cmd.CommandText = dati(1)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Next
        ' The elaborations write report15Err.log in the current folder.
        Environment.CurrentDirectory = cartella
        ' Tests use the folder both to place the base output file and to find the report files
        ' built from it.
        Return cartella
    End Function

    ''' <summary>Lines of one report file whose third field (trimmed) is the given section code.</summary>
    Private Shared Function Righe(ByVal nomeFile As String, ByVal tipo As String, ByVal sezione As String) As List(Of String())
        ' Fields are split on ';' only, so they keep their quotes and the asserts compare with
        ' quoted literals. Field 1 is the row type ("D") and field 2 the section code. Lines with
        ' fewer than three fields are dropped.
        Return File.ReadAllLines(nomeFile).Select(Function(l) l.Split(";"c)).Where(Function(c) c.Length > 2 AndAlso c(1).Trim = tipo AndAlso c(2).Trim = sezione).ToList()
    End Function

    <Fact>
    Public Sub Caricamento_ElencaForniture_Categorie_SelezionaDeseleziona()
        PreparaDati()
        Using frm As New frmReportBonificaBancaDatiDenunceTarsu
            frm.Show()
            ' Controls.Find with True also searches nested containers, and (0) takes the first
            ' match, so a renamed control fails here with an index error.
            Dim cmb = CType(frm.Controls.Find("cmbPVFlussoCatastoFabbricati", True)(0), ComboBox)
            Dim cmb2 = CType(frm.Controls.Find("cmbPVElaborazione2FlussoCatastoFabbricati", True)(0), ComboBox)
            Dim grd = CType(frm.Controls.Find("grdElaborazione1FiltroCategorie", True)(0), DataGridView)
            ' Only the buildings supplies, the last one chosen.
            Assert.Equal(2, cmb.Items.Count)
            ' The text shows the chosen import's DataElaborazione as dd/MM/yyyy and its
            ' NumeroRecord: 2020-05-01 and 4 for import 2.
            Assert.Equal("Fabbricati del 01/05/2020 (4 record)", cmb.Text)
            ' Both combos start on the same import, 2, which is the value the elaboration tests
            ' pass.
            Assert.Equal("2", Fn.ComboOttieniValore(cmb))
            Assert.Equal("2", Fn.ComboOttieniValore(cmb2))
            ' LEN(ID)=3 leaves out the six group rows; all ticked means no filter.
            Assert.Equal(50, grd.Rows.Count)
            ' The indexes 1 and 24 used below rely on this row order: index 1 is A02.
            Assert.Equal("A02 - Abitazioni di tipo civile", grd.Rows(1).Cells("DescCategoria").Value)
            ' With every row ticked the result is empty, and the elaboration tests pass an empty
            ' filter to process all categories.
            Assert.Equal("", frm.OttieniCategorieFiltro(grd))
            ' Called with True, it leaves no row ticked, as the next assert shows.
            frm.SelezionaDeseleziona(grd, True)
            ' With nothing ticked, the method returns this fixed string. The last test passes it
            ' to both elaborations and gets zero records.
            Assert.Equal("'ççççççç'", frm.OttieniCategorieFiltro(grd))
            grd.Rows(1).Cells(0).Value = True
            grd.Rows(24).Cells(0).Value = True
            ' Ticked rows give their codes single-quoted and comma-separated, in row order.
            Assert.Equal("'A02','C06'", frm.OttieniCategorieFiltro(grd))
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub Elaborazione1_ScriveICinqueReport()
        Dim cartella = PreparaDati()
        ' Reports are written beside this base name with a suffix, so bonifica.csv gives
        ' bonifica_E1_Rep1_DatiMetriciSup0.csv and so on.
        Dim file = Path.Combine(cartella, "bonifica.csv")
        Dim elab As New ReportBonificaBancaDatiDenunceTarsu
        ' Only active declarations (DataFineDenuncia>Now()): the one ended in 2019 is left out.
        elab.Elaborazione1Avvia("", "", "", True, "", "2", 0, True, False, "0", file)

        ' The count is the five active declarations with complete identifiers, and each lands in a
        ' different one of the five reports below.
        Assert.Equal(5, elab.Elaborazione1NumeroRecordElaborare)
        Assert.Equal(0, elab.Elaborazione1NumeroErrori)
        ' Builds each E1 report path from the folder and the suffix.
        Dim rep = Function(s As String) Path.Combine(cartella, "bonifica_E1_" & s & ".csv")
        ' Metric area 0.
        Assert.Equal("""NRECRL75D04F205W""", Righe(rep("Rep1_DatiMetriciSup0"), "D", "DTIMMSOG").Single()(3))
        ' Declared 120 against 80% of 100: +40 m2, +50%; same holder, category and address.
        Dim r2 = Righe(rep("Rep2_DenunceSupDatiMetrici"), "D", "DTIMMSOG").Single()
        ' Fields 10–17 trace as follows: declared 120, metric 100, 80% of it 80,00, difference
        ' 120-80=40, and 40/80 gives 50,00 percent. Amounts use a comma as decimal separator.
        Assert.Equal({"""120""", """100""", """80,00""", """40""", """50,00""", """A02""", """A02""", """N"""}, r2.Skip(10).Take(8).ToArray())
        ' Field 20 is the holder flag that Rep3 shows as "S". The last value here is written
        ' without quotes.
        Assert.Equal({"""N""", """N""", """""", "N"}, r2.Skip(20).Take(4).ToArray())
        ' Declared 60: -25%, and the metric holder is another person.
        Dim r3 = Righe(rep("Rep3_DenunceInfDatiMetrici"), "D", "DTIMMSOG").Single()
        ' (60-80)/80 = -0,25, written as -25,00.
        Assert.Equal("""-25,00""", r3(14))
        ' Pf row P2 differs from taxpayer 2 in tax code and surname.
        Assert.Equal("""S""", r3(20))
        ' Declared 80 = 80% of 100, with the newest ICI declaration (main residence) and a DOCFA filing.
        Dim rep4 = rep("Rep4_DenunceUgualeDatiMetrici")
        ' The DTIMMSOG row sets fields 22 and 23; the DOC and ICI rows checked next carry the
        ' matching details.
        Assert.Equal({"""S""", "S"}, Righe(rep4, "D", "DTIMMSOG").Single().Skip(22).Take(2).ToArray())
        ' Field 4 of the DOC row is the filing's ProtocolloDOCFA.
        Assert.Equal("""MI0001234""", Righe(rep4, "D", "DOC").Single()(4))
        ' Of the two ICI declarations on the same parcel, the 2012 one, number 4, is reported.
        Assert.Equal({"""2012""", """4"""}, Righe(rep4, "D", "ICI").Single().Skip(3).Take(2).ToArray())
        ' Not found in the metric data: the holder's inheritance and leases lead to the deceased's unit.
        Dim rep5 = rep("Rep5_NonTrovatoDatiMetrici")
        ' These are fields 14–18 for object 5/1. The same run S, "1", S, S appears in Elaborazione
        ' 2's Rep3 starting one field later.
        Assert.Equal({"N", "S", """1""", "S", "S"}, Righe(rep5, "D", "DTIMMSOG").Single().Skip(14).Take(5).ToArray())
        ' Field 7 is the deceased's tax code, reached through the heir row that carries taxpayer
        ' 5's code.
        Assert.Equal("""GLLBRN40A01F205U""", Righe(rep5, "D", "SUCCDEF").Single()(7))
        Assert.Equal("""50""", Righe(rep5, "D", "SUCCIMM").Single()(12))
        ' The stored Importocanone of 80000 comes out as 800.
        Assert.Equal("""800""", Righe(rep5, "D", "LOCT").Single()(10))
        ' Field 6 is the manual lease's Numero.
        Assert.Equal("""55""", Righe(rep5, "D", "LOCM").Single()(6))
        ' The inheritance leads to the metric unit on foglio 4, mappale 40.
        Assert.Equal({"""4""", """40"""}, Righe(rep5, "D", "DMIMM").Single().Skip(5).Take(2).ToArray())
        Assert.Equal("""50""", Righe(rep5, "D", "CATS").Single()(9))

        ' A second run on the same instance numbers its checks from the start again.
        elab.Elaborazione1Avvia("", "", "", True, "", "2", 0, True, False, "0", file)
        ' The second run rewrites the same file, so Righe reads the new row, and its first field
        ' must equal the first run's.
        Assert.Equal(r2(0), Righe(rep("Rep2_DenunceSupDatiMetrici"), "D", "DTIMMSOG").Single()(0))
    End Sub

    <Fact>
    Public Sub Elaborazione2_ScriveITreReport()
        Dim cartella = PreparaDati()
        Dim file = Path.Combine(cartella, "bonifica.csv")
        Dim elab As New ReportBonificaBancaDatiDenunceTarsu
        ' Uses import 2 and the same base name as Elaborazione 1, with no category filter.
        elab.Elaborazione2Avvia(False, "", "2", 0, True, False, file)

        ' The count is the three active declarations with an incomplete identifier: objects 5/2, 6
        ' and 7.
        Assert.Equal(3, elab.Elaborazione2NumeroRecordElaborare)
        Assert.Equal(0, elab.Elaborazione2NumeroErrori)
        ' E2 names also end in DatiMetrici, for example
        ' bonifica_E2_Rep1_IncrocioCodFiscaleUnaCorrispondenzaDatiMetrici.csv.
        Dim rep = Function(s As String) Path.Combine(cartella, "bonifica_E2_Rep" & s & "DatiMetrici.csv")
        ' One metric unit for the VAT number: its cadastral unit by identifier.
        Dim rep1 = rep("1_IncrocioCodFiscaleUnaCorrispondenza")
        ' Fields 4–12 hold the VAT number, then the declared foglio 5 and mappale 50 with their
        ' empty parts, then U7's own 5, 50 and 1.
        Assert.Equal({"""01234567890""", """""", """5""", """50""", """""", """""", """5""", """50""", """1"""}, Righe(rep1, "D", "DTIMMSOG").Single().Skip(4).Take(9).ToArray())
        ' Field 6 is the name of the legal-entity holder of that unit in import 2.
        Assert.Equal("""BLU SRL""", Righe(rep1, "D", "CATS").Single()(6))
        ' Two metric units (a dwelling and a garage) for the tax code.
        Dim rep2 = rep("2_IncrocioCodFiscalePiuCorrispondenza")
        Dim r2 = Righe(rep2, "D", "DTIMMSOG").Single()
        Assert.Equal({"PERTINENZA", """0 altre den."""}, r2.Skip(5).Take(2).ToArray())
        ' Flags mix quoted and unquoted values, so each literal keeps the quoting the report
        ' writes.
        Assert.Equal({"""S - VERIFICARE""", "S", "S", """2""", "S", """1"""}, r2.Skip(14).Take(6).ToArray())
        ' There is one DMIMM row each for U8 and U9.
        Assert.Equal(2, Righe(rep2, "D", "DMIMM").Count)
        ' No metric data: inheritance, leases and the units they lead to.
        Dim rep3 = rep("3_IncrocioCodFiscaleNessunaCorrispondenza")
        ' Declaration 5/2 belongs to taxpayer 5, whose tax code has no Pf row, so the match goes
        ' through the inheritance and the two leases.
        Assert.Equal({"S", """1""", "S", "S"}, Righe(rep3, "D", "DTIMMSOG").Single().Skip(15).Take(4).ToArray())
        Assert.Single(Righe(rep3, "D", "SUCCDEF"))
        ' Field 6 is the party's tax code. Only the tenant row carries taxpayer 5's code, while
        ' the landlord row has another one.
        Assert.Single(Righe(rep3, "D", "LOCTSOGG").Where(Function(c) c(6) = """GLLPLA85E45F205V"""))
        ' As in Elaborazione 1, the inheritance leads to the unit on foglio 4, mappale 40.
        Assert.Equal({"""4""", """40"""}, Righe(rep3, "D", "DMIMM").Single().Skip(5).Take(2).ToArray())

        ' A second run on the same instance numbers its checks from the start again.
        elab.Elaborazione2Avvia(False, "", "2", 0, True, False, file)
        ' rep2 is the same path the second run rewrites.
        Assert.Equal(r2(0), Righe(rep2, "D", "DTIMMSOG").Single()(0))
    End Sub

    <Fact>
    Public Sub Elaborazioni_NessunaCategoria_Annullamento()
        Dim cartella = PreparaDati()
        ' A separate base name keeps this run's files apart from the cancelled run's files below.
        Dim file = Path.Combine(cartella, "vuoto.csv")
        ' No category ticked: the filter matches nothing, the five files stay empty.
        Dim elab As New ReportBonificaBancaDatiDenunceTarsu
        ' The no-category string from the form test is passed as the category filter.
        elab.Elaborazione1Avvia("", "", "", False, "'ççççççç'", "2", 0, True, False, "0", file)
        Assert.Equal(0, elab.Elaborazione1NumeroRecordElaborare)
        ' The report file exists even though no record was written to it.
        Assert.Empty(IO.File.ReadAllLines(Path.Combine(cartella, "vuoto_E1_Rep5_NonTrovatoDatiMetrici.csv")))
        elab.Elaborazione2Avvia(False, "'ççççççç'", "2", 0, True, False, file)
        ' The same filter leaves Elaborazione 2 with nothing to process.
        Assert.Equal(0, elab.Elaborazione2NumeroRecordElaborare)

        ' Cancelled at the first record: that record is still written, the rest is skipped.
        file = Path.Combine(cartella, "annullato.csv")
        ' Both handlers stay attached for the rest of the test, and each cancels only its own
        ' elaboration on its first progress event.
        AddHandler elab.AvanzamentoElaborazione1, Sub() elab.Elaborazione1Annulla()
        AddHandler elab.AvanzamentoElaborazione2, Sub() elab.Elaborazione2Annulla()
        ' The filter is empty this time, so records exist and the progress event fires.
        elab.Elaborazione1Avvia("", "", "", False, "", "2", 0, True, False, "0", file)
        Assert.True(elab.Elaborazione1Annullata)
        ' Progress counts the record that was finished before the cancel took effect.
        Assert.Equal(1, elab.Elaborazione1ProgressoCorrente)
        ' The first record processed belongs to Rep2, so Rep2 has one row and Rep3 stays empty.
        Assert.Single(Righe(Path.Combine(cartella, "annullato_E1_Rep2_DenunceSupDatiMetrici.csv"), "D", "DTIMMSOG"))
        Assert.Empty(IO.File.ReadAllLines(Path.Combine(cartella, "annullato_E1_Rep3_DenunceInfDatiMetrici.csv")))
        ' The same instance is reused. The earlier cancel of Elaborazione 1 doesn't stop this run,
        ' which its own handler cancels.
        elab.Elaborazione2Avvia(False, "", "2", 0, True, False, file)
        Assert.True(elab.Elaborazione2Annullata)
        Assert.Equal(1, elab.Elaborazione2ProgressoCorrente)
        ' Elaborazione 2's first record lands in its Rep2 file, which therefore holds a single
        ' row.
        Assert.Single(Righe(Path.Combine(cartella, "annullato_E2_Rep2_IncrocioCodFiscalePiuCorrispondenzaDatiMetrici.csv"), "D", "DTIMMSOG"))
    End Sub

End Class
