-- Stand-in for the ERP's SQL Server database: the schemas, and the functions and operators that let the
-- project's SQL Server forms run on PostgreSQL (see stubs/RKbaseCommon/SqlRewrite.vb for the rest).
CREATE EXTENSION IF NOT EXISTS citext;
CREATE SCHEMA exact;
CREATE SCHEMA dbo;
CREATE SCHEMA appmgr;

-- SQL Server compares text case-insensitively: citext columns against text parameters too.
CREATE FUNCTION ci_eq(citext, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = $2::citext';
CREATE FUNCTION ci_ne(citext, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 <> $2::citext';
CREATE FUNCTION ci_eq(text, citext) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1::citext = $2';
CREATE FUNCTION ci_ne(text, citext) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1::citext <> $2';
CREATE OPERATOR = (LEFTARG = citext, RIGHTARG = text, FUNCTION = ci_eq, COMMUTATOR = =, NEGATOR = <>);
CREATE OPERATOR <> (LEFTARG = citext, RIGHTARG = text, FUNCTION = ci_ne, COMMUTATOR = <>, NEGATOR = =);
CREATE OPERATOR = (LEFTARG = text, RIGHTARG = citext, FUNCTION = ci_eq, COMMUTATOR = =, NEGATOR = <>);
CREATE OPERATOR <> (LEFTARG = text, RIGHTARG = citext, FUNCTION = ci_ne, COMMUTATOR = <>, NEGATOR = =);

-- + joins strings
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);

CREATE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT COALESCE($1, $2)';
CREATE FUNCTION iif(boolean, anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT CASE WHEN $1 THEN $2 ELSE $3 END';
CREATE FUNCTION getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT LOCALTIMESTAMP';
-- LEN leaves out trailing blanks
CREATE FUNCTION len(text) RETURNS integer LANGUAGE sql IMMUTABLE AS 'SELECT length(rtrim($1))';
CREATE FUNCTION newid() RETURNS uuid LANGUAGE sql VOLATILE AS 'SELECT gen_random_uuid()';
CREATE FUNCTION eomonth(timestamp) RETURNS date LANGUAGE sql IMMUTABLE AS $$SELECT (date_trunc('month', $1) + interval '1 month - 1 day')::date$$;
CREATE FUNCTION dateadd(text, integer, timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$
  SELECT $3 + make_interval(
    years  => CASE WHEN lower($1) IN ('year','yy','yyyy') THEN $2 ELSE 0 END,
    months => CASE WHEN lower($1) IN ('month','mm','m') THEN $2 WHEN lower($1) IN ('quarter','qq','q') THEN 3 * $2 ELSE 0 END,
    weeks  => CASE WHEN lower($1) IN ('week','wk','ww') THEN $2 ELSE 0 END,
    days   => CASE WHEN lower($1) IN ('day','dd','d','dayofyear','dy','y','weekday','dw') THEN $2 ELSE 0 END,
    hours  => CASE WHEN lower($1) IN ('hour','hh') THEN $2 ELSE 0 END,
    mins   => CASE WHEN lower($1) IN ('minute','mi','n') THEN $2 ELSE 0 END,
    secs   => CASE WHEN lower($1) IN ('second','ss','s') THEN $2 ELSE 0 END)$$;
-- DATEDIFF counts the boundaries crossed
CREATE FUNCTION datediff(text, timestamp, timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE
    WHEN lower($1) IN ('year','yy','yyyy') THEN date_part('year', $3) - date_part('year', $2)
    WHEN lower($1) IN ('month','mm','m') THEN (date_part('year', $3) - date_part('year', $2)) * 12 + date_part('month', $3) - date_part('month', $2)
    WHEN lower($1) IN ('day','dd','d') THEN $3::date - $2::date
    WHEN lower($1) IN ('hour','hh') THEN floor(extract(epoch FROM date_trunc('hour', $3) - date_trunc('hour', $2)) / 3600)
    WHEN lower($1) IN ('minute','mi','n') THEN floor(extract(epoch FROM date_trunc('minute', $3) - date_trunc('minute', $2)) / 60)
    ELSE floor(extract(epoch FROM date_trunc('second', $3) - date_trunc('second', $2))) END::integer$$;

-- exact.ParseFloat: the number a text holds, NULL when it holds none
CREATE FUNCTION exact.parsefloat(text) RETURNS double precision LANGUAGE plpgsql IMMUTABLE AS $$
BEGIN
  RETURN replace(trim($1), ',', '.')::double precision;
EXCEPTION WHEN others THEN
  RETURN NULL;
END$$;
-- given a number (SQL Server hands it over as its text): that number
CREATE FUNCTION exact.parsefloat(double precision) RETURNS double precision LANGUAGE sql IMMUTABLE AS 'SELECT $1';

-- LIKE as SQL Server reads it: case-insensitive, with [..] character classes. SqlRewrite turns LIKE into
-- the operator ~~~ (NOT LIKE into !~~~).
CREATE FUNCTION mslike(text, text) RETURNS boolean LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE
  r text := '';
  i integer := 1;
  j integer;
  c text;
BEGIN
  IF $1 IS NULL OR $2 IS NULL THEN RETURN NULL; END IF;
  WHILE i <= length($2) LOOP
    c := substr($2, i, 1);
    IF c = '%' THEN
      r := r || '.*';
    ELSIF c = '_' THEN
      r := r || '.';
    ELSIF c = '[' AND position(']' IN substr($2, i + 1)) > 0 THEN
      j := position(']' IN substr($2, i + 1));
      r := r || '[' || replace(substr($2, i + 1, j - 1), '\', '\\') || ']';
      i := i + j;
    ELSE
      r := r || regexp_replace(c, '([.^$*+?(){}\[\]|\\])', '\\\1', 'g');
    END IF;
    i := i + 1;
  END LOOP;
  RETURN $1 ~* ('^' || r || '$');
END$$;
CREATE FUNCTION msnotlike(text, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT NOT mslike($1, $2)';
CREATE OPERATOR ~~~ (LEFTARG = text, RIGHTARG = text, FUNCTION = mslike);
CREATE OPERATOR !~~~ (LEFTARG = text, RIGHTARG = text, FUNCTION = msnotlike);
