-- Docfa database (Dichiarazioni.DBDocfa, product Docfa).

-- read by the explorer (issue 7)
CREATE TABLE DocfaIndicizzazione (fIDImport INTEGER, fIDImportIDDocfa VARCHAR(50), IDUnitaImmobiliari INTEGER, FMD VARCHAR(1), Sezione VARCHAR(3), Foglio VARCHAR(4), Numero VARCHAR(5), Denominatore INTEGER, Subalterno VARCHAR(4), TipoOperazione VARCHAR(1), Planimetria VARCHAR(50), PeriodoRiferimento VARCHAR(10), fIDDocfa VARCHAR(50), AnnoCostruzione INTEGER, AnnoRistrutturazione INTEGER, Categoria VARCHAR(3), Piano VARCHAR(50), Classe VARCHAR(2), SuperficieCatastale DOUBLE, Rendita DOUBLE, SupTotMod2NB DOUBLE, SupLordaA DOUBLE, SupNettaA DOUBLE, SupNettaMagg80 DOUBLE, AccIndBC DOUBLE, DipEsclusiveDE DOUBLE, PertinenzeEsclusiveFH DOUBLE, Altezza DOUBLE, AreeScoperte DOUBLE, Indirizzo VARCHAR(255), Civico VARCHAR(50), DataRealizzazione DATETIME, DichiaranteCognome VARCHAR(255), DichiaranteNome VARCHAR(255), IntestatariCF VARCHAR(255), IntestatariDenominazione VARCHAR(255), fIDFMDImmobile INTEGER);
CREATE TABLE TipoVariazione (CodiceVariazione VARCHAR(1), DescrizioneVariazione VARCHAR(50));
CREATE TABLE DatiGenerali (fIDImport INTEGER);
