-- db/schema.sql: the database of the access-control system for MariaDB (10.11 / 11).
-- The code holds no CREATE TABLE: this schema is rebuilt from the columns that the parts' own SQL
-- statements read and write (SELECT/INSERT/UPDATE/DELETE texts, the ALTER TABLE lines of
-- 002_els5 MASTERCARD1.vb, identity columns). Positional INSERTs (insert into X values (...)) fix
-- the column order of their tables; where a position is filled only with null and no statement
-- names it, the column carries a made-up name (marked "unnamed"). Types follow how the code uses
-- each value. The owners quadalin and domtronic are databases here. Needs lower_case_table_names=1.
-- Checked by running about 2,000 of the statements extracted from the parts against it.
-- Run as the server's root: mysql < db/schema.sql (it can be run again: nothing is dropped).
-- The quadalin tables take the ELS 5 form. 042 PELSAZO's ITT database also names
-- quadalin.Zeitzonen/Feiertage/Ferientage, in a three-column form; that form lives in domtronic.

CREATE DATABASE IF NOT EXISTS quadalin CHARACTER SET utf8mb4;
CREATE DATABASE IF NOT EXISTS domtronic CHARACTER SET utf8mb4;

-- ---------------------------------------------------------------- configuration

-- Licence row (customer serial, limits, option bits): the customer's own data, read by every
-- program at start through VELS_Config. No row ships.
CREATE TABLE IF NOT EXISTS quadalin.els_config (
  Kunden_SerienNr VARCHAR(40),
  Kunden_Name     VARCHAR(80),
  Max_Personen    INT,
  Max_User        INT,
  Max_Mandanten   INT,
  Max_Geraete     INT,
  Optionen        INT
);

-- One row of variables: S1..S8, I1..I8, D1..D8, C1..C8 (the positional order of the ITT twin),
-- plus the VC_ fields of 002 MASTERCARD1. Read_VarConfig reads the first row, Write_VarConfig
-- updates all rows, and the programs refuse a database whose I8 (schema version) is below 50000.
CREATE TABLE IF NOT EXISTS quadalin.els_varconfig (
  S1 INT, S2 INT, S3 INT, S4 INT, S5 INT, S6 INT, S7 INT, S8 INT,
  I1 INT, I2 INT, I3 INT, I4 INT, I5 INT, I6 INT, I7 INT, I8 INT,
  D1 DATETIME, D2 DATETIME, D3 DATETIME, D4 DATETIME, D5 DATETIME, D6 DATETIME, D7 DATETIME, D8 DATETIME,
  C1 VARCHAR(255), C2 VARCHAR(255), C3 VARCHAR(255), C4 VARCHAR(255),
  C5 VARCHAR(255), C6 VARCHAR(255), C7 VARCHAR(255), C8 VARCHAR(255),
  VC_C1 VARCHAR(255), VC_C2 VARCHAR(255), VC_C5 VARCHAR(255), VC_C6 VARCHAR(255)
);
-- No code inserts this row, and no program starts without it (version check on I8).
INSERT INTO quadalin.els_varconfig (S1, I8)
  SELECT 0, 50001 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM quadalin.els_varconfig);
-- The four battery depassivation channels (C6, 6 bytes each as hex) start empty (no hour, no weekday).
UPDATE quadalin.els_varconfig SET C6 = REPEAT('0', 48) WHERE C6 IS NULL;

CREATE TABLE IF NOT EXISTS quadalin.evt_config (
  AnlagenNr INT
);

CREATE TABLE IF NOT EXISTS quadalin.mandanten (
  MandantNr           INT NOT NULL PRIMARY KEY,
  Beschreibung        VARCHAR(60),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128)
);

CREATE TABLE IF NOT EXISTS quadalin.users (
  UserNr              INT NOT NULL PRIMARY KEY,
  user_name           VARCHAR(128) NOT NULL,
  Beschreibung        VARCHAR(60),
  Zugriffsrechte      VARCHAR(60),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0
);

CREATE TABLE IF NOT EXISTS quadalin.user_otherdata (
  user_name VARCHAR(128) NOT NULL PRIMARY KEY,
  xx1 VARCHAR(255), xx2 INT, xx3 INT, xx4 INT, xx5 VARCHAR(255)
);

CREATE TABLE IF NOT EXISTS quadalin.journal (
  LfdNr      INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Datum      DATETIME,
  SQL_Aktion VARCHAR(10),
  Vorgang    VARCHAR(255),
  Bediener   VARCHAR(128),
  MandantNr  INT DEFAULT 0
);

-- ---------------------------------------------------------------- time zones and calendars

CREATE TABLE IF NOT EXISTS quadalin.zeitzonen (
  ZeitzonenNr         INT NOT NULL PRIMARY KEY,
  Beschreibung        VARCHAR(60),
  ZeitenString        VARCHAR(255),
  ZeitenString2       VARCHAR(255),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0
);

CREATE TABLE IF NOT EXISTS quadalin.ftagkalender (
  FTagKalenderNr      INT NOT NULL PRIMARY KEY,
  Beschreibung        VARCHAR(60),
  FeiertageDesc1      VARCHAR(400),
  FeiertageDesc2      VARCHAR(400),
  FeiertageDesc3      VARCHAR(400),
  FeiertageDesc4      VARCHAR(400),
  FeiertageOk         VARCHAR(40),
  TagMonat            VARCHAR(160),
  FTagBewegNr         VARCHAR(40),
  FTagNextYearOk      VARCHAR(40),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0
);
-- Holiday calendar 1, the one FEIERTAG1.Delete_FTagKalender never deletes: deviceF gives every
-- device a calendar, so a new database needs one.
INSERT IGNORE INTO quadalin.ftagkalender (FTagKalenderNr, Beschreibung) VALUES (1, 'Standard');
-- Calendar 0, the one Get_Default_FTagKalenderNr gives the types that keep no holidays (areas,
-- modems, readers 0E, 24, 31, 33, 35, 3D, 63): deviceF's calendar list must hold it (it shows it as
-- <LG(1193)>); the calendar lists elsewhere leave it out.
INSERT IGNORE INTO quadalin.ftagkalender (FTagKalenderNr, Beschreibung) VALUES (0, 'No calendar');

-- The last column takes the "deleted holiday" flag of ftagkalenderF (unnamed). Datum is a day
-- (feiertagF and ftagkalenderF show it by DateDbToGr, which takes 10 characters).
CREATE TABLE IF NOT EXISTS quadalin.feiertage (
  FeiertagsNr         INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Beschreibung        VARCHAR(60),
  Datum               DATE,
  FTagKalenderNr      INT DEFAULT 0,
  FTagNextYearOk      INT DEFAULT 0,
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  Geloescht           INT DEFAULT 0
);
-- (a database made before takes these forms too)
ALTER TABLE quadalin.feiertage MODIFY Datum DATE;

