-- The ERP's component catalogue (only the columns the jobs use). Other files add columns to it
-- (20_erp_components.sql): CREATE TABLE IF NOT EXISTS with the key, then ADD COLUMN IF NOT EXISTS.
CREATE TABLE IF NOT EXISTS Component (ID citext PRIMARY KEY);
ALTER TABLE Component
  ADD COLUMN IF NOT EXISTS Name citext,
  ADD COLUMN IF NOT EXISTS Description citext,
  ADD COLUMN IF NOT EXISTS Type integer,
  ADD COLUMN IF NOT EXISTS FolderID integer;
