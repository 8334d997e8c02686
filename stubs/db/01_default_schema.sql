-- On SQL Server the ERP's tables live in the schema exact, the users' default schema: the project's SQL names
-- them both ways (MfgLot and exact.MfgLot). The same here: exact comes first on the search path of every later
-- connection, so the tables the next files create unqualified land in exact and both names reach them.
DO $$ BEGIN EXECUTE format('ALTER DATABASE %I SET search_path = exact, public', current_database()); END $$;
