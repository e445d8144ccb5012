-- Part 001: the tables the address server reads and writes, with the columns and types its code uses
-- (the SQL text in clsSQL*.vb, the Field names it reads and writes, the property types of the item classes).
-- Types: text TEXT COLLATE NOCASE (the code compares case-insensitively), whole numbers INT, yes/no BIT,
-- dates DATETIME, doubles FLOAT, long text TEXT. The database layer reads INT back as Integer, BIGINT as
-- Long, BIT as Boolean, DATETIME as Date, FLOAT as Double.
-- Ids are computed by the code as max + 1, so they are plain INT keys; only adrAnsprechpartner counts
-- its own key. Identifiers ignore case, so one column serves both spellings the code uses
-- (StrASse / Strasse, DatumErfASst / DatumErfasst, UserErfASst / UserErfasst, GenerellerNachlASs / ...).
-- adrSonderPreise and adrKonditionen are left out: only clsSQL methods without a caller use them.

-- Addresses. AdrNrGes = AdrNrA & AdrNrN. Anrede, Ort, OrtPstf, BriefAnrede, Selekt1, Selekt2 and Bank
-- point at the lookup tables below (-1 = none, see their -1 rows); Kontakt1..3 at adrKontakte (-1 = none).
CREATE TABLE adrAdressen (
  AdrNrGes TEXT COLLATE NOCASE PRIMARY KEY,
  AdrNrA TEXT COLLATE NOCASE,
  AdrNrN INT,
  AdressArt INT,                      -- 0 debtor, 1 creditor, -1 none
  Anrede INT,
  Vorname TEXT COLLATE NOCASE,
  Name TEXT COLLATE NOCASE,
  Zusatz TEXT COLLATE NOCASE,
  StrASse TEXT COLLATE NOCASE,
  StrASsePstf TEXT COLLATE NOCASE,
  Ort INT,
  OrtPstf INT,
  Latitude FLOAT,
  Longitude FLOAT,
  SperrVermerk INT,
  SperrVermerkText TEXT COLLATE NOCASE,
  DebitKreditNr INT,
  Kontakt1 INT,
  Kontakt2 INT,
  Kontakt3 INT,
  BenutzerFeld1 TEXT COLLATE NOCASE,
  BenutzerFeld2 TEXT COLLATE NOCASE,
  BenutzerFeld3 TEXT COLLATE NOCASE,
  BenutzerFeld4 TEXT COLLATE NOCASE,
  BenutzerFeld5 TEXT COLLATE NOCASE,
  DatumErfASst DATETIME,
  UserErfASst TEXT COLLATE NOCASE,
  DatumAenderung DATETIME,
  UserAenderung TEXT COLLATE NOCASE,
  DatumLetzterZugriff DATETIME,
  UserLetzterZugriff TEXT COLLATE NOCASE,
  SyncDate TEXT COLLATE NOCASE,       -- free text from the caller, '' allowed (UpdateAdressSyncDate)
  Waehrung TEXT COLLATE NOCASE,
  AbteilungsNr INT,
  UmsatzSteuerID TEXT COLLATE NOCASE,
  MwStPflicht BIT,                    -- written 1 / 0
  EigeneKundenNr TEXT COLLATE NOCASE,
  BriefAnrede INT,
  Selekt1 INT,
  Selekt2 INT,
  KreditLimit FLOAT,
  MahnSperre BIT,
  KST TEXT COLLATE NOCASE,
  Hinweis TEXT,                       -- RTF or plain text
  KtoNr TEXT COLLATE NOCASE,
  KtoNrN BIGINT,                      -- digits of KtoNr (Long), -1 when it has none
  IBAN TEXT COLLATE NOCASE,
  Bank INT,
  RechnungsMail TEXT COLLATE NOCASE,
  SonderFaktor INT,
  GenerellerNachlASs FLOAT,
  ZahlungsKondition INT,
  FibuStatus INT,                     -- 0 unchanged, 1 new, 2 changed
  InfoText TEXT,
  AusgenommeneKostenarten TEXT COLLATE NOCASE
);

