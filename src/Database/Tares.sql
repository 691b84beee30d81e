-- Main database (Dichiarazioni.DB). DatabaseInfo and WriteTest are created by AggiornamentiVersione.
CREATE TABLE Utenti (Username VARCHAR(50) PRIMARY KEY, Password VARCHAR(50));
INSERT INTO Utenti (Username, Password) VALUES ('admin', 'admin');

CREATE TABLE ENT_TARSUOggetti (CodiceStradario VARCHAR(50), CodiceOggetto INTEGER, CodiceContribuente INTEGER, NumeroDichiarazione INTEGER, AnnoDichiarazione INTEGER, DescrizioneVia VARCHAR(255), NumeroCivico INTEGER, Esponente VARCHAR(10), SezioneCatastale VARCHAR(10), FoglioCatastale VARCHAR(10), NumeroMappaleCatastale VARCHAR(10), SubalternoCatastale VARCHAR(10), SuperficeCatastale DOUBLE, IncrociaCatasto VARCHAR(1), IncrociaDocfa VARCHAR(1), IncrociaDatiMetrici VARCHAR(1));

-- read by the explorer (issue 7)
CREATE TABLE ENT_TARSUAnagraficheContribuenti (CodiceContribuente INTEGER, CodiceFiscale VARCHAR(16), PartitaIVA VARCHAR(11), RagioneSociale VARCHAR(255), Cognome VARCHAR(255), Nome VARCHAR(255), DataNascita DATETIME, ComuneISTATNascita VARCHAR(6), DescrizioneVia VARCHAR(255), NumeroCivico INTEGER, Esponente VARCHAR(10), ComuneIstat VARCHAR(6), Provincia VARCHAR(2), IncrociaCatasto VARCHAR(1), IncrociaDocfa VARCHAR(1), IncrociaDatiMetrici VARCHAR(1));
CREATE TABLE ENT_TARSUDenunce (CodiceContribuenteTARSU INTEGER, CodiceOggetto INTEGER, AnnoDenuncia INTEGER, NumeroDenuncia INTEGER, DataDenuncia DATETIME, DataFineDenuncia DATETIME, SuperficieDichiarata DOUBLE);
CREATE TABLE comuni (codice_istat VARCHAR(6), comune VARCHAR(255));
CREATE TABLE Sincronizzazione (TarsuNumeroRecord INTEGER, DocfaNumeroRecord INTEGER, CatastoNumeroRecord INTEGER);
INSERT INTO Sincronizzazione (TarsuNumeroRecord, DocfaNumeroRecord, CatastoNumeroRecord) VALUES (0, 0, 0);
