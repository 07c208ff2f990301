-- Schema of the edoka database as EDKB09 uses it. Read by the SQL Server stand-in
-- (stubs/SqlServer) to create edoka.sqlite on first use; plain T-SQL, one statement per table.
CREATE TABLE applikation (
  applikationsnr int PRIMARY KEY,
  version varchar(255),
  dokument_server varchar(255),
  net_use bit,
  logisches_laufwerk varchar(255),
  pfad_dokumente varchar(255),
  pfad_word_vorlagen varchar(255),
  pfad_excel_vorlagen varchar(255),
  pfad_temporaer_dokumente varchar(255),
  user_fileserver varchar(255),
  passwort_fileserver varchar(255),
  passwort_wordvorlagen varchar(255),
  passwort_excelvorlagen varchar(255),
  report_db varchar(255),
  report_server varchar(255),
  pfad_reportdateien varchar(255),
  user_report varchar(255),
  passwort_report varchar(255),
  barcode_font varchar(255),
  bcfont_groesse int,
  mailadresse varchar(255),
  showlogin bit,
  mandantnr int,
  aktiv bit,
  erstellt_am datetime,
  mutiert_am datetime,
  mutierer int,
  letzter_cold_run datetime,
  letzer_ams_run datetime,
  letzter_rdm_run datetime,
  letzter_host_run datetime,
  rdmstunden int,
  coldstunden int,
  amsstunden int,
  hoststunden int,
  coldsystem varchar(255),
  colduser varchar(255),
  coldpassword varchar(255),
  coldgui varchar(255),
  Passwort_vorlagenverwaltung varchar(255),
  Anzahl_Cold_Viewer int,
  Zeitintervall_in_Minuten int,
  coldstart varchar(255),
  videomenu varchar(255)
);
CREATE TABLE edex_sb_serienbrief (
  serienbriefnr int IDENTITY(1,1) PRIMARY KEY,
  bezeichnung varchar(255),
  verantwortlich int,
  postzustellung int,
  dokumentdatum datetime,
  zustaendig int,
  unterschriftlinks int,
  unterschriftrechts int,
  team int,
  archivdatum datetime,
  termin datetime,
  bemerkung varchar(1024),
  erstellt_am datetime,
  mutiert_am datetime,
  mutierer int,
  aktiv bit,
  status int,
  dokumenttypnr int,
  windowwidth int,
  windowheight int,
  treewidth int,
  fehlerhaft int,
  inBearbeitung int,
  erstellt int,
  gedruckt int,
  bestaetigt int,
  ausgeloest int,
  bldossier int
);
CREATE TABLE edex_sb_empfaenger (
  eintragnr int IDENTITY(1,1) PRIMARY KEY,
  serienbriefnr int,
  empfaenger image
);
CREATE TABLE edex_sb_vorlage (
  serienbriefnr int PRIMARY KEY,
  vorlage image,
  dateiextension varchar(10)
);
CREATE TABLE edex_sb_druckjob (
  druckjobnr int IDENTITY(1,1) PRIMARY KEY,
  serienbriefnr int,
  status int,
  erstellt_am datetime,
  mutiert_am datetime,
  mutierer int,
  druckjob image,
  druckjobid varchar(50),
  aktiv bit
);
CREATE TABLE dokumenttyp (
  dokumenttypnr int PRIMARY KEY,
  bezeichnung varchar(255),
  nurnative bit,
  office_vorlagenr int,
  dokumentid_bdr bit
);
CREATE TABLE mitarbeiter (
  mitarbeiternr int PRIMARY KEY,
  tgnummer varchar(20)
);
CREATE TABLE edex_sb_feldwert (
  partnernr varchar(11),
  feld varchar(50),
  wert varchar(255)
);
CREATE TABLE edex_sb_dokumentid (
  naechste_nr int
);
CREATE TABLE regionentextfeld (
  office_vorlagennr int,
  teamnr int,
  dokumenttypnr int,
  [left] float,
  top float,
  width float,
  height float,
  inhalt varchar(255),
  font varchar(255),
  fontsize int,
  page int,
  spacing int,
  allcaps int
);
CREATE TABLE sendmail (
  mailnr int IDENTITY(1,1) PRIMARY KEY,
  email varchar(255),
  betreff varchar(255),
  meldung varchar(1024),
  gesendet_am datetime
);
