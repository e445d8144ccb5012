-- Part 003: the tables technician scheduling reads and writes. Run after part 002's schema.sql,
-- which creates Personal (PersonalNr, fkRegelarbeitszeit), RegelArbeitsZeit and FeierTage.
-- adrKontakte belongs to part 001's schema.

-- Appointments. Art 'M','P','R','S'; Typ 'P','R','W','O'; Status '4' = closed, '5'; TerminArt 'F'.
CREATE TABLE MontStrgTermine (
  TerminID INTEGER PRIMARY KEY AUTOINCREMENT,
  Art TEXT COLLATE NOCASE,
  Typ TEXT COLLATE NOCASE,
  Status TEXT COLLATE NOCASE,
  TypNr TEXT COLLATE NOCASE,
  TerminArt TEXT COLLATE NOCASE,
  WV BIT,
  Kurzbezeichnung TEXT COLLATE NOCASE,
  Beschreibung TEXT COLLATE NOCASE,
  TerminDauertermin TEXT COLLATE NOCASE,
  Adresse TEXT COLLATE NOCASE,
  WartMK INT,
  WartTerminNr TEXT COLLATE NOCASE,
  TerminVon DATETIME,
  TerminBis DATETIME,
  WVDatum DATETIME,
  Private BIT,
  InternExtern BIT,
  BStatus INT,
  BTyp INT,
  TerminSerieID INT,
  Createuser TEXT COLLATE NOCASE,
  Createdate DATETIME,
  Edituser TEXT COLLATE NOCASE,
  Editdate DATETIME,
  PictureIndex INT,
  IDSERIE INT,
  ausSerieEntfernt BIT,
  RAZ FLOAT,
  SyncDate DATETIME,
  SyncItemID TEXT COLLATE NOCASE,
  KundenterminerinnerungAktiv BIT,
  KundenterminerinnerungArt INT,
  KundenterminerinnerungEmpfaenger TEXT COLLATE NOCASE,
  KundenterminerinnerungDatum DATETIME,
  KundenterminerinnerungErfolgreichVersendet TEXT COLLATE NOCASE
);

-- The people of an appointment. PersNr holds a PersonalNr or a login code; PersArt 1 = technician.
CREATE TABLE MontStrgPers (
  ID INTEGER PRIMARY KEY AUTOINCREMENT,
  fkTerminID INT,
  PersNr TEXT COLLATE NOCASE,
  PersArt INT,
  SyncDate DATETIME
);

-- Appointment series (joined by MontStrgTermine.TerminSerieID or IDSERIE).
CREATE TABLE MontStrgTerminSerie (
  SerienID INTEGER PRIMARY KEY AUTOINCREMENT,
  Beginn DATETIME,
  Ende DATETIME,
  SerienMuster TEXT COLLATE NOCASE
);

-- History of the move-appointment dialog: one row per save.
CREATE TABLE MontStrgTerminVerschiebungMM (
  ID INTEGER PRIMARY KEY AUTOINCREMENT,
  fkTerminID INT,
  Createuser TEXT COLLATE NOCASE,
  Createdate DATETIME,
  Edituser TEXT COLLATE NOCASE,
  Editdate DATETIME,
  TerminVonAlt DATETIME,
  TerminBisAlt DATETIME,
  TerminVonNeu DATETIME,
  TerminBisNeu DATETIME,
  Beschreibung TEXT COLLATE NOCASE,
  MMSync BIT
);

-- Journal of the mobile technicians' app: Status 41 = handed out; a MobLog row = taken by the device.
CREATE TABLE Montjourn (
  MontJournID INTEGER PRIMARY KEY AUTOINCREMENT,
  TerminID INT,
  Status INT
);
CREATE TABLE MontjournMobLog (
  fkMontJournID INT
);

-- Maintenance orders (fkMontStrgTermine -1 = not scheduled) and contracts.
CREATE TABLE WartAuftraege (
  AuftragsNr TEXT COLLATE NOCASE PRIMARY KEY,
  fkMontStrgTermine INT,
  TerminDatum DATETIME
);
CREATE TABLE Wartvertraege (
  AnlagenNr TEXT COLLATE NOCASE PRIMARY KEY,
  Kalkstunden FLOAT
);

-- Project and time-and-material positions: planned work times per unit (PosAztEH 'Minuten',
-- 'Stunden', 'Arb.Einh'); PosUNr NULL = top-level position.
CREATE TABLE Position (
  PosProj TEXT COLLATE NOCASE,
  PosSAKZ TEXT COLLATE NOCASE,
  PosSASZ TEXT COLLATE NOCASE,
  PosUNr INT,
  PosAztEH TEXT COLLATE NOCASE,
  PosAztW FLOAT,
  PosAztB FLOAT,
  PosMenge FLOAT
);
CREATE TABLE RegiePos (
  PosProj TEXT COLLATE NOCASE,
  PosSAKZ TEXT COLLATE NOCASE,
  PosSASZ TEXT COLLATE NOCASE,
  PosUNr INT,
  PosAztEH TEXT COLLATE NOCASE,
  PosAztW FLOAT,
  PosAztB FLOAT,
  PosMenge FLOAT
);

-- Program users: UserRights holds one digit per program part (character ProgrammTeil + 2).
CREATE TABLE [User] (
  UserID TEXT COLLATE NOCASE PRIMARY KEY,
  UserRights TEXT COLLATE NOCASE
);

-- Login names of the second (server) database.
CREATE TABLE logBenutzer (
  Anmeldekuerzel TEXT COLLATE NOCASE PRIMARY KEY,
  Vorname TEXT COLLATE NOCASE,
  Nachname TEXT COLLATE NOCASE
);

-- Call counts of the connector functions (bnContrl.ini [ALVEDOR] Logging=1): one row per
-- combination of the four names, Timestamp = first call.
CREATE TABLE ConnectorLog (
  ConnectorFunction TEXT COLLATE NOCASE,
  ConnectorType TEXT COLLATE NOCASE,
  CallingFunction TEXT COLLATE NOCASE,
  CallingType TEXT COLLATE NOCASE,
  Timestamp DATETIME,
  Count INT,
  PRIMARY KEY (ConnectorFunction, ConnectorType, CallingFunction, CallingType)
);

-- Personal (from part 002): the columns part 003 reads besides PersonalNr and fkRegelarbeitszeit.
ALTER TABLE Personal ADD COLUMN BenutzerID TEXT COLLATE NOCASE;
ALTER TABLE Personal ADD COLUMN Name TEXT COLLATE NOCASE;
ALTER TABLE Personal ADD COLUMN AdrKuerzel TEXT COLLATE NOCASE;
