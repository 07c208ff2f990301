-- Schema of the journale database as EDKB09 uses it. Read by the SQL Server stand-in
-- (stubs/SqlServer) to create journale.sqlite on first use; plain T-SQL, one statement per table.
CREATE TABLE applikation (
  applikationnr int PRIMARY KEY,
  bezeichnung varchar(255)
);
CREATE TABLE journal (
  journalnr int IDENTITY(1,1) PRIMARY KEY,
  applikationnr int,
  start datetime,
  ende datetime,
  fehlerhaft bit,
  fehlerbeschreibung varchar(1024)
);
CREATE TABLE journaleintrag (
  eintragnr int IDENTITY(1,1) PRIMARY KEY,
  journalnr int,
  datumzeit datetime,
  eintrag varchar(1024)
);
CREATE TABLE Serienbrief_BL_Physiche_Ablage (
  eintragnr int IDENTITY(1,1) PRIMARY KEY,
  serienbriefnr int,
  bezeichnung varchar(255),
  TGNumer_Ersteller varchar(50),
  partnernr int,
  dokumentid varchar(255),
  timestampe datetime
);
