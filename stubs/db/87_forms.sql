-- The forms and controls (tests/FormsTests.vb): what their Load and look-ups read.

-- Product groups and categories as the folder forms' look-ups list them (ID, ParentID, Name).
ALTER TABLE ProductGroup ADD COLUMN IF NOT EXISTS ParentID integer;
CREATE OR REPLACE VIEW vProductGroup AS SELECT ID, ParentID, Name FROM ProductGroup;
CREATE OR REPLACE VIEW vProductCategory AS SELECT ID, ParentID, Name FROM ProductCategory;

-- Goods folders as frmFolderEditor's tree edits them (FolderID, ParentID, FolderName).
ALTER TABLE GoodsFolders ADD COLUMN IF NOT EXISTS FolderID integer, ADD COLUMN IF NOT EXISTS FolderName citext;

-- Operation folders, laid out like the route folders, and the full name of one (frmOperDesc): the folder
-- names from the top folder down to it, joined by '\'.
ALTER TABLE OperationDefFolder ADD COLUMN IF NOT EXISTS FolderID integer, ADD COLUMN IF NOT EXISTS ParentFolderID integer;
CREATE OR REPLACE FUNCTION exact.OperationFolderFullName(p_id integer) RETURNS text LANGUAGE sql STABLE AS $$
  WITH RECURSIVE up AS (
    SELECT FolderID, ParentFolderID, FolderName::text AS Name, 0 AS Depth FROM OperationDefFolder WHERE FolderID = p_id
    UNION ALL
    SELECT f.FolderID, f.ParentFolderID, f.FolderName::text, up.Depth + 1
    FROM OperationDefFolder f JOIN up ON f.FolderID = up.ParentFolderID WHERE up.Depth < 100)
  SELECT string_agg(Name, '\' ORDER BY Depth DESC) FROM up $$;

-- SQL Server turns an empty text into 0 where it meets an integer (frmStartPay looks up the bank account of
-- an empty look-up when the dialog closes).
CREATE OR REPLACE FUNCTION int_text_eq(integer, text) RETURNS boolean LANGUAGE sql IMMUTABLE
  AS 'SELECT $1 = CASE WHEN btrim($2) = '''' THEN 0 ELSE $2::integer END';
CREATE OR REPLACE FUNCTION text_int_eq(text, integer) RETURNS boolean LANGUAGE sql IMMUTABLE
  AS 'SELECT CASE WHEN btrim($1) = '''' THEN 0 ELSE $1::integer END = $2';
CREATE OR REPLACE FUNCTION int_eq_text(integer, text) RETURNS boolean LANGUAGE sql IMMUTABLE
  AS 'SELECT $1 = CASE WHEN btrim($2) = '''' THEN 0 ELSE $2::integer END';

-- The rate of a price list's currency in BGN (frmPriceEdit's price in BGN): 1 for a BGN list, else the
-- list's BGNRate.
CREATE OR REPLACE FUNCTION exact.fPriceListCurrencyRate(p_id integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN upper(Currency) = 'BGN' THEN 1 ELSE BGNRate END FROM PriceListHeader WHERE ID = p_id $$;


-- The host's named look-ups (a RowMember '!Name' reads the object Name): customers and price lists, key first.
CREATE OR REPLACE VIEW Customers AS SELECT PartnersID, PartnerName FROM Partners;
CREATE OR REPLACE VIEW PriceList AS SELECT ID, Name, Currency FROM PriceListHeader;
