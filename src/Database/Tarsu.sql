-- Metric-data database (Dichiarazioni.DBTarsu, product Tarsu).
CREATE TABLE Indirizzo (IDImport INTEGER, fIDStrada INTEGER);
CREATE TABLE DatiNuovi (IDImport INTEGER, SuperficieTotale INTEGER, SuperficieConvenzionale INTEGER, DataInizioValidita VARCHAR(8), DataFineValidita VARCHAR(8), DataCertificazione VARCHAR(8), CodiceStradaComunale VARCHAR(255), DatiNuovi_Id VARCHAR(255), Uiu_Id VARCHAR(255));
CREATE TABLE Provvedimento (IDImport INTEGER, Data VARCHAR(8), Protocollo VARCHAR(255), DatiNuovi_Id VARCHAR(255));
CREATE TABLE CodiceStradaNazionale (IDImport INTEGER, Comune VARCHAR(4), ProgStrada VARCHAR(20), DatiNuovi_Id VARCHAR(255));
CREATE TABLE DatiAtto (IDImport INTEGER, DatiAtto_Id VARCHAR(255), Pf_Id VARCHAR(255), Pnf_Id VARCHAR(255));
CREATE TABLE Repertorio (IDImport INTEGER, Numero VARCHAR(12), Raccolta VARCHAR(12), DatiAtto_Id VARCHAR(255));
CREATE TABLE STRD_StradarioDatiMetrici (IDStrada INTEGER, Specifica VARCHAR(50), Denominazione VARCHAR(255), fIDStradaUnione INTEGER, NumeroSomiglianze INTEGER, SomiglianzeAzzerateUtente VARCHAR(1), StradaPredefinita VARCHAR(1), Sugg_Sez VARCHAR(50), Sugg_Fog VARCHAR(50), Sugg_Num VARCHAR(50), Sugg_Occorrenze INTEGER, CodStradaEnte VARCHAR(50));
-- read by the reports (issue 8)
ALTER TABLE Indirizzo ADD COLUMN Uiu_Id VARCHAR(255);
ALTER TABLE Indirizzo ADD COLUMN Toponimo VARCHAR(50);
ALTER TABLE Indirizzo ADD COLUMN Denom VARCHAR(255);
ALTER TABLE Indirizzo ADD COLUMN Civico VARCHAR(20);
CREATE TABLE Identificativo (IDImport INTEGER, Uiu_Id VARCHAR(255), SezUrb VARCHAR(10), Foglio VARCHAR(10), Numero VARCHAR(10), Denominatore VARCHAR(10), Sub VARCHAR(10));
CREATE TABLE Uiu (IDImport INTEGER, Uiu_Id VARCHAR(255), Categoria VARCHAR(10), Superficie VARCHAR(20));
CREATE TABLE Soggetti (IDImport INTEGER, Soggetti_Id VARCHAR(255), Uiu_Id VARCHAR(255));
CREATE TABLE Pf (IDImport INTEGER, Pf_Id VARCHAR(255), Soggetti_Id VARCHAR(255), CF VARCHAR(16), Cognome VARCHAR(100), Nome VARCHAR(100), Sesso INTEGER, DataNascita DATE, Comune VARCHAR(4));
CREATE TABLE Pnf (IDImport INTEGER, Pnf_Id VARCHAR(255), Soggetti_Id VARCHAR(255), CF VARCHAR(11), Denominazione VARCHAR(255), Sede VARCHAR(4));
CREATE TABLE Comuni (codice_catastale VARCHAR(4), comune VARCHAR(100), provincia VARCHAR(2));
