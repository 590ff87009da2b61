-- Stand-in for the IntraSell ERP schema, which can't be had: only the tables and columns that
-- ZalmeDor and the IntraSell stand-ins use. ClassDBUpgrade.ProcessAllSQLFilesStatic runs it at start.
CREATE TABLE IF NOT EXISTS buchVorgang (
  Typ varchar(10) NOT NULL, Nummer int NOT NULL, System varchar(50), Status varchar(50), KundNr int,
  Woher varchar(255), Datum datetime, Bezahlt tinyint(1), Ausgedruckt tinyint(1), Abgeschlossen tinyint(1),
  ErstelltAm datetime, ExterneReferenz varchar(255), TransportMethode varchar(50), Zustellzeit varchar(100),
  Notiz text, Summe decimal(12,4), SummeMWST decimal(12,4), SummeBrutto decimal(12,4), ZahlungsMethode varchar(255),
  PRIMARY KEY (Typ, Nummer));
CREATE TABLE IF NOT EXISTS `buchvorgang-artikel` (
  Typ varchar(10) NOT NULL, Nummer int NOT NULL, ID int NOT NULL, ArtNr int, Bezeichnung varchar(255),
  Stk decimal(12,3), Preis_Netto decimal(12,4), Preis_Brutto decimal(12,4), MWST decimal(12,4), MWSTSatz decimal(5,2),
  ErstelltAm datetime, PRIMARY KEY (Typ, Nummer, ID));
CREATE TABLE IF NOT EXISTS buchvorgaengeeigenschaften (
  VorgangTyp varchar(10) NOT NULL, Nummer int NOT NULL, Name varchar(100) NOT NULL, Value text,
  PRIMARY KEY (VorgangTyp, Nummer, Name));
CREATE TABLE IF NOT EXISTS ofAdressen (
  IDNR int NOT NULL PRIMARY KEY, Status varchar(50), Firma varchar(255), Name varchar(50), Vorname varchar(50),
  Tel varchar(50), Mobil varchar(50), Email varchar(50), AngelegtAn datetime, BHReferenz varchar(50),
  Adresse varchar(255), PLZ varchar(20), Ort varchar(50));
CREATE TABLE IF NOT EXISTS `ofadressen-settings` (IDNR int NOT NULL PRIMARY KEY, Kundengruppe varchar(50));
CREATE TABLE IF NOT EXISTS `ofadressen-weitere` (IDNR int NOT NULL PRIMARY KEY);
CREATE TABLE IF NOT EXISTS grArtikel (
  ArtNr int NOT NULL PRIMARY KEY, Bezeichnung varchar(255), Kategorie varchar(255), ExternesSystem varchar(50),
  ExterneID varchar(255), MWST decimal(5,2), PreisATS decimal(12,4), PreisATS_Brutto decimal(12,4),
  ProduktAktivOnline tinyint(1) DEFAULT 1);
CREATE TABLE IF NOT EXISTS grplz (Land int NOT NULL, PLZ varchar(20) NOT NULL, Ort varchar(50) NOT NULL, PRIMARY KEY (Land, PLZ, Ort));
CREATE TABLE IF NOT EXISTS grvariablen (Name varchar(100) NOT NULL PRIMARY KEY, Wert text);
