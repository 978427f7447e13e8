-- Stand-in for SQL Server: the program's database in PostgreSQL. Each stored procedure that the
-- program calls is a function of the same name in schema dbo; column names keep the program's case.
-- psql variable :login is the login of the employee who runs the program.

CREATE TABLE dbo.mitarbeiter (mitarbeiternr int PRIMARY KEY, login text UNIQUE NOT NULL, name text);

CREATE TABLE dbo.auswertung (
  auswertungnr int PRIMARY KEY, sql text NOT NULL,
  txp_auswertung boolean NOT NULL DEFAULT false, cr_report boolean NOT NULL, csv_report boolean NOT NULL);

-- The report tree: folders have auswertungnr 0, roots have parentid 0.
CREATE TABLE dbo.auswertung_baum (
  id int PRIMARY KEY, parentid int, bezeichnung text NOT NULL,
  auswertungnr int NOT NULL DEFAULT 0, beschreibung text NOT NULL DEFAULT '');

CREATE TABLE dbo.mitarbeiter_auswertung (mitarbeiternr int, auswertungnr int, PRIMARY KEY (mitarbeiternr, auswertungnr));

CREATE TABLE dbo.auswertungparameter (
  auswertungnr int, pos int, bezeichnung text NOT NULL, fix boolean NOT NULL, fixoperator text NOT NULL DEFAULT '',
  defaultvalue text NOT NULL DEFAULT '', editable boolean NOT NULL DEFAULT true, operator text NOT NULL DEFAULT '=',
  feldbezug text NOT NULL DEFAULT '', paramtype text NOT NULL, dbfeldname text NOT NULL DEFAULT '',
  param_name text NOT NULL DEFAULT '', PRIMARY KEY (auswertungnr, pos));

CREATE TABLE dbo.mitarbeiter_auswertungsparameter (
  mitarbeiter_auswertungsparameternr serial PRIMARY KEY, mitarbeiternr int NOT NULL, auswertungnr int NOT NULL,
  beschreibung text, parameterdaten text, titelzeile1 text, titelzeile2 text, paramprint boolean, sqlwhere text);

CREATE TABLE dbo.dokument (auswertungnr int PRIMARY KEY, dateiname text NOT NULL, datei bytea NOT NULL);

CREATE TABLE dbo.tooltip (formularname text, controlname text, tooltip text, aktiv int);

CREATE TABLE dbo.security (mitarbeiternr int, form text, object text, enabled boolean, visible boolean);

CREATE TABLE dbo.oe (id int PRIMARY KEY, parentid int, bezeichnung text NOT NULL, imageindex int NOT NULL,
  erweitertesuche text, gueltig_ab date NOT NULL DEFAULT '2000-01-01');

CREATE TABLE dbo.oe_mitarbeiter (id int PRIMARY KEY, oe int NOT NULL, name text NOT NULL);

CREATE TABLE dbo.kunde (kundennr int PRIMARY KEY, name text NOT NULL);

CREATE TABLE dbo.auftrag (
  auftragnr int PRIMARY KEY, kundennr int NOT NULL, kunde text NOT NULL, abteilung int NOT NULL,
  datum timestamp NOT NULL, betrag numeric(10,2) NOT NULL, bezahlt int NOT NULL, status text NOT NULL);

-- Data layer

CREATE FUNCTION dbo.pr_mitarbeiter_selectonewlogin(slogin text) RETURNS TABLE ("Mitarbeiternr" int, "Name" text)
LANGUAGE sql AS $$ SELECT mitarbeiternr, name FROM dbo.mitarbeiter WHERE lower(login) = lower(slogin) $$;

CREATE FUNCTION dbo.pr_auswertung_selectone(iauswertungnr int)
RETURNS TABLE ("AuswertungNr" int, "SQL" text, "TXP_Auswertung" boolean, "CR_Report" boolean, "CSV_Report" boolean)
LANGUAGE sql AS $$ SELECT auswertungnr, sql, txp_auswertung, cr_report, csv_report FROM dbo.auswertung WHERE auswertungnr = iauswertungnr $$;

CREATE FUNCTION dbo.pr_mitarbeiter_auswertungsparameter_insert(iauswertungnr int, imitarbeiternr int, sbeschreibung text,
  sparameterdaten text, stitelzeile1 text, stitelzeile2 text, ssqlwhere text, bparamprint boolean) RETURNS void
LANGUAGE sql AS $$
  INSERT INTO dbo.mitarbeiter_auswertungsparameter (mitarbeiternr, auswertungnr, beschreibung, parameterdaten,
    titelzeile1, titelzeile2, paramprint, sqlwhere)
  VALUES (imitarbeiternr, iauswertungnr, sbeschreibung, sparameterdaten, stitelzeile1, stitelzeile2, bparamprint, ssqlwhere)
