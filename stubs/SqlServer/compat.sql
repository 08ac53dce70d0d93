-- Stand-in for Microsoft SQL Server: T-SQL compatibility objects created in each PostgreSQL database
-- at its first use (idempotent). The translator (Translator.vb) maps CAST/CONVERT/DATEPART/ISNULL to
-- the tsql_* functions below; the rest is called by its T-SQL name.

-- text -> number as SQL Server converts it ('' -> 0)
CREATE OR REPLACE FUNCTION tsql_num(t text) RETURNS numeric LANGUAGE sql IMMUTABLE AS
$$ SELECT CASE WHEN btrim($1) = '' THEN 0 ELSE btrim($1)::numeric END $$;

-- text -> datetime as SQL Server reads it (DateStyle DMY/MDY from SET LANGUAGE; yyyyMMdd; '' -> 1900-01-01)
CREATE OR REPLACE FUNCTION tsql_dt(t text) RETURNS timestamp LANGUAGE plpgsql STABLE AS $$
DECLARE s text := btrim(t);
BEGIN
  IF s IS NULL THEN RETURN NULL; END IF;
  IF s = '' THEN RETURN timestamp '1900-01-01'; END IF;
  IF s ~ '^\d{8}$' THEN RETURN to_timestamp(s, 'YYYYMMDD')::timestamp; END IF;
  s := regexp_replace(s, '\s*([ap])\.?\s*m\.?$', ' \1m', 'i');
  RETURN s::timestamp;
END $$;
CREATE OR REPLACE FUNCTION tsql_dt(t timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT $1';
CREATE OR REPLACE FUNCTION tsql_dt(t date) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT $1::timestamp';

-- CONVERT(varchar, x, style)
CREATE OR REPLACE FUNCTION tsql_style(d timestamp, st int) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE $2 WHEN 103 THEN to_char($1, 'DD/MM/YYYY') WHEN 108 THEN to_char($1, 'HH24:MI:SS')
    WHEN 112 THEN to_char($1, 'YYYYMMDD') WHEN 111 THEN to_char($1, 'YYYY/MM/DD')
    WHEN 101 THEN to_char($1, 'MM/DD/YYYY') ELSE to_char($1, 'YYYY-MM-DD HH24:MI:SS') END $$;
CREATE OR REPLACE FUNCTION tsql_style(d text, st int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1';
CREATE OR REPLACE FUNCTION tsql_style(d numeric, st int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';

-- CAST(x AS int): SQL Server truncates
CREATE OR REPLACE FUNCTION tsql_trunc(x numeric) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT trunc($1)';
CREATE OR REPLACE FUNCTION tsql_trunc(x float8) RETURNS float8 LANGUAGE sql IMMUTABLE AS 'SELECT trunc($1)';
CREATE OR REPLACE FUNCTION tsql_trunc(x text) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT trunc(tsql_num($1))';
CREATE OR REPLACE FUNCTION tsql_trunc(x boolean) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT $1::int';

-- ISNULL: the result takes the type of the first argument
CREATE OR REPLACE FUNCTION tsql_isnull(a anycompatible, b anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE OR REPLACE FUNCTION tsql_isnull(a text, b text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE OR REPLACE FUNCTION tsql_isnull(a numeric, b text) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, tsql_num($2))';
CREATE OR REPLACE FUNCTION tsql_isnull(a int2, b text) RETURNS int2 LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, tsql_num($2)::int2)';
CREATE OR REPLACE FUNCTION tsql_isnull(a int4, b text) RETURNS int4 LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, tsql_num($2)::int4)';
CREATE OR REPLACE FUNCTION tsql_isnull(a int8, b text) RETURNS int8 LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, tsql_num($2)::int8)';
CREATE OR REPLACE FUNCTION tsql_isnull(a text, b numeric) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2::text)';
CREATE OR REPLACE FUNCTION tsql_isnull(a timestamp, b text) RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT coalesce($1, tsql_dt($2))';

CREATE OR REPLACE FUNCTION len(s text) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1))';
CREATE OR REPLACE FUNCTION len(s numeric) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT length($1::text)';
CREATE OR REPLACE FUNCTION replicate(s text, n int) RETURNS text LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN $2 < 0 THEN NULL ELSE repeat($1, $2) END';
CREATE OR REPLACE FUNCTION replicate(s text, n numeric) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT replicate($1, $2::int)';

