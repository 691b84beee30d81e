-- Metric-data database (Dichiarazioni.DBTarsu, product Tarsu).
CREATE TABLE Indirizzo (IDImport INTEGER, fIDStrada INTEGER, Uiu_Id VARCHAR(255), Toponimo VARCHAR(50), Denom VARCHAR(255), Civico VARCHAR(20), Localita VARCHAR(255));
CREATE TABLE DatiNuovi (IDImport INTEGER, SuperficieTotale INTEGER, SuperficieConvenzionale INTEGER, DataInizioValidita VARCHAR(8), DataFineValidita VARCHAR(8), DataCertificazione VARCHAR(8), CodiceStradaComunale VARCHAR(255), DatiNuovi_Id VARCHAR(255), Uiu_Id VARCHAR(255));
CREATE TABLE Provvedimento (IDImport INTEGER, Data VARCHAR(8), Protocollo VARCHAR(255), DatiNuovi_Id VARCHAR(255));
CREATE TABLE CodiceStradaNazionale (IDImport INTEGER, Comune VARCHAR(4), ProgStrada VARCHAR(20), DatiNuovi_Id VARCHAR(255));
CREATE TABLE DatiAtto (IDImport INTEGER, DatiAtto_Id VARCHAR(255), Pf_Id VARCHAR(255), Pnf_Id VARCHAR(255));
CREATE TABLE Repertorio (IDImport INTEGER, Numero VARCHAR(12), Raccolta VARCHAR(12), DatiAtto_Id VARCHAR(255));
CREATE TABLE STRD_StradarioDatiMetrici (IDStrada INTEGER, Specifica VARCHAR(50), Denominazione VARCHAR(255), fIDStradaUnione INTEGER, NumeroSomiglianze INTEGER, SomiglianzeAzzerateUtente VARCHAR(1), StradaPredefinita VARCHAR(1), Sugg_Sez VARCHAR(50), Sugg_Fog VARCHAR(50), Sugg_Num VARCHAR(50), Sugg_Occorrenze INTEGER, CodStradaEnte VARCHAR(50));

-- read by the explorer (issue 7)
CREATE TABLE Uiu (IDImport INTEGER, Uiu_Id VARCHAR(255), Categoria VARCHAR(3), Superficie DOUBLE);
CREATE TABLE Identificativo (IDImport INTEGER, Uiu_Id VARCHAR(255), SezUrb VARCHAR(3), Foglio VARCHAR(4), Numero VARCHAR(5), Denominatore VARCHAR(4), Sub VARCHAR(4));
CREATE TABLE Ubicazione (IDImport INTEGER, Uiu_Id VARCHAR(255), Piano VARCHAR(20), Interno VARCHAR(20), Scala VARCHAR(20));
CREATE TABLE DatiMetrici (IDImport INTEGER, Uiu_Id VARCHAR(255), Ambiente VARCHAR(1), SuperficieA DOUBLE);
CREATE TABLE Soggetti (IDImport INTEGER, Uiu_Id VARCHAR(255), Soggetti_Id VARCHAR(255));
CREATE TABLE Pf (IDImport INTEGER, Soggetti_Id VARCHAR(255), CF VARCHAR(16));
CREATE TABLE Pnf (IDImport INTEGER, Soggetti_Id VARCHAR(255), CF VARCHAR(16));
CREATE TABLE TipCategorieFabbricati (ID VARCHAR(3), Descrizione VARCHAR(255));
