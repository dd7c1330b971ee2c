-- Sample x.isynet database for the SQL Server stand-in (stubs/IsynetServer), loaded into MariaDB.
-- Anna Schröder is there twice with the same birth date, so one booking can match two patients.
CREATE DATABASE IF NOT EXISTS isynet CHARACTER SET utf8mb4;
USE isynet;
DROP TABLE IF EXISTS patient;
CREATE TABLE patient (
  PublicNummer INT PRIMARY KEY,
  Vorname VARCHAR(60) NOT NULL,
  name VARCHAR(60) NOT NULL,
  geburtsdatum DATE
);
INSERT INTO patient VALUES
  (1001, 'Karl', 'Meier', '1990-02-01'),
  (1002, 'Eva', 'Huber', '1960-12-31'),
  (1003, 'Anna', 'Schröder', '1975-11-07'),
  (1004, 'Anna', 'Schröder', '1975-11-07'),
  (1005, 'Jürgen', 'Müller', '1980-03-05');

-- The login the program uses (Konfiguration: Datenbankverbindung x.isynet).
CREATE USER IF NOT EXISTS 'caltario'@'localhost' IDENTIFIED BY 'isynet';
CREATE USER IF NOT EXISTS 'caltario'@'127.0.0.1' IDENTIFIED BY 'isynet';
GRANT SELECT ON isynet.* TO 'caltario'@'localhost';
GRANT SELECT ON isynet.* TO 'caltario'@'127.0.0.1';
