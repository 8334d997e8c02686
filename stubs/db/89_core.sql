-- Stand-in for the ERP database's routines that the shared core's jobs call (issue 10: CommonDAL, Document,
-- Postings): entity types and their folders' product group and category, folder trees and full names, price
-- groups, barcode folders, purchase and interest balances, prices in effect, base components, co-operation
-- operations; with the few columns they read.

-- An entity's type: 'Comp', 'Mats', 'Inst' or 'MInst' as vEntities lists it (a component first when an ID is
-- used twice). exact.fGetProductType asks the same of an ID the books carry.
CREATE OR REPLACE FUNCTION exact.GetEntityType(p_id text) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT EntityType FROM vEntities WHERE ID = p_id
  ORDER BY CASE EntityType WHEN 'Comp' THEN 0 WHEN 'Mats' THEN 1 WHEN 'Inst' THEN 2 ELSE 3 END LIMIT 1 $$;
CREATE OR REPLACE FUNCTION exact.fGetProductType(p_id text) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT exact.GetEntityType(p_id) $$;

-- The folders an entity lies in: its own folder (depth 0), then each folder above it, from the folder tree of
-- its type (components, materials, instrument types, measuring-instrument types), with the product group and
-- category each folder sets.
CREATE OR REPLACE FUNCTION exact.fEntityFolders(p_id text, p_type text)
RETURNS TABLE (FolderID integer, Depth integer, ProductGroupID integer, ProductCategoryID integer) LANGUAGE sql STABLE AS $$
  WITH RECURSIVE f AS (
    SELECT ID, ParentID, ProductGroupID, ProductCategoryID, 'C'::text AS Kind FROM ComponentFolder
    UNION ALL SELECT ID, ParentID, ProductGroupID, ProductCategoryID, 'M' FROM MaterialFolders
    UNION ALL SELECT InstrumentTypeID, ParentID, ProductGroupID, ProductCategoryID, 'I' FROM InstrumentType
    UNION ALL SELECT ID, ParentID, ProductGroupID, ProductCategoryID, 'G' FROM MeasurementInstrumentType),
  t AS (SELECT coalesce(p_type, exact.GetEntityType(p_id))::text AS Type),
  up(ID, Kind, Depth) AS (
    SELECT CASE WHEN t.Type IN ('Matl', 'Mats') THEN (SELECT m.FolderID FROM Materials m WHERE m.MaterialCode = p_id)
                WHEN t.Type = 'Inst' THEN (SELECT i.FolderID FROM Instruments i WHERE i.InstrumentID = p_id)
                WHEN t.Type IN ('MInst', 'MIns') THEN (SELECT g.FolderID FROM MeasurementInstruments g WHERE g.ID = p_id)
                ELSE (SELECT c.FolderID FROM Component c WHERE c.ID = p_id) END,
           CASE WHEN t.Type IN ('Matl', 'Mats') THEN 'M' WHEN t.Type = 'Inst' THEN 'I'
                WHEN t.Type IN ('MInst', 'MIns') THEN 'G' ELSE 'C' END, 0
    FROM t
    UNION ALL
    SELECT f.ParentID, up.Kind, up.Depth + 1 FROM up JOIN f ON f.ID = up.ID AND f.Kind = up.Kind
    WHERE f.ParentID IS NOT NULL AND up.Depth < 100)
  SELECT up.ID, up.Depth, f.ProductGroupID, f.ProductCategoryID FROM up LEFT JOIN f ON f.ID = up.ID AND f.Kind = up.Kind
  WHERE up.ID IS NOT NULL ORDER BY up.Depth $$;

-- The product group and the product category of an entity: set on its folder or the nearest folder above it.
CREATE OR REPLACE FUNCTION exact.fGetProductGroup(p_id text) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT ProductGroupID FROM exact.fEntityFolders(p_id, NULL) WHERE ProductGroupID IS NOT NULL ORDER BY Depth LIMIT 1 $$;
CREATE OR REPLACE FUNCTION exact.fGetProductCategory(p_id text) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT ProductCategoryID FROM exact.fEntityFolders(p_id, NULL) WHERE ProductCategoryID IS NOT NULL ORDER BY Depth LIMIT 1 $$;

-- Whether an entity (a component unless a type is given) lies in a folder or any folder below it: 1 or 0.
CREATE OR REPLACE FUNCTION exact.fContainedInFolder(p_folder integer, p_id text, p_type text) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN EXISTS (SELECT 1 FROM exact.fEntityFolders(p_id, coalesce(p_type, 'Comp')) WHERE FolderID = p_folder)
              THEN 1 ELSE 0 END $$;
CREATE OR REPLACE FUNCTION exact.ContainedInFolder(p_folder integer, p_comp text) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT exact.fContainedInFolder(p_folder, p_comp, 'Comp') $$;

-- The price group of a component: the component that stands for the price group (EntityGroup.ComponentID) of
-- the confirmed 'PriceGroup' entity group it is in; none for a price group itself (type 9). The strict form
-- asks the component alone; the other falls back on the group of the component's class.
CREATE OR REPLACE FUNCTION dbo.GetComponentPriceGroupStrict(p_comp text) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT eg.ComponentID FROM ComponentEntityGroups g JOIN EntityGroup eg ON eg.ID = g.EntityGroupID
    JOIN Component c ON c.ID = g.ComponentID
  WHERE g.ComponentID = p_comp AND g.EntityGroupType = 'PriceGroup' AND coalesce(g.IsProposed, 0) = 0
    AND coalesce(c.Type, 0) <> 9 AND eg.ComponentID IS NOT NULL
  ORDER BY eg.ID LIMIT 1 $$;
CREATE OR REPLACE FUNCTION dbo.GetComponentPriceGroup(p_comp text) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT coalesce(dbo.GetComponentPriceGroupStrict(p_comp),
                  (SELECT dbo.GetComponentPriceGroupStrict(c.ClassID) FROM Component c
                   WHERE c.ID = p_comp AND coalesce(c.Type, 0) <> 9 AND c.ClassID <> c.ID)) $$;

-- The full name of a folder in a folder table: the names from the top folder down to it, joined by '\'
-- (procedure GetFolderFullName with its OUTPUT parameter; a folder ID that is not there gives NULL).
CREATE OR REPLACE FUNCTION exact.GetFolderFullName(id integer, tableName text, idField text, parentField text,
                                                  nameField text, OUT fullName varchar) LANGUAGE plpgsql STABLE AS $$
BEGIN
  EXECUTE format('WITH RECURSIVE up(ID, ParentID, Name, Depth) AS (
      SELECT %2$I, %3$I, %4$I::text, 0 FROM %1$s WHERE %2$I = $1
      UNION ALL
      SELECT f.%2$I, f.%3$I, f.%4$I::text, up.Depth + 1 FROM %1$s f JOIN up ON f.%2$I = up.ParentID WHERE up.Depth < 100)
    SELECT string_agg(Name, ''\'' ORDER BY Depth DESC) FROM up', tableName::regclass, lower(btrim(idField, '[]')),
    lower(btrim(parentField, '[]')), lower(btrim(nameField, '[]')))
  INTO fullName USING id;
  fullName := left(fullName, 500);
END $$;

-- The full name of a formula folder.
CREATE OR REPLACE FUNCTION exact.FormulaFolderFullName(p_id integer) RETURNS varchar LANGUAGE sql STABLE AS $$
  SELECT exact.GetFolderFullName(p_id, 'FormulaDefFolder', 'ID', 'ParentID', 'Name') $$;
