' Stand-in for Microsoft SQL Server: the PostgreSQL functions and operators that give T-SQL's
' built-ins (datediff, convert styles, charindex, string +, datetime + days ...) their meaning.
' Installed once per database by the first session that finds the marker function missing.

Partial Public Class TSqlSession

    Friend Const SupportVersion As String = "14"

    ''' <summary>
    ''' Some of these functions differ from SQL Server. ts_isnumeric gives 0 for text such as '$' or
    ''' '-', where ISNUMERIC gives 1. ts_tostr of a float8 prints the full value, where the default
    ''' CONVERT style keeps at most six significant digits, as in 1.23457e+006. Units such as
    ''' microsecond fall through to a day count in ts_datediff. ts_isnull(text, text) keeps all of
    ''' the second text, where ISNULL cuts it to the first argument's declared length. ts_object_id
    ''' gives 1 for every stored procedure, while sysobjects lists them with id 0.
    ''' </summary>
    Friend Const SupportSql As String = "
-- SQL Server's default collation compares text case-insensitively
DO $$ BEGIN
  CREATE COLLATION IF NOT EXISTS ts_ci (provider = icu, locale = 'und-u-ks-level2', deterministic = false);
EXCEPTION WHEN others THEN
  CREATE COLLATION IF NOT EXISTS ts_ci FROM ""C"";
END $$;

CREATE TABLE IF NOT EXISTS _tsql_procedures (name text PRIMARY KEY, definition text NOT NULL);

CREATE OR REPLACE FUNCTION ts_textplus(a text, b text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT a || b';
DO $$ BEGIN
  CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = ts_textplus);
EXCEPTION WHEN duplicate_function THEN NULL; END $$;

CREATE OR REPLACE FUNCTION ts_tsplus(a timestamp, b numeric) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT a + b * interval ''1 day''';
CREATE OR REPLACE FUNCTION ts_tsminus(a timestamp, b numeric) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT a - b * interval ''1 day''';
DO $$ BEGIN
  CREATE OPERATOR + (LEFTARG = timestamp, RIGHTARG = numeric, FUNCTION = ts_tsplus);
  CREATE OPERATOR - (LEFTARG = timestamp, RIGHTARG = numeric, FUNCTION = ts_tsminus);
EXCEPTION WHEN duplicate_function THEN NULL; END $$;

