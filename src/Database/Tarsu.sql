-- Metric-data database (Dichiarazioni.DBTarsu, product Tarsu).
CREATE TABLE Indirizzo (IDImport INTEGER, fIDStrada INTEGER);
CREATE TABLE DatiNuovi (IDImport INTEGER, SuperficieTotale INTEGER, SuperficieConvenzionale INTEGER, DataInizioValidita VARCHAR(8), DataFineValidita VARCHAR(8), DataCertificazione VARCHAR(8), CodiceStradaComunale VARCHAR(255), DatiNuovi_Id VARCHAR(255), Uiu_Id VARCHAR(255));
CREATE TABLE Provvedimento (IDImport INTEGER, Data VARCHAR(8), Protocollo VARCHAR(255), DatiNuovi_Id VARCHAR(255));
CREATE TABLE CodiceStradaNazionale (IDImport INTEGER, Comune VARCHAR(4), ProgStrada VARCHAR(20), DatiNuovi_Id VARCHAR(255));
CREATE TABLE DatiAtto (IDImport INTEGER, DatiAtto_Id VARCHAR(255), Pf_Id VARCHAR(255), Pnf_Id VARCHAR(255));
CREATE TABLE Repertorio (IDImport INTEGER, Numero VARCHAR(12), Raccolta VARCHAR(12), DatiAtto_Id VARCHAR(255));
CREATE TABLE STRD_StradarioDatiMetrici (IDStrada INTEGER, Specifica VARCHAR(50), Denominazione VARCHAR(255), fIDStradaUnione INTEGER, NumeroSomiglianze INTEGER, SomiglianzeAzzerateUtente VARCHAR(1), StradaPredefinita VARCHAR(1), Sugg_Sez VARCHAR(50), Sugg_Fog VARCHAR(50), Sugg_Num VARCHAR(50), Sugg_Occorrenze INTEGER, CodStradaEnte VARCHAR(50));

-- read by TARSUGestionale cross-check (frmSincronizzaDati, AggiornaSincronizzazione/DatiSincronizzati)
CREATE TABLE Uiu (IDImport INTEGER);
CREATE TABLE Identificativo (SezUrb VARCHAR(10), Foglio VARCHAR(10), Numero VARCHAR(10), Sub VARCHAR(10));
CREATE TABLE Pf (IdSog INTEGER, CF VARCHAR(16));
CREATE TABLE Pnf (IdSog INTEGER, CF VARCHAR(16));
-- needed by frmRiepilogoFlussi (Tarsu.OttieniRiepilogoFlussi)
CREATE TABLE DatiRichiesta (IDImport INTEGER, DataIniziale VARCHAR(10), N_File INTEGER, N_File_Tot INTEGER);
CREATE TABLE DatiOut (IDImport INTEGER, Comune VARCHAR(4));
CREATE TABLE Comuni (comune VARCHAR(100), provincia VARCHAR(2), cap VARCHAR(5), codice_catastale VARCHAR(4));