-- Positional insert (ferienF), in the order of feiertage; the dates are days (ferienF reads both
-- joined as 21 characters), the last column as in feiertage (unnamed).
CREATE TABLE IF NOT EXISTS quadalin.ferientage (
  FerienNr            INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Beschreibung        VARCHAR(60),
  DatumVon            DATE,
  DatumBis            DATE,
  FTagKalenderNr      INT DEFAULT 0,
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  Geloescht           INT DEFAULT 0
);
ALTER TABLE quadalin.ferientage MODIFY Beschreibung VARCHAR(60) AFTER FerienNr, MODIFY DatumVon DATE,
  MODIFY DatumBis DATE, ADD COLUMN IF NOT EXISTS Geloescht INT DEFAULT 0;

-- A calendar's holidays and vacations go with it: FEIERTAG1.Delete_FTagKalender deletes only the
-- calendar's row, and the next new calendar takes its number. Those that a database made before
-- kept of its deleted calendars go too.
CREATE OR REPLACE TRIGGER quadalin.ftagkalender_feiertage AFTER DELETE ON quadalin.ftagkalender
  FOR EACH ROW DELETE FROM quadalin.feiertage WHERE FTagKalenderNr = OLD.FTagKalenderNr;
CREATE OR REPLACE TRIGGER quadalin.ftagkalender_ferientage AFTER DELETE ON quadalin.ftagkalender
  FOR EACH ROW DELETE FROM quadalin.ferientage WHERE FTagKalenderNr = OLD.FTagKalenderNr;
DELETE FROM quadalin.feiertage WHERE FTagKalenderNr NOT IN (SELECT FTagKalenderNr FROM quadalin.ftagkalender);
DELETE FROM quadalin.ferientage WHERE FTagKalenderNr NOT IN (SELECT FTagKalenderNr FROM quadalin.ftagkalender);

-- Positional insert (sommerzeitF): the last column as in feiertage (unnamed).
CREATE TABLE IF NOT EXISTS quadalin.sommerzeit (
  EinDatum            DATETIME,
  AusDatum            DATETIME,
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  Geloescht           INT DEFAULT 0
);
ALTER TABLE quadalin.sommerzeit ADD COLUMN IF NOT EXISTS Geloescht INT DEFAULT 0;

-- ---------------------------------------------------------------- lines and devices

-- Positional insert and select * (lineF): LineNr, Beschreibung, PC_Name, the two COM numbers
-- (LX_S1, LX_S2, as its update names them), four nulls, the text LX_C1, a null, change time and
-- user, MandantNr.
CREATE TABLE IF NOT EXISTS quadalin.lines (
  LineNr              INT NOT NULL PRIMARY KEY,
  Beschreibung        VARCHAR(60),
  PC_Name             VARCHAR(64),
  LX_S1               INT,
  LX_S2               INT,
  LX_I1               INT,
  LX_I2               INT,
  LX_S3               INT,
  LX_S4               INT,
  LX_C1               VARCHAR(255),
  LX_C2               VARCHAR(255),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0
);

CREATE TABLE IF NOT EXISTS quadalin.device_typen (
  DeviceTyp    VARCHAR(2) NOT NULL PRIMARY KEY,
  Beschreibung VARCHAR(60)
);
-- The types els5 offers when it makes a device (Insert_Device picks from this table: Config >
-- devices, handhelds, modems, RF NetManager), named after the code's own names for them (004's
-- TYP_* constants, the comments and texts at their uses); els5import copies the product's catalogue.
INSERT IGNORE INTO quadalin.device_typen (DeviceTyp, Beschreibung) VALUES
  ('04', 'Handheld P400/P500/P600'), ('05', 'Handheld P400/P500/P600'), ('06', 'Handheld P700/P800'),
  ('07', 'Handheld P700/P800'), ('08', 'Handheld P900'), ('09', 'Handheld P900'),
  ('0A', 'Analog modem'), ('0B', 'ISDN terminal adapter'), ('0E', 'Butler reader'),
  ('11', 'Knob cylinder'), ('12', 'Control unit MFS'), ('13', 'Reader control unit'),
  ('14', 'Control unit V10'), ('15', 'Control unit OEM'), ('16', 'Control unit Butler'),
  ('18', 'PTG reader'), ('21', 'ELS Term'), ('24', 'ELS USB desk reader V7'),
  ('26', 'ELS AccessManager V7'), ('28', 'ELS Guard'), ('29', 'ELS LoQ'),
  ('2D', 'ELS ACM RF NetManager V7/V8'), ('2E', 'ELS ACM Terminal V7'), ('2F', 'ELS ACM ITT V7'),
  ('31', 'ACM reader'), ('32', 'ACM control unit'), ('3C', 'PTG ACM reader'),
  ('3E', 'ACM control unit 3E'), ('3F', 'ACM control unit 3F'), ('42', 'Virtual device'),
  ('47', 'ELS Pro cylinder 47'), ('48', 'ELS Pro cylinder 48'), ('49', 'ELS Pro 49'),
  ('53', 'Cylinder 53'), ('58', 'ELS Pro cylinder 58'), ('62', 'ACM control unit 62'),
  ('63', 'USB reader'), ('6D', 'ACM RF NetManager 6D'), ('71', 'Guard fitting 71');
-- The subtypes geraetenrF offers in their place and stores (21: 22; 31: 33, 35; 32: 34, 36; 49: 40,
-- 41, 4B, 4D, 4F; 58: 50, 5C), named the same way.
INSERT IGNORE INTO quadalin.device_typen (DeviceTyp, Beschreibung) VALUES
  ('22', 'ELS/TW Term'), ('33', 'ACM reader 33'), ('35', 'ACM reader 35'),
  ('34', 'ACM control unit 34'), ('36', 'ACM control unit 36'), ('40', 'ELS Pro cylinder 40'),
  ('41', 'ELS Pro cylinder 41'), ('4B', 'ELS Pro cylinder 4B'), ('4D', 'ELS Pro cylinder 4D'),
  ('4F', 'ELS Pro cylinder 4F'), ('50', 'ELS Pro cylinder 50'), ('5C', 'ELS Pro cylinder 5C');

CREATE TABLE IF NOT EXISTS quadalin.devices (
  DeviceNr            INT NOT NULL PRIMARY KEY,
  DeviceTyp           VARCHAR(2),
  DeviceSerienNr      VARCHAR(20),
  LeserNr             VARCHAR(20),
  TCP_HostAdresse     VARCHAR(64),
  TCP_HostPort        INT,
  Beschreibung        VARCHAR(60),
  LineNr              INT DEFAULT 0,
  Max_Transponder     INT DEFAULT 0,
  FTagKalenderNr      INT DEFAULT 0,
  DX_S0 INT, DX_S1 INT, DX_S2 INT, DX_S3 INT, DX_S4 INT, DX_S5 INT, DX_S6 INT, DX_S7 INT,
  DX_I1 INT, DX_I2 INT, DX_I3 INT, DX_I4 INT, DX_I5 INT,
  DX_D1 DATETIME, DX_D2 DATETIME,
  DX_T1 DATETIME, DX_T2 DATETIME,
  DX_C1 VARCHAR(255), DX_C2 VARCHAR(255), DX_C3 VARCHAR(255), DX_C4 VARCHAR(255),
  DX_BI1              BIGINT,
  Status              INT,
  ZE_Buchung          INT DEFAULT 0,
  SP_EreigLogs        VARCHAR(255),
  SP_Ereignis         VARCHAR(256),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0,
  BuzzerActive        INT NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS quadalin.devicenrx (
  DeviceNr INT NOT NULL PRIMARY KEY
);
-- The last device number handed out (Get_NextFreeDeviceNr takes the highest of it and Devices plus
-- one and stores it here): new devices are numbered from 10001, the five digits the line's areas take.
INSERT INTO quadalin.devicenrx (DeviceNr)
  SELECT 10000 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM quadalin.devicenrx);