$$;

CREATE FUNCTION dbo.pr_mitarbeiter_auswertungsparameter_delete(imitarbeiter_auswertungsparameternr int) RETURNS void
LANGUAGE sql AS $$
  DELETE FROM dbo.mitarbeiter_auswertungsparameter WHERE mitarbeiter_auswertungsparameternr = imitarbeiter_auswertungsparameternr
$$;

CREATE FUNCTION dbo.sp_mitarbeiter_auswertungparamter_selectall(mitarbeiternr int, auswertungnr int)
RETURNS TABLE ("Mitarbeiter_AuswertungsparameterNr" int, "Beschreibung" text, "Parameterdaten" text,
  "Titelzeile1" text, "Titelzeile2" text, "ParamPrint" boolean, "SQLWhere" text)
LANGUAGE sql AS $$
  SELECT p.mitarbeiter_auswertungsparameternr, p.beschreibung, p.parameterdaten, p.titelzeile1, p.titelzeile2, p.paramprint, p.sqlwhere
  FROM dbo.mitarbeiter_auswertungsparameter p
  WHERE p.mitarbeiternr = $1 AND p.auswertungnr = $2 ORDER BY 1
$$;

-- Report tree: every folder, and the reports the employee may run.
CREATE FUNCTION dbo.sp_auswertung_get_auswertungen(mitarbeiternr int)
RETURNS TABLE ("id" int, "Parentid" int, "Bezeichnung" text, "auswertungnr" int, "Beschreibung" text)
LANGUAGE sql AS $$
  SELECT b.id, b.parentid, b.bezeichnung, b.auswertungnr, b.beschreibung FROM dbo.auswertung_baum b
  WHERE b.auswertungnr = 0
     OR EXISTS (SELECT 1 FROM dbo.mitarbeiter_auswertung m WHERE m.mitarbeiternr = $1 AND m.auswertungnr = b.auswertungnr)
  ORDER BY b.id
$$;

CREATE FUNCTION dbo.sp_rpt_get_auswertungparameter(auswertungnr int)
RETURNS TABLE ("Bezeichnung" text, "Fix" boolean, "FixOperator" text, "Defaultvalue" text, "Editable" boolean,
  "Operator" text, "Feldbezug" text, "Paramtype" text, "DBfeldname" text, "Param_Name" text)
LANGUAGE sql AS $$
  SELECT bezeichnung, fix, fixoperator, defaultvalue, editable, operator, feldbezug, paramtype, dbfeldname, param_name
  FROM dbo.auswertungparameter p WHERE p.auswertungnr = $1 ORDER BY pos
$$;

CREATE FUNCTION dbo.sp_rpt_get_rptdatei(auswertungnr int) RETURNS TABLE ("Dateiname" text, "Datei" bytea)
LANGUAGE sql AS $$ SELECT dateiname, datei FROM dbo.dokument d WHERE d.auswertungnr = $1 $$;

CREATE FUNCTION dbo.my_tooltip_get_data()
RETURNS TABLE ("Formularname" text, "Controlname" text, "ToolTip" text, "Aktiv" int)
LANGUAGE sql AS $$ SELECT formularname, controlname, tooltip, aktiv FROM dbo.tooltip $$;

CREATE FUNCTION dbo.my_security_get_data(mitarbeiternr int)
RETURNS TABLE ("form" text, "object" text, "enabled" boolean, "visible" boolean)
LANGUAGE sql AS $$ SELECT form, object, enabled, visible FROM dbo.security s WHERE s.mitarbeiternr = $1 $$;

-- Organisation trees
CREATE FUNCTION dbo.sp_get_struktur_oe(per timestamp)
RETURNS TABLE ("id" int, "Parentid" int, "Bezeichnung" text, "ImageIndex" int, "ErweiterteSuche" text)
LANGUAGE sql AS $$ SELECT id, parentid, bezeichnung, imageindex, erweitertesuche FROM dbo.oe WHERE gueltig_ab <= per ORDER BY id $$;

CREATE FUNCTION dbo.sp_rpt_oema()
RETURNS TABLE ("id" int, "Parentid" int, "Bezeichnung" text, "ImageIndex" int, "ErweiterteSuche" text)
LANGUAGE sql AS $$
  SELECT id, parentid, bezeichnung, imageindex, erweitertesuche FROM dbo.oe
  UNION ALL SELECT id, oe, name, 1, '' FROM dbo.oe_mitarbeiter ORDER BY 1
$$;

