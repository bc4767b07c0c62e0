-- Stand-in for SQL Server's built-in functions, system objects and typing rules, as PostgreSQL
-- objects in schema public. Run (idempotent) by the stand-in each time it starts.
CREATE EXTENSION IF NOT EXISTS citext SCHEMA public;
-- bit columns are boolean: integers are assigned to them (INSERT ... VALUES (1)) and compared with them.
UPDATE pg_cast SET castcontext = 'a' WHERE castsource = 'int4'::regtype AND casttarget = 'bool'::regtype AND castcontext = 'e';
CREATE OR REPLACE FUNCTION public.booleq(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = ($2 <> 0)';
CREATE OR REPLACE FUNCTION public.intbooleq(integer, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT ($1 <> 0) = $2';
CREATE OR REPLACE FUNCTION public.boolne(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 <> ($2 <> 0)';
CREATE OR REPLACE FUNCTION public.intboolne(integer, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT ($1 <> 0) <> $2';
DO $$ DECLARE s text; BEGIN FOREACH s IN ARRAY ARRAY[
    'CREATE OPERATOR public.= (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = public.booleq)',
    'CREATE OPERATOR public.= (LEFTARG = integer, RIGHTARG = boolean, FUNCTION = public.intbooleq)',
    'CREATE OPERATOR public.<> (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = public.boolne)',
    'CREATE OPERATOR public.<> (LEFTARG = integer, RIGHTARG = boolean, FUNCTION = public.intboolne)'] LOOP
  BEGIN EXECUTE s; EXCEPTION WHEN duplicate_function OR duplicate_object THEN NULL; END;
END LOOP; END $$;
-- + joins strings; datetime + n adds days.
CREATE OR REPLACE FUNCTION public.tplus(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1 || $2';
CREATE OR REPLACE FUNCTION public.tplus(citext, citext) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT ($1::text || $2::text)::citext';
CREATE OR REPLACE FUNCTION public.tplus(timestamp, numeric) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT $1 + $2 * interval ''1 day''';
CREATE OR REPLACE FUNCTION public.tminus(timestamp, numeric) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT $1 - $2 * interval ''1 day''';
DO $$ DECLARE s text; BEGIN FOREACH s IN ARRAY ARRAY[
    'CREATE OPERATOR public.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = public.tplus)',
    'CREATE OPERATOR public.+ (LEFTARG = citext, RIGHTARG = citext, FUNCTION = public.tplus)',
    'CREATE OPERATOR public.+ (LEFTARG = timestamp, RIGHTARG = numeric, FUNCTION = public.tplus)',
    'CREATE OPERATOR public.- (LEFTARG = timestamp, RIGHTARG = numeric, FUNCTION = public.tminus)'] LOOP
  BEGIN EXECUTE s; EXCEPTION WHEN duplicate_function OR duplicate_object THEN NULL; END;
END LOOP; END $$;
-- ISNULL: the common type of both, or the first one's (bit with an integer).
CREATE OR REPLACE FUNCTION public.isnull(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE OR REPLACE FUNCTION public.isnull(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2 <> 0)';
CREATE OR REPLACE FUNCTION public.isnull(integer, boolean) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2::int)';
CREATE OR REPLACE FUNCTION public.isnull(citext, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2::text::citext)';
-- A text column with a literal ('') stays text (the literal would otherwise be read as integer).
CREATE OR REPLACE FUNCTION public.isnull(citext, text) RETURNS citext LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2::citext)';
-- A number with a text (ISNULL(complexitate, '')) takes the text converted to the number, '' being 0.
CREATE OR REPLACE FUNCTION public.isnull(integer, text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, CASE WHEN btrim($2) = '''' THEN 0 ELSE btrim($2)::int END)';
CREATE OR REPLACE FUNCTION public.isnull(bigint, text) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, CASE WHEN btrim($2) = '''' THEN 0 ELSE btrim($2)::bigint END)';
CREATE OR REPLACE FUNCTION public.isnull(numeric, text) RETURNS numeric LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, CASE WHEN btrim($2) = '''' THEN 0 ELSE btrim($2)::numeric END)';
-- SUM keeps the argument's integer type.
CREATE OR REPLACE FUNCTION public.tsum_i2(integer, smallint) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT CASE WHEN $2 IS NULL THEN $1 ELSE coalesce($1, 0) + $2 END';
DO $$ DECLARE s text; BEGIN FOREACH s IN ARRAY ARRAY[
    'CREATE AGGREGATE public.tsum(integer) (SFUNC = int4pl, STYPE = integer)',
    'CREATE AGGREGATE public.tsum(smallint) (SFUNC = public.tsum_i2, STYPE = integer)',
    'CREATE AGGREGATE public.tsum(bigint) (SFUNC = int8pl, STYPE = bigint)',
    'CREATE AGGREGATE public.tsum(numeric) (SFUNC = numeric_add, STYPE = numeric)',
    'CREATE AGGREGATE public.tsum(double precision) (SFUNC = float8pl, STYPE = double precision)',
    'CREATE AGGREGATE public.tsum(real) (SFUNC = float4pl, STYPE = real)'] LOOP
  BEGIN EXECUTE s; EXCEPTION WHEN duplicate_function OR duplicate_object THEN NULL; END;
END LOOP; END $$;

CREATE OR REPLACE FUNCTION public.getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT date_trunc(''milliseconds'', statement_timestamp())::timestamp';
CREATE OR REPLACE FUNCTION public.datepartname(p text) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE lower(p) WHEN 'yy' THEN 'year' WHEN 'yyyy' THEN 'year' WHEN 'year' THEN 'year'
    WHEN 'qq' THEN 'quarter' WHEN 'q' THEN 'quarter' WHEN 'quarter' THEN 'quarter'
    WHEN 'mm' THEN 'month' WHEN 'm' THEN 'month' WHEN 'month' THEN 'month'
    WHEN 'dy' THEN 'dayofyear' WHEN 'y' THEN 'dayofyear' WHEN 'dayofyear' THEN 'dayofyear'
    WHEN 'dd' THEN 'day' WHEN 'd' THEN 'day' WHEN 'day' THEN 'day'
    WHEN 'wk' THEN 'week' WHEN 'ww' THEN 'week' WHEN 'week' THEN 'week'
    WHEN 'dw' THEN 'weekday' WHEN 'w' THEN 'weekday' WHEN 'weekday' THEN 'weekday'
    WHEN 'hh' THEN 'hour' WHEN 'hour' THEN 'hour' WHEN 'mi' THEN 'minute' WHEN 'n' THEN 'minute' WHEN 'minute' THEN 'minute'
    WHEN 'ss' THEN 'second' WHEN 's' THEN 'second' WHEN 'second' THEN 'second'
    WHEN 'ms' THEN 'millisecond' WHEN 'millisecond' THEN 'millisecond' ELSE lower(p) END $$;
CREATE OR REPLACE FUNCTION public.dateadd(p text, n numeric, d timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE public.datepartname(p)
    WHEN 'year' THEN d + trunc(n)::int * interval '1 year' WHEN 'quarter' THEN d + trunc(n)::int * interval '3 month'
    WHEN 'month' THEN d + trunc(n)::int * interval '1 month' WHEN 'week' THEN d + trunc(n)::int * interval '7 day'
    WHEN 'hour' THEN d + trunc(n)::int * interval '1 hour' WHEN 'minute' THEN d + trunc(n)::int * interval '1 minute'
    WHEN 'second' THEN d + trunc(n)::int * interval '1 second' WHEN 'millisecond' THEN d + trunc(n)::int * interval '1 millisecond'
    ELSE d + trunc(n)::int * interval '1 day' END $$;
CREATE OR REPLACE FUNCTION public.datediff(p text, a timestamp, b timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE public.datepartname(p)
    WHEN 'year' THEN extract(year FROM b)::int - extract(year FROM a)::int
    WHEN 'quarter' THEN (extract(year FROM b)::int * 4 + extract(quarter FROM b)::int) - (extract(year FROM a)::int * 4 + extract(quarter FROM a)::int)
    WHEN 'month' THEN (extract(year FROM b)::int * 12 + extract(month FROM b)::int) - (extract(year FROM a)::int * 12 + extract(month FROM a)::int)
    WHEN 'week' THEN ((b::date - extract(dow FROM b)::int) - (a::date - extract(dow FROM a)::int)) / 7
    WHEN 'hour' THEN floor(extract(epoch FROM date_trunc('hour', b)) / 3600 - extract(epoch FROM date_trunc('hour', a)) / 3600)::int
    WHEN 'minute' THEN floor(extract(epoch FROM date_trunc('minute', b)) / 60 - extract(epoch FROM date_trunc('minute', a)) / 60)::int
    WHEN 'second' THEN (extract(epoch FROM date_trunc('second', b)) - extract(epoch FROM date_trunc('second', a)))::int
    WHEN 'millisecond' THEN round(extract(epoch FROM b - a) * 1000)::int
    ELSE b::date - a::date END $$;
CREATE OR REPLACE FUNCTION public.datepart(p text, d timestamp, datefirst int DEFAULT 7) RETURNS integer LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE public.datepartname(p)
    WHEN 'weekday' THEN ((extract(dow FROM d)::int - (datefirst % 7) + 7) % 7) + 1
    WHEN 'dayofyear' THEN extract(doy FROM d)::int
    WHEN 'week' THEN ((extract(doy FROM d)::int + extract(dow FROM date_trunc('year', d))::int - 1) / 7) + 1
    WHEN 'millisecond' THEN (extract(milliseconds FROM d)::int % 1000)
    WHEN 'second' THEN floor(extract(second FROM d))::int
    ELSE date_part(public.datepartname(p), d)::int END $$;
CREATE OR REPLACE FUNCTION public.datename(p text, d timestamp) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE public.datepartname(p) WHEN 'month' THEN trim(to_char(d, 'Month')) WHEN 'weekday' THEN trim(to_char(d, 'Day'))
    ELSE public.datepart(p, d)::text END $$;
CREATE OR REPLACE FUNCTION public.eomonth(d timestamp, n int DEFAULT 0) RETURNS date LANGUAGE sql IMMUTABLE AS
  'SELECT (date_trunc(''month'', d) + (n + 1) * interval ''1 month'' - interval ''1 day'')::date';

-- CONVERT/CAST to strings, with the date styles.
CREATE OR REPLACE FUNCTION public.tostr(d timestamp, style int) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE coalesce(style, 0)
    WHEN 1 THEN to_char(d, 'MM/DD/YY') WHEN 101 THEN to_char(d, 'MM/DD/YYYY') WHEN 2 THEN to_char(d, 'YY.MM.DD') WHEN 102 THEN to_char(d, 'YYYY.MM.DD')
    WHEN 3 THEN to_char(d, 'DD/MM/YY') WHEN 103 THEN to_char(d, 'DD/MM/YYYY') WHEN 4 THEN to_char(d, 'DD.MM.YY') WHEN 104 THEN to_char(d, 'DD.MM.YYYY')
    WHEN 5 THEN to_char(d, 'DD-MM-YY') WHEN 105 THEN to_char(d, 'DD-MM-YYYY') WHEN 6 THEN to_char(d, 'DD Mon YY') WHEN 106 THEN to_char(d, 'DD Mon YYYY')
    WHEN 7 THEN to_char(d, 'Mon DD, YY') WHEN 107 THEN to_char(d, 'Mon DD, YYYY') WHEN 8 THEN to_char(d, 'HH24:MI:SS') WHEN 108 THEN to_char(d, 'HH24:MI:SS')
    WHEN 10 THEN to_char(d, 'MM-DD-YY') WHEN 110 THEN to_char(d, 'MM-DD-YYYY') WHEN 11 THEN to_char(d, 'YY/MM/DD') WHEN 111 THEN to_char(d, 'YYYY/MM/DD')
    WHEN 12 THEN to_char(d, 'YYMMDD') WHEN 112 THEN to_char(d, 'YYYYMMDD') WHEN 14 THEN to_char(d, 'HH24:MI:SS:MS') WHEN 114 THEN to_char(d, 'HH24:MI:SS:MS')
    WHEN 13 THEN to_char(d, 'DD Mon YYYY HH24:MI:SS:MS') WHEN 113 THEN to_char(d, 'DD Mon YYYY HH24:MI:SS:MS')
    WHEN 20 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS') WHEN 120 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS')
    WHEN 21 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS.MS') WHEN 121 THEN to_char(d, 'YYYY-MM-DD HH24:MI:SS.MS') WHEN 23 THEN to_char(d, 'YYYY-MM-DD')
    WHEN 126 THEN to_char(d, 'YYYY-MM-DD"T"HH24:MI:SS.MS') WHEN 127 THEN to_char(d, 'YYYY-MM-DD"T"HH24:MI:SS.MS')
    WHEN 9 THEN to_char(d, 'Mon DD YYYY HH12:MI:SS:MSAM') WHEN 109 THEN to_char(d, 'Mon DD YYYY HH12:MI:SS:MSAM')
    ELSE to_char(d, 'Mon FMDD YYYY FMHH12:MIAM') END $$;
CREATE OR REPLACE FUNCTION public.tostr(d date, style int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT public.tostr(d::timestamp, style)';
CREATE OR REPLACE FUNCTION public.tostr(v text, style int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT v';
CREATE OR REPLACE FUNCTION public.tostr(v integer, style int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT v::text';
CREATE OR REPLACE FUNCTION public.tostr(v bigint, style int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT v::text';
CREATE OR REPLACE FUNCTION public.tostr(v numeric, style int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT v::text';
CREATE OR REPLACE FUNCTION public.tostr(v double precision, style int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT v::text';
CREATE OR REPLACE FUNCTION public.tostr(v boolean, style int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT CASE WHEN v THEN ''1'' ELSE ''0'' END';
CREATE OR REPLACE FUNCTION public.tostr(v uuid, style int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT upper(v::text)';
CREATE OR REPLACE FUNCTION public.tostr(v bytea, style int) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT convert_from(v, ''UTF8'')';
-- CONVERT/CAST to datetime from strings, with the date styles.
CREATE OR REPLACE FUNCTION public.todate(v text, style int) RETURNS timestamp LANGUAGE plpgsql STABLE AS $$
DECLARE s text := trim(v); m text[];
BEGIN
  IF s IS NULL THEN RETURN NULL; END IF;
  IF s = '' THEN RETURN '1900-01-01'::timestamp; END IF;
  IF style IN (103, 104, 105, 3, 4, 5) OR (style IS NULL AND current_setting('DateStyle') LIKE '%DMY%') THEN
    m := regexp_match(s, '^(\d{1,2})[/.-](\d{1,2})[/.-](\d{2,4})(?:[ T]+(\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:[.:](\d{1,3}))?)?\s*([AaPp][Mm])?)?$');
    IF m IS NOT NULL THEN
      RETURN make_timestamp(CASE WHEN length(m[3]) = 2 THEN 2000 + m[3]::int - CASE WHEN m[3]::int >= 50 THEN 100 ELSE 0 END ELSE m[3]::int END,
        m[2]::int, m[1]::int, coalesce(m[4]::int, 0) + CASE WHEN lower(m[8]) = 'pm' AND m[4]::int < 12 THEN 12 WHEN lower(m[8]) = 'am' AND m[4]::int = 12 THEN -12 ELSE 0 END,
        coalesce(m[5]::int, 0), coalesce(m[6]::int, 0) + coalesce(rpad(m[7], 3, '0')::int, 0) / 1000.0);
    END IF;
  END IF;
  IF style IN (112, 12) OR s ~ '^\d{8}$' THEN RETURN to_timestamp(s, 'YYYYMMDD')::timestamp; END IF;
  IF style IN (101, 110, 1, 10) THEN RETURN to_timestamp(s, 'MM/DD/YYYY HH24:MI:SS')::timestamp; END IF;
  RETURN s::timestamp;
END $$;
CREATE OR REPLACE FUNCTION public.todate(v timestamp, style int) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT v';
CREATE OR REPLACE FUNCTION public.todate(v date, style int) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT v::timestamp';
CREATE OR REPLACE FUNCTION public.todate(v numeric, style int) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT ''1900-01-01''::timestamp + v * interval ''1 day''';
CREATE OR REPLACE FUNCTION public.todate(v double precision, style int) RETURNS timestamp LANGUAGE sql IMMUTABLE AS 'SELECT ''1900-01-01''::timestamp + v * interval ''1 day''';
-- CAST/CONVERT to float: a datetime is the days (with their fraction) since 1900-01-01.
CREATE OR REPLACE FUNCTION public.tofloat(v timestamp) RETURNS double precision LANGUAGE sql IMMUTABLE AS 'SELECT extract(epoch FROM v - ''1900-01-01''::timestamp)::double precision / 86400';
CREATE OR REPLACE FUNCTION public.tofloat(v double precision) RETURNS double precision LANGUAGE sql IMMUTABLE AS 'SELECT v';
CREATE OR REPLACE FUNCTION public.tofloat(v text) RETURNS double precision LANGUAGE sql IMMUTABLE AS 'SELECT trim(v)::double precision';
-- CONVERT/CAST to integers truncates.
CREATE OR REPLACE FUNCTION public.toint(v text) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT trunc(trim(v)::numeric)::bigint';
CREATE OR REPLACE FUNCTION public.toint(v numeric) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT trunc(v)::bigint';
CREATE OR REPLACE FUNCTION public.toint(v double precision) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT trunc(v)::bigint';
CREATE OR REPLACE FUNCTION public.toint(v integer) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT v::bigint';
CREATE OR REPLACE FUNCTION public.toint(v bigint) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT v';
CREATE OR REPLACE FUNCTION public.toint(v boolean) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT v::int::bigint';
CREATE OR REPLACE FUNCTION public.toint(v timestamp) RETURNS bigint LANGUAGE sql IMMUTABLE AS 'SELECT (v::date - ''1900-01-01''::date)::bigint';

-- A CASE whose results mix a number with a bit column gives a number, as bit converts to int
-- (Translate wraps such a column in bitnum; any other type passes through).
CREATE OR REPLACE FUNCTION public.bitnum(v boolean) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT v::int';
CREATE OR REPLACE FUNCTION public.bitnum(v anyelement) RETURNS anyelement LANGUAGE sql IMMUTABLE AS 'SELECT v';

CREATE OR REPLACE FUNCTION public.len(v text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim(v))';
CREATE OR REPLACE FUNCTION public.charindex(a text, b text, start int DEFAULT 1) RETURNS integer LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN a IS NULL OR b IS NULL THEN NULL WHEN coalesce(start, 1) <= 1 THEN strpos(lower(b), lower(a))
    ELSE CASE WHEN strpos(lower(substr(b, start)), lower(a)) = 0 THEN 0 ELSE strpos(lower(substr(b, start)), lower(a)) + start - 1 END END $$;
CREATE OR REPLACE FUNCTION public.likeregex(p text) RETURNS text LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE r text := ''; c text; i int := 1; inset boolean := false;
BEGIN
  WHILE i <= length(p) LOOP
    c := substr(p, i, 1);
    IF inset THEN
      IF c = ']' THEN inset := false; r := r || ']'; ELSIF c = '^' AND substr(p, i - 1, 1) = '[' THEN r := r || '^';
      ELSIF c = '\' THEN r := r || '\\'; ELSE r := r || c; END IF;
    ELSIF c = '%' THEN r := r || '.*'; ELSIF c = '_' THEN r := r || '.';
    ELSIF c = '[' THEN inset := true; r := r || '[';
    ELSE r := r || regexp_replace(c, '([.^$*+?()\[\]{}|\\])', '\\\1', 'g'); END IF;
    i := i + 1;
  END LOOP;
  RETURN '^' || r || '$';
END $$;
CREATE OR REPLACE FUNCTION public.patindex(p text, s text) RETURNS integer LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE r text := public.likeregex(p); i int;
BEGIN
  IF p IS NULL OR s IS NULL THEN RETURN NULL; END IF;
  r := substr(r, 2, length(r) - 2);
  IF left(r, 2) = '.*' THEN r := substr(r, 3); ELSE r := '^' || r; END IF;
  IF right(r, 2) = '.*' THEN r := left(r, length(r) - 2); ELSE r := r || '$'; END IF;
  FOR i IN 1 .. greatest(length(s), 1) LOOP
    IF substr(s, i) ~* ('^' || ltrim(r, '^')) AND (left(r, 1) <> '^' OR i = 1) THEN RETURN i; END IF;
  END LOOP;
  RETURN 0;
END $$;
CREATE OR REPLACE FUNCTION public.isnumeric(v text) RETURNS integer LANGUAGE sql IMMUTABLE AS
  $$SELECT CASE WHEN trim(v) ~ '^[-+]?(\d+\.?\d*|\.\d+)([eE][-+]?\d+)?$' OR trim(v) ~ '^[$][-+]?\d+(\.\d*)?$' THEN 1 ELSE 0 END$$;
CREATE OR REPLACE FUNCTION public.isnumeric(v numeric) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT CASE WHEN v IS NULL THEN 0 ELSE 1 END';
CREATE OR REPLACE FUNCTION public.isdate(v text) RETURNS integer LANGUAGE plpgsql STABLE AS $$
BEGIN PERFORM public.todate(v, NULL); RETURN CASE WHEN v IS NULL OR trim(v) = '' THEN 0 ELSE 1 END;
EXCEPTION WHEN others THEN RETURN 0; END $$;
CREATE OR REPLACE FUNCTION public.tsql_identity() RETURNS numeric LANGUAGE plpgsql VOLATILE AS $$
BEGIN RETURN lastval(); EXCEPTION WHEN object_not_in_prerequisite_state THEN RETURN NULL; END $$;
CREATE OR REPLACE FUNCTION public.ident_current(t text, db text) RETURNS numeric LANGUAGE plpgsql VOLATILE AS $$
DECLARE s text; v numeric;
BEGIN
  SELECT pg_get_serial_sequence(format('%I.%I', db, c.relname), a.attname) INTO s FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
    JOIN pg_attribute a ON a.attrelid = c.oid WHERE n.nspname = db AND c.relname = lower(t) AND a.attidentity <> '';
  IF s IS NULL THEN RETURN NULL; END IF;
  EXECUTE 'SELECT last_value FROM ' || s INTO v; RETURN v;
END $$;

-- The catalog: every database object created through the stand-in, with its T-SQL text.
CREATE TABLE IF NOT EXISTS public.tsql_modules (id serial, db text NOT NULL, name text NOT NULL, type text NOT NULL,
  definition text, create_date timestamp NOT NULL DEFAULT public.getdate(), modify_date timestamp NOT NULL DEFAULT public.getdate(), PRIMARY KEY (db, name));
ALTER TABLE public.tsql_modules ADD COLUMN IF NOT EXISTS oname text;
CREATE TABLE IF NOT EXISTS public.tsql_names (lname text PRIMARY KEY, name text NOT NULL);
-- The names of the columns declared tinyint (stored as smallint): results give them as tinyint.
CREATE TABLE IF NOT EXISTS public.tsql_tinyint (lname text PRIMARY KEY);
CREATE TABLE IF NOT EXISTS public.tsql_messages (number int PRIMARY KEY, text text NOT NULL);
CREATE OR REPLACE FUNCTION public.db_id(name text) RETURNS integer LANGUAGE sql STABLE AS
  'SELECT oid::int FROM pg_namespace WHERE nspname = lower(name) AND nspname NOT IN (''public'', ''pg_catalog'', ''information_schema'', ''pg_toast'')';
DROP FUNCTION IF EXISTS public.object_id(text, text, text);
CREATE OR REPLACE FUNCTION public.object_id(p_name text, p_type text, p_db text) RETURNS integer LANGUAGE plpgsql STABLE AS $$
DECLARE p text[]; n text; d text := p_db; r integer;
BEGIN
  IF p_name IS NULL THEN RETURN NULL; END IF;
  p := regexp_split_to_array(regexp_replace(lower(p_name), '[\[\]"]', '', 'g'), '\.');
  n := p[array_length(p, 1)];
  IF array_length(p, 1) >= 3 AND p[array_length(p, 1) - 2] <> '' THEN d := p[array_length(p, 1) - 2]; END IF;
  IF left(n, 1) = '#' THEN
    SELECT c.oid::int INTO r FROM pg_class c WHERE c.relnamespace = pg_my_temp_schema() AND c.relname = n;
    RETURN r;
  END IF;
  SELECT m.id INTO r FROM public.tsql_modules m WHERE m.db = d AND m.name = n
    AND (p_type IS NULL OR trim(upper(p_type)) = m.type OR (trim(upper(p_type)) = 'FN' AND m.type IN ('IF', 'TF')));
  RETURN r;
END $$;
CREATE OR REPLACE FUNCTION public.object_name(id integer) RETURNS text LANGUAGE sql STABLE AS 'SELECT coalesce(oname, name) FROM public.tsql_modules WHERE tsql_modules.id = object_name.id';
CREATE OR REPLACE FUNCTION public.sys_objects(d text) RETURNS TABLE (name citext, object_id integer, id integer, type citext, xtype citext,
  type_desc citext, create_date timestamp, modify_date timestamp, crdate timestamp, is_ms_shipped boolean, schema_id integer, uid integer, parent_object_id integer)
  LANGUAGE sql STABLE AS $$
  SELECT coalesce(m.oname, m.name)::citext, m.id, m.id, m.type::citext, m.type::citext,
    (CASE m.type WHEN 'U' THEN 'USER_TABLE' WHEN 'V' THEN 'VIEW' WHEN 'P' THEN 'SQL_STORED_PROCEDURE' WHEN 'FN' THEN 'SQL_SCALAR_FUNCTION'
      WHEN 'IF' THEN 'SQL_INLINE_TABLE_VALUED_FUNCTION' WHEN 'TF' THEN 'SQL_TABLE_VALUED_FUNCTION' ELSE m.type END)::citext,
    m.create_date, m.modify_date, m.create_date, false, 1, 1, 0
  FROM public.tsql_modules m WHERE m.db = d $$;
CREATE OR REPLACE FUNCTION public.sys_columns(d text) RETURNS TABLE (object_id integer, id integer, name citext, column_id integer, colid integer, is_nullable boolean, is_identity boolean)
  LANGUAGE sql STABLE AS $$
  SELECT m.id, m.id, coalesce(nm.name, a.attname)::citext, a.attnum::int, a.attnum::int, NOT a.attnotnull, a.attidentity <> ''
  FROM public.tsql_modules m JOIN pg_namespace n ON n.nspname = m.db JOIN pg_class c ON c.relnamespace = n.oid AND c.relname = m.name
  JOIN pg_attribute a ON a.attrelid = c.oid AND a.attnum > 0 AND NOT a.attisdropped LEFT JOIN public.tsql_names nm ON nm.lname = a.attname
  WHERE m.db = d $$;
-- CONTAINSTABLE(table, column, 'condition'): the rows whose column holds any of the condition's
-- words ("word", "prefix*"; AND, OR, NOT are read as or), KEY being the table's primary key and
-- RANK 1000. A text column is searched in its text, a binary one in its bytes (the words' UTF-8);
-- letters of either case match. No full-text index is kept: the words are looked for as written.
CREATE OR REPLACE FUNCTION public.containstable(tbl regclass, col text, cond text) RETURNS TABLE("key" bigint, "rank" integer) LANGUAGE plpgsql STABLE AS $$
DECLARE k text; c text; is_bin boolean; w text; pred text := 'false';
BEGIN
  SELECT a.attname INTO k FROM pg_index i JOIN pg_attribute a ON a.attrelid = i.indrelid AND a.attnum = i.indkey[0] WHERE i.indrelid = tbl AND i.indisprimary;
  SELECT a.attname, a.atttypid = 'bytea'::regtype INTO c, is_bin FROM pg_attribute a WHERE a.attrelid = tbl AND lower(a.attname) = lower(col) AND a.attnum > 0;
  FOR w IN SELECT trim(trailing '*' FROM coalesce(m[1], m[2])) FROM regexp_matches(coalesce(cond, ''), '"([^"]+)"|([^\s"()]+)', 'g') AS m LOOP
    CONTINUE WHEN upper(w) IN ('AND', 'OR', 'NOT', '') OR w = '&' OR w = '|';
    pred := pred || CASE WHEN is_bin THEN format(' OR strpos(lower(encode(%I, ''escape'')), lower(encode(convert_to(%L, ''UTF8''), ''escape''))) > 0', c, w)
                         ELSE format(' OR strpos(lower(%I::text), lower(%L)) > 0', c, w) END;
  END LOOP;
  RETURN QUERY EXECUTE format('SELECT %I::bigint, 1000 FROM %s WHERE %s', k, tbl, pred);
END $$;