CREATE TABLE IF NOT EXISTS quadalin.device_history (
  LetzteAenderung_am  DATETIME,
  DeviceTypSNr        VARCHAR(20),
  LeserNr             VARCHAR(20),
  Beschreibung        VARCHAR(60),
  DeviceNr            INT,
  ZE_Buchung          INT,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0
);

CREATE TABLE IF NOT EXISTS quadalin.device_otherdata (
  DeviceNr            INT NOT NULL,
  LeserIdx            INT NOT NULL DEFAULT 0,
  DeviceTyp           VARCHAR(2),
  DeviceSerienNr      VARCHAR(20),
  Beschreibung        VARCHAR(60),
  KBez20              VARCHAR(20),
  ZE_Buchung          INT DEFAULT 0,
  DXOD_S1             VARCHAR(20),
  DXOD_S2             VARCHAR(20),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0,
  PRIMARY KEY (DeviceNr, LeserIdx)
);

-- Handheld (HandheldNr) to device.
CREATE TABLE IF NOT EXISTS quadalin.device_zuordnung (
  HandheldNr          INT NOT NULL,
  DeviceNr            INT NOT NULL,
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  PRIMARY KEY (HandheldNr, DeviceNr)
);

CREATE TABLE IF NOT EXISTS quadalin.handheldstamm (
  HandheldNr INT NOT NULL,
  StammNr    INT NOT NULL,
  PRIMARY KEY (HandheldNr, StammNr)
);

CREATE TABLE IF NOT EXISTS quadalin.handheldcmd (
  LfdNr      INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Datum      DATETIME,
  Kommando   VARCHAR(10),
  HandheldNr INT,
  DeviceNr   INT,
  StammNr    INT,
  Parameter  VARCHAR(255)
);

CREATE TABLE IF NOT EXISTS quadalin.onlinecmd (
  LfdNr      INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Prioritaet INT DEFAULT 0,
  LineNr     INT DEFAULT 0,
  Datum      DATETIME,
  Kommando   VARCHAR(10),
  DeviceNr   INT DEFAULT 0,
  StammNr    INT DEFAULT 0,
  Parameter  VARCHAR(255)
);

CREATE TABLE IF NOT EXISTS quadalin.onlinecmd_failed (
  LfdNr      INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Datum      DATETIME,
  Kommando   VARCHAR(10),
  DeviceNr   INT,
  StammNr    INT,
  Parameter  VARCHAR(255)
);

CREATE TABLE IF NOT EXISTS quadalin.onlinestat (
  DeviceNr INT NOT NULL PRIMARY KEY,
  Datum    DATETIME,
  Status   VARCHAR(255),
  Version  VARCHAR(60)
);

CREATE TABLE IF NOT EXISTS quadalin.mandantendevice (
  DeviceNr  INT NOT NULL,
  MandantNr INT NOT NULL,
  PRIMARY KEY (DeviceNr, MandantNr)
);

-- ---------------------------------------------------------------- SmartLine IO devices and SPS

-- Positional insert (ummeldF): I_DeviceNr, Eingang, O_DeviceNr, Ausgang, Oeffner, Zeitdauer,
-- then two nulls (unnamed).
CREATE TABLE IF NOT EXISTS quadalin.io_device_zuordnung (
  I_DeviceNr INT NOT NULL,
  Eingang    INT NOT NULL DEFAULT 0,
  O_DeviceNr INT NOT NULL,
  Ausgang    INT NOT NULL DEFAULT 0,
  Oeffner    INT DEFAULT 0,
  Zeitdauer  INT DEFAULT 0,
  IO_I1      INT,
  IO_C1      VARCHAR(255),
  PRIMARY KEY (I_DeviceNr, Eingang, O_DeviceNr, Ausgang)
);

CREATE TABLE IF NOT EXISTS quadalin.io_ze_device_zuordnung (
  O_DeviceNr  INT NOT NULL,
  Ausgang     INT NOT NULL,
  ZeitzonenNr INT,
  PRIMARY KEY (O_DeviceNr, Ausgang)
);

CREATE TABLE IF NOT EXISTS quadalin.io_device_inputdesc (
  DeviceNr     INT NOT NULL,
  Eingang      INT NOT NULL,
  Beschreibung VARCHAR(255),
  PRIMARY KEY (DeviceNr, Eingang)
);

CREATE TABLE IF NOT EXISTS quadalin.io_device_outputdesc (
  DeviceNr     INT NOT NULL,
  Ausgang      INT NOT NULL,
  Beschreibung VARCHAR(255),
  PRIMARY KEY (DeviceNr, Ausgang)
);

-- SPS configurations: number, 22 values in the order of the update lists in 002 SPS1.InsertSpsConfig.vb,
-- change time and user.
CREATE TABLE IF NOT EXISTS quadalin.sps_config (
  SPS_ConfigNr INT NOT NULL PRIMARY KEY,
  Beschreibung VARCHAR(60),
  E1_Beschreibung VARCHAR(60), E2_Beschreibung VARCHAR(60), E3_Beschreibung VARCHAR(60), E4_Beschreibung VARCHAR(60),
  A1_Beschreibung VARCHAR(60), A2_Beschreibung VARCHAR(60), A3_Beschreibung VARCHAR(60), A4_Beschreibung VARCHAR(60),
  TAB_VZ VARCHAR(255), TAB_UND VARCHAR(255), TAB_UNDINV VARCHAR(255), TAB_ODER VARCHAR(255), TAB_ODERINV VARCHAR(255),
  Z1_Edit_Ok VARCHAR(10), Z2_Edit_Ok VARCHAR(10), Z3_Edit_Ok VARCHAR(10), Z4_Edit_Ok VARCHAR(10),
  Z1_Beschreibung VARCHAR(60), Z2_Beschreibung VARCHAR(60), Z3_Beschreibung VARCHAR(60), Z4_Beschreibung VARCHAR(60),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128)
);

CREATE TABLE IF NOT EXISTS quadalin.sps_config_acm (
  SPS_ConfigNr_ACM INT NOT NULL PRIMARY KEY,
  Beschreibung VARCHAR(60),
  E_Beschreibung VARCHAR(60),
  A_Beschreibung VARCHAR(60),
  Z66 VARCHAR(255),
  HexData VARCHAR(255),
  Z1_Edit VARCHAR(10), Z2_Edit VARCHAR(10), Z3_Edit VARCHAR(10), Z4_Edit VARCHAR(10),
  Z1_Beschreibung VARCHAR(60), Z2_Beschreibung VARCHAR(60), Z3_Beschreibung VARCHAR(60), Z4_Beschreibung VARCHAR(60),
  ExternalReaders INT,
  SPS_S1 INT, SPS_S2 INT, SPS_I1 INT, SPS_I2 INT,
  SPS_C1 VARCHAR(255), SPS_C2 VARCHAR(255), SPS_C3 VARCHAR(255), SPS_C4 VARCHAR(255),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128)
);