-- The fields shared across companies (base-data database), used when bnContrl.ini names
-- AllgemeineAdressfelder: the same columns as adrAdressen, written with the same statements.
CREATE TABLE grdAdressen (
  AdrNrGes TEXT COLLATE NOCASE PRIMARY KEY,
  AdrNrA TEXT COLLATE NOCASE,
  AdrNrN INT,
  AdressArt INT,
  Anrede INT,
  Vorname TEXT COLLATE NOCASE,
  Name TEXT COLLATE NOCASE,
  Zusatz TEXT COLLATE NOCASE,
  StrASse TEXT COLLATE NOCASE,
  StrASsePstf TEXT COLLATE NOCASE,
  Ort INT,
  OrtPstf INT,
  Latitude FLOAT,
  Longitude FLOAT,
  SperrVermerk INT,
  SperrVermerkText TEXT COLLATE NOCASE,
  DebitKreditNr INT,
  Kontakt1 INT,
  Kontakt2 INT,
  Kontakt3 INT,
  BenutzerFeld1 TEXT COLLATE NOCASE,
  BenutzerFeld2 TEXT COLLATE NOCASE,
  BenutzerFeld3 TEXT COLLATE NOCASE,
  BenutzerFeld4 TEXT COLLATE NOCASE,
  BenutzerFeld5 TEXT COLLATE NOCASE,
  DatumErfASst DATETIME,
  UserErfASst TEXT COLLATE NOCASE,
  DatumAenderung DATETIME,
  UserAenderung TEXT COLLATE NOCASE,
  DatumLetzterZugriff DATETIME,
  UserLetzterZugriff TEXT COLLATE NOCASE,
  SyncDate TEXT COLLATE NOCASE,
  Waehrung TEXT COLLATE NOCASE,
  AbteilungsNr INT,
  UmsatzSteuerID TEXT COLLATE NOCASE,
  MwStPflicht BIT,
  EigeneKundenNr TEXT COLLATE NOCASE,
  BriefAnrede INT,
  Selekt1 INT,
  Selekt2 INT,
  KreditLimit FLOAT,
  MahnSperre BIT,
  KST TEXT COLLATE NOCASE,
  Hinweis TEXT,
  KtoNr TEXT COLLATE NOCASE,
  KtoNrN BIGINT,
  IBAN TEXT COLLATE NOCASE,
  Bank INT,
  RechnungsMail TEXT COLLATE NOCASE,
  SonderFaktor INT,
  GenerellerNachlASs FLOAT,
  ZahlungsKondition INT,
  FibuStatus INT,
  InfoText TEXT,
  AusgenommeneKostenarten TEXT COLLATE NOCASE
);

-- Salutations. AnredeStatus 0 hidden / 1 shown; BriefAnredeId = adrBriefAnreden (-1 = none).
CREATE TABLE adrAnreden (
  AnredeID INT PRIMARY KEY,
  Anrede TEXT COLLATE NOCASE,
  AnredeStatus INT,
  BriefAnredeId INT
);

-- Letter salutations with the placeholders $V $N $A. BriefAnredeStatus 0 hidden / 1 shown.
CREATE TABLE adrBriefAnreden (
  BriefAnredeID INT PRIMARY KEY,
  BriefAnrede TEXT COLLATE NOCASE,
  BriefAnredeStatus INT
);

-- Places; OrtTyp 0 street / 1 PO box. PLZN = the digits of PLZ (-1 when it has none).
CREATE TABLE adrOrte (
  OrtID INT PRIMARY KEY,
  Land TEXT COLLATE NOCASE,
  PLZ TEXT COLLATE NOCASE,
  PLZN INT,
  Ort TEXT COLLATE NOCASE,
  OrtTyp INT
);

-- Selection values of the lists Selekt1 (SelektIndex 1) and Selekt2 (SelektIndex 2).
CREATE TABLE adrSelekts (
  SelektID INT PRIMARY KEY,
  Selekt TEXT COLLATE NOCASE,
  SelektIndex INT
);

-- Banks. BLZN = the digits of BLZ (-1 when it has none).
CREATE TABLE adrBanken (
  BankId INT PRIMARY KEY,
  BLZ TEXT COLLATE NOCASE,
  BLZN INT,
  Bank TEXT COLLATE NOCASE,
  BIC TEXT COLLATE NOCASE
);

