-- The ERP's objects that the Lorrobex, Renlalor and pricing jobs read and write and the other files lack (only
-- the columns used).

-- SQL Server's catalogue as LorrobexCommon.UpdateComponentID/MergeComponents/ImportTable read it: the ERP's own tables (the
-- users' default schema, exact) and their columns.
CREATE SCHEMA IF NOT EXISTS sys;
CREATE OR REPLACE VIEW sys.tables AS
  SELECT c.relname::citext AS name, c.oid::bigint AS object_id, c.relnamespace::bigint AS schema_id, 0 AS temporal_type
  FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace WHERE c.relkind = 'r' AND n.nspname = 'exact';
-- The indexes and their columns (LorrobexCommon.GetPK reads the primary key's), with COL_NAME and OBJECT_NAME.
CREATE OR REPLACE VIEW sys.indexes AS
  SELECT i.indrelid::bigint AS object_id, i.indexrelid::bigint AS index_id, i.indisprimary::integer AS is_primary_key FROM pg_index i;
CREATE OR REPLACE VIEW sys.index_columns AS
  SELECT i.indrelid::bigint AS object_id, i.indexrelid::bigint AS index_id, k.attnum::integer AS column_id
  FROM pg_index i CROSS JOIN LATERAL unnest(i.indkey) AS k(attnum);
CREATE OR REPLACE FUNCTION public.col_name(bigint, integer) RETURNS citext LANGUAGE sql STABLE AS
  $$SELECT attname::citext FROM pg_attribute WHERE attrelid = $1::oid AND attnum = $2$$;
CREATE OR REPLACE FUNCTION public.object_name(bigint) RETURNS citext LANGUAGE sql STABLE AS
  $$SELECT relname::citext FROM pg_class WHERE oid = $1::oid$$;
-- OBJECT_ID('name'[, type]): the table's id, NULL when there is none.
CREATE OR REPLACE FUNCTION public.object_id(text, text DEFAULT NULL) RETURNS bigint LANGUAGE sql STABLE AS
  $$SELECT to_regclass($1)::oid::bigint$$;
CREATE OR REPLACE VIEW sys.columns AS
  SELECT a.attname::citext AS name, a.attrelid::bigint AS object_id
  FROM pg_attribute a WHERE a.attnum > 0 AND NOT a.attisdropped;
CREATE OR REPLACE FUNCTION public.schema_name(bigint) RETURNS citext LANGUAGE sql STABLE AS
  $$SELECT nspname::citext FROM pg_namespace WHERE oid = $1::oid$$;

-- The description of an entity by its type: materials ('Matl') from Materials, everything else from Component.
ALTER TABLE Materials ADD COLUMN IF NOT EXISTS Description citext, ADD COLUMN IF NOT EXISTS UnitCode citext;
CREATE OR REPLACE FUNCTION exact.GetEntityDescription(p_type text, p_id text) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN p_type IN ('Matl', 'Mats') THEN (SELECT Description FROM Materials WHERE MaterialCode = p_id)
              ELSE (SELECT Description FROM Component WHERE ID = p_id) END $$;

-- Lots: the quantity a lot holds, the date of its last operation, and the lots that can serve a sales-order
-- release (LorrobexCommon.PackingNoteGetInventory): the open lots of the entity with what they hold, oldest first.
ALTER TABLE WarehouseOperations ADD COLUMN IF NOT EXISTS ContainerSignQty numeric;
ALTER TABLE LotMaster ADD COLUMN IF NOT EXISTS ClosedOn timestamp;
CREATE OR REPLACE FUNCTION exact.fGetLotQty(p_lot bigint) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(SignQty), 0) FROM WarehouseOperations WHERE LotMasterID = p_lot $$;
CREATE OR REPLACE FUNCTION exact.fGetLotLastOperDate(p_lot bigint) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT max(Date) FROM WarehouseOperations WHERE LotMasterID = p_lot $$;
CREATE OR REPLACE FUNCTION exact.fGetSOLots(p_release text, p_type text, p_entity text)
RETURNS TABLE (LotMasterID integer, WarehouseMasterID integer, LotNo citext, Qty numeric) LANGUAGE sql STABLE AS $$
  SELECT l.LotMasterID, l.WarehouseMasterID, l.LotNo, exact.fGetLotQty(l.LotMasterID)
  FROM LotMaster l WHERE l.EntityType = p_type AND l.EntityID = p_entity AND coalesce(l.Closed, 0) = 0
  ORDER BY l.LotMasterID $$;

-- The packing note the ERP hands to LorrobexCommon.PackingNoteGetInventory: the note (the warehouse it ships
-- from, on the day) and its lines (what of a release's component it ships).
CREATE TABLE IF NOT EXISTS PackingNotes (ID integer PRIMARY KEY);
ALTER TABLE PackingNotes ADD COLUMN IF NOT EXISTS WarehouseMasterID integer, ADD COLUMN IF NOT EXISTS ShipDate timestamp;
ALTER TABLE PackingNotesDetails ADD COLUMN IF NOT EXISTS Qty numeric, ADD COLUMN IF NOT EXISTS SalesOrderReleaseID citext,
  ADD COLUMN IF NOT EXISTS ComponentID citext;
DELETE FROM FormTables WHERE Module = 'OrderProcessing' AND Form = 'PackingNotes';
INSERT INTO FormTables (Module, Form, Ord, TableName, SelectSql, KeyField, CounterField) VALUES
('OrderProcessing', 'PackingNotes', 1, 'PackingNotes', 'SELECT * FROM PackingNotes WHERE ID = CAST(@PARAM0 AS integer)', 'ID', NULL),
('OrderProcessing', 'PackingNotes', 2, 'PackingNotesDetails', 'SELECT * FROM PackingNotesDetails WHERE PackingNotesID = CAST(@PARAM0 AS integer) ORDER BY ID', 'PackingNotesID', NULL);

-- A memo line's amount before discount, which LorrobexCommon.CDMemoCounting books on the product account.
ALTER TABLE InvoiceDetail ADD COLUMN IF NOT EXISTS InvAmtNoDisc numeric;

-- A receipt line's unit, which RenlalorCommon.ReceiptPosting gives the stock receipt it books into a department with
-- inventory control (a receipt with no warehouse that is put in the department).
ALTER TABLE ReceiptToRelease ADD COLUMN IF NOT EXISTS UnitCode citext;

ALTER TABLE ScaleNote ADD COLUMN IF NOT EXISTS UnitPrice numeric, ADD COLUMN IF NOT EXISTS UnitPrice2 numeric,
  ADD COLUMN IF NOT EXISTS UnitPrice3 numeric;

-- SQL Server compares a number column with a text by converting the text: journal references (integer) against
-- IDs the code hands over as text.
CREATE OR REPLACE FUNCTION int_eq_text(integer, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = $2::integer';
CREATE OR REPLACE FUNCTION int_ne_text(integer, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 <> $2::integer';
DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname = '=' AND oprleft = 'integer'::regtype AND oprright = 'text'::regtype) THEN
    CREATE OPERATOR public.= (LEFTARG = integer, RIGHTARG = text, FUNCTION = int_eq_text, NEGATOR = <>);
    CREATE OPERATOR public.<> (LEFTARG = integer, RIGHTARG = text, FUNCTION = int_ne_text, NEGATOR = =);
  END IF;
END $$;

-- Supplier-invoice lines and warehouse operations are added by the code without a key
-- (RenlalorCommon.CreateSupplInvFromReceipt, LotHelper.CreateWHOperation): the database numbers them.
DO $$
DECLARE t text; k text;
BEGIN
  FOR t, k IN VALUES ('supplierinvoicedetail', 'supplierinvoicedetailid'), ('warehouseoperations', 'warehouseoperationid') LOOP
    IF NOT EXISTS (SELECT 1 FROM information_schema.columns WHERE table_schema = 'exact' AND table_name = t
                   AND column_name = k AND (is_identity = 'YES' OR column_default LIKE 'nextval%')) THEN
      EXECUTE format('ALTER TABLE exact.%I ALTER COLUMN %I SET NOT NULL', t, k);
      EXECUTE format('ALTER TABLE exact.%I ALTER COLUMN %I ADD GENERATED BY DEFAULT AS IDENTITY', t, k);
    END IF;
  END LOOP;
END $$;

-- vLotMasterQty was made before later files gave LotMaster the columns Lot reads: made again over all of them.
DROP VIEW IF EXISTS vLotMasterQty;
CREATE VIEW vLotMasterQty AS
  SELECT l.*, coalesce((SELECT sum(o.SignQty) FROM WarehouseOperations o WHERE o.LotMasterID = l.LotMasterID), 0) AS Qty,
    coalesce((SELECT sum(o.NetWeightSignQty) FROM WarehouseOperations o WHERE o.LotMasterID = l.LotMasterID), 0) AS NetWeightQty,
    CASE WHEN l.EntityType IN ('Matl', 'Mats') THEN (SELECT m.UnitCode FROM Materials m WHERE m.MaterialCode = l.EntityID)
         ELSE (SELECT c.UnitCode FROM Component c WHERE c.ID = l.EntityID) END AS UnitCode
  FROM LotMaster l;

-- SQL Server converts text to a number when it is stored in a number column (Lot.UpdateStatus sets
-- Closed=(CASE ... THEN '1' ELSE '0' END)).
DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_cast WHERE castsource = 'text'::regtype AND casttarget = 'integer'::regtype) THEN
    CREATE CAST (text AS integer) WITH INOUT AS ASSIGNMENT;
  END IF;
END $$;