CREATE TABLE IF NOT EXISTS quadalin.sps_config_oem (
  SPS_ConfigNr_OEM INT NOT NULL PRIMARY KEY,
  Beschreibung VARCHAR(60),
  E_Beschreibung VARCHAR(60),
  A_Beschreibung VARCHAR(60),
  ZeitzonenNr INT,
  Z1 VARCHAR(10), Z2 VARCHAR(10), Z3 VARCHAR(10), Z4 VARCHAR(10),
  HexData VARCHAR(255),
  Z1_Edit_Ok VARCHAR(10), Z2_Edit_Ok VARCHAR(10), Z3_Edit_Ok VARCHAR(10), Z4_Edit_Ok VARCHAR(10),
  Z1_Beschreibung VARCHAR(60), Z2_Beschreibung VARCHAR(60), Z3_Beschreibung VARCHAR(60), Z4_Beschreibung VARCHAR(60),
  ZM_Eingaenge VARCHAR(60),
  ZM_Ausgaenge VARCHAR(60),
  SPS_I1 INT, SPS_I2 INT,
  SPS_C1 VARCHAR(255),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128)
);

CREATE TABLE IF NOT EXISTS quadalin.mfs_sps_zuordnung (
  DeviceNr     INT NOT NULL PRIMARY KEY,
  SPS_ConfigNr INT,
  ZeitzonenNr  INT,
  Z1 INT, Z2 INT, Z3 INT, Z4 INT,
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128)
);

CREATE TABLE IF NOT EXISTS quadalin.oem_sps_zuordnung (
  DeviceNr         INT NOT NULL PRIMARY KEY,
  SPS_ConfigNr_OEM INT,
  ZeitzonenNr      INT,
  Z1 INT, Z2 INT, Z3 INT, Z4 INT,
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128)
);

CREATE TABLE IF NOT EXISTS quadalin.acm_sps_zuordnung (
  DeviceNr         INT NOT NULL PRIMARY KEY,
  SPS_ConfigNr_ACM INT,
  Z66              VARCHAR(255),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128)
);

-- ---------------------------------------------------------------- persons (Stamms)

CREATE TABLE IF NOT EXISTS quadalin.stamm_typen (
  StammTyp            VARCHAR(2) NOT NULL PRIMARY KEY,
  Beschreibung        VARCHAR(60),
  Feld1               VARCHAR(60),
  Feld2               VARCHAR(60),
  Feld3               VARCHAR(60),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0
);
-- No code inserts a person type (propertiesF only renames one), and els5's main window refuses a
-- database without one (Get_Stamm_Typen): the type 00 that its menu shows ships.
INSERT IGNORE INTO quadalin.stamm_typen (StammTyp, Beschreibung) VALUES ('00', 'Persons');

CREATE TABLE IF NOT EXISTS quadalin.transponder_typen (
  TransponderTyp VARCHAR(2) NOT NULL PRIMARY KEY,
  Beschreibung   VARCHAR(60)
);
-- The key types els5 offers when it makes a person (Insert_Stamm) and the master card, named after
-- the code's TTYP_* constants and their comments.
INSERT IGNORE INTO quadalin.transponder_typen (TransponderTyp, Beschreibung) VALUES
  ('00', 'Hitag 2'), ('01', 'Hitag 1'), ('02', 'Deister RW 5600'), ('03', 'Deister RW 5610'),
  ('09', 'Mifare C'), ('0A', 'Butler'), ('0C', 'Hitag S'), ('2A', 'EM 1'), ('2B', 'EM 2'),
  ('47', 'Mifare D'), ('F2', 'Master card'), ('FF', 'Undefined');

CREATE TABLE IF NOT EXISTS quadalin.stamms (
  StammNr             INT NOT NULL PRIMARY KEY,
  StammTyp            VARCHAR(2),
  TransponderTyp      VARCHAR(2),
  TransponderSNr      VARCHAR(20),
  KartenNr            VARCHAR(30),
  Name                VARCHAR(60),
  Vorname             VARCHAR(60),
  Feld1               VARCHAR(60),
  Feld2               VARCHAR(60),
  Feld3               VARCHAR(60),
  Eintrittsdatum      DATETIME,
  gesperrt            INT DEFAULT 0,
  Gueltig_von         DATETIME,
  Gueltig_bis         DATETIME,
  gu_von_aktivieren   INT DEFAULT 0,
  ZE_Buchung_Ok       INT DEFAULT 0,
  ST_S1 INT, ST_S2 INT, ST_S3 INT, ST_S4 INT, ST_S5 INT,
  ST_I1 INT, ST_I2 INT,
  ST_T1 DATETIME, ST_T2 DATETIME,
  ST_C1 VARCHAR(255), ST_C2 VARCHAR(255), ST_C3 VARCHAR(255), ST_C4 VARCHAR(255),
  ST_C5 VARCHAR(255), ST_C6 VARCHAR(255), ST_C7 VARCHAR(255), ST_C8 VARCHAR(255),
  Bemerkung           VARCHAR(255),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0,
  ExtensionParticipation INT NOT NULL DEFAULT 1
);

CREATE TABLE IF NOT EXISTS quadalin.stammnrx (
  StammNr INT NOT NULL PRIMARY KEY
);

CREATE TABLE IF NOT EXISTS quadalin.stammindexnrx (
  IndexNr INT NOT NULL PRIMARY KEY
);

CREATE TABLE IF NOT EXISTS quadalin.temp_stammnr (
  StammNr INT NOT NULL PRIMARY KEY
);

CREATE TABLE IF NOT EXISTS quadalin.stamm_history (
  LetzteAenderung_am  DATETIME,
  TransponderTypSNr   VARCHAR(22),
  KartenNr            VARCHAR(30),
  Name                VARCHAR(60),
  Vorname             VARCHAR(60),
  StammNr             INT,
  StammTyp            VARCHAR(2),
  ZE_Buchung_Ok       INT,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0
);

-- Positional insert (HISTORY1): five nulls after BL_TS fill columns that no statement names.
CREATE TABLE IF NOT EXISTS quadalin.stamm_blacklist (
  TransponderTypSNr   VARCHAR(22) NOT NULL PRIMARY KEY,
  DeInitialisiert     INT DEFAULT 0,
  NameVorname         VARCHAR(125),
  Programmiert_am     DATETIME,
  Prog_Gueltig_bis    DATETIME,
  BL_TS               DATETIME,
  BL_I1               INT,
  BL_I2               INT,
  BL_C1               VARCHAR(255),
  BL_C2               VARCHAR(255),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0
);

CREATE TABLE IF NOT EXISTS quadalin.stamm_gueltigx (
  StammNr     INT NOT NULL,
  Gueltig_von DATETIME NOT NULL,
  Gueltig_bis DATETIME,
  PRIMARY KEY (StammNr, Gueltig_von)
);

-- Positional insert (004 DEVICE2): StammNr, area, minutes, a null, time, device, text, change
-- time and user, MandantNr.
CREATE TABLE IF NOT EXISTS quadalin.stamm_otherdata (
  StammNr             INT NOT NULL,
  STOD_I1             INT,
  STOD_I2             INT,
  STOD_I3             INT,
  STOD_T1             DATETIME,
  STOD_C1             VARCHAR(255),
  STOD_C2             VARCHAR(255),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0
);

