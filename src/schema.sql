-- The databases of the call bar on the MySQL server (MariaDB), run as the server's root.
-- Table names are spelled as each Tab_ class's TableName spells them.
-- The Access stand-in builds the tables of hwini.mdb, adressen.mdb and daten.mdb from the same sections.
CREATE DATABASE IF NOT EXISTS HWINI DEFAULT CHARACTER SET utf8mb4;
CREATE DATABASE IF NOT EXISTS Adressen DEFAULT CHARACTER SET utf8mb4;
CREATE DATABASE IF NOT EXISTS Daten DEFAULT CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'lanmedex'@'localhost' IDENTIFIED BY 'lanmedex';
GRANT ALL ON HWINI.* TO 'lanmedex'@'localhost';
GRANT ALL ON Adressen.* TO 'lanmedex'@'localhost';
GRANT ALL ON Daten.* TO 'lanmedex'@'localhost';

USE HWINI;
CREATE TABLE IF NOT EXISTS INI (
  ID INTEGER PRIMARY KEY AUTO_INCREMENT,
  Grp VARCHAR(20),
  Var VARCHAR(50),
  Wert TEXT
);
CREATE TABLE IF NOT EXISTS Tapi_Anrufe (
  AnrufID INTEGER PRIMARY KEY AUTO_INCREMENT,
  CallHandle INT,
  CallID INT,
  CallActive BOOLEAN,
  AnrufTel VARCHAR(50),
  AnrufDatumZeit DATETIME,
  KzAngenommen BOOLEAN,
  KzUngenau BOOLEAN,
  Bemerkungen TEXT,
  KzUebernommen BOOLEAN,
  AnrufNr VARCHAR(50),
  ServerID INT,
  Tel VARCHAR(50),
  Adressart VARCHAR(10),
  AdressNr INT,
  AdressMatchcode VARCHAR(30),
  AdressKurztext VARCHAR(250),
  AdressMemo TEXT,
  Objekt VARCHAR(50),
  ObjektMemo TEXT,
  Sachbearbeiter VARCHAR(50)
);
CREATE TABLE IF NOT EXISTS Tapi_events (
  ID INTEGER PRIMARY KEY AUTO_INCREMENT,
  Zeit DATETIME,
  DeviceID INT,
  lblMessage VARCHAR(50),
  Message INT,
  lblValue1 VARCHAR(50),
  Value1 INT,
  lblValue2 VARCHAR(50),
  Value2 INT,
  lblValue3 VARCHAR(50),
  Value3 INT,
  lblValue4 VARCHAR(50),
  Value4 INT,
  lblValue5 VARCHAR(50),
  Value5 INT,
  lblValue6 VARCHAR(50),
  Value6 INT,
  lblString1 VARCHAR(50),
  String1 VARCHAR(255),
  lblString2 VARCHAR(50),
  String2 VARCHAR(255),
  lblString3 VARCHAR(50),
  String3 VARCHAR(255),
  verarbeitet BOOLEAN
);

USE Adressen;
CREATE TABLE IF NOT EXISTS Tapi_anrufeserver (
  ID INTEGER PRIMARY KEY AUTO_INCREMENT,
  AnrufNr VARCHAR(50),
  KzAngenommen BOOLEAN,
  NameAngenommen VARCHAR(50),
  Bemerkungen TEXT,
  KzUebernommen BOOLEAN,
  KzNeu BOOLEAN
);
CREATE TABLE IF NOT EXISTS Tapi_telidx (
  ID INTEGER PRIMARY KEY AUTO_INCREMENT,
  Tel VARCHAR(50),
  Adressart VARCHAR(10),
  AdressNr INT,
  AdressMatchcode VARCHAR(30),
  AdressKurztext VARCHAR(250),
  AdressMemo TEXT,
  Objekt VARCHAR(50),
  ObjektMemo TEXT,
  Sachbearbeiter VARCHAR(50)
);
CREATE TABLE IF NOT EXISTS Mitarb (
  Nr INT PRIMARY KEY,
  Grp VARCHAR(50),
  Matchcode VARCHAR(30),
  Name1 VARCHAR(40),
  Buero VARCHAR(50)
);

USE Daten;
CREATE TABLE IF NOT EXISTS Stdrdwerte (
  feld VARCHAR(50) PRIMARY KEY,
  typ VARCHAR(50),
  Wert VARCHAR(250)
);