-- a side of = / <> / IN with a string: trailing blanks don't count, as in SQL Server; other types stay as they are
CREATE OR REPLACE FUNCTION ts_rt(a text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT rtrim(a)';
CREATE OR REPLACE FUNCTION ts_rt(a anyelement) RETURNS anyelement LANGUAGE sql IMMUTABLE AS 'SELECT a';

-- comparisons of character data with numbers, as SQL Server converts the character side
CREATE OR REPLACE FUNCTION ts_tnum(a text) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT trim(a)::numeric';
CREATE OR REPLACE FUNCTION ts_eq_tn(a text, b numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT ts_tnum(a) = b';
CREATE OR REPLACE FUNCTION ts_ne_tn(a text, b numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT ts_tnum(a) <> b';
CREATE OR REPLACE FUNCTION ts_lt_tn(a text, b numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT ts_tnum(a) < b';
CREATE OR REPLACE FUNCTION ts_gt_tn(a text, b numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT ts_tnum(a) > b';
CREATE OR REPLACE FUNCTION ts_le_tn(a text, b numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT ts_tnum(a) <= b';
CREATE OR REPLACE FUNCTION ts_ge_tn(a text, b numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT ts_tnum(a) >= b';
CREATE OR REPLACE FUNCTION ts_eq_nt(a numeric, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT a = ts_tnum(b)';
CREATE OR REPLACE FUNCTION ts_ne_nt(a numeric, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT a <> ts_tnum(b)';
CREATE OR REPLACE FUNCTION ts_lt_nt(a numeric, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT a < ts_tnum(b)';
CREATE OR REPLACE FUNCTION ts_gt_nt(a numeric, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT a > ts_tnum(b)';
CREATE OR REPLACE FUNCTION ts_le_nt(a numeric, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT a <= ts_tnum(b)';
CREATE OR REPLACE FUNCTION ts_ge_nt(a numeric, b text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT a >= ts_tnum(b)';
-- comparisons of character data with datetimes
CREATE OR REPLACE FUNCTION ts_eq_td(a text, b timestamp) RETURNS boolean LANGUAGE sql STABLE AS 'SELECT a::timestamp = b';
CREATE OR REPLACE FUNCTION ts_ne_td(a text, b timestamp) RETURNS boolean LANGUAGE sql STABLE AS 'SELECT a::timestamp <> b';
CREATE OR REPLACE FUNCTION ts_lt_td(a text, b timestamp) RETURNS boolean LANGUAGE sql STABLE AS 'SELECT a::timestamp < b';
CREATE OR REPLACE FUNCTION ts_gt_td(a text, b timestamp) RETURNS boolean LANGUAGE sql STABLE AS 'SELECT a::timestamp > b';
CREATE OR REPLACE FUNCTION ts_le_td(a text, b timestamp) RETURNS boolean LANGUAGE sql STABLE AS 'SELECT a::timestamp <= b';
CREATE OR REPLACE FUNCTION ts_ge_td(a text, b timestamp) RETURNS boolean LANGUAGE sql STABLE AS 'SELECT a::timestamp >= b';
CREATE OR REPLACE FUNCTION ts_eq_dt(a timestamp, b text) RETURNS boolean LANGUAGE sql STABLE AS 'SELECT a = b::timestamp';
CREATE OR REPLACE FUNCTION ts_ne_dt(a timestamp, b text) RETURNS boolean LANGUAGE sql STABLE AS 'SELECT a <> b::timestamp';
CREATE OR REPLACE FUNCTION ts_lt_dt(a timestamp, b text) RETURNS boolean LANGUAGE sql STABLE AS 'SELECT a < b::timestamp';
CREATE OR REPLACE FUNCTION ts_gt_dt(a timestamp, b text) RETURNS boolean LANGUAGE sql STABLE AS 'SELECT a > b::timestamp';
CREATE OR REPLACE FUNCTION ts_le_dt(a timestamp, b text) RETURNS boolean LANGUAGE sql STABLE AS 'SELECT a <= b::timestamp';
CREATE OR REPLACE FUNCTION ts_ge_dt(a timestamp, b text) RETURNS boolean LANGUAGE sql STABLE AS 'SELECT a >= b::timestamp';
DO $$
DECLARE o text[] := ARRAY['=','<>','<','>','<=','>='];
        n text[] := ARRAY['eq','ne','lt','gt','le','ge'];
        i int;
BEGIN
  FOR i IN 1..6 LOOP
    BEGIN
      EXECUTE format('CREATE OPERATOR %s (LEFTARG = text, RIGHTARG = numeric, FUNCTION = ts_%s_tn)', o[i], n[i]);
      EXECUTE format('CREATE OPERATOR %s (LEFTARG = numeric, RIGHTARG = text, FUNCTION = ts_%s_nt)', o[i], n[i]);
      EXECUTE format('CREATE OPERATOR %s (LEFTARG = text, RIGHTARG = timestamp, FUNCTION = ts_%s_td)', o[i], n[i]);
      EXECUTE format('CREATE OPERATOR %s (LEFTARG = timestamp, RIGHTARG = text, FUNCTION = ts_%s_dt)', o[i], n[i]);
    EXCEPTION WHEN duplicate_function THEN NULL; END;
  END LOOP;
END $$;

-- character data stored into number and datetime columns (INSERT … SELECT, UPDATE … SET), as SQL Server converts it
DO $$
DECLARE src text; dst text;
BEGIN
  FOREACH src IN ARRAY ARRAY['text', 'varchar', 'bpchar'] LOOP
    FOREACH dst IN ARRAY ARRAY['int4', 'int8', 'int2', 'numeric', 'float8', 'float4', 'timestamp'] LOOP
      BEGIN
        EXECUTE format('CREATE CAST (%s AS %s) WITH INOUT AS ASSIGNMENT', src, dst);
      EXCEPTION WHEN duplicate_object THEN NULL; END;
    END LOOP;
  END LOOP;
END $$;

-- avg keeps the argument's type: integer average truncates as in T-SQL
CREATE OR REPLACE FUNCTION ts_avg_acc(s numeric[], v numeric) RETURNS numeric[] LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN v IS NULL THEN s ELSE ARRAY[s[1] + 1, s[2] + v] END';
CREATE OR REPLACE FUNCTION ts_avg_acc(s numeric[], v int4) RETURNS numeric[] LANGUAGE sql IMMUTABLE AS 'SELECT ts_avg_acc(s, v::numeric)';
CREATE OR REPLACE FUNCTION ts_avg_acc(s numeric[], v int2) RETURNS numeric[] LANGUAGE sql IMMUTABLE AS 'SELECT ts_avg_acc(s, v::numeric)';
CREATE OR REPLACE FUNCTION ts_avg_acc(s numeric[], v float8) RETURNS numeric[] LANGUAGE sql IMMUTABLE AS 'SELECT ts_avg_acc(s, v::numeric)';
CREATE OR REPLACE FUNCTION ts_avg_int(s numeric[]) RETURNS int LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN s[1] = 0 THEN NULL ELSE trunc(s[2] / s[1])::int END';
CREATE OR REPLACE FUNCTION ts_avg_num(s numeric[]) RETURNS numeric LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN s[1] = 0 THEN NULL ELSE round(s[2] / s[1], greatest(scale(s[2]), 6)) END';
CREATE OR REPLACE FUNCTION ts_avg_flt(s numeric[]) RETURNS float8 LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN s[1] = 0 THEN NULL ELSE (s[2] / s[1])::float8 END';
DO $$ BEGIN
  CREATE AGGREGATE ts_avg(int4) (SFUNC = ts_avg_acc, STYPE = numeric[], FINALFUNC = ts_avg_int, INITCOND = '{0,0}');
  CREATE AGGREGATE ts_avg(int2) (SFUNC = ts_avg_acc, STYPE = numeric[], FINALFUNC = ts_avg_int, INITCOND = '{0,0}');
  CREATE AGGREGATE ts_avg(numeric) (SFUNC = ts_avg_acc, STYPE = numeric[], FINALFUNC = ts_avg_num, INITCOND = '{0,0}');
  CREATE AGGREGATE ts_avg(float8) (SFUNC = ts_avg_acc, STYPE = numeric[], FINALFUNC = ts_avg_flt, INITCOND = '{0,0}');
EXCEPTION WHEN duplicate_function THEN NULL; END $$;

-- convert(int, x): text must hold a whole number, numbers are truncated
CREATE OR REPLACE FUNCTION ts_trunc(a text) RETURNS int8 LANGUAGE sql IMMUTABLE AS 'SELECT trim(a)::int8';
CREATE OR REPLACE FUNCTION ts_trunc(a numeric) RETURNS int8 LANGUAGE sql IMMUTABLE AS 'SELECT trunc(a)::int8';
CREATE OR REPLACE FUNCTION ts_trunc(a float8) RETURNS int8 LANGUAGE sql IMMUTABLE AS 'SELECT trunc(a)::int8';
CREATE OR REPLACE FUNCTION ts_trunc(a int8) RETURNS int8 LANGUAGE sql IMMUTABLE AS 'SELECT a';
CREATE OR REPLACE FUNCTION ts_trunc(a timestamp) RETURNS int8 LANGUAGE sql IMMUTABLE AS
  $f$SELECT (a::date - date '1900-01-01') + CASE WHEN a::time >= time '12:00' THEN 1 ELSE 0 END$f$;

-- isnull(x, 'text'): the text takes x's type when it is needed
CREATE OR REPLACE FUNCTION ts_isnull(a text, b text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT coalesce(a, b)';
CREATE OR REPLACE FUNCTION ts_isnull(a int4, b text) RETURNS int4 LANGUAGE plpgsql IMMUTABLE AS
  'BEGIN IF a IS NOT NULL THEN RETURN a; END IF; RETURN CASE WHEN trim(b) = '''' THEN 0 ELSE trim(b)::numeric::int4 END; END';
CREATE OR REPLACE FUNCTION ts_isnull(a int8, b text) RETURNS int8 LANGUAGE plpgsql IMMUTABLE AS
  'BEGIN IF a IS NOT NULL THEN RETURN a; END IF; RETURN CASE WHEN trim(b) = '''' THEN 0 ELSE trim(b)::numeric::int8 END; END';
CREATE OR REPLACE FUNCTION ts_isnull(a int2, b text) RETURNS int2 LANGUAGE plpgsql IMMUTABLE AS
  'BEGIN IF a IS NOT NULL THEN RETURN a; END IF; RETURN CASE WHEN trim(b) = '''' THEN 0 ELSE trim(b)::numeric::int2 END; END';
CREATE OR REPLACE FUNCTION ts_isnull(a numeric, b text) RETURNS numeric LANGUAGE plpgsql IMMUTABLE AS
  'BEGIN IF a IS NOT NULL THEN RETURN a; END IF; RETURN CASE WHEN trim(b) = '''' THEN 0 ELSE trim(b)::numeric END; END';
CREATE OR REPLACE FUNCTION ts_isnull(a float8, b text) RETURNS float8 LANGUAGE plpgsql IMMUTABLE AS
  'BEGIN IF a IS NOT NULL THEN RETURN a; END IF; RETURN CASE WHEN trim(b) = '''' THEN 0 ELSE trim(b)::float8 END; END';
CREATE OR REPLACE FUNCTION ts_isnull(a timestamp, b text) RETURNS timestamp LANGUAGE plpgsql STABLE AS
  'BEGIN IF a IS NOT NULL THEN RETURN a; END IF; RETURN ts_todt(b, 0); END';

CREATE OR REPLACE FUNCTION ts_len(a text) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim(a, '' ''))';
CREATE OR REPLACE FUNCTION ts_charindex(a text, b text, s int DEFAULT 1) RETURNS int LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE WHEN a IS NULL OR b IS NULL THEN NULL
              WHEN coalesce(s, 1) <= 1 THEN strpos(b COLLATE ""C"", a)
              WHEN strpos(substr(b, s) COLLATE ""C"", a) = 0 THEN 0
              ELSE strpos(substr(b, s) COLLATE ""C"", a) + s - 1 END $f$;
CREATE OR REPLACE FUNCTION ts_str(a float8, len int DEFAULT 10, decs int DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE WHEN length(x) > len THEN repeat('*', len) ELSE lpad(x, len) END
  FROM (SELECT round(a::numeric, greatest(decs, 0))::text AS x) t $f$;
CREATE OR REPLACE FUNCTION ts_round(a numeric, n int, f int DEFAULT 0) RETURNS numeric LANGUAGE sql IMMUTABLE AS
  'SELECT CASE WHEN coalesce(f, 0) <> 0 THEN trunc(a, n) ELSE round(a, n) END';
CREATE OR REPLACE FUNCTION ts_round(a float8, n int, f int DEFAULT 0) RETURNS float8 LANGUAGE sql IMMUTABLE AS
  'SELECT (CASE WHEN coalesce(f, 0) <> 0 THEN trunc(a::numeric, n) ELSE round(a::numeric, n) END)::float8';
CREATE OR REPLACE FUNCTION ts_isnumeric(a text) RETURNS int LANGUAGE sql IMMUTABLE AS
  $f$SELECT CASE WHEN a COLLATE ""C"" ~ '^\s*[-+]?(\d+\.?\d*|\.\d+)([eE][-+]?\d+)?\s*$' THEN 1 ELSE 0 END$f$;
CREATE OR REPLACE FUNCTION ts_isdate(a text) RETURNS int LANGUAGE plpgsql STABLE AS $f$
BEGIN
  IF a IS NULL OR a COLLATE ""C"" !~ '\d' THEN RETURN 0; END IF;
  PERFORM a::timestamp;
  RETURN 1;
EXCEPTION WHEN others THEN RETURN 0;
END $f$;

CREATE OR REPLACE FUNCTION ts_todt_dmy(a text) RETURNS timestamp LANGUAGE sql STABLE SET datestyle = 'ISO, DMY' AS 'SELECT a::timestamp';
CREATE OR REPLACE FUNCTION ts_todt_ymd(a text) RETURNS timestamp LANGUAGE sql STABLE SET datestyle = 'ISO, YMD' AS 'SELECT a::timestamp';
CREATE OR REPLACE FUNCTION ts_todt_mdy(a text) RETURNS timestamp LANGUAGE sql STABLE SET datestyle = 'ISO, MDY' AS 'SELECT a::timestamp';
CREATE OR REPLACE FUNCTION ts_todt(a text, style int DEFAULT 0) RETURNS timestamp LANGUAGE plpgsql STABLE AS $f$
DECLARE t text COLLATE ""C"" := trim(a);
BEGIN
  IF t IS NULL THEN RETURN NULL; END IF;
  IF t = '' THEN RETURN timestamp '1900-01-01'; END IF;
  IF t ~ '^\d{8}$' THEN RETURN to_timestamp(t, 'YYYYMMDD')::timestamp; END IF;
  IF t ~ '^\d{4}[-/.]' THEN RETURN ts_todt_ymd(replace(t, '.', '-')); END IF;
  IF style IN (3, 4, 5, 13, 103, 104, 105, 113, 131) THEN RETURN ts_todt_dmy(replace(t, '.', '/')); END IF;
  -- a year-first style still reads a text whose four-digit year comes last month first
  IF style IN (2, 11, 102, 111) AND t !~ '\d{4}(\s|$)' THEN RETURN ts_todt_ymd(replace(t, '.', '/')); END IF;
  RETURN ts_todt_mdy(replace(t, '.', '/'));
END $f$;
CREATE OR REPLACE FUNCTION ts_todt(a timestamp, style int DEFAULT 0) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT a';
CREATE OR REPLACE FUNCTION ts_todt(a numeric, style int DEFAULT 0) RETURNS timestamp LANGUAGE sql IMMUTABLE AS
  $f$SELECT timestamp '1900-01-01' + a * interval '1 day'$f$;
CREATE OR REPLACE FUNCTION ts_todt(a int, style int DEFAULT 0) RETURNS timestamp LANGUAGE sql IMMUTABLE AS
  $f$SELECT timestamp '1900-01-01' + a * interval '1 day'$f$;

CREATE OR REPLACE FUNCTION ts_tostr(d timestamp, style int DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE coalesce(style, 0)
    WHEN 1 THEN to_char(d, 'MM/DD/YY')        WHEN 101 THEN to_char(d, 'MM/DD/YYYY')
    WHEN 2 THEN to_char(d, 'YY.MM.DD')        WHEN 102 THEN to_char(d, 'YYYY.MM.DD')
    WHEN 3 THEN to_char(d, 'DD/MM/YY')        WHEN 103 THEN to_char(d, 'DD/MM/YYYY')
    WHEN 4 THEN to_char(d, 'DD.MM.YY')        WHEN 104 THEN to_char(d, 'DD.MM.YYYY')
    WHEN 5 THEN to_char(d, 'DD-MM-YY')        WHEN 105 THEN to_char(d, 'DD-MM-YYYY')
    WHEN 6 THEN to_char(d, 'DD Mon YY')       WHEN 106 THEN to_char(d, 'DD Mon YYYY')
    WHEN 7 THEN to_char(d, 'Mon DD, YY')      WHEN 107 THEN to_char(d, 'Mon DD, YYYY')
    WHEN 8 THEN to_char(d, 'HH24:MI:SS')      WHEN 108 THEN to_char(d, 'HH24:MI:SS')
    WHEN 10 THEN to_char(d, 'MM-DD-YY')       WHEN 110 THEN to_char(d, 'MM-DD-YYYY')
    WHEN 11 THEN to_char(d, 'YY/MM/DD')       WHEN 111 THEN to_char(d, 'YYYY/MM/DD')
    WHEN 12 THEN to_char(d, 'YYMMDD')         WHEN 112 THEN to_char(d, 'YYYYMMDD')
    WHEN 20 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS') WHEN 120 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS')
    WHEN 21 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS.MS') WHEN 121 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS.MS')
    WHEN 23 THEN to_char(d, 'YYYY-MM-DD')
    WHEN 126 THEN to_char(d, 'YYYY-MM-DD""T""HH24:MI:SS.MS')
    WHEN 9 THEN to_char(d, 'Mon ') || lpad(to_char(d, 'FMDD'), 2) || to_char(d, ' YYYY ') || lpad(to_char(d, 'FMHH12'), 2) || to_char(d, ':MI:SS:MSAM')
    WHEN 109 THEN to_char(d, 'Mon ') || lpad(to_char(d, 'FMDD'), 2) || to_char(d, ' YYYY ') || lpad(to_char(d, 'FMHH12'), 2) || to_char(d, ':MI:SS:MSAM')
    WHEN 13 THEN to_char(d, 'DD Mon YYYY HH24:MI:SS:MS') WHEN 113 THEN to_char(d, 'DD Mon YYYY HH24:MI:SS:MS')
    WHEN 14 THEN to_char(d, 'HH24:MI:SS:MS')  WHEN 114 THEN to_char(d, 'HH24:MI:SS:MS')
    ELSE to_char(d, 'Mon ') || lpad(to_char(d, 'FMDD'), 2) || to_char(d, ' YYYY ') || lpad(to_char(d, 'FMHH12'), 2) || to_char(d, ':MIAM')
  END $f$;
CREATE OR REPLACE FUNCTION ts_tostr(a text, style int DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT a';
CREATE OR REPLACE FUNCTION ts_tostr(a numeric, style int DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT a::text';
CREATE OR REPLACE FUNCTION ts_tostr(a int, style int DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT a::text';
CREATE OR REPLACE FUNCTION ts_tostr(a bigint, style int DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT a::text';
CREATE OR REPLACE FUNCTION ts_tostr(a float8, style int DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT a::text';
CREATE OR REPLACE FUNCTION ts_tostr(a uuid, style int DEFAULT 0) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT upper(a::text)';

CREATE OR REPLACE FUNCTION ts_unit(u text) RETURNS text LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE lower(u)
    WHEN 'yy' THEN 'year' WHEN 'yyyy' THEN 'year' WHEN 'year' THEN 'year'
    WHEN 'qq' THEN 'quarter' WHEN 'q' THEN 'quarter' WHEN 'quarter' THEN 'quarter'
    WHEN 'mm' THEN 'month' WHEN 'm' THEN 'month' WHEN 'month' THEN 'month'
    WHEN 'dy' THEN 'dayofyear' WHEN 'y' THEN 'dayofyear' WHEN 'dayofyear' THEN 'dayofyear'
    WHEN 'dd' THEN 'day' WHEN 'd' THEN 'day' WHEN 'day' THEN 'day'
    WHEN 'wk' THEN 'week' WHEN 'ww' THEN 'week' WHEN 'week' THEN 'week'
    WHEN 'dw' THEN 'weekday' WHEN 'w' THEN 'weekday' WHEN 'weekday' THEN 'weekday'
    WHEN 'hh' THEN 'hour' WHEN 'hour' THEN 'hour'
    WHEN 'mi' THEN 'minute' WHEN 'n' THEN 'minute' WHEN 'minute' THEN 'minute'
    WHEN 'ss' THEN 'second' WHEN 's' THEN 'second' WHEN 'second' THEN 'second'
    WHEN 'ms' THEN 'millisecond' WHEN 'millisecond' THEN 'millisecond'
    ELSE lower(u) END $f$;
CREATE OR REPLACE FUNCTION ts_datediff(u text, a timestamp, b timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE ts_unit(u)
    WHEN 'year' THEN (extract(year FROM b) - extract(year FROM a))::int
    WHEN 'quarter' THEN ((extract(year FROM b) * 4 + extract(quarter FROM b)) - (extract(year FROM a) * 4 + extract(quarter FROM a)))::int
    WHEN 'month' THEN ((extract(year FROM b) * 12 + extract(month FROM b)) - (extract(year FROM a) * 12 + extract(month FROM a)))::int
    WHEN 'week' THEN ((b::date - extract(dow FROM b)::int) - (a::date - extract(dow FROM a)::int)) / 7
    WHEN 'hour' THEN (extract(epoch FROM date_trunc('hour', b) - date_trunc('hour', a)) / 3600)::int
    WHEN 'minute' THEN (extract(epoch FROM date_trunc('minute', b) - date_trunc('minute', a)) / 60)::int
    WHEN 'second' THEN extract(epoch FROM date_trunc('second', b) - date_trunc('second', a))::int
    WHEN 'millisecond' THEN (extract(epoch FROM b - a) * 1000)::int
    ELSE b::date - a::date END $f$;
CREATE OR REPLACE FUNCTION ts_dateadd(u text, n numeric, d timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE ts_unit(u)
    WHEN 'year' THEN d + make_interval(years => trunc(n)::int)
    WHEN 'quarter' THEN d + make_interval(months => 3 * trunc(n)::int)
    WHEN 'month' THEN d + make_interval(months => trunc(n)::int)
    WHEN 'week' THEN d + make_interval(days => 7 * trunc(n)::int)
    WHEN 'hour' THEN d + trunc(n) * interval '1 hour'
    WHEN 'minute' THEN d + trunc(n) * interval '1 minute'
    WHEN 'second' THEN d + trunc(n) * interval '1 second'
    WHEN 'millisecond' THEN d + trunc(n) * interval '1 millisecond'
    ELSE d + make_interval(days => trunc(n)::int) END $f$;
CREATE OR REPLACE FUNCTION ts_weekday(d timestamp, datefirst int) RETURNS int LANGUAGE sql IMMUTABLE AS
  'SELECT ((extract(dow FROM d)::int - datefirst + 14) % 7) + 1';
CREATE OR REPLACE FUNCTION ts_datepart(u text, d timestamp, datefirst int DEFAULT 7) RETURNS int LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE ts_unit(u)
    WHEN 'year' THEN extract(year FROM d)::int
    WHEN 'quarter' THEN extract(quarter FROM d)::int
    WHEN 'month' THEN extract(month FROM d)::int
    WHEN 'dayofyear' THEN extract(doy FROM d)::int
    WHEN 'day' THEN extract(day FROM d)::int
    WHEN 'weekday' THEN ts_weekday(d, datefirst)
    WHEN 'week' THEN (extract(doy FROM d)::int + ts_weekday(date_trunc('year', d), datefirst) - 2) / 7 + 1
    WHEN 'hour' THEN extract(hour FROM d)::int
    WHEN 'minute' THEN extract(minute FROM d)::int
    WHEN 'second' THEN trunc(extract(second FROM d))::int
    WHEN 'millisecond' THEN (extract(milliseconds FROM d)::int % 1000)
  END $f$;
CREATE OR REPLACE FUNCTION ts_datename(u text, d timestamp, datefirst int DEFAULT 7) RETURNS text LANGUAGE sql IMMUTABLE AS $f$
  SELECT CASE ts_unit(u)
    WHEN 'month' THEN to_char(d, 'FMMonth')
    WHEN 'weekday' THEN to_char(d, 'FMDay')
    ELSE ts_datepart(u, d, datefirst)::text END $f$;

CREATE OR REPLACE FUNCTION ts_object_id(n text) RETURNS int LANGUAGE sql STABLE AS $f$
  SELECT coalesce(
    (SELECT c.oid::int FROM pg_class c WHERE c.oid = to_regclass(
        CASE WHEN n LIKE '#%' OR n LIKE 'tempdb..#%' THEN quote_ident(lower(regexp_replace(n, '^tempdb\.\.', '')))
             ELSE quote_ident(lower(regexp_replace(n, '^.*\.', ''))) END)),
    (SELECT 1 FROM _tsql_procedures WHERE name = lower(regexp_replace(n, '^.*\.', ''))),
    (SELECT min(p.oid)::int FROM pg_proc p WHERE p.proname = lower(regexp_replace(n, '^.*\.', ''))
        AND p.pronamespace = 'public'::regnamespace)) $f$;
-- sysobjects for deployment scripts that ask IF EXISTS (SELECT * FROM sysobjects WHERE name = …)
CREATE OR REPLACE VIEW sysobjects AS
  SELECT c.relname::varchar COLLATE ts_ci AS name, c.oid::int AS id,
         (CASE c.relkind WHEN 'v' THEN 'V' ELSE 'U' END)::char(2) AS xtype,
         (CASE c.relkind WHEN 'v' THEN 'V' ELSE 'U' END)::char(2) AS type
  FROM pg_class c WHERE c.relnamespace = 'public'::regnamespace AND c.relkind IN ('r', 'v')
  UNION ALL SELECT p.name::varchar COLLATE ts_ci, 0, 'P'::char(2), 'P'::char(2) FROM _tsql_procedures p
  UNION ALL SELECT f.proname::varchar COLLATE ts_ci, f.oid::int, 'FN'::char(2), 'FN'::char(2) FROM pg_proc f
  WHERE f.pronamespace = 'public'::regnamespace AND f.proname NOT LIKE 'ts\_%';

CREATE OR REPLACE FUNCTION ts_support_version() RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT ''" & SupportVersion & "''';
"

End Class
