-- Stand-in for SQL Server (not the real server): PostgreSQL functions and operators with
-- SQL Server's meaning, for the statements that Rewrite*.vb writes. Loaded once into each new
-- database before the schema; re-runnable.

-- SQL Server's default collation ignores case: string columns are made with COLLATE ci
CREATE COLLATION IF NOT EXISTS ci (provider = icu, locale = 'und-u-ks-level2', deterministic = false);
DO $$ BEGIN EXECUTE format('ALTER DATABASE %I SET datestyle = ''ISO, MDY''', current_database()); END $$;
SET datestyle = 'ISO, MDY';

-- string + string (T-SQL concatenation); char(n) keeps its blanks as in T-SQL
CREATE OR REPLACE FUNCTION tsql_cat(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1 || $2';
CREATE OR REPLACE FUNCTION tsql_cat(bpchar, text) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS 'SELECT concat($1, $2)';
CREATE OR REPLACE FUNCTION tsql_cat(text, bpchar) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS 'SELECT concat($1, $2)';
CREATE OR REPLACE FUNCTION tsql_cat(bpchar, bpchar) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS 'SELECT concat($1, $2)';
-- datetime +/- number of days
CREATE OR REPLACE FUNCTION tsql_dplus(timestamp, numeric) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT $1 + $2 * interval ''1 day''';
CREATE OR REPLACE FUNCTION tsql_dminus(timestamp, numeric) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT $1 - $2 * interval ''1 day''';
CREATE OR REPLACE FUNCTION tsql_dplus(timestamp, integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT $1 + $2 * interval ''1 day''';
CREATE OR REPLACE FUNCTION tsql_dminus(timestamp, integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT $1 - $2 * interval ''1 day''';
DO $$
DECLARE o text; t text; f text;
BEGIN
  FOREACH t IN ARRAY ARRAY['text,text', 'bpchar,text', 'text,bpchar', 'bpchar,bpchar'] LOOP
    IF to_regoperator('+(' || t || ')') IS NULL THEN
      EXECUTE format('CREATE OPERATOR + (LEFTARG = %s, RIGHTARG = %s, FUNCTION = tsql_cat)', split_part(t, ',', 1), split_part(t, ',', 2));
    END IF;
  END LOOP;
  FOREACH t IN ARRAY ARRAY['integer', 'numeric'] LOOP
    IF to_regoperator('+(timestamp,' || t || ')') IS NULL THEN
      EXECUTE format('CREATE OPERATOR + (LEFTARG = timestamp, RIGHTARG = %s, FUNCTION = tsql_dplus)', t);
      EXECUTE format('CREATE OPERATOR - (LEFTARG = timestamp, RIGHTARG = %s, FUNCTION = tsql_dminus)', t);
    END IF;
  END LOOP;
  -- a string compared with a number: T-SQL converts the string to the number
  FOREACH o IN ARRAY ARRAY['=', '<>', '<', '>', '<=', '>='] LOOP
    f := CASE o WHEN '=' THEN 'eq' WHEN '<>' THEN 'ne' WHEN '<' THEN 'lt' WHEN '>' THEN 'gt' WHEN '<=' THEN 'le' ELSE 'ge' END;
    FOREACH t IN ARRAY ARRAY['smallint', 'integer', 'bigint', 'numeric', 'double precision'] LOOP
      EXECUTE format('CREATE OR REPLACE FUNCTION tsql_s%s(text, %s) RETURNS boolean LANGUAGE sql IMMUTABLE AS ''SELECT $1::numeric %s $2''', f, t, o);
      EXECUTE format('CREATE OR REPLACE FUNCTION tsql_n%s(%s, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS ''SELECT $1 %s $2::numeric''', f, t, o);
      IF to_regoperator(o || '(text,' || t || ')') IS NULL THEN
        EXECUTE format('CREATE OPERATOR %s (LEFTARG = text, RIGHTARG = %s, FUNCTION = tsql_s%s)', o, t, f);
        EXECUTE format('CREATE OPERATOR %s (LEFTARG = %s, RIGHTARG = text, FUNCTION = tsql_n%s)', o, t, f);
      END IF;
    END LOOP;
  END LOOP;
  -- a date compared with a number: T-SQL converts the number to a date (days from 1900-01-01)
  FOREACH o IN ARRAY ARRAY['=', '<>', '<', '>', '<=', '>='] LOOP
    f := CASE o WHEN '=' THEN 'eq' WHEN '<>' THEN 'ne' WHEN '<' THEN 'lt' WHEN '>' THEN 'gt' WHEN '<=' THEN 'le' ELSE 'ge' END;
    FOREACH t IN ARRAY ARRAY['integer', 'numeric'] LOOP
      EXECUTE format('CREATE OR REPLACE FUNCTION tsql_d%s(timestamp, %s) RETURNS boolean LANGUAGE sql IMMUTABLE AS ''SELECT $1 %s timestamp ''''1900-01-01'''' + $2 * interval ''''1 day''''''', f, t, o);
      IF to_regoperator(o || '(timestamp,' || t || ')') IS NULL THEN
        EXECUTE format('CREATE OPERATOR %s (LEFTARG = timestamp, RIGHTARG = %s, FUNCTION = tsql_d%s)', o, t, f);
      END IF;
    END LOOP;
  END LOOP;
  -- number LIKE pattern (the rewrite writes ILIKE)
  FOREACH t IN ARRAY ARRAY['integer', 'bigint', 'numeric'] LOOP
    EXECUTE format('CREATE OR REPLACE FUNCTION tsql_nlike(%s, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS ''SELECT $1::text ILIKE $2''', t);
    EXECUTE format('CREATE OR REPLACE FUNCTION tsql_nnotlike(%s, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS ''SELECT $1::text NOT ILIKE $2''', t);
    IF to_regoperator('~~*(' || t || ',text)') IS NULL THEN
      EXECUTE format('CREATE OPERATOR ~~* (LEFTARG = %s, RIGHTARG = text, FUNCTION = tsql_nlike)', t);
      EXECUTE format('CREATE OPERATOR !~~* (LEFTARG = %s, RIGHTARG = text, FUNCTION = tsql_nnotlike)', t);
    END IF;
  END LOOP;
END $$;

-- ISNULL(a, b); ISNULL(a, literal) converts the literal to a's type as T-SQL does ('' is 0 / 1900-01-01)
CREATE OR REPLACE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE OR REPLACE FUNCTION isnull(text, numeric) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2::text)';
CREATE OR REPLACE FUNCTION isnull_lit(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE OR REPLACE FUNCTION isnull_lit(bpchar, text) RETURNS bpchar LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2::bpchar)';
CREATE OR REPLACE FUNCTION isnull_lit(smallint, text) RETURNS smallint LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, nullif($2, '''')::numeric::smallint, 0::smallint)';
CREATE OR REPLACE FUNCTION isnull_lit(integer, text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, nullif($2, '''')::numeric::integer, 0)';
CREATE OR REPLACE FUNCTION isnull_lit(bigint, text) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, nullif($2, '''')::numeric::bigint, 0)';
CREATE OR REPLACE FUNCTION isnull_lit(numeric, text) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, nullif($2, '''')::numeric, 0)';
CREATE OR REPLACE FUNCTION isnull_lit(double precision, text) RETURNS double precision LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, nullif($2, '''')::double precision, 0)';
CREATE OR REPLACE FUNCTION isnull_lit(real, text) RETURNS real LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, nullif($2, '''')::real, 0)';
CREATE OR REPLACE FUNCTION isnull_lit(boolean, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2::numeric <> 0)';
CREATE OR REPLACE FUNCTION isnull_lit(timestamp, text) RETURNS timestamp LANGUAGE sql IMMUTABLE AS
  'SELECT coalesce($1, CASE WHEN $2 = '''' THEN timestamp ''1900-01-01'' WHEN $2 ~ ''^-?[0-9.]+$'' THEN timestamp ''1900-01-01'' + $2::numeric * interval ''1 day'' ELSE $2::timestamp END)';
CREATE OR REPLACE FUNCTION isnull_lit(date, text) RETURNS date LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, isnull_lit(NULL::timestamp, $2)::date)';

-- x = '' as T-SQL: '' is 0 for numbers and 1900-01-01 for dates; trailing blanks do not count
CREATE OR REPLACE FUNCTION tsql_isblank(text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT rtrim($1) = ''''';
CREATE OR REPLACE FUNCTION tsql_isblank(numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = 0';
CREATE OR REPLACE FUNCTION tsql_isblank(double precision) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = 0';
CREATE OR REPLACE FUNCTION tsql_isblank(bigint) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = 0';
CREATE OR REPLACE FUNCTION tsql_isblank(integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = 0';
CREATE OR REPLACE FUNCTION tsql_isblank(smallint) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = 0';
CREATE OR REPLACE FUNCTION tsql_isblank(timestamp) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = timestamp ''1900-01-01''';

-- dates
-- datetime holds 1/300 s: the time is taken to the millisecond that such a tick reads back as.
CREATE OR REPLACE FUNCTION getdate() RETURNS timestamp LANGUAGE sql STABLE AS $$SELECT date_trunc('second', t) + make_interval(secs => round(round(extract(microseconds FROM t - date_trunc('second', t)) * 0.0003) / 300.0, 3)) FROM (SELECT statement_timestamp()::timestamp AS t) s$$;
CREATE OR REPLACE FUNCTION year(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(year FROM $1)::integer';
CREATE OR REPLACE FUNCTION month(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(month FROM $1)::integer';
CREATE OR REPLACE FUNCTION day(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT extract(day FROM $1)::integer';
-- the rewrite writes dateparts in full: year quarter month dayofyear day week weekday hour minute second millisecond
CREATE OR REPLACE FUNCTION dateadd(p text, n double precision, d timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$
  SELECT d + trunc(n) * CASE lower(p) WHEN 'year' THEN interval '1 year' WHEN 'quarter' THEN interval '3 months' WHEN 'month' THEN interval '1 month'
    WHEN 'week' THEN interval '7 days' WHEN 'hour' THEN interval '1 hour' WHEN 'minute' THEN interval '1 minute' WHEN 'second' THEN interval '1 second'
    WHEN 'millisecond' THEN interval '1 millisecond' ELSE interval '1 day' END $$;
CREATE OR REPLACE FUNCTION datediff(p text, a timestamp, b timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS $$
  SELECT (CASE lower(p)
    WHEN 'year' THEN extract(year FROM b) - extract(year FROM a)
    WHEN 'quarter' THEN (extract(year FROM b) * 4 + extract(quarter FROM b)) - (extract(year FROM a) * 4 + extract(quarter FROM a))
    WHEN 'month' THEN (extract(year FROM b) * 12 + extract(month FROM b)) - (extract(year FROM a) * 12 + extract(month FROM a))
    WHEN 'week' THEN floor((b::date - date '1900-01-07') / 7.0) - floor((a::date - date '1900-01-07') / 7.0)
    WHEN 'hour' THEN (extract(epoch FROM date_trunc('hour', b)) - extract(epoch FROM date_trunc('hour', a))) / 3600
    WHEN 'minute' THEN (extract(epoch FROM date_trunc('minute', b)) - extract(epoch FROM date_trunc('minute', a))) / 60
    WHEN 'second' THEN extract(epoch FROM date_trunc('second', b)) - extract(epoch FROM date_trunc('second', a))
    WHEN 'millisecond' THEN (extract(epoch FROM b) - extract(epoch FROM a)) * 1000
    ELSE b::date - a::date END)::integer $$;
CREATE OR REPLACE FUNCTION datepart(p text, d timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS $$
  SELECT (CASE lower(p) WHEN 'year' THEN extract(year FROM d) WHEN 'quarter' THEN extract(quarter FROM d) WHEN 'month' THEN extract(month FROM d)
    WHEN 'dayofyear' THEN extract(doy FROM d) WHEN 'weekday' THEN extract(dow FROM d) + 1
    WHEN 'week' THEN floor((extract(doy FROM d) - 1 + extract(dow FROM date_trunc('year', d))) / 7) + 1
    WHEN 'hour' THEN extract(hour FROM d) WHEN 'minute' THEN extract(minute FROM d) WHEN 'second' THEN floor(extract(second FROM d))
    WHEN 'millisecond' THEN floor(extract(milliseconds FROM d)) % 1000 ELSE extract(day FROM d) END)::integer $$;
CREATE OR REPLACE FUNCTION datename(p text, d timestamp) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE lower(p) WHEN 'month' THEN to_char(d, 'FMMonth') WHEN 'weekday' THEN to_char(d, 'FMDay') ELSE datepart(p, d)::text END $$;
-- a date given as a string (DATENAME(month, cast(m as varchar) + '/01/2008')) is read as the server reads dates
CREATE OR REPLACE FUNCTION datename(p text, d text) RETURNS text LANGUAGE sql STABLE AS 'SELECT datename(p, d::timestamp)';

-- CONVERT(varchar, x, style)
CREATE OR REPLACE FUNCTION tsql_convert(d timestamp, style integer) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE style % 100
    WHEN 1 THEN to_char(d, CASE WHEN style > 100 THEN 'MM/DD/YYYY' ELSE 'MM/DD/YY' END)
    WHEN 2 THEN to_char(d, CASE WHEN style > 100 THEN 'YYYY.MM.DD' ELSE 'YY.MM.DD' END)
    WHEN 3 THEN to_char(d, CASE WHEN style > 100 THEN 'DD/MM/YYYY' ELSE 'DD/MM/YY' END)
    WHEN 4 THEN to_char(d, CASE WHEN style > 100 THEN 'DD.MM.YYYY' ELSE 'DD.MM.YY' END)
    WHEN 5 THEN to_char(d, CASE WHEN style > 100 THEN 'DD-MM-YYYY' ELSE 'DD-MM-YY' END)
    WHEN 6 THEN to_char(d, CASE WHEN style > 100 THEN 'DD Mon YYYY' ELSE 'DD Mon YY' END)
    WHEN 7 THEN to_char(d, CASE WHEN style > 100 THEN 'Mon DD, YYYY' ELSE 'Mon DD, YY' END)
    WHEN 8 THEN to_char(d, 'HH24:MI:SS')
    WHEN 9 THEN to_char(d, 'Mon ') || lpad(extract(day FROM d)::text, 2) || to_char(d, ' YYYY ') || lpad(to_char(d, 'FMHH12:MI:SS:MS'), 12) || to_char(d, 'AM')
    WHEN 10 THEN to_char(d, CASE WHEN style > 100 THEN 'MM-DD-YYYY' ELSE 'MM-DD-YY' END)
    WHEN 11 THEN to_char(d, CASE WHEN style > 100 THEN 'YYYY/MM/DD' ELSE 'YY/MM/DD' END)
    WHEN 12 THEN to_char(d, CASE WHEN style > 100 THEN 'YYYYMMDD' ELSE 'YYMMDD' END)
    WHEN 13 THEN to_char(d, 'DD Mon YYYY HH24:MI:SS:MS')
    WHEN 14 THEN to_char(d, 'HH24:MI:SS:MS')
    WHEN 20 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS')
    WHEN 21 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS.MS')
    WHEN 23 THEN to_char(d, 'YYYY-MM-DD')
    WHEN 26 THEN to_char(d, 'YYYY-MM-DD"T"HH24:MI:SS.MS')
    ELSE to_char(d, 'Mon ') || lpad(extract(day FROM d)::text, 2) || to_char(d, ' YYYY ') || lpad(to_char(d, 'FMHH12:MI'), 5) || to_char(d, 'AM') END $$;
CREATE OR REPLACE FUNCTION tsql_convert(n numeric, style integer) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE style WHEN 1 THEN to_char(n, 'FM999,999,999,999,990.00') WHEN 2 THEN round(n, 4)::text ELSE n::text END $$;
CREATE OR REPLACE FUNCTION tsql_convert(n double precision, style integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT n::text';
CREATE OR REPLACE FUNCTION tsql_convert(s text, style integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT s';
-- datetime - datetime is a datetime in T-SQL (the time since 1900-01-01)
CREATE OR REPLACE FUNCTION tsql_convert(i interval, style integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT tsql_convert(timestamp ''1900-01-01'' + i, style)';
-- CONVERT(datetime, string, style)
CREATE OR REPLACE FUNCTION tsql_todate(s text, style integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN style % 100 IN (1, 10) THEN to_timestamp(s, 'MM/DD/YYYY')::timestamp
    WHEN style % 100 IN (3, 4, 5) THEN to_timestamp(s, 'DD/MM/YYYY')::timestamp
    WHEN style % 100 IN (11) THEN to_timestamp(s, 'YYYY/MM/DD')::timestamp
    ELSE s::timestamp END $$;
CREATE OR REPLACE FUNCTION tsql_todate(d timestamp, style integer) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT d';

-- strings
CREATE OR REPLACE FUNCTION len(text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1))';
CREATE OR REPLACE FUNCTION len(numeric) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length($1::text)';
CREATE OR REPLACE FUNCTION len(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT len(tsql_convert($1, 0))';
CREATE OR REPLACE FUNCTION left(numeric, integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT left($1::text, $2)';
CREATE OR REPLACE FUNCTION right(numeric, integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT right($1::text, $2)';
CREATE OR REPLACE FUNCTION ltrim(numeric) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION rtrim(numeric) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1::text';
CREATE OR REPLACE FUNCTION charindex(f text, s text, start integer DEFAULT 1) RETURNS integer LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN start <= 1 THEN strpos(lower(s) COLLATE "default", lower(f))
    ELSE coalesce(nullif(strpos(lower(substr(s, start)) COLLATE "default", lower(f)), 0) + start - 1, 0) END $$;
CREATE OR REPLACE FUNCTION charindex(f text, s numeric, start integer DEFAULT 1) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT charindex(f, s::text, start)';
CREATE OR REPLACE FUNCTION tsql_replace(text, text, text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT replace($1 COLLATE "default", $2, $3)';
CREATE OR REPLACE FUNCTION tsql_replace(numeric, text, text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT replace($1::text, $2, $3)';
CREATE OR REPLACE FUNCTION space(integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT CASE WHEN $1 >= 0 THEN repeat('' '', $1) END';
CREATE OR REPLACE FUNCTION replicate(text, integer) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT CASE WHEN $2 >= 0 THEN repeat($1, $2) END';
CREATE OR REPLACE FUNCTION stuff(s text, st integer, n integer, r text) RETURNS text LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN st >= 1 AND st <= length(s) AND n >= 0 THEN overlay(s PLACING coalesce(r, '''') FROM st FOR n) END';
CREATE OR REPLACE FUNCTION str(x double precision, n integer DEFAULT 10, p integer DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN length(v) > n THEN repeat('*', n) ELSE lpad(v, n) END FROM (SELECT round(x::numeric, least(greatest(p, 0), 16))::text AS v) q $$;
CREATE OR REPLACE FUNCTION str(x text, n integer DEFAULT 10, p integer DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT str(x::double precision, n, p)';
CREATE OR REPLACE FUNCTION isnumeric(text) RETURNS integer LANGUAGE sql IMMUTABLE AS
  $$SELECT CASE WHEN $1 COLLATE "C" ~ '^\s*[-+]?([0-9]+\.?[0-9]*|\.[0-9]+)([eE][-+]?[0-9]+)?\s*$' THEN 1 ELSE 0 END$$;
CREATE OR REPLACE FUNCTION isnumeric(numeric) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT 1';
CREATE OR REPLACE FUNCTION isdate(text) RETURNS integer LANGUAGE plpgsql IMMUTABLE AS $$
BEGIN
  IF $1 IS NULL OR $1 COLLATE "C" !~ '[0-9]' THEN RETURN 0; END IF;
  PERFORM $1::timestamp; RETURN 1;
EXCEPTION WHEN others THEN RETURN 0;
END $$;
CREATE OR REPLACE FUNCTION isdate(timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT CASE WHEN $1 IS NULL THEN 0 ELSE 1 END';

-- numbers
CREATE OR REPLACE FUNCTION round(double precision, integer) RETURNS double precision LANGUAGE sql IMMUTABLE AS 'SELECT round($1::numeric, $2)::double precision';
CREATE OR REPLACE FUNCTION round(numeric, integer, integer) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT CASE WHEN $3 <> 0 THEN trunc($1, $2) ELSE round($1, $2) END';
CREATE OR REPLACE FUNCTION round(double precision, integer, integer) RETURNS double precision LANGUAGE sql IMMUTABLE AS 'SELECT round($1::numeric, $2, $3)::double precision';

-- SCOPE_IDENTITY(): the last identity value made in this session (NULL when none)
CREATE OR REPLACE FUNCTION scope_identity() RETURNS numeric LANGUAGE plpgsql VOLATILE AS $$
BEGIN RETURN lastval(); EXCEPTION WHEN others THEN RETURN NULL; END $$;
CREATE OR REPLACE FUNCTION square(double precision) RETURNS double precision LANGUAGE sql IMMUTABLE AS 'SELECT $1 * $1';
-- CAST(x AS int) cuts the fraction off
CREATE OR REPLACE FUNCTION tsql_trunc(numeric) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT trunc($1)';
CREATE OR REPLACE FUNCTION tsql_trunc(double precision) RETURNS double precision LANGUAGE sql IMMUTABLE AS 'SELECT trunc($1)';
CREATE OR REPLACE FUNCTION tsql_trunc(bigint) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT $1';
CREATE OR REPLACE FUNCTION tsql_trunc(integer) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT $1';
CREATE OR REPLACE FUNCTION tsql_trunc(smallint) RETURNS smallint LANGUAGE sql IMMUTABLE AS 'SELECT $1';
CREATE OR REPLACE FUNCTION tsql_trunc(text) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT trunc($1::numeric)';
