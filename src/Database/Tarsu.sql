-- Metric-data database (Dichiarazioni.DBTarsu, product Tarsu).
CREATE TABLE Indirizzo (IDImport INTEGER, fIDStrada INTEGER);
CREATE TABLE DatiNuovi (IDImport INTEGER, SuperficieTotale INTEGER, SuperficieConvenzionale INTEGER, DataInizioValidita VARCHAR(8), DataFineValidita VARCHAR(8), DataCertificazione VARCHAR(8), CodiceStradaComunale VARCHAR(255), DatiNuovi_Id VARCHAR(255), Uiu_Id VARCHAR(255));
CREATE TABLE Provvedimento (IDImport INTEGER, Data VARCHAR(8), Protocollo VARCHAR(255), DatiNuovi_Id VARCHAR(255));
CREATE TABLE CodiceStradaNazionale (IDImport INTEGER, Comune VARCHAR(4), ProgStrada VARCHAR(20), DatiNuovi_Id VARCHAR(255));
CREATE TABLE DatiAtto (IDImport INTEGER, DatiAtto_Id VARCHAR(255), Pf_Id VARCHAR(255), Pnf_Id VARCHAR(255));
CREATE TABLE Repertorio (IDImport INTEGER, Numero VARCHAR(12), Raccolta VARCHAR(12), DatiAtto_Id VARCHAR(255));
CREATE TABLE STRD_StradarioDatiMetrici (IDStrada INTEGER, Specifica VARCHAR(50), Denominazione VARCHAR(255), fIDStradaUnione INTEGER, NumeroSomiglianze INTEGER, SomiglianzeAzzerateUtente VARCHAR(1), StradaPredefinita VARCHAR(1), Sugg_Sez VARCHAR(50), Sugg_Fog VARCHAR(50), Sugg_Num VARCHAR(50), Sugg_Occorrenze INTEGER, CodStradaEnte VARCHAR(50));
