-- Catasto database (Dichiarazioni.DBCatasto, product Catasto).
CREATE TABLE CAT_ImportParametri (IDImport INTEGER PRIMARY KEY, TipologiaEstrazione VARCHAR(50), DataSelezione DATE, DataElaborazione DATE, NumeroRecord INTEGER, ComuneRichiesta VARCHAR(100), DataRichiesta VARCHAR(20), DateRegistrazione VARCHAR(50));
CREATE TABLE CAT_FabbricatiCategorie (ID VARCHAR(3) PRIMARY KEY, Descrizione VARCHAR(255));
CREATE TABLE CAT_FabbricatiIdentificativi (fIDImport INTEGER, IdentificativoImmobile INTEGER, SezioneUrbana VARCHAR(3), Foglio VARCHAR(4), Numero VARCHAR(5), Subalterno VARCHAR(4));
CREATE TABLE CAT_FabbricatiDati (fIDImport INTEGER, IdentificativoImmobile INTEGER, Categoria VARCHAR(3), Classe VARCHAR(2), Consistenza VARCHAR(7), Superficie VARCHAR(5), RenditaLire VARCHAR(15), RenditaEuro VARCHAR(15), Annotazione VARCHAR(200));
CREATE TABLE CAT_FabbricatiIndirizzi (fIDImport INTEGER, IdentificativoImmobile INTEGER, Toponimo INTEGER, Indirizzo VARCHAR(50), Civico1 VARCHAR(6));
CREATE TABLE CAT_Toponimi (CodToponimo INTEGER PRIMARY KEY, DescrizioneToponimo VARCHAR(50));
CREATE TABLE CAT_Titolarita (fIDImport INTEGER, IdentificativoSoggetto INTEGER, IdentificativoImmobile INTEGER, CodiceDiritto VARCHAR(3), QuotaNumeratore REAL, QuotaDenominatore REAL, DataRegistrazioneAtti1 DATE, NumeroNota1 VARCHAR(6));
CREATE TABLE CAT_DirittiTipi (CodDiritto VARCHAR(3) PRIMARY KEY, DescrizioneDirittto VARCHAR(100));
CREATE TABLE CAT_SoggettiPF (fIDImport INTEGER, IdentificativoSoggetto INTEGER, Cognome VARCHAR(50), Nome VARCHAR(50), DataNascita DATE, CodiceFiscale VARCHAR(16), IDSoggettoPF INTEGER);
CREATE TABLE CAT_SoggettiPG (fIDImport INTEGER, IdentificativoSoggetto INTEGER, Denominazione VARCHAR(150), CodiceFiscale VARCHAR(11), IDSoggettoPG INTEGER);
INSERT INTO CAT_FabbricatiCategorie (ID, Descrizione) VALUES
('A', 'Abitazioni e assimilabili'), ('A01', 'Abitazioni di tipo signorile'), ('A02', 'Abitazioni di tipo civile'), ('A03', 'Abitazioni di tipo economico'),
('A04', 'Abitazioni di tipo popolare'), ('A05', 'Abitazioni di tipo ultrapopolare'), ('A06', 'Abitazioni di tipo rurale'), ('A07', 'Abitazioni in villini'),
('A08', 'Abitazioni in ville'), ('A09', 'Castelli, palazzi di pregio artistico o storico'), ('A10', 'Uffici e studi privati'), ('A11', 'Abitazioni ed alloggi tipici dei luoghi'),
('B', 'Unità per uso di alloggi collettivi'), ('B01', 'Collegi, convitti, ricoveri, conventi, caserme'), ('B02', 'Case di cura ed ospedali senza fine di lucro'), ('B03', 'Prigioni e riformatori'),
('B04', 'Uffici pubblici'), ('B05', 'Scuole e laboratori scientifici'), ('B06', 'Biblioteche, pinacoteche, musei, gallerie, accademie'), ('B07', 'Cappelle ed oratori'),
('B08', 'Magazzini sotterranei per depositi di derrate'), ('C', 'Unità a destinazione ordinaria commerciale e varia'), ('C01', 'Negozi e botteghe'), ('C02', 'Magazzini e locali di deposito'),
('C03', 'Laboratori per arti e mestieri'), ('C04', 'Fabbricati e locali per esercizi sportivi senza fine di lucro'), ('C05', 'Stabilimenti balneari e di acque curative senza fine di lucro'), ('C06', 'Stalle, scuderie, rimesse, autorimesse'),
('C07', 'Tettoie chiuse od aperte'), ('D', 'Immobili a destinazione speciale'), ('D01', 'Opifici'), ('D02', 'Alberghi e pensioni'),
('D03', 'Teatri, cinematografi, sale per concerti e spettacoli'), ('D04', 'Case di cura ed ospedali con fine di lucro'), ('D05', 'Istituti di credito, cambio e assicurazione'), ('D06', 'Fabbricati e locali per esercizi sportivi con fine di lucro'),
('D07', 'Fabbricati per attività industriali'), ('D08', 'Fabbricati per attività commerciali'), ('D09', 'Edifici galleggianti o sospesi, ponti privati a pedaggio'), ('D10', 'Fabbricati per funzioni produttive agricole'),
('E', 'Immobili a destinazione particolare'), ('E01', 'Stazioni per servizi di trasporto'), ('E02', 'Ponti comunali e provinciali soggetti a pedaggio'), ('E03', 'Costruzioni per speciali esigenze pubbliche'),
('E04', 'Recinti chiusi per speciali esigenze pubbliche'), ('E05', 'Fabbricati costituenti fortificazioni'), ('E06', 'Fari, semafori, torri per orologio comunale'), ('E07', 'Fabbricati destinati all''esercizio pubblico dei culti'),
('E08', 'Fabbricati e costruzioni nei cimiteri'), ('E09', 'Edifici a destinazione particolare non compresi nelle categorie precedenti'), ('F', 'Entità urbane'), ('F01', 'Area urbana'),
('F02', 'Unità collabenti'), ('F03', 'Unità in corso di costruzione'), ('F04', 'Unità in corso di definizione'), ('F05', 'Lastrico solare');
CREATE TABLE ENT_ICIDichiarazioni (AnnoDichiarazione INTEGER, NumeroDichiarazione INTEGER, CodiceContribuenteICI INTEGER);
CREATE TABLE ENT_ICIAnagraficheContribuenti (AnnoDichiarazione INTEGER, NumeroDichiarazione INTEGER, CodiceContribuenteICI INTEGER, CodiceFiscale VARCHAR(16), PartitaIVA VARCHAR(11), Cognome VARCHAR(100), Nome VARCHAR(100), RagioneSociale VARCHAR(255));
CREATE TABLE ENT_ICIOggetti (AnnoDichiarazione INTEGER, NumeroDichiarazione INTEGER, CodiceOggetto INTEGER, AbitazionePrincipale VARCHAR(1), SezioneCatastale VARCHAR(3), FoglioCatastale VARCHAR(4), Mappale VARCHAR(5), Subalterno VARCHAR(4), DenominazioneVia VARCHAR(255), NumeroCivico VARCHAR(10));