-- The picture as hex text, in up to eight blocks of 8192 characters (SQL Anywhere form);
-- the MSSQL/Firebird form keeps the blocks as rows of Stamm_PicDataX.
CREATE TABLE IF NOT EXISTS quadalin.stamm_picdata (
  StammNr             INT NOT NULL PRIMARY KEY,
  PicFile_Name        VARCHAR(255),
  PicFile_Len         INT,
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  PicData_01 TEXT, PicData_02 TEXT, PicData_03 TEXT, PicData_04 TEXT,
  PicData_05 TEXT, PicData_06 TEXT, PicData_07 TEXT, PicData_08 TEXT
);

CREATE TABLE IF NOT EXISTS quadalin.stamm_picdatax (
  StammNr INT NOT NULL,
  BlockNr INT NOT NULL,
  PicData MEDIUMTEXT,
  PRIMARY KEY (StammNr, BlockNr)
);

CREATE TABLE IF NOT EXISTS quadalin.mandantenstamm (
  StammNr   INT NOT NULL,
  MandantNr INT NOT NULL,
  PRIMARY KEY (StammNr, MandantNr)
);

-- ---------------------------------------------------------------- rights and groups

CREATE TABLE IF NOT EXISTS quadalin.device_rechte (
  StammNr             INT NOT NULL,
  DeviceNr            INT NOT NULL,
  ZeitzonenNr         INT DEFAULT 0,
  sBytes              VARCHAR(255),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  PRIMARY KEY (StammNr, DeviceNr)
);

CREATE TABLE IF NOT EXISTS quadalin.device_temprechte (
  LfdNr               INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  StammNr             INT,
  DeviceNr            INT,
  ZeitzonenNrZuvor    INT,
  ZeitzonenNr         INT,
  Gueltig_von         DATETIME,
  Gueltig_bis         DATETIME,
  gu_von_aktivieren   INT DEFAULT 0,
  gu_bis_deaktivieren INT DEFAULT 0,
  Erstellt_am         DATETIME,
  Erstellt_von        VARCHAR(128),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128)
);

-- Positional insert (gruppeF): GruppenNr, Beschreibung, 15 nulls, GP_C4, change time and user,
-- MandantNr; the 16 GP_ fields follow the DX_/ST_ pattern (S, I, T, C by four).
CREATE TABLE IF NOT EXISTS quadalin.gruppen (
  GruppenNr           INT NOT NULL PRIMARY KEY,
  Beschreibung        VARCHAR(60),
  GP_S1 INT, GP_S2 INT, GP_S3 INT, GP_S4 INT,
  GP_I1 INT, GP_I2 INT, GP_I3 INT, GP_I4 INT,
  GP_T1 DATETIME, GP_T2 DATETIME, GP_T3 DATETIME, GP_T4 DATETIME,
  GP_C1 VARCHAR(255), GP_C2 VARCHAR(255), GP_C3 VARCHAR(255), GP_C4 VARCHAR(255),
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0
);

CREATE TABLE IF NOT EXISTS quadalin.gruppennrx (
  GruppenNr INT NOT NULL PRIMARY KEY
);

-- Positional insert (GRUPPE1.Insert_Gruppen_Zuordnung): StammNr, GruppenNr, change time and user,
-- MandantNr.
CREATE TABLE IF NOT EXISTS quadalin.gruppen_zuordnung (
  StammNr             INT NOT NULL,
  GruppenNr           INT NOT NULL,
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0,
  PRIMARY KEY (GruppenNr, StammNr)
);
-- (a database made before this order takes it too)
ALTER TABLE quadalin.gruppen_zuordnung MODIFY StammNr INT NOT NULL FIRST;

CREATE TABLE IF NOT EXISTS quadalin.device_gpzuordnung (
  GruppenNr           INT NOT NULL,
  DeviceNr            INT NOT NULL,
  ZeitzonenNr         INT DEFAULT 0,
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128),
  MandantNr           INT DEFAULT 0,
  PRIMARY KEY (GruppenNr, DeviceNr)
);

-- ---------------------------------------------------------------- events

-- 13 columns (areaconfigF): number, 8 language texts, log number, a class, change time and user.
CREATE TABLE IF NOT EXISTS quadalin.ereignis_nummern (
  EreignisNr    INT NOT NULL PRIMARY KEY,
  Beschreibung_1 VARCHAR(255), Beschreibung_2 VARCHAR(255), Beschreibung_3 VARCHAR(255), Beschreibung_4 VARCHAR(255),
  Beschreibung_5 VARCHAR(255), Beschreibung_6 VARCHAR(255), Beschreibung_7 VARCHAR(255), Beschreibung_8 VARCHAR(255),
  EreignisLogNr INT,
  EreignisKlasse INT,
  LetzteAenderung_am  DATETIME,
  LetzteAenderung_von VARCHAR(128)
);

-- The event numbers 0 to 299 (MAX_EREIGNISNR) that els5, the line, the alarm monitor and evt5-export
-- read at their start (an empty table stops them); the product's event texts can't be had, so each
-- number holds a placeholder text in every language and log class 0 (but for the key events
-- below). els5import copies real ones.
INSERT IGNORE INTO quadalin.ereignis_nummern (EreignisNr, Beschreibung_1, Beschreibung_2, Beschreibung_3,
  Beschreibung_4, Beschreibung_5, Beschreibung_6, Beschreibung_7, Beschreibung_8, EreignisLogNr, EreignisKlasse, LetzteAenderung_am)
  WITH RECURSIVE n(i) AS (SELECT 0 UNION ALL SELECT i + 1 FROM n WHERE i < 299)
  SELECT i, CONCAT('Ereignis ', i), CONCAT('Event ', i), CONCAT('Event ', i), CONCAT('Event ', i),
    CONCAT('Event ', i), CONCAT('Event ', i), CONCAT('Event ', i), CONCAT('Event ', i), 0, 0, NOW() FROM n;
-- The key events the device stand-in's locks and readers log take the log classes the code gives
-- them (MF_EVENTS1: 1 access, 2 denied): 128 access (a type 14 device's is 132), 147 access denied.
-- Placeholder rows of a database made before take them too; rows copied from a real one stay.
UPDATE quadalin.ereignis_nummern SET EreignisLogNr = IF(EreignisNr = 147, 2, 1)
  WHERE EreignisNr IN (128, 132, 147) AND EreignisLogNr = 0 AND Beschreibung_1 = CONCAT('Ereignis ', EreignisNr)
  AND Beschreibung_2 = CONCAT('Event ', EreignisNr);

CREATE TABLE IF NOT EXISTS quadalin.ereignis_locknr (
  LockNr INT NOT NULL DEFAULT 0
);
-- No code inserts this row; 004 HISTORY locks the event tables by "update ... set LockNr = LockNr + 1".
INSERT INTO quadalin.ereignis_locknr (LockNr)
  SELECT 0 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM quadalin.ereignis_locknr);

