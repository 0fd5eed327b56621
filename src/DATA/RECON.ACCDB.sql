-- RECON.ACCDB: text database, empty (DATA/RTEXTS.XML holds the texts).
-- The build makes the database from this file (src/MakeDatabases.py); the tables are the program's own Jet DDL
-- (GetAccessTableCols, GetAccessTableIdxCols) as stubs/OleDb.vb translates it for SQLite.
CREATE TABLE TEXTS (IDX1 text(4) COLLATE NOCASE NOT NULL, LANG0 text(255) COLLATE NOCASE, LANG1 text(255) COLLATE NOCASE, LANG2 text(255) COLLATE NOCASE, LANG3 text(255) COLLATE NOCASE, LANG4 text(255) COLLATE NOCASE);
CREATE UNIQUE INDEX [TEXTS_LINE_ID] ON TEXTS (IDX1);
