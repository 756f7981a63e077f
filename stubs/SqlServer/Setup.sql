-- Stands in for SQL Server: the PostgreSQL side of the stand-in. Run by it on each database it opens
-- (every statement can run again): its own tables, the functions and operators its dialect pass
-- emits, and the catalog views the repository's SQL looks up.
CREATE EXTENSION IF NOT EXISTS citext;
CREATE TABLE IF NOT EXISTS tds_procs (name text PRIMARY KEY, params text NOT NULL, body text NOT NULL);
CREATE TABLE IF NOT EXISTS tds_names (lname text PRIMARY KEY, name text NOT NULL);

CREATE OR REPLACE FUNCTION tds_addays(d timestamp, n numeric) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT d + n * interval '1 day' $$;
DO $$ BEGIN
  IF to_regtype('tbit') IS NULL THEN CREATE DOMAIN tbit AS smallint; END IF;
  IF to_regtype('tinyint') IS NULL THEN CREATE DOMAIN tinyint AS smallint; END IF;
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '+' AND oprleft = 'text'::regtype AND oprright = 'text'::regtype) THEN
    CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
  END IF;
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '+' AND oprleft = 'timestamp'::regtype AND oprright = 'numeric'::regtype) THEN
    CREATE OPERATOR + (LEFTARG = timestamp, RIGHTARG = numeric, FUNCTION = tds_addays);
  END IF;
END $$;

