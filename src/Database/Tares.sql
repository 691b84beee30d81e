-- Main database (Dichiarazioni.DB). DatabaseInfo and WriteTest are created by AggiornamentiVersione.
CREATE TABLE Utenti (Username VARCHAR(50) PRIMARY KEY, Password VARCHAR(50));
INSERT INTO Utenti (Username, Password) VALUES ('admin', 'admin');

-- Waste-tax register (TARSUGestionale imports, frmRiepilogoFlussi, frmSincronizzaDati)
CREATE TABLE ENT_TARSUDenunce (AnnoDenuncia INTEGER, NumeroDenuncia INTEGER, CodiceContribuenteTARSU INTEGER, DataDenuncia DATE, DataVariazioneDenuncia DATE, DataFineDenuncia DATE, DescrizioneVecchiaVariazioneCessazione VARCHAR(255), CodiceOggetto INTEGER, SuperficieDichiarata DOUBLE, SuperficieAccertata DOUBLE, AttivitaEconomica VARCHAR(50), DescrizioneAttivita VARCHAR(255), NumeroOccupanti INTEGER, TipoEsenzioneRiduzione VARCHAR(50), DescrizioneEsenzioneRiduzione VARCHAR(255));
CREATE TABLE ENT_TARSUOggetti (AnnoDichiarazione INTEGER, NumeroDichiarazione INTEGER, DataDichiarazione DATE, CodiceContribuente INTEGER, CodiceOggetto INTEGER, DescrizioneVia VARCHAR(255), NumeroCivico INTEGER, Esponente VARCHAR(50), PartitaCatastale VARCHAR(50), SezioneCatastale VARCHAR(10), FoglioCatastale VARCHAR(10), NumeroMappaleCatastale VARCHAR(10), SubalternoCatastale VARCHAR(10), CodiceCategoriaCatastale VARCHAR(10), ClasseCatastale VARCHAR(10), NumProtocolloADT VARCHAR(50), AnnoProtocolloADT INTEGER, RenditaCatastale DOUBLE, SuperficeCatastale DOUBLE, CodiceStradario VARCHAR(50), IncrociaCatasto VARCHAR(1), IncrociaDocfa VARCHAR(1), IncrociaDatiMetrici VARCHAR(1));
CREATE TABLE ENT_TARSUAnagraficheContribuenti (CodiceContribuente INTEGER UNIQUE, Cognome VARCHAR(255), Nome VARCHAR(255), RagioneSociale VARCHAR(255), Sesso VARCHAR(1), CodiceFiscale VARCHAR(16), PartitaIVA VARCHAR(11), DataNascita DATE, ComuneISTATNascita INTEGER, DescrizioneVia VARCHAR(255), NumeroCivico INTEGER, Esponente VARCHAR(50), ComuneIstat INTEGER, CAP VARCHAR(5), Provincia VARCHAR(2), IncrociaCatasto VARCHAR(1), IncrociaDocfa VARCHAR(1), IncrociaDatiMetrici VARCHAR(1));
CREATE TABLE ENT_TARSUTipiEsenzione (TipoEsenzioneRiduzione VARCHAR(50), DescrizioneEsenzioneRiduzione VARCHAR(255));
CREATE TABLE comuni (codice_istat VARCHAR(6), comune VARCHAR(100), provincia VARCHAR(2), codice_catastale VARCHAR(4), cap VARCHAR(5));
INSERT INTO comuni (codice_istat, comune, provincia, codice_catastale, cap) VALUES ('015146', 'MILANO', 'MI', 'F205', '20100');
INSERT INTO comuni (codice_istat, comune, provincia, codice_catastale, cap) VALUES ('001272', 'TORINO', 'TO', 'L219', '10100');
INSERT INTO comuni (codice_istat, comune, provincia, codice_catastale, cap) VALUES ('058091', 'ROMA', 'RM', 'H501', '00100');
CREATE TABLE Sincronizzazione (TarsuNumeroRecord INTEGER, DocfaNumeroRecord INTEGER, CatastoNumeroRecord INTEGER);
INSERT INTO Sincronizzazione (TarsuNumeroRecord, DocfaNumeroRecord, CatastoNumeroRecord) VALUES (0, 0, 0);