-- Lookup for a parameter's values (Feldbezug "SP_Kunden")
CREATE FUNCTION dbo.sp_kunden() RETURNS TABLE ("Bezeichnung" text, "KeyValue" int)
LANGUAGE sql AS $$ SELECT name, kundennr FROM dbo.kunde ORDER BY name $$;

-- Reports: @sqlwhere is the filter FrmReportSelect builds, the others are its fixed parameters.
CREATE FUNCTION dbo.rpt_auftraege(sqlwhere text DEFAULT '', abteilungen text DEFAULT '')
RETURNS TABLE ("Auftragnr" int, "Kunde" text, "Abteilung" int, "Datum" timestamp, "Betrag" numeric, "Bezahlt" int, "Status" text)
LANGUAGE plpgsql AS $$
BEGIN
  RETURN QUERY EXECUTE 'SELECT auftragnr, kunde, abteilung, datum, betrag, bezahlt, status FROM dbo.auftrag WHERE ('
    || dbo.tsql_where(sqlwhere) || ') AND ($1 = '''' OR abteilung = ANY (string_to_array($1, '','')::int[])) ORDER BY auftragnr'
    USING coalesce(abteilungen, '');
END $$;

CREATE FUNCTION dbo.rpt_umsatz(sqlwhere text DEFAULT '', von text DEFAULT '', bis text DEFAULT '')
RETURNS TABLE ("Kunde" text, "Auftraege" bigint, "Umsatz" numeric)
LANGUAGE plpgsql AS $$
BEGIN
  RETURN QUERY EXECUTE 'SELECT kunde, count(*), sum(betrag) FROM dbo.auftrag WHERE (' || dbo.tsql_where(sqlwhere)
    || ') AND ($1 IS NULL OR datum >= $1) AND ($2 IS NULL OR datum <= $2) GROUP BY kunde ORDER BY kunde'
    USING dbo.param_date(von), dbo.param_date(bis);
END $$;

-- Sample data
INSERT INTO dbo.mitarbeiter VALUES (1, :'login', 'Angemeldeter Benutzer'), (2, 'muster', 'Max Muster');

INSERT INTO dbo.auswertung VALUES
  (1, 'dbo.rpt_auftraege', false, false, true),
  (2, 'dbo.rpt_umsatz', false, true, false),
  (3, 'dbo.rpt_txp_stunden', true, true, true),
  (4, 'dbo.rpt_auftraege', false, false, true),
  (5, 'dbo.rpt_auftraege', false, false, true);

INSERT INTO dbo.auswertung_baum VALUES
  (1, 0, 'Verkauf', 0, 'Auswertungen des Verkaufs'),
  (2, 1, 'Aufträge', 1, 'Alle Aufträge mit Filter'),
  (3, 1, 'Umsatz nach Kunde', 2, 'Umsatz je Kunde als Crystal-Report'),
  (4, 0, 'Zeiterfassung', 0, 'Auswertungen aus TXP'),
  (5, 4, 'TXP Stunden', 3, 'Erfasste Stunden aus der TXP-Datenbank'),
  (6, 0, 'Archiv', 0, ''),
  (7, 6, 'Aufträge 2025', 4, 'Aufträge des Vorjahres'),
  (8, 4, 'Lohnliste', 5, 'Nur für die Personalabteilung');

INSERT INTO dbo.mitarbeiter_auswertung VALUES (1, 1), (1, 2), (1, 3), (1, 4), (2, 1);

INSERT INTO dbo.auswertungparameter VALUES
  (1, 1, 'Abteilungen', true, 'in', '', true, 'in', 'OESelectMulti', 'VARCHAR', 'abteilung', '@abteilungen'),
  (1, 2, 'Kunde', false, '', '', true, '=;<>', 'SP_Kunden', 'INT;VARCHAR', 'kundennr;kunde', ''),
  (1, 3, 'Betrag', false, '', '', true, '>;<;=;>=;<=', '', 'INT', 'betrag', ''),
  (1, 4, 'Bestelldatum', false, '', '', true, '=;<>;>=;>;<;<=', '', 'Datum', 'datum', ''),
  (1, 5, 'Bestellt vor', false, '', '', true, '<', '', 'DATUM+1', 'datum', ''),
  (1, 6, 'Bezahlt', false, '', '', true, '=', 'Ja;Nein', 'BOOLEAN', 'bezahlt', ''),
  (1, 7, 'Periode', false, '', '', true, '=', 'Letzte Woche;Letzter Monat;Letztes Quartal;Letztes Jahr;Aktuelle Woche;Aktueller Monat;Aktuelles Quartal;Aktuelles Jahr', 'DATEPART', 'datum', ''),
  (1, 8, 'Abteilung', false, '', '', true, '=;<>', 'OESelectSingle', 'INT', 'abteilung', ''),
  (1, 9, 'Status', false, '', '', true, '=;<>', 'offen;erledigt', 'VARCHAR', 'status', ''),
  (2, 1, 'Zeitraum', true, '=', 'Aktuelles Jahr', true, '=', 'Letztes Jahr;Aktuelles Jahr;Aktuelles Jahr bis Ende letzter Monat', 'DATEPART', 'datum', '@von;@bis'),
  (2, 2, 'Kunde', false, '', '', true, '=;<>', '', 'VARCHAR', 'kunde', ''),
  (3, 1, 'Mitarbeiter', false, '', '', true, '=;<>', 'OEMa', 'VARCHAR', 'mitarbeiter', ''),
  (3, 2, 'Stunden', false, '', '', true, '>;<;=', '', 'INT', 'stunden', ''),
  (4, 1, 'Ab', true, '>=', '@FIRSTOFLASTYEAR', false, '>=', '', 'Datum', 'datum', '@von'),
  (4, 2, 'Kunde', false, '', '', true, '=', '', 'VARCHAR', 'kunde', ''),
  (4, 3, 'Bezahlt', false, '', '', true, '=', 'Ja', 'BOOLEAN', 'bezahlt', '');

-- A saved parameter set: sections and/or|parameter|operator|value, each "row~text;" in the
-- order in which the window holds its boxes.
INSERT INTO dbo.mitarbeiter_auswertungsparameter (mitarbeiternr, auswertungnr, beschreibung, parameterdaten,
  titelzeile1, titelzeile2, paramprint, sqlwhere) VALUES
  (1, 2, 'Meier dieses Jahr', '6~;5~;4~;3~;2~;1~;|7~;6~;5~;4~;3~;2~Kunde;1~Zeitraum;|7~;6~;5~;4~;3~;2~=;1~=;|7~;6~;5~;4~;3~;2~Meier AG;1~Aktuelles Jahr;',
   'Umsatz Meier', '', true, '');

INSERT INTO dbo.dokument VALUES
  (2, 'Umsatz.rpt', convert_to(E'Formula Titel1\nFormula Titel2\nFormula Param1\nParameter @Firma\nSubreport Details\n', 'UTF8')),
  (3, 'Stunden.rpt', convert_to(E'Formula Titel1\nFormula Titel2\nFormula Param1\n', 'UTF8'));

INSERT INTO dbo.tooltip VALUES
  ('FrmReportSelect', 'btnSave', 'Parameter unter einer Bezeichnung sichern', 1),
  ('FrmReportSelect', 'txtTitel*', 'Titelzeile des Crystal-Reports', 1),
  ('Allgemein', 'btnAufbereitenCSV', 'Resultat als Tabelle zeigen', 1),
  ('FrmReportSelect', 'BtnInitParam', 'nicht aktiv', 0);

INSERT INTO dbo.security VALUES
  (1, 'FrmReportSelect', 'checkboxprintparam', false, true), (1, 'FrmReportSelect', 'txtbeschreibung', false, true);

INSERT INTO dbo.oe VALUES
  (1, 0, 'Geschäftsleitung', 0, 'GL'), (3, 1, 'Verkauf', 2, 'Vertrieb'), (7, 3, 'Innendienst', 2, NULL),
  (8, 7, 'Kundendienst', 2, ''), (12, 1, 'Einkauf', 2, 'Beschaffung');
INSERT INTO dbo.oe_mitarbeiter VALUES (101, 3, 'Anna Meier'), (102, 12, 'Beat Keller');

INSERT INTO dbo.kunde VALUES (1, 'Meier AG'), (2, 'Keller GmbH'), (3, 'Huber & Co'), (4, 'D''Amico SA');

-- Dates relative to today, so that the period filters always find rows.
INSERT INTO dbo.auftrag VALUES
  (1001, 1, 'Meier AG', 3, date_trunc('year', localtimestamp) + interval '2 days 10 hours', 1200.00, 1, 'erledigt'),
  (1002, 2, 'Keller GmbH', 12, date_trunc('month', localtimestamp) + interval '14 hours', 450.50, 0, 'offen'),
  (1003, 1, 'Meier AG', 7, date_trunc('year', localtimestamp) - interval '6 months', 80.00, 1, 'erledigt'),
  (1004, 3, 'Huber & Co', 3, date_trunc('week', localtimestamp) - interval '5 days', 3000.00, 0, 'offen'),
  (1005, 2, 'Keller GmbH', 12, date_trunc('year', localtimestamp) - interval '2 years', 99.90, 1, 'erledigt'),
  (1006, 4, 'D''Amico SA', 3, date_trunc('year', localtimestamp) + interval '40 days', 640.00, 0, 'offen');