CREATE TABLE IF NOT EXISTS quadalin.ereignis_infos (
  EreignisInfoNr INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  EreignisDatum  DATETIME,
  StammNr        INT,
  KartenNr       VARCHAR(30),
  EreignisInfo   VARCHAR(255),
  MandantNr      INT DEFAULT 0
);

CREATE TABLE IF NOT EXISTS quadalin.ereignis_info_devices (
  EreignisInfoNr INT NOT NULL,
  DeviceNr       INT NOT NULL,
  PRIMARY KEY (EreignisInfoNr, DeviceNr)
);

CREATE TABLE IF NOT EXISTS quadalin.ereignisse (
  LfdNr          INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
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
  MandantNr      INT DEFAULT 0,
  UniqueCheck    VARCHAR(60)
);

CREATE TABLE IF NOT EXISTS quadalin.temp_ze_ereignisse LIKE quadalin.ereignisse;

CREATE TABLE IF NOT EXISTS quadalin.aufenthalt (
  StammNr         INT NOT NULL PRIMARY KEY,
  Datum           DATETIME,
  DeviceNr        INT,
  DeviceTyp       VARCHAR(2),
  DeviceSerienNr  VARCHAR(20),
  LeserNr         VARCHAR(20),
  DV_Beschreibung VARCHAR(60),
  RaumzonenNr     INT,
  RZ_Beschreibung VARCHAR(60),
  Name_Vorname    VARCHAR(125),
  TransponderTyp  VARCHAR(2),
  TransponderSNr  VARCHAR(20),
  KartenNr        VARCHAR(30)
);

CREATE TABLE IF NOT EXISTS quadalin.ze_buchungen (
  ZE_Buchung   INT NOT NULL PRIMARY KEY,
  Beschreibung VARCHAR(60)
);
-- The bookings 0 to MAX_ZE_BUCHUNG (4) whose names els5, the line and the alarm monitor read at their
-- start (an empty table stops the alarm monitor): 0 none, 1 and 2 in and out (komgeh's areas 1 and
-- 2), 3 and 4 named after the action codes the line writes for them (Write_KomGeh: KO, GE, KG, DG).
INSERT IGNORE INTO quadalin.ze_buchungen (ZE_Buchung, Beschreibung) VALUES
  (0, 'No booking'), (1, 'In'), (2, 'Out'), (3, 'KG'), (4, 'DG');

-- One fixed-width record string per booking (komgeh export); the column name is made up.
CREATE TABLE IF NOT EXISTS quadalin.ze_transferdaten (
  LfdNr INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  Daten VARCHAR(255)
);

-- ---------------------------------------------------------------- ITT (transponder programming)

CREATE TABLE IF NOT EXISTS quadalin.itt_config LIKE quadalin.els_config;

CREATE TABLE IF NOT EXISTS quadalin.itt_varconfig (
  S1 INT, S2 INT, S3 INT, S4 INT, S5 INT, S6 INT, S7 INT, S8 INT,
  I1 INT, I2 INT, I3 INT, I4 INT, I5 INT, I6 INT, I7 INT, I8 INT,
  D1 DATETIME, D2 DATETIME, D3 DATETIME, D4 DATETIME, D5 DATETIME, D6 DATETIME, D7 DATETIME, D8 DATETIME,
  C1 VARCHAR(255), C2 VARCHAR(255), C3 VARCHAR(255), C4 VARCHAR(255),
  C5 VARCHAR(255), C6 VARCHAR(255), C7 VARCHAR(255), C8 VARCHAR(255)
);

-- Positional insert (042 clsEls4DB): the nulls after UpdateT1T2 and after ITT_ST_T2 are unnamed.
CREATE TABLE IF NOT EXISTS quadalin.itt_stamms (
  StammNr        INT NOT NULL PRIMARY KEY,
  StammTyp       VARCHAR(2),
  TransponderTyp VARCHAR(2),
  TransponderSNr VARCHAR(20),
  KartenNr       VARCHAR(30),
  Name           VARCHAR(60),
  Vorname        VARCHAR(60),
  Feld1          VARCHAR(60),
  Feld2          VARCHAR(60),
  Feld3          VARCHAR(60),
  gesperrt       INT DEFAULT 0,
  Gueltig_von    DATETIME,
  Gueltig_bis    DATETIME,
  ITT_ZZone      INT,
  UpdateT1T2     INT DEFAULT 0,
  ITT_ST_S1 INT, ITT_ST_S2 INT, ITT_ST_I1 INT, ITT_ST_I2 INT,
  ITT_ST_T1      DATETIME,
  ITT_ST_T2      DATETIME,
  ITT_ST_C1 VARCHAR(255), ITT_ST_C2 VARCHAR(255), ITT_ST_C3 VARCHAR(255), ITT_ST_C4 VARCHAR(255),
  LastChanged    DATETIME
);

CREATE TABLE IF NOT EXISTS quadalin.trsprogdata (
  StammNr        INT NOT NULL PRIMARY KEY,
  ProgRequired   INT DEFAULT 0,
  ProgIncomplete INT DEFAULT 0,
  IntData        TEXT,
  LastChanged    DATETIME
);

CREATE TABLE IF NOT EXISTS quadalin.deletedstamms (
  TransponderTyp VARCHAR(2) NOT NULL,
  TransponderSNr VARCHAR(20) NOT NULL,
  KartenNr       VARCHAR(30),
  Name           VARCHAR(60),
  Vorname        VARCHAR(60),
  Datum          DATETIME,
  PRIMARY KEY (TransponderTyp, TransponderSNr)
);

-- ---------------------------------------------------------------- domtronic
-- The owner domtronic holds the ITT database's copies (042 PELSAZO, 002 validconfig, 034
-- temprechteF). Its Zeitzonen, Feiertage and Ferientage have the three-column ITT form that
-- PELSAZO inserts positionally; the rest copy the quadalin tables.

CREATE TABLE IF NOT EXISTS domtronic.zeitzonen (
  ZeitzonenNr   INT NOT NULL PRIMARY KEY,
  ZeitenString  VARCHAR(255),
  ZeitenString2 VARCHAR(255)
);

CREATE TABLE IF NOT EXISTS domtronic.feiertage (
  FeiertagsNr    INT NOT NULL PRIMARY KEY,
  Datum          DATETIME,
  FTagKalenderNr INT DEFAULT 0
);

CREATE TABLE IF NOT EXISTS domtronic.ferientage (
  FerienNr INT NOT NULL PRIMARY KEY,
  DatumVon DATETIME,
  DatumBis DATETIME
);

CREATE TABLE IF NOT EXISTS domtronic.els_config          LIKE quadalin.els_config;
CREATE TABLE IF NOT EXISTS domtronic.devices             LIKE quadalin.devices;
CREATE TABLE IF NOT EXISTS domtronic.stamms              LIKE quadalin.stamms;
CREATE TABLE IF NOT EXISTS domtronic.stamm_typen         LIKE quadalin.stamm_typen;
CREATE TABLE IF NOT EXISTS domtronic.device_temprechte   LIKE quadalin.device_temprechte;
CREATE TABLE IF NOT EXISTS domtronic.io_device_inputdesc LIKE quadalin.io_device_inputdesc;
CREATE TABLE IF NOT EXISTS domtronic.itt_stamms          LIKE quadalin.itt_stamms;
CREATE TABLE IF NOT EXISTS domtronic.trsprogdata         LIKE quadalin.trsprogdata;
CREATE TABLE IF NOT EXISTS domtronic.deletedstamms       LIKE quadalin.deletedstamms;

