-- Stand-in for the licence server: the MySQL database that the MySqlKonekcija setting names, as
-- frmMain.5.vb queries it. It holds no licence, so every fetch finds none (the program then sends a
-- registration request into ZAHTEVI). Load it into a local MariaDB: mariadb < stubs/licence.sql
CREATE DATABASE IF NOT EXISTS lanlador;
CREATE USER IF NOT EXISTS 'lanlador'@'127.0.0.1' IDENTIFIED BY 'lanlador';
CREATE USER IF NOT EXISTS 'lanlador'@'localhost' IDENTIFIED BY 'lanlador';
GRANT ALL ON lanlador.* TO 'lanlador'@'127.0.0.1';
GRANT ALL ON lanlador.* TO 'lanlador'@'localhost';
USE lanlador;
CREATE TABLE IF NOT EXISTS LICENCE (
    MAC                VARCHAR(32),
    ENKRIPTOVANISTRING TEXT
);
CREATE TABLE IF NOT EXISTS ZAHTEVI (
    Naziv        VARCHAR(255),
    Mac          VARCHAR(32),
    DatumZahteva VARCHAR(14),
    PIB          VARCHAR(20),
    SN           VARCHAR(50)
);
