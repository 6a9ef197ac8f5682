-- Helpers for the T-SQL that the SQL Server stand-in (stubs/SqlServer) passes on unchanged:
-- string + string, getdate(), and bit (boolean) compared with or given 0/1.
-- Loaded first into a new database; needs a superuser (the int -> boolean cast is changed).
CREATE SCHEMA IF NOT EXISTS dbo;
SET search_path = dbo, public;

CREATE FUNCTION dbo.getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'select localtimestamp';
-- name + ' ' + vorname
CREATE OPERATOR dbo.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);

-- aktiv = 1, aktiv <> 0, 1 = aktiv
CREATE FUNCTION dbo.bit_eq(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'select $1 = ($2 <> 0)';
CREATE FUNCTION dbo.bit_ne(boolean, integer) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'select $1 <> ($2 <> 0)';
CREATE FUNCTION dbo.bit_eq(integer, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'select $2 = ($1 <> 0)';
CREATE FUNCTION dbo.bit_ne(integer, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'select $2 <> ($1 <> 0)';
CREATE OPERATOR dbo.= (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = dbo.bit_eq, COMMUTATOR = OPERATOR(dbo.=), NEGATOR = OPERATOR(dbo.<>));
CREATE OPERATOR dbo.<> (LEFTARG = boolean, RIGHTARG = integer, FUNCTION = dbo.bit_ne, COMMUTATOR = OPERATOR(dbo.<>), NEGATOR = OPERATOR(dbo.=));
CREATE OPERATOR dbo.= (LEFTARG = integer, RIGHTARG = boolean, FUNCTION = dbo.bit_eq, COMMUTATOR = OPERATOR(dbo.=), NEGATOR = OPERATOR(dbo.<>));
CREATE OPERATOR dbo.<> (LEFTARG = integer, RIGHTARG = boolean, FUNCTION = dbo.bit_ne, COMMUTATOR = OPERATOR(dbo.<>), NEGATOR = OPERATOR(dbo.=));

-- INSERT ... VALUES (..., 1) and SET aktiv = 1 into boolean columns
UPDATE pg_cast SET castcontext = 'a' WHERE castsource = 'integer'::regtype AND casttarget = 'boolean'::regtype;
