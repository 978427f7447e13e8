-- Stand-in for SQL Server: helpers that both databases (main and TXP) have.
CREATE SCHEMA IF NOT EXISTS dbo;

-- First (anfang = 1) or last moment of a period: LastWeek, ActWeek, LastMonth, ActMonth,
-- LastQuarter, ActQuarter, LastYear, ActYear. Weeks start on Monday.
CREATE OR REPLACE FUNCTION dbo.get_dateperiode(periode text, anfang int) RETURNS timestamp
LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN anfang = 1 THEN b ELSE b + i - interval '1 second' END
  FROM (SELECT date_trunc(u, localtimestamp) - CASE WHEN lower(periode) LIKE 'last%' THEN i ELSE interval '0' END AS b, i
        FROM (SELECT u, CASE u WHEN 'week' THEN interval '7 days' WHEN 'month' THEN interval '1 month'
                               WHEN 'quarter' THEN interval '3 months' ELSE interval '1 year' END AS i
              FROM (SELECT lower(regexp_replace(periode, '^(Last|Act)', '', 'i')) AS u) x) y) z
$$;

-- Makes the WHERE text that FrmReportSelect writes in T-SQL runnable here: its
-- convert(datetime,'dd.MM.yyyy hh:mm:ss',104) becomes a timestamp; an empty text matches all rows.
CREATE OR REPLACE FUNCTION dbo.tsql_where(w text) RETURNS text
LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN coalesce(trim(w), '') = '' THEN 'true'
         ELSE regexp_replace(w, 'convert\s*\(\s*datetime\s*,\s*(''[^'']*'')\s*,\s*104\s*\)',
                             'to_timestamp(\1, ''DD.MM.YYYY HH24:MI:SS'')::timestamp', 'gi') END
$$;

-- A fixed date parameter as the program sends it: dd.MM.yyyy, with or without the time.
CREATE OR REPLACE FUNCTION dbo.param_date(v text) RETURNS timestamp
LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN coalesce(v, '') = '' THEN NULL
         WHEN length(v) > 10 THEN to_timestamp(v, 'DD.MM.YYYY HH24:MI:SS')::timestamp
         ELSE to_timestamp(v, 'DD.MM.YYYY')::timestamp END
$$;
