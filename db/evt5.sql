-- db/evt5.sql: the event archive of evt5-export (032_evt5export), the template that the program
-- names evt5.db0 (it ships beside the exe under that name). On MariaDB the archive is the database
-- evt5 (DSN <server>-evt5) and its owner quadalin that database, so the tables carry no prefix.
-- Rebuilt as schema.sql is, from the statements of evtexportF: the positional inserts into
-- EVT_Config, Mandanten, Devices, Ereignis_Infos, Ereignis_Info_Devices and Ereignisse fix their
-- columns; Ereignis_Nummern is copied whole from the ELS database. Inserts of a device or an info
-- whose mandant is missing fail with a foreign-key error (-194), and the program adds the mandant.
-- Run as the server's root: mariadb evt5 < db/evt5.sql (it can be run again).

CREATE TABLE IF NOT EXISTS evt_config (
  AnlagenNr   INT,
  EreigCnt    INT DEFAULT 0,
  Kunden_Name VARCHAR(60)
);

CREATE TABLE IF NOT EXISTS mandanten (
  MandantNr INT NOT NULL PRIMARY KEY
);

CREATE TABLE IF NOT EXISTS devices (
  DeviceNr     INT NOT NULL PRIMARY KEY,
  DeviceTyp    VARCHAR(2),
  LeserNr      VARCHAR(20),
  Beschreibung VARCHAR(60),
  MandantNr    INT NOT NULL,
  FOREIGN KEY (MandantNr) REFERENCES mandanten (MandantNr)
);

CREATE TABLE IF NOT EXISTS ereignis_infos (
  EreignisInfoNr INT NOT NULL PRIMARY KEY,
  EreignisDatum  DATETIME,
  StammNr        INT,
  KartenNr       VARCHAR(30),
  EreignisInfo   VARCHAR(255),
  MandantNr      INT NOT NULL,
  FOREIGN KEY (MandantNr) REFERENCES mandanten (MandantNr)
);

CREATE TABLE IF NOT EXISTS ereignis_info_devices (
  EreignisInfoNr INT NOT NULL,
  DeviceNr       INT NOT NULL,
  PRIMARY KEY (EreignisInfoNr, DeviceNr)
);

CREATE TABLE IF NOT EXISTS ereignisse (
  LfdNr          INT NOT NULL PRIMARY KEY,
  SystemDatum    DATETIME,
  EreignisDatum  DATETIME,
  EreignisNr     INT,
  EreignisLogNr  INT,
  DeviceNr       INT,
  DeviceTyp      VARCHAR(2),
  DeviceSerienNr VARCHAR(20),
  LeserNr        VARCHAR(20),
  DeviceDesc     VARCHAR(60),
  StammNr        INT,
  TransponderTyp VARCHAR(2),
  TransponderSNr VARCHAR(20),
  KartenNr       VARCHAR(30),
  EreignisInfoNr INT,
  ZE_Buchung     INT DEFAULT 0,
  MandantNr      INT DEFAULT 0
);

CREATE TABLE IF NOT EXISTS ereignis_nummern (
  EreignisNr    INT NOT NULL PRIMARY KEY,
  Beschreibung_1 VARCHAR(255), Beschreibung_2 VARCHAR(255), Beschreibung_3 VARCHAR(255), Beschreibung_4 VARCHAR(255),
  Beschreibung_5 VARCHAR(255), Beschreibung_6 VARCHAR(255), Beschreibung_7 VARCHAR(255), Beschreibung_8 VARCHAR(255),
  EreignisLogNr INT,
  EreignisKlasse INT,
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128)
);

-- Not the program's: on MariaDB the write time that marks the archive file whose archive this
-- database holds (032's DATABASE.FollowArchiveFile; the file itself is renamed when it is full).
CREATE TABLE IF NOT EXISTS archive_file (
  Stamp BIGINT
);