-- ---------------------------------------------------------------- views
-- Rebuilt from the columns the code reads from each view and the tables their names point to.

CREATE OR REPLACE VIEW quadalin.vels_config AS
  SELECT Kunden_SerienNr, Kunden_Name, Max_Personen, Max_User, Max_Mandanten, Max_Geraete, Optionen
  FROM quadalin.els_config;

CREATE OR REPLACE VIEW quadalin.vmandanten AS
  SELECT MandantNr, Beschreibung, LetzteAenderung_am, LetzteAenderung_von FROM quadalin.mandanten;

CREATE OR REPLACE VIEW quadalin.vmandantendevice AS
  SELECT DeviceNr, MandantNr FROM quadalin.mandantendevice;

CREATE OR REPLACE VIEW quadalin.vmandantenstamm AS
  SELECT StammNr, MandantNr FROM quadalin.mandantenstamm;

CREATE OR REPLACE VIEW quadalin.vusers AS
  SELECT u.UserNr, u.user_name, u.Beschreibung, u.Zugriffsrechte, u.LetzteAenderung_am,
         u.LetzteAenderung_von, u.MandantNr, m.Beschreibung AS MNDT_Beschreibung
  FROM quadalin.users u LEFT JOIN quadalin.mandanten m ON m.MandantNr = u.MandantNr;

-- Database logins with their group (read only in the MSSQL dialect).
CREATE OR REPLACE VIEW quadalin.vbediener2 AS
  SELECT u.user_name AS name, 0 AS groupuid FROM quadalin.users u;

-- Column order as deviceF reads select * (its *_IDX constants): 3 the type text, 31 a slot it
-- doesn't read (DX_S5), 36 MandantNr; the other columns follow.
CREATE OR REPLACE VIEW quadalin.vdevices AS
  SELECT d.DeviceNr, d.DeviceTyp, t.Beschreibung AS DT_Beschreibung, d.DeviceSerienNr, d.LeserNr,
         d.TCP_HostAdresse, d.TCP_HostPort, d.Beschreibung, d.LineNr, d.Max_Transponder, d.FTagKalenderNr,
         d.DX_S0, d.DX_S1, d.DX_S2, d.DX_S3, d.DX_S4, d.DX_I1, d.DX_I2, d.DX_I3, d.DX_I4, d.DX_D1, d.DX_D2,
         d.DX_T1, d.DX_T2, d.DX_C1, d.DX_C2, d.DX_C3, d.DX_C4, d.Status, d.ZE_Buchung, d.DX_S5,
         d.SP_EreigLogs, d.SP_Ereignis, d.LetzteAenderung_am, d.LetzteAenderung_von, d.MandantNr,
         d.DX_S6, d.DX_S7, d.DX_I5, d.DX_BI1, d.BuzzerActive
  FROM quadalin.devices d LEFT JOIN quadalin.device_typen t ON t.DeviceTyp = d.DeviceTyp;

CREATE OR REPLACE VIEW quadalin.vdevice_zuordnung AS
  SELECT z.HandheldNr, d.*, h.Beschreibung AS ZuoDeviceDesc
  FROM quadalin.device_zuordnung z
  JOIN quadalin.vdevices d ON d.DeviceNr = z.DeviceNr
  LEFT JOIN quadalin.devices h ON h.DeviceNr = z.HandheldNr;

-- A device and the handheld (or other device) it is assigned to.
CREATE OR REPLACE VIEW quadalin.vdevice_zuordnung2 AS
  SELECT z.DeviceNr, z.HandheldNr, h.Beschreibung AS ZuoDeviceDesc, h.DeviceTyp AS ZuoDeviceTyp
  FROM quadalin.device_zuordnung z JOIN quadalin.devices h ON h.DeviceNr = z.HandheldNr;

-- Column order as stammF reads select * (its *_IDX constants): 3 and 6 the type texts, 14 Eintrittsdatum,
-- 21-25 lock, validity, ZE, 26-29 ST_S1/ST_S2/ST_I1/ST_I2, 32-35 ST_T1/ST_T2/ST_C1/ST_C2, 36 Bemerkung,
-- 37/38 last change, 39 MandantNr; the slots it doesn't read take the other ST_ columns.
CREATE OR REPLACE VIEW quadalin.vstamms AS
  SELECT s.StammNr, s.StammTyp, t.Beschreibung AS ST_Beschreibung, s.TransponderTyp, s.TransponderSNr,
         tt.Beschreibung AS TT_Beschreibung, s.KartenNr, s.Name, s.Vorname, s.Feld1, s.Feld2, s.Feld3,
         s.ST_C3, s.Eintrittsdatum, s.ST_C4, s.ST_C5, s.ST_C6, s.ST_C7, s.ST_C8, s.ST_S3,
         s.gesperrt, s.Gueltig_von, s.Gueltig_bis, s.gu_von_aktivieren, s.ZE_Buchung_Ok,
         s.ST_S1, s.ST_S2, s.ST_I1, s.ST_I2, s.ST_S4, s.ST_S5, s.ST_T1, s.ST_T2, s.ST_C1, s.ST_C2,
         s.Bemerkung, s.LetzteAenderung_am, s.LetzteAenderung_von, s.MandantNr, s.ExtensionParticipation
  FROM quadalin.stamms s
  LEFT JOIN quadalin.stamm_typen t ON t.StammTyp = s.StammTyp
  LEFT JOIN quadalin.transponder_typen tt ON tt.TransponderTyp = s.TransponderTyp;

CREATE OR REPLACE VIEW quadalin.vdevice_rechte AS
  SELECT r.StammNr, r.DeviceNr, r.ZeitzonenNr, r.sBytes, r.LetzteAenderung_am, r.LetzteAenderung_von,
         s.TransponderTyp, s.TransponderSNr, s.KartenNr, s.Name, s.Vorname, s.gesperrt,
         s.Gueltig_von, s.Gueltig_bis, s.ST_S1, s.ST_S2, s.ST_I1, s.MandantNr AS StammMandantNr,
         d.DeviceTyp, d.LeserNr, d.Beschreibung AS Device_Beschreibung, d.DX_I4, d.DX_S2, d.Status,
         d.MandantNr, z.Beschreibung AS ZZonen_Beschreibung
  FROM quadalin.device_rechte r
  JOIN quadalin.stamms s ON s.StammNr = r.StammNr
  JOIN quadalin.devices d ON d.DeviceNr = r.DeviceNr
  LEFT JOIN quadalin.zeitzonen z ON z.ZeitzonenNr = r.ZeitzonenNr;

