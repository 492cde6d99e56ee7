-- Schema of the connector's own database DB\WConnect.mdb (received invoices), made as an SQLite
-- file by ./run and by the tests and read through stubs/JetOleDb.
CREATE TABLE WEB_INVOICEIN (
  F_WebSerial INTEGER PRIMARY KEY,
  F_SerialID INTEGER,
  F_Denominazione VARCHAR(255),
  F_PIVA VARCHAR(30),
  F_CodiceFiscale VARCHAR(30),
  F_NroFattura VARCHAR(30),
  F_DataFattura VARCHAR(30),
  F_ImportoFattura VARCHAR(30),
  F_TipoDocumento VARCHAR(50),
  F_Inserted DATETIME
);
