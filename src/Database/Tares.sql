-- Main database (Dichiarazioni.DB). DatabaseInfo and WriteTest are created by AggiornamentiVersione.
CREATE TABLE Utenti (Username VARCHAR(50) PRIMARY KEY, Password VARCHAR(50));
INSERT INTO Utenti (Username, Password) VALUES ('admin', 'admin');

CREATE TABLE ENT_TARSUOggetti (CodiceStradario VARCHAR(50));

-- read by the reports (issue 8)
CREATE TABLE ENT_TARSUDenunce (AnnoDenuncia INTEGER, NumeroDenuncia INTEGER, CodiceContribuenteTARSU INTEGER, CodiceOggetto INTEGER, DataDenuncia DATE, DataVariazioneDenuncia DATE, DataFineDenuncia DATE, SuperficieDichiarata REAL);
CREATE TABLE ENT_TARSUAnagraficheContribuenti (CodiceContribuente INTEGER, CodiceFiscale VARCHAR(16), PartitaIVA VARCHAR(11), Cognome VARCHAR(100), Nome VARCHAR(100), RagioneSociale VARCHAR(255), DescrizioneVia VARCHAR(255), NumeroCivico VARCHAR(10));
ALTER TABLE ENT_TARSUOggetti ADD COLUMN AnnoDichiarazione INTEGER;
ALTER TABLE ENT_TARSUOggetti ADD COLUMN NumeroDichiarazione INTEGER;
ALTER TABLE ENT_TARSUOggetti ADD COLUMN CodiceContribuente INTEGER;
ALTER TABLE ENT_TARSUOggetti ADD COLUMN CodiceOggetto INTEGER;
ALTER TABLE ENT_TARSUOggetti ADD COLUMN DataDichiarazione DATE;
ALTER TABLE ENT_TARSUOggetti ADD COLUMN DescrizioneVia VARCHAR(255);
ALTER TABLE ENT_TARSUOggetti ADD COLUMN NumeroCivico VARCHAR(10);
ALTER TABLE ENT_TARSUOggetti ADD COLUMN SezioneCatastale VARCHAR(10);
ALTER TABLE ENT_TARSUOggetti ADD COLUMN FoglioCatastale VARCHAR(10);
ALTER TABLE ENT_TARSUOggetti ADD COLUMN NumeroMappaleCatastale VARCHAR(10);
ALTER TABLE ENT_TARSUOggetti ADD COLUMN SubalternoCatastale VARCHAR(10);
ALTER TABLE ENT_TARSUOggetti ADD COLUMN CodiceCategoriaCatastale VARCHAR(3);
ALTER TABLE ENT_TARSUOggetti ADD COLUMN RenditaCatastale REAL;
ALTER TABLE ENT_TARSUOggetti ADD COLUMN SuperficeCatastale REAL;
