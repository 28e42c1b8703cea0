-- Stand-in for SQL Server: PostgreSQL helpers that the translated T-SQL needs, run untranslated
-- before the schema scripts when the database is created; not part of the product.
CREATE FUNCTION month(timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT extract(month FROM $1)::int $$;
-- STR(n): right-justified in 10 characters, rounded to an integer
CREATE FUNCTION str(numeric) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT lpad(round($1)::text, 10) $$;
-- + between strings
CREATE FUNCTION tsql_concat(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1 || $2 $$;
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = tsql_concat);
-- string values assigned or inserted into number columns convert as SQL Server converts them
CREATE CAST (text AS numeric) WITH INOUT AS ASSIGNMENT;
CREATE CAST (varchar AS numeric) WITH INOUT AS ASSIGNMENT;
CREATE CAST (text AS smallint) WITH INOUT AS ASSIGNMENT;
CREATE CAST (varchar AS smallint) WITH INOUT AS ASSIGNMENT;
CREATE CAST (text AS integer) WITH INOUT AS ASSIGNMENT;
CREATE CAST (varchar AS integer) WITH INOUT AS ASSIGNMENT;
CREATE CAST (text AS timestamp) WITH INOUT AS ASSIGNMENT;
CREATE CAST (varchar AS timestamp) WITH INOUT AS ASSIGNMENT;