CREATE OR REPLACE VIEW quadalin.vdevice_temprechte AS
  SELECT t.LfdNr, t.StammNr, t.DeviceNr, t.ZeitzonenNrZuvor, t.ZeitzonenNr,
         t.Gueltig_von AS TempGueltigVon, t.Gueltig_bis AS TempGueltigBis,
         t.gu_von_aktivieren AS TempGuVonAktivieren, t.gu_bis_deaktivieren AS TempGuBisDeaktivieren,
         t.Erstellt_am AS ErstelltAm, t.Erstellt_von AS ErstelltVon,
         t.LetzteAenderung_am AS LetzteAenderungAm, t.LetzteAenderung_von AS LetzteAenderungVon,
         s.TransponderTyp, s.TransponderSNr, s.Name, s.Vorname, s.KartenNr, s.gesperrt,
         s.Gueltig_von AS StammGueltigVon, s.Gueltig_bis AS StammGueltigBis, s.MandantNr AS StammMandantNr,
         d.LineNr, d.DeviceTyp, d.Beschreibung AS DeviceDesc, d.LeserNr, d.MandantNr AS DeviceMandantNr,
         z.Beschreibung AS TimezoneDesc
  FROM quadalin.device_temprechte t
  JOIN quadalin.stamms s ON s.StammNr = t.StammNr
  JOIN quadalin.devices d ON d.DeviceNr = t.DeviceNr
  LEFT JOIN quadalin.zeitzonen z ON z.ZeitzonenNr = t.ZeitzonenNr;

CREATE OR REPLACE VIEW domtronic.vdevice_temprechte AS
  SELECT t.LfdNr, t.StammNr, t.DeviceNr, t.ZeitzonenNrZuvor, t.ZeitzonenNr,
         t.Gueltig_von AS TempGueltigVon, t.Gueltig_bis AS TempGueltigBis,
         t.gu_von_aktivieren AS TempGuVonAktivieren, t.gu_bis_deaktivieren AS TempGuBisDeaktivieren,
         t.Erstellt_am AS ErstelltAm, t.Erstellt_von AS ErstelltVon,
         t.LetzteAenderung_am AS LetzteAenderungAm, t.LetzteAenderung_von AS LetzteAenderungVon,
         s.TransponderTyp, s.TransponderSNr, s.Name, s.Vorname, s.KartenNr, s.gesperrt,
         s.Gueltig_von AS StammGueltigVon, s.Gueltig_bis AS StammGueltigBis, s.MandantNr AS StammMandantNr,
         d.LineNr, d.DeviceTyp, d.Beschreibung AS DeviceDesc, d.LeserNr, d.MandantNr AS DeviceMandantNr,
         CAST(NULL AS CHAR(60)) AS TimezoneDesc
  FROM domtronic.device_temprechte t
  JOIN domtronic.stamms s ON s.StammNr = t.StammNr
  JOIN domtronic.devices d ON d.DeviceNr = t.DeviceNr;

CREATE OR REPLACE VIEW quadalin.vgruppen AS
  SELECT g.*, m.Beschreibung AS Mandant_Beschreibung
  FROM quadalin.gruppen g LEFT JOIN quadalin.mandanten m ON m.MandantNr = g.MandantNr;

CREATE OR REPLACE VIEW quadalin.vgruppen_zuordnung AS
  SELECT z.GruppenNr, z.StammNr, z.MandantNr, g.Beschreibung AS Gruppen_Beschreibung, g.GP_C4
  FROM quadalin.gruppen_zuordnung z JOIN quadalin.gruppen g ON g.GruppenNr = z.GruppenNr;

CREATE OR REPLACE VIEW quadalin.vdevice_gpzuordnung AS
  SELECT dg.GruppenNr, dg.DeviceNr, dg.ZeitzonenNr, dg.MandantNr,
         d.DeviceTyp, d.LeserNr, d.DX_S4, d.Beschreibung AS Device_Beschreibung,
         d.MandantNr AS Device_MandantNr, z.Beschreibung AS Zeitzone_Beschreibung
  FROM quadalin.device_gpzuordnung dg
  JOIN quadalin.devices d ON d.DeviceNr = dg.DeviceNr
  LEFT JOIN quadalin.zeitzonen z ON z.ZeitzonenNr = dg.ZeitzonenNr;

-- Group devices in area mode (USE_AREA_ZUO): the group's devices.
CREATE OR REPLACE VIEW quadalin.vdevice_be_gpzuordnung AS
  SELECT dg.GruppenNr, dg.DeviceNr, dg.ZeitzonenNr FROM quadalin.device_gpzuordnung dg;

CREATE OR REPLACE VIEW quadalin.vstamms_gpzuordnung AS
  SELECT gz.StammNr, gz.GruppenNr, dg.DeviceNr, dg.ZeitzonenNr
  FROM quadalin.gruppen_zuordnung gz JOIN quadalin.device_gpzuordnung dg ON dg.GruppenNr = gz.GruppenNr;

-- Area mode: the device of the group assignment is the area device.
CREATE OR REPLACE VIEW quadalin.vstamms_be_gpzuordnung AS
  SELECT gz.StammNr, gz.GruppenNr, dg.DeviceNr, dg.DeviceNr AS AreaDeviceNr, dg.ZeitzonenNr
  FROM quadalin.gruppen_zuordnung gz JOIN quadalin.device_gpzuordnung dg ON dg.GruppenNr = gz.GruppenNr;

CREATE OR REPLACE VIEW quadalin.vstamms_gueltigx AS
  SELECT s.StammNr, s.TransponderTyp, s.gesperrt, s.MandantNr, s.Gueltig_von AS StammGueltigVon,
         s.Gueltig_bis AS StammGueltigBis, x.Gueltig_von AS GueltigXVon, x.Gueltig_bis AS GueltigXBis
  FROM quadalin.stamms s JOIN quadalin.stamm_gueltigx x ON x.StammNr = s.StammNr;

-- Column order as evt5-export (032) reads select *: EreignisInfo follows EreignisInfoNr.
CREATE OR REPLACE VIEW quadalin.vereignisse AS
  SELECT e.LfdNr, e.SystemDatum, e.EreignisDatum, e.EreignisNr, e.EreignisLogNr, e.DeviceNr, e.DeviceTyp,
         e.DeviceSerienNr, e.LeserNr, e.DeviceDesc, e.StammNr, e.TransponderTyp, e.TransponderSNr, e.KartenNr,
         e.EreignisInfoNr, i.EreignisInfo, e.ZE_Buchung, e.MandantNr, e.UniqueCheck
  FROM quadalin.ereignisse e LEFT JOIN quadalin.ereignis_infos i ON i.EreignisInfoNr = e.EreignisInfoNr;

CREATE OR REPLACE VIEW quadalin.vereignis_info_devices AS
  SELECT x.EreignisInfoNr, d.DeviceNr, d.DeviceTyp, d.Beschreibung, d.LeserNr, d.MandantNr
  FROM quadalin.ereignis_info_devices x JOIN quadalin.devices d ON d.DeviceNr = x.DeviceNr;

CREATE OR REPLACE VIEW quadalin.vio_device_zuordnung AS
  SELECT io.*, d.DeviceTyp, d.LeserNr, d.LineNr, d.Beschreibung
  FROM quadalin.io_device_zuordnung io JOIN quadalin.devices d ON d.DeviceNr = io.I_DeviceNr;

CREATE OR REPLACE VIEW quadalin.vaufenthalt1 AS
  SELECT a.*, s.Feld1, s.Feld2, s.Feld3, s.MandantNr
  FROM quadalin.aufenthalt a LEFT JOIN quadalin.stamms s ON s.StammNr = a.StammNr;
