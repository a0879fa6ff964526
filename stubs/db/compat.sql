-- Stand-in for the host's SQL Server database: the functions, operator and collation that
-- let PostgreSQL 15 run the plug-ins' T-SQL as written. ISHDataSource rewrites only
-- [name] brackets, convert(type, expr) and linked-server four-part names before a query
-- runs; everything else the queries need from SQL Server is defined here.
-- Load before schema.sql. Every statement can be run again.

-- SQL Server's Latin1_General_CI_AS: case-insensitive, accent-sensitive. ICU strength
-- level 2 compares base letters and accents but not case. Used as "collate Latin1_General_CI_AS" (ApplixAssets), which PostgreSQL folds
-- to this lower-case name. Nondeterministic collations do not support LIKE in
-- PostgreSQL 15, so schema.sql gives it only to columns never used with LIKE.
DROP COLLATION IF EXISTS latin1_general_ci_as;
CREATE COLLATION latin1_general_ci_as (provider = icu, locale = 'und-u-ks-level2', deterministic = false);

-- T-SQL ISNULL(value, replacement): the replacement when value is NULL. anycompatible lets
-- the two arguments differ as far as a common type exists, so isnull(varchar_col, ''),
-- isnull(int_col, 0), isnull(numeric_col, 0) and isnull(varchar_col, text_col) all resolve.
-- The name needs no quoting as a function name even though ISNULL is also a keyword.
CREATE OR REPLACE FUNCTION isnull(anycompatible, anycompatible)
    RETURNS anycompatible
    LANGUAGE sql IMMUTABLE
    AS 'SELECT coalesce($1, $2)';

-- T-SQL LEN(text): number of characters without trailing blanks; NULL stays NULL.
CREATE OR REPLACE FUNCTION len(text)
    RETURNS integer
    LANGUAGE sql IMMUTABLE STRICT
    AS 'SELECT length(rtrim($1, '' ''))';

-- T-SQL LOWER on a number converts it to text first: lower(convert(int, x)) in the
-- inventory comparison (GenericExtensions) yields the digits as text.
CREATE OR REPLACE FUNCTION lower(integer)
    RETURNS text
    LANGUAGE sql IMMUTABLE STRICT
    AS 'SELECT $1::text';

-- T-SQL string concatenation with +. Only text operands are declared; varchar converts to
-- text implicitly, and an untyped literal on either side ('P' + col, col + '-' + col,
-- '0000000' + substring(...)) resolves to text because no other + operator takes a string.
-- As in SQL Server with the default CONCAT_NULL_YIELDS_NULL, a NULL operand gives NULL.
DROP OPERATOR IF EXISTS + (text, text);
CREATE OPERATOR + (
    LEFTARG = text,
    RIGHTARG = text,
    FUNCTION = textcat
);

-- T-SQL GETDATE(): the current local date and time, without time zone, for queries that
-- compare datetime columns with "now".
CREATE OR REPLACE FUNCTION getdate()
    RETURNS timestamp without time zone
    LANGUAGE sql STABLE
    AS 'SELECT localtimestamp';

-- The host's own database functions live in schema rkv.
CREATE SCHEMA IF NOT EXISTS rkv;

-- rkv.GetAttValue(attributes, key): one value out of an item's ATTRIBUTES text
-- (rkv.T_ITEMS_AREA, used by the room-list export in GenericExtensions).
-- Format of ATTRIBUTES: entries "KEY:value" separated by ';' or by line breaks, e.g.
--     NUTZUNG:Büro;ZUSATZINFORMATION_1:Altbau;ZUSATZINFORMATION_3:R-0815
-- The caller passes the key with its colon ('ZUSATZINFORMATION_3:'); a key without the
-- trailing colon is accepted as well. The key must start an entry and is compared without
-- regard to case (as SQL Server's default collation does). The result is the text up to the
-- next separator, without surrounding blanks; NULL when the key is missing or either
-- argument is NULL. The first matching entry wins.
CREATE OR REPLACE FUNCTION rkv.getattvalue(attributes text, key text)
    RETURNS text
    LANGUAGE sql IMMUTABLE STRICT
    AS $$
        SELECT btrim(substr(ltrim(entry), length(k) + 1))
        FROM (SELECT CASE WHEN right(key, 1) = ':' THEN key ELSE key || ':' END AS k) AS kk,
             LATERAL regexp_split_to_table(attributes, E'[;\r\n]') WITH ORDINALITY AS e(entry, n)
        WHERE lower(left(ltrim(entry), length(k))) = lower(k)
        ORDER BY n
        LIMIT 1
    $$;
