-- Schema der Hilfsdatenbank QTMTMP10.accdb (SQLite-Datei) im Programmordner: die Jobs brauchen
-- hier keine Tabelle, die Datei muss nur bestehen.
-- Anlegen: sqlite3 QTMTMP10.accdb < QTMTMP10.sql
PRAGMA user_version = 1;
