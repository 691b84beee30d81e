-- Docfa database (Dichiarazioni.DBDocfa, product Docfa).

-- read by TARSUGestionale cross-check (frmSincronizzaDati, AggiornaSincronizzazione/DatiSincronizzati; Sincronizzazione by frmMain before it)
CREATE TABLE DatiGenerali (fIDImport INTEGER);
CREATE TABLE DocfaIndicizzazione (Sezione VARCHAR(10), Foglio VARCHAR(10), Numero VARCHAR(10), Subalterno VARCHAR(10), IntestatariCF VARCHAR(255));
CREATE TABLE Sincronizzazione (Stato INTEGER);
INSERT INTO Sincronizzazione (Stato) VALUES (1);
-- needed by frmRiepilogoFlussi (Docfa.OttieniRiepilogoFlussi)
CREATE TABLE ImportDocfa (IDImport INTEGER, PeriodoRiferimento VARCHAR(20), CodiceCatastale VARCHAR(4), DataEstrazione VARCHAR(20), NumeroUiuEstratte INTEGER, NumeroUiuDatiMetrici INTEGER, NumeroUiuSchedePlanimetriche INTEGER, NumeroRecordFileDM INTEGER, NumeroRecordFileSC INTEGER, NumeroFileArchivioPL INTEGER, fIDTipoImport INTEGER);
CREATE TABLE TipoImport (IDTipoImport INTEGER, DescrizioneTipoImport VARCHAR(100));
