-- Main database (Dichiarazioni.DB). DatabaseInfo and WriteTest are created by AggiornamentiVersione.
CREATE TABLE Utenti (Username VARCHAR(50) PRIMARY KEY, Password VARCHAR(50));
INSERT INTO Utenti (Username, Password) VALUES ('admin', 'admin');

CREATE TABLE ENT_TARSUOggetti (CodiceStradario VARCHAR(50));
