-- SQL Server's own built-ins that PostgreSQL lacks, created by the SQL Server stand-in at start.
CREATE SCHEMA IF NOT EXISTS dbo;
DO $$ BEGIN
  CREATE DOMAIN datetime AS timestamp(3);
EXCEPTION WHEN duplicate_object THEN NULL; END $$;
DO $$ BEGIN
  CREATE DOMAIN image AS bytea;
EXCEPTION WHEN duplicate_object THEN NULL; END $$;
CREATE OR REPLACE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible
  LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
DO $$ BEGIN
  CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
EXCEPTION WHEN duplicate_function THEN NULL; END $$;
-- The catalog BuildVisitCopySql reads: user tables and their columns, names compared without case.
CREATE EXTENSION IF NOT EXISTS citext;
CREATE OR REPLACE VIEW sysobjects AS
  SELECT c.relname::citext AS name, c.oid::integer AS id, 'U'::text AS xtype
  FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
  WHERE c.relkind = 'r' AND n.nspname = 'public';
CREATE OR REPLACE VIEW syscolumns AS
  SELECT a.attname::citext AS name, a.attrelid::integer AS id, a.attnum::integer AS colid
  FROM pg_attribute a WHERE a.attnum > 0 AND NOT a.attisdropped;