-- Contacts of an address or of a contact person. KontaktArt -1 none, 0 phone, 1 fax, 2 mail,
-- 3 internet, 4 mobile, 5 info; KontaktArtTyp -1 none, 0 private, 1 business. TelNrN = the digits of
-- a phone, fax or mobile number as text, else '-1'. AnsprechpartnerId -1 = the address's own contact.
CREATE TABLE adrKontakte (
  KontaktId INT PRIMARY KEY,
  AdrNrGes TEXT COLLATE NOCASE,
  KontaktArt INT,
  KontaktArtTyp INT,
  Kontakt TEXT COLLATE NOCASE,
  KontaktName TEXT COLLATE NOCASE,
  Bemerkung TEXT COLLATE NOCASE,
  TelNrN TEXT COLLATE NOCASE,
  AnsprechpartnerId INT
);

-- Contact persons of an address; the key is counted by the database and read back after an insert.
-- Geburtstag is only read (into a String property), never written by the code.
CREATE TABLE adrAnsprechpartner (
  AnsprechpartnerId INTEGER PRIMARY KEY AUTOINCREMENT,
  AdrNrGes TEXT COLLATE NOCASE,
  Anrede INT,
  Nachname TEXT COLLATE NOCASE,
  Vorname TEXT COLLATE NOCASE,
  Zusatz TEXT COLLATE NOCASE,
  Bemerkung TEXT COLLATE NOCASE,
  Geburtstag TEXT COLLATE NOCASE,
  BenutzerFeld1 TEXT COLLATE NOCASE,
  BenutzerFeld2 TEXT COLLATE NOCASE,
  BenutzerFeld3 TEXT COLLATE NOCASE,
  BenutzerFeld4 TEXT COLLATE NOCASE,
  BenutzerFeld5 TEXT COLLATE NOCASE
);

-- Full-text index: one row per address and upper-case word; TextRechKey = AdrNrGes & "|" & SuchWort.
CREATE TABLE adrTextRecherche (
  TextRechKey TEXT COLLATE NOCASE PRIMARY KEY,
  SuchWort TEXT COLLATE NOCASE,
  AdrNrGes TEXT COLLATE NOCASE
);

-- Discounts; RabattKey = AdrNrGes & Katalog & RabattGruppe.
CREATE TABLE adrRabatte (
  RabattKey TEXT COLLATE NOCASE PRIMARY KEY,
  AdrNrGes TEXT COLLATE NOCASE,
  Rabatt FLOAT,
  RabattGruppe TEXT COLLATE NOCASE,
  Katalog TEXT COLLATE NOCASE
);

-- Special factors per cost type; SonderFaktorKey = AdrNrGes & "_" & KostenArt.
CREATE TABLE adrSonderFaktoren (
  SonderFaktorKey TEXT COLLATE NOCASE PRIMARY KEY,
  AdrNrGes TEXT COLLATE NOCASE,
  SonderFaktor FLOAT,
  KostenArt INT,
  Material INT,
  Lohn INT
);

-- Distribution lists.
CREATE TABLE adrVerteiler (
  VerteilerID INT PRIMARY KEY,
  Verteiler TEXT COLLATE NOCASE
);

-- An address on a distribution list; AdressVerteilerKey = AdrNrGes & the list id in 6 digits.
CREATE TABLE adrAdressVerteiler (
  AdressVerteilerKey TEXT COLLATE NOCASE PRIMARY KEY,
  VerteilerId INT,
  AdrNrGes TEXT COLLATE NOCASE
);

-- The -1 rows new addresses point to: InsertAdresseNew stores -1 in every lookup column and an empty
-- lookup text saves as -1, while the address queries INNER JOIN these tables, so without them such an
-- address would drop out of every query. The lists skip them with "... Id > -1". The values are those
-- of a blank entry (NewAnrede, NewOrt, NewBank ...), so such an address reads back empty texts.
-- One adrOrte row serves the street and the PO-box join (both join on OrtID), one adrSelekts row
-- both selection joins (SelektIndex 0: in neither list).
INSERT INTO adrAnreden (AnredeID, Anrede, AnredeStatus, BriefAnredeId) VALUES (-1, '', 0, -1);
INSERT INTO adrBriefAnreden (BriefAnredeID, BriefAnrede, BriefAnredeStatus) VALUES (-1, '', 0);
INSERT INTO adrOrte (OrtID, Land, PLZ, PLZN, Ort, OrtTyp) VALUES (-1, '', '', -1, '', 0);
INSERT INTO adrSelekts (SelektID, Selekt, SelektIndex) VALUES (-1, '', 0);
INSERT INTO adrBanken (BankId, BLZ, BLZN, Bank, BIC) VALUES (-1, '', -1, '', '');