CREATE OR REPLACE FUNCTION getdate() RETURNS timestamp(3) LANGUAGE sql AS $$ SELECT localtimestamp(3) $$;
CREATE OR REPLACE FUNCTION tds_dt(x timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT x $$;
CREATE OR REPLACE FUNCTION tds_dt(x numeric) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT timestamp '1900-01-01' + x * interval '1 day' $$;
CREATE OR REPLACE FUNCTION tds_dt(x text) RETURNS timestamp LANGUAGE sql STABLE AS $$ SELECT CASE WHEN trim(x) = '' THEN timestamp '1900-01-01' ELSE x::timestamp END $$;

CREATE OR REPLACE FUNCTION datepart(p text, d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE p
    WHEN 'dayofyear' THEN extract(doy FROM d)::int
    WHEN 'weekday' THEN extract(dow FROM d)::int + 1
    WHEN 'week' THEN (extract(doy FROM d)::int + extract(dow FROM date_trunc('year', d))::int - 1) / 7 + 1
    WHEN 'second' THEN floor(extract(second FROM d))::int
    WHEN 'millisecond' THEN (extract(milliseconds FROM d)::int % 1000)
    ELSE date_part(p, d)::int END $$;
CREATE OR REPLACE FUNCTION datename(p text, d timestamp) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE p WHEN 'month' THEN to_char(d, 'FMMonth') WHEN 'weekday' THEN to_char(d, 'FMDay') ELSE datepart(p, d)::text END $$;
CREATE OR REPLACE FUNCTION dateadd(p text, n numeric, d timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$
  SELECT d + trunc(n) * CASE p WHEN 'year' THEN interval '1 year' WHEN 'quarter' THEN interval '3 months' WHEN 'month' THEN interval '1 month'
    WHEN 'week' THEN interval '7 days' WHEN 'hour' THEN interval '1 hour' WHEN 'minute' THEN interval '1 minute'
    WHEN 'second' THEN interval '1 second' WHEN 'millisecond' THEN interval '1 millisecond' ELSE interval '1 day' END $$;
CREATE OR REPLACE FUNCTION datediff(p text, a timestamp, b timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE p
    WHEN 'year' THEN extract(year FROM b)::int - extract(year FROM a)::int
    WHEN 'quarter' THEN (extract(year FROM b)::int * 4 + extract(quarter FROM b)::int) - (extract(year FROM a)::int * 4 + extract(quarter FROM a)::int)
    WHEN 'month' THEN (extract(year FROM b)::int * 12 + extract(month FROM b)::int) - (extract(year FROM a)::int * 12 + extract(month FROM a)::int)
    WHEN 'week' THEN ((b::date - extract(dow FROM b)::int) - (a::date - extract(dow FROM a)::int)) / 7
    WHEN 'hour' THEN (extract(epoch FROM date_trunc('hour', b) - date_trunc('hour', a)) / 3600)::int
    WHEN 'minute' THEN (extract(epoch FROM date_trunc('minute', b) - date_trunc('minute', a)) / 60)::int
    WHEN 'second' THEN extract(epoch FROM date_trunc('second', b) - date_trunc('second', a))::int
    WHEN 'millisecond' THEN (extract(epoch FROM b - a) * 1000)::int
    ELSE b::date - a::date END $$;

-- CONVERT(string type, x, style)
CREATE OR REPLACE FUNCTION tds_fmtdate(d timestamp, s int) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE s
    WHEN 1 THEN to_char(d, 'MM/DD/YY') WHEN 101 THEN to_char(d, 'MM/DD/YYYY')
    WHEN 2 THEN to_char(d, 'YY.MM.DD') WHEN 102 THEN to_char(d, 'YYYY.MM.DD')
    WHEN 3 THEN to_char(d, 'DD/MM/YY') WHEN 103 THEN to_char(d, 'DD/MM/YYYY')
    WHEN 4 THEN to_char(d, 'DD.MM.YY') WHEN 104 THEN to_char(d, 'DD.MM.YYYY')
    WHEN 5 THEN to_char(d, 'DD-MM-YY') WHEN 105 THEN to_char(d, 'DD-MM-YYYY')
    WHEN 6 THEN to_char(d, 'DD Mon YY') WHEN 106 THEN to_char(d, 'DD Mon YYYY')
    WHEN 7 THEN to_char(d, 'Mon DD, YY') WHEN 107 THEN to_char(d, 'Mon DD, YYYY')
    WHEN 8 THEN to_char(d, 'HH24:MI:SS') WHEN 108 THEN to_char(d, 'HH24:MI:SS')
    WHEN 10 THEN to_char(d, 'MM-DD-YY') WHEN 110 THEN to_char(d, 'MM-DD-YYYY')
    WHEN 11 THEN to_char(d, 'YY/MM/DD') WHEN 111 THEN to_char(d, 'YYYY/MM/DD')
    WHEN 12 THEN to_char(d, 'YYMMDD') WHEN 112 THEN to_char(d, 'YYYYMMDD')
    WHEN 113 THEN to_char(d, 'DD Mon YYYY HH24:MI:SS:MS') WHEN 114 THEN to_char(d, 'HH24:MI:SS:MS')
    WHEN 120 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS') WHEN 121 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS.MS')
    WHEN 126 THEN to_char(d, 'YYYY-MM-DD"T"HH24:MI:SS.MS')
    ELSE to_char(d, 'Mon ') || lpad(extract(day FROM d)::int::text, 2) || to_char(d, ' YYYY ') || lpad(to_char(d, 'FMHH12'), 2) || to_char(d, ':MIAM') END $$;
CREATE OR REPLACE FUNCTION tds_str(x anyelement, s int) RETURNS text LANGUAGE plpgsql STABLE AS $$
BEGIN
  IF x IS NULL THEN RETURN NULL; END IF;
  IF pg_typeof(x) IN ('timestamp'::regtype, 'timestamptz'::regtype, 'date'::regtype) THEN RETURN tds_fmtdate(x::timestamp, s); END IF;
  RETURN x::text;
END $$;
-- CONVERT(datetime, x, style)
CREATE OR REPLACE FUNCTION tds_datetime(x text, s int) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN trim(x) = '' THEN timestamp '1900-01-01'
    WHEN s IN (3, 4, 5, 103, 104, 105) THEN regexp_replace(trim(x), '^(\d{1,2})[/.-](\d{1,2})[/.-](\d{2,4})', '\3-\2-\1')::timestamp
    ELSE replace(trim(x), '.', '-')::timestamp END $$;
CREATE OR REPLACE FUNCTION tds_datetime(x timestamp, s int) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT x $$;
CREATE OR REPLACE FUNCTION tds_datetime(x numeric, s int) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT tds_dt(x) $$;
-- CONVERT(number type, x): '' converts to 0
CREATE OR REPLACE FUNCTION tds_num(x text) RETURNS numeric LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN trim(x) = '' THEN 0 ELSE trim(x)::numeric END $$;
CREATE OR REPLACE FUNCTION tds_num(x numeric) RETURNS numeric LANGUAGE sql IMMUTABLE AS $$ SELECT x $$;
CREATE OR REPLACE FUNCTION tds_num(x smallint) RETURNS smallint LANGUAGE sql IMMUTABLE AS $$ SELECT x $$;
CREATE OR REPLACE FUNCTION tds_num(x integer) RETURNS integer LANGUAGE sql IMMUTABLE AS $$ SELECT x $$;
CREATE OR REPLACE FUNCTION tds_num(x bigint) RETURNS bigint LANGUAGE sql IMMUTABLE AS $$ SELECT x $$;
CREATE OR REPLACE FUNCTION tds_num(x double precision) RETURNS double precision LANGUAGE sql IMMUTABLE AS $$ SELECT x $$;
-- ISNULL(x, '') keeps x's type: '' reads as 0 for numbers and 1900-01-01 for dates
CREATE OR REPLACE FUNCTION isnull_blank(x anyelement) RETURNS anyelement LANGUAGE plpgsql STABLE AS $$
DECLARE r ALIAS FOR $0;
BEGIN
  IF x IS NOT NULL THEN RETURN x; END IF;
  BEGIN r := ''; EXCEPTION WHEN others THEN
    BEGIN r := '0'; EXCEPTION WHEN others THEN r := '1900-01-01'; END;
  END;
  RETURN r;
END $$;

CREATE OR REPLACE FUNCTION len(x text) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT length(rtrim(x, ' ')) $$;
CREATE OR REPLACE FUNCTION charindex(a text, b text, s int DEFAULT 1) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN strpos(lower(substr(b, greatest(s, 1))), lower(a)) = 0 THEN 0 ELSE strpos(lower(substr(b, greatest(s, 1))), lower(a)) + greatest(s, 1) - 1 END $$;
CREATE OR REPLACE FUNCTION replicate(x text, n numeric) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN n < 0 THEN NULL ELSE repeat(x, n::int) END $$;
CREATE OR REPLACE FUNCTION space(n numeric) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN n < 0 THEN NULL ELSE repeat(' ', n::int) END $$;
CREATE OR REPLACE FUNCTION isnumeric(x text) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN x ~ '^\s*[-+]?(\d+\.?\d*|\.\d+)([eE][-+]?\d+)?\s*$' THEN 1 ELSE 0 END $$;
CREATE OR REPLACE FUNCTION round(x double precision, n int) RETURNS double precision LANGUAGE sql IMMUTABLE AS $$ SELECT round(x::numeric, n)::double precision $$;
CREATE OR REPLACE FUNCTION trunc(x double precision, n int) RETURNS double precision LANGUAGE sql IMMUTABLE AS $$ SELECT trunc(x::numeric, n)::double precision $$;
CREATE OR REPLACE FUNCTION tds_identity() RETURNS numeric LANGUAGE plpgsql AS $$
BEGIN RETURN lastval(); EXCEPTION WHEN others THEN RETURN NULL; END $$;
CREATE OR REPLACE FUNCTION tds_bare(n text) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT lower(regexp_replace(regexp_replace(n, '[\[\]]', '', 'g'), '^.*\.', '')) $$;
CREATE OR REPLACE FUNCTION tds_object_id(n text) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT c.oid::int FROM pg_class c WHERE c.relname = tds_bare(n) AND pg_table_is_visible(c.oid) LIMIT 1),
                  (SELECT abs(hashtext(name)) FROM tds_procs WHERE name = tds_bare(n))) $$;
-- after SET IDENTITY_INSERT: the identity goes on past the highest value inserted by hand
CREATE OR REPLACE FUNCTION tds_sync_identity(n text) RETURNS void LANGUAGE plpgsql AS $$
DECLARE c text; t regclass := to_regclass(quote_ident(tds_bare(n)));
BEGIN
  SELECT attname INTO c FROM pg_attribute WHERE attrelid = t AND attidentity <> '';
  IF c IS NOT NULL THEN
    EXECUTE format('SELECT setval(pg_get_serial_sequence(%L, %L), coalesce(max(%I), 0) + 1, false) FROM %s', t::text, c, c, t);
  END IF;
END $$;
-- CAST(.. AS XML) + CROSS APPLY x.nodes('/M') AS S(a) + S.a.value('.', 'type')
CREATE OR REPLACE FUNCTION tds_nodes(x xml, p text) RETURNS SETOF xml LANGUAGE sql IMMUTABLE AS $$
  SELECT unnest(xpath('/tdsroot' || p, xmlelement(name tdsroot, x))) $$;
CREATE OR REPLACE FUNCTION tds_xvalue(x xml, p text) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT (xpath('string(' || p || ')', x))[1]::text $$;

CREATE OR REPLACE VIEW sysobjects AS
  SELECT c.oid::int AS id, coalesce(n.name, c.relname)::citext AS name, (CASE c.relkind WHEN 'v' THEN 'V' ELSE 'U' END)::citext AS xtype,
         (CASE c.relkind WHEN 'v' THEN 'V' ELSE 'U' END)::citext AS type, c.oid::int AS object_id
  FROM pg_class c LEFT JOIN tds_names n ON n.lname = c.relname
  WHERE c.relkind IN ('r', 'v', 'p') AND c.relname NOT IN ('tds_procs', 'tds_names')
    AND (c.relnamespace = 'public'::regnamespace OR c.relnamespace = pg_my_temp_schema())
  UNION ALL
  SELECT abs(hashtext(p.name)), coalesce(n.name, p.name)::citext, 'P', 'P', abs(hashtext(p.name))
  FROM tds_procs p LEFT JOIN tds_names n ON n.lname = p.name;
CREATE OR REPLACE VIEW syscolumns AS
  SELECT a.attrelid::int AS id, coalesce(n.name, a.attname)::citext AS name, a.attnum::int AS colid, (a.attgenerated <> '')::int AS iscomputed
  FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid LEFT JOIN tds_names n ON n.lname = a.attname
  WHERE a.attnum > 0 AND NOT a.attisdropped AND c.relkind IN ('r', 'v', 'p');
