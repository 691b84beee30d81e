-- Docfa database (Dichiarazioni.DBDocfa, product Docfa).
-- read by the reports (issue 8)
CREATE TABLE DocfaIndicizzazione (fIDImportIDDocfa VARCHAR(50), Sezione VARCHAR(3), Foglio VARCHAR(4), Numero VARCHAR(5), Denominatore VARCHAR(4), Subalterno VARCHAR(4), Indirizzo VARCHAR(255), Civico VARCHAR(10), TipoOperazione VARCHAR(1), Categoria VARCHAR(3), SuperficieCatastale VARCHAR(10), PeriodoRiferimento VARCHAR(10), ProtocolloDOCFA VARCHAR(20), IntestatariCF VARCHAR(255));
CREATE TABLE TipoVariazione (CodiceVariazione VARCHAR(1), DescrizioneVariazione VARCHAR(100));
CREATE TABLE Intestati (fIDImportIDDocfa VARCHAR(50), CodiceFiscale VARCHAR(16), Denominazione VARCHAR(255));