-- STR(x [, length [, decimals]]): right-justified; fewer decimals when needed; '*' when it cannot fit
CREATE OR REPLACE FUNCTION str(x float8, n int DEFAULT 10, dd int DEFAULT 0) RETURNS text LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE s text; d int;
BEGIN
  IF x IS NULL OR n IS NULL THEN RETURN NULL; END IF;
  d := least(greatest(coalesce(dd, 0), 0), 16);
  LOOP
    s := round(x::numeric, d)::text;
    IF length(s) <= n THEN RETURN lpad(s, n); END IF;
    EXIT WHEN d = 0;
    d := d - 1;
  END LOOP;
  RETURN repeat('*', n);
END $$;
CREATE OR REPLACE FUNCTION str(x text, n int DEFAULT 10, dd int DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS
  'SELECT str(tsql_num($1)::float8, $2, $3)';

CREATE OR REPLACE FUNCTION year(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT extract(year FROM $1)::int';
CREATE OR REPLACE FUNCTION month(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT extract(month FROM $1)::int';
CREATE OR REPLACE FUNCTION day(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT extract(day FROM $1)::int';
CREATE OR REPLACE FUNCTION year(d text) RETURNS int LANGUAGE sql STABLE AS 'SELECT year(tsql_dt($1))';
CREATE OR REPLACE FUNCTION month(d text) RETURNS int LANGUAGE sql STABLE AS 'SELECT month(tsql_dt($1))';
CREATE OR REPLACE FUNCTION day(d text) RETURNS int LANGUAGE sql STABLE AS 'SELECT day(tsql_dt($1))';
CREATE OR REPLACE FUNCTION tsql_datepart(p text, d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE lower($1) WHEN 'yy' THEN extract(year FROM $2) WHEN 'yyyy' THEN extract(year FROM $2)
    WHEN 'mm' THEN extract(month FROM $2) WHEN 'm' THEN extract(month FROM $2)
    WHEN 'dd' THEN extract(day FROM $2) WHEN 'd' THEN extract(day FROM $2)
    WHEN 'weekday' THEN extract(dow FROM $2) + 1 WHEN 'dw' THEN extract(dow FROM $2) + 1
    WHEN 'dayofyear' THEN extract(doy FROM $2) WHEN 'hh' THEN extract(hour FROM $2)
    WHEN 'mi' THEN extract(minute FROM $2) WHEN 'ss' THEN extract(second FROM $2)
    ELSE date_part($1, $2) END::int $$;
CREATE OR REPLACE FUNCTION tsql_datepart(p text, d text) RETURNS int LANGUAGE sql STABLE AS 'SELECT tsql_datepart($1, tsql_dt($2))';
CREATE OR REPLACE FUNCTION getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT localtimestamp(3)';

CREATE OR REPLACE FUNCTION rtrim(x numeric) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION ltrim(x numeric) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION rtrim(x float8) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION ltrim(x float8) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION rtrim(x timestamp) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION ltrim(x timestamp) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION tsql_substring(x text, s int, n int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT substr($1, $2, $3)';
CREATE OR REPLACE FUNCTION tsql_substring(x numeric, s int, n int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT substr($1::text, $2, $3)';

CREATE OR REPLACE FUNCTION round(x float8, n int) RETURNS float8 LANGUAGE sql IMMUTABLE AS 'SELECT round($1::numeric, $2)::float8';
CREATE OR REPLACE FUNCTION round(x numeric, n int, f int) RETURNS numeric LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN $3 = 0 THEN round($1, $2) ELSE trunc($1, $2) END';
CREATE OR REPLACE FUNCTION round(x float8, n int, f int) RETURNS float8 LANGUAGE sql IMMUTABLE AS
  'SELECT round($1::numeric, $2, $3)::float8';

-- '+' on strings is concatenation; a string with a number is arithmetic (the string is converted)
CREATE OR REPLACE FUNCTION tsql_cat(a text, b text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1 || $2';
CREATE OR REPLACE FUNCTION tsql_add(a text, b numeric) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT tsql_num($1) + $2';
CREATE OR REPLACE FUNCTION tsql_add(a numeric, b text) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT $1 + tsql_num($2)';
CREATE OR REPLACE FUNCTION tsql_add(a text, b float8) RETURNS float8 LANGUAGE sql IMMUTABLE AS 'SELECT tsql_num($1)::float8 + $2';
CREATE OR REPLACE FUNCTION tsql_add(a float8, b text) RETURNS float8 LANGUAGE sql IMMUTABLE AS 'SELECT $1 + tsql_num($2)::float8';
-- datetime +/- number of days
CREATE OR REPLACE FUNCTION tsql_dtadd(a timestamp, b numeric) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT $1 + $2 * interval ''1 day''';
CREATE OR REPLACE FUNCTION tsql_dtsub(a timestamp, b numeric) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT $1 - $2 * interval ''1 day''';
-- comparisons of a string with a number compare numbers
CREATE OR REPLACE FUNCTION tsql_cmp(a text, b numeric) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT sign(tsql_num($1) - $2)::int';
CREATE OR REPLACE FUNCTION tsql_cmp(a numeric, b text) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT sign($1 - tsql_num($2))::int';
CREATE OR REPLACE FUNCTION tsql_eq(a text, b numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT tsql_cmp($1, $2) = 0';
CREATE OR REPLACE FUNCTION tsql_ne(a text, b numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT tsql_cmp($1, $2) <> 0';
CREATE OR REPLACE FUNCTION tsql_lt(a text, b numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT tsql_cmp($1, $2) < 0';
CREATE OR REPLACE FUNCTION tsql_gt(a text, b numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT tsql_cmp($1, $2) > 0';
CREATE OR REPLACE FUNCTION tsql_le(a text, b numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT tsql_cmp($1, $2) <= 0';
CREATE OR REPLACE FUNCTION tsql_ge(a text, b numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT tsql_cmp($1, $2) >= 0';
CREATE OR REPLACE FUNCTION tsql_eq(a numeric, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT tsql_cmp($1, $2) = 0';
CREATE OR REPLACE FUNCTION tsql_ne(a numeric, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT tsql_cmp($1, $2) <> 0';
CREATE OR REPLACE FUNCTION tsql_lt(a numeric, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT tsql_cmp($1, $2) < 0';
CREATE OR REPLACE FUNCTION tsql_gt(a numeric, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT tsql_cmp($1, $2) > 0';
CREATE OR REPLACE FUNCTION tsql_le(a numeric, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT tsql_cmp($1, $2) <= 0';
CREATE OR REPLACE FUNCTION tsql_ge(a numeric, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT tsql_cmp($1, $2) >= 0';

DO $$
DECLARE o record;
BEGIN
  FOR o IN SELECT * FROM (VALUES ('+', 'text', 'text', 'tsql_cat'), ('+', 'text', 'numeric', 'tsql_add'),
      ('+', 'numeric', 'text', 'tsql_add'), ('+', 'text', 'float8', 'tsql_add'), ('+', 'float8', 'text', 'tsql_add'),
      ('+', 'timestamp', 'numeric', 'tsql_dtadd'), ('-', 'timestamp', 'numeric', 'tsql_dtsub'),
      ('=', 'text', 'numeric', 'tsql_eq'), ('<>', 'text', 'numeric', 'tsql_ne'), ('<', 'text', 'numeric', 'tsql_lt'),
      ('>', 'text', 'numeric', 'tsql_gt'), ('<=', 'text', 'numeric', 'tsql_le'), ('>=', 'text', 'numeric', 'tsql_ge'),
      ('=', 'numeric', 'text', 'tsql_eq'), ('<>', 'numeric', 'text', 'tsql_ne'), ('<', 'numeric', 'text', 'tsql_lt'),
      ('>', 'numeric', 'text', 'tsql_gt'), ('<=', 'numeric', 'text', 'tsql_le'), ('>=', 'numeric', 'text', 'tsql_ge'))
      AS v(op, l, r, f) LOOP
    BEGIN
      EXECUTE format('CREATE OPERATOR %s (LEFTARG = %s, RIGHTARG = %s, FUNCTION = %s)', o.op, o.l, o.r, o.f);
    EXCEPTION WHEN duplicate_function OR duplicate_object THEN NULL;
    END;
  END LOOP;
  -- INSERT/UPDATE of a string into a number or date column converts it, as SQL Server does
  FOR o IN SELECT s, t FROM unnest(ARRAY['text', 'varchar', 'bpchar']) s,
      unnest(ARRAY['int2', 'int4', 'int8', 'numeric', 'float8', 'float4', 'timestamp', 'date']) t LOOP
    BEGIN
      EXECUTE format('CREATE CAST (%s AS %s) WITH INOUT AS ASSIGNMENT', o.s, o.t);
    EXCEPTION WHEN duplicate_object THEN NULL;
    END;
  END LOOP;
END $$;
