-- Stand-in for SQL Server: the TXP database (time recording), reached through the connection
-- file's second line. It serves the procedure of the TXP report.
CREATE TABLE dbo.stunden (mitarbeiter text NOT NULL, datum timestamp NOT NULL, stunden int NOT NULL);

CREATE FUNCTION dbo.rpt_txp_stunden(sqlwhere text DEFAULT '')
RETURNS TABLE ("Mitarbeiter" text, "Datum" timestamp, "Stunden" int)
LANGUAGE plpgsql AS $$
BEGIN
  RETURN QUERY EXECUTE 'SELECT mitarbeiter, datum, stunden FROM dbo.stunden WHERE ' || dbo.tsql_where(sqlwhere)
    || ' ORDER BY datum, mitarbeiter';
END $$;

INSERT INTO dbo.stunden VALUES
  ('Anna Meier', date_trunc('month', localtimestamp), 8),
  ('Beat Keller', date_trunc('month', localtimestamp), 6),
  ('Anna Meier', date_trunc('month', localtimestamp) + interval '1 day', 4);
