-- Stand-in for the Primo database: only the tables and columns that the parts use.
-- ./run creates .run/DB/Primo.mdb from it as an SQLite file, read through stubs/JetOleDb.
-- Types as Access/SQL Server name them; dates as ISO text 'YYYY-MM-DD HH:MM:SS'; BIT as 0/1.
-- Company tables carry the company prefix START. Every INSERT names its columns.

CREATE TABLE ANA_AZIENDE (
  AZCODAZI VARCHAR(10) PRIMARY KEY,
  AZRAGAZI VARCHAR(80)
);
CREATE TABLE COM_UNICA (
  CUCODAZI VARCHAR(10)
);

INSERT INTO ANA_AZIENDE (AZCODAZI, AZRAGAZI) VALUES ('START', 'Studio Start');
INSERT INTO COM_UNICA (CUCODAZI) VALUES ('START');
