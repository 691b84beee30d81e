-- Catasto database (Dichiarazioni.DBCatasto, product Catasto).

-- read by TARSUGestionale cross-check (frmSincronizzaDati, AggiornaSincronizzazione/DatiSincronizzati)
CREATE TABLE CAT_Titolarita (fIDImport INTEGER);
CREATE TABLE CAT_FabbricatiIdentificativi (SezioneUrbana VARCHAR(10), Foglio VARCHAR(10), Numero VARCHAR(10), Subalterno VARCHAR(10));
CREATE TABLE CAT_SoggettiPF (IDSoggettoPF INTEGER, CodiceFiscale VARCHAR(16));
CREATE TABLE CAT_SoggettiPG (IDSoggettoPG INTEGER, CodiceFiscale VARCHAR(16));
-- needed by frmRiepilogoFlussi (Catasto.RicercaRiepilogoFlussi)
CREATE TABLE CAT_ImportParametri (IDImport INTEGER, ComuneRichiesta VARCHAR(100), DataRichiesta VARCHAR(20), DataElaborazione VARCHAR(20), TipologiaEstrazione VARCHAR(50), DateRegistrazione VARCHAR(50), NumeroRecord INTEGER);
