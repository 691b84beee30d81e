-- Catasto database (Dichiarazioni.DBCatasto, product Catasto).

-- read by the explorer (issue 7)
CREATE TABLE CAT_ImportParametri (IDImport INTEGER, DataSelezione DATETIME, DataElaborazione DATETIME);
CREATE TABLE CAT_FabbricatiIdentificativi (fIDImport INTEGER, IdentificativoImmobile INTEGER, SezioneUrbana VARCHAR(3), Foglio VARCHAR(4), Numero VARCHAR(5), Subalterno VARCHAR(4));
CREATE TABLE CAT_FabbricatiDati (fIDImport INTEGER, IdentificativoImmobile INTEGER, Categoria VARCHAR(3), Classe VARCHAR(2), Consistenza VARCHAR(7), Superficie VARCHAR(5), RenditaLire VARCHAR(15), RenditaEuro VARCHAR(18), Annotazione VARCHAR(200));
CREATE TABLE CAT_FabbricatiIndirizzi (fIDImport INTEGER, IdentificativoImmobile INTEGER, Toponimo INTEGER, Indirizzo VARCHAR(50), Civico1 VARCHAR(6));
CREATE TABLE CAT_Toponimi (CodToponimo INTEGER, DescrizioneToponimo VARCHAR(50));
CREATE TABLE CAT_Titolarita (fIDImport INTEGER, IdentificativoImmobile INTEGER, IdentificativoSoggetto INTEGER);
CREATE TABLE CAT_SoggettiPF (fIDImport INTEGER, IdentificativoSoggetto INTEGER, CodiceFiscale VARCHAR(16));
CREATE TABLE CAT_SoggettiPG (fIDImport INTEGER, IdentificativoSoggetto INTEGER, CodiceFiscale VARCHAR(11));
