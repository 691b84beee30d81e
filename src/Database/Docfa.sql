-- Docfa database (Dichiarazioni.DBDocfa, product Docfa).
CREATE TABLE DocfaIndicizzazione (fIDImportIDDocfa VARCHAR(50), Sezione VARCHAR(3), Foglio VARCHAR(4), Numero VARCHAR(5), Denominatore VARCHAR(4), Subalterno VARCHAR(4), Indirizzo VARCHAR(255), Civico VARCHAR(10), TipoOperazione VARCHAR(1), Categoria VARCHAR(3), SuperficieCatastale VARCHAR(10), PeriodoRiferimento VARCHAR(10), ProtocolloDOCFA VARCHAR(20), IntestatariCF VARCHAR(255));
CREATE TABLE TipoVariazione (CodiceVariazione VARCHAR(1), DescrizioneVariazione VARCHAR(100));
CREATE TABLE Intestati (fIDImportIDDocfa VARCHAR(50), CodiceFiscale VARCHAR(16), Denominazione VARCHAR(255));
CREATE TABLE DatiGenerali (fIDImport INTEGER);
CREATE TABLE Sincronizzazione (Stato INTEGER);
INSERT INTO Sincronizzazione (Stato) VALUES (1);
CREATE TABLE ImportDocfa (IDImport INTEGER, PeriodoRiferimento VARCHAR(20), CodiceCatastale VARCHAR(4), DataEstrazione VARCHAR(20), NumeroUiuEstratte INTEGER, NumeroUiuDatiMetrici INTEGER, NumeroUiuSchedePlanimetriche INTEGER, NumeroRecordFileDM INTEGER, NumeroRecordFileSC INTEGER, NumeroFileArchivioPL INTEGER, fIDTipoImport INTEGER);
CREATE TABLE TipoImport (IDTipoImport INTEGER, DescrizioneTipoImport VARCHAR(100));
