-- Stand-in for the ERP database's routines that the shared core's jobs call (CommonDAL, Document,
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

-- An entity's own folder (in its type's folder tree), where the walk up its folders starts.
CREATE OR REPLACE FUNCTION exact.fGetProductFolder(p_id text, p_type text) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT FolderID FROM exact.fEntityFolders(p_id, p_type) WHERE Depth = 0 $$;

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

-- Versions of a component: a new version names the component it replaces (PrevVersionID); the current version
-- is the one no later version replaces (exact.fCheckComponentVersion: 1 or 0).
ALTER TABLE Component ADD COLUMN IF NOT EXISTS PrevVersionID citext;
CREATE OR REPLACE FUNCTION exact.fCheckComponentVersion(p_comp text) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN EXISTS (SELECT 1 FROM Component n WHERE n.PrevVersionID = p_comp AND n.ID <> p_comp) THEN 0 ELSE 1 END $$;

-- Where a folder lies below a top folder (the component browser's recursive listing, one row per component):
-- its level below the top (0: the top itself; NULL: not below it) and the names of the folders on the way down,
-- Level1 the one right under the top.
CREATE OR REPLACE FUNCTION exact.fFolderLevels(p_top integer, p_folder integer)
RETURNS TABLE (FolderLevel integer, Level1 citext, Level2 citext, Level3 citext, Level4 citext, Level5 citext)
LANGUAGE sql STABLE AS $$
  WITH RECURSIVE up(ID, ParentID, Name, Depth) AS (
    SELECT ID, ParentID, Name, 0 FROM ComponentFolder WHERE ID = p_folder
    UNION ALL
    SELECT f.ID, f.ParentID, f.Name, up.Depth + 1 FROM ComponentFolder f JOIN up ON f.ID = up.ParentID
    WHERE up.ID <> p_top AND up.Depth < 100),
  top AS (SELECT Depth FROM up WHERE ID = p_top),
  path AS (SELECT array_agg(up.Name ORDER BY up.Depth DESC) AS Names FROM up, top WHERE up.Depth < top.Depth)
  SELECT top.Depth, path.Names[1], path.Names[2], path.Names[3], path.Names[4], path.Names[5]
  FROM (SELECT 1) one LEFT JOIN top ON true LEFT JOIN path ON true $$;

-- The components of one type in the structure tree under a component (itself left out).
CREATE OR REPLACE FUNCTION exact.fGetCompTreeWithType(p_comp text, p_type integer)
RETURNS TABLE (ComponentID citext, Depth integer) LANGUAGE sql STABLE AS $$
  WITH RECURSIVE t(ComponentID, Depth) AS (
    SELECT s.ChildID, 1 FROM ComponentStructure s WHERE s.ParentID = p_comp
    UNION
    SELECT s.ChildID, t.Depth + 1 FROM t JOIN ComponentStructure s ON s.ParentID = t.ComponentID WHERE t.Depth < 50)
  SELECT t.ComponentID, min(t.Depth) FROM t JOIN Component c ON c.ID = t.ComponentID
  WHERE c.Type = p_type GROUP BY t.ComponentID $$;

-- Barcode folders: a folder of a partner's barcodes, or of no partner's (its folders below take the partner it
-- is set on). exact.fComponentBarcodeFolderPartnersID: the partner set on the folder or the nearest folder above.
ALTER TABLE ComponentBarcodeFolders ADD COLUMN IF NOT EXISTS ParentID integer, ADD COLUMN IF NOT EXISTS Name citext;
CREATE OR REPLACE FUNCTION exact.fComponentBarcodeFolderPartnersID(p_folder integer) RETURNS integer LANGUAGE sql STABLE AS $$
  WITH RECURSIVE up(ID, ParentID, PartnersID, Depth) AS (
    SELECT ID, ParentID, PartnersID, 0 FROM ComponentBarcodeFolders WHERE ID = p_folder
    UNION ALL
    SELECT f.ID, f.ParentID, f.PartnersID, up.Depth + 1 FROM ComponentBarcodeFolders f JOIN up ON f.ID = up.ParentID
    WHERE up.PartnersID IS NULL AND up.Depth < 100)
  SELECT PartnersID FROM up WHERE PartnersID IS NOT NULL ORDER BY Depth LIMIT 1 $$;

-- Purchase orders: what a release orders (ReleaseQty); exact.fPODetailBalQty(PO line): the quantity its releases
-- order less what the receipts booked against them brought in (rejected receipt lines left out).
ALTER TABLE PORelease ADD COLUMN IF NOT EXISTS ReleaseQty numeric;
CREATE OR REPLACE FUNCTION exact.fPODetailBalQty(p_detail text) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT sum(r.ReleaseQty) FROM PORelease r WHERE r.PODetailID = p_detail::integer), 0)
       - coalesce((SELECT sum(t.Qty) FROM ReceiptToRelease t JOIN PORelease r ON r.POReleaseID = t.POReleaseID
                   WHERE r.PODetailID = p_detail::integer AND coalesce(t.Rejected, 0) = 0), 0) $$;

-- Interest documents (InvInterest, dated) charge interest on invoices (InvInterestDetl.Amount);
-- exact.fGetInvInterest(invoice, date): the interest charged on the invoice up to the date by interest
-- documents not yet paid (PaymentStatus other than CLOSE/CLOSEUSR).
ALTER TABLE InvInterest ADD COLUMN IF NOT EXISTS Date timestamp;
ALTER TABLE InvInterestDetl ADD COLUMN IF NOT EXISTS Amount numeric;
CREATE OR REPLACE FUNCTION exact.fGetInvInterest(p_invoice integer, p_date timestamp) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(d.Amount), 0) FROM InvInterestDetl d JOIN InvInterest i ON i.InvInterestID = d.InvInterestID
  WHERE d.InvoiceID = p_invoice AND (i.Date IS NULL OR i.Date <= p_date)
    AND coalesce(i.PaymentStatus, 'OPEN') NOT IN ('CLOSE', 'CLOSEUSR') $$;

-- exact.fPricesToDate(date): the price-list lines in effect on the date, one per price list, component, entity
-- type and quantity break (the latest started; lines ended before the date or deleted left out), with the date
-- each holds to (ValidTo: its EndDate).
CREATE OR REPLACE FUNCTION exact.fPricesToDate(p_date timestamp)
RETURNS TABLE (ID integer, PriceListID integer, ComponentID citext, EntityType citext, Price numeric, MinQty numeric,
               PriceQty numeric, StartDate timestamp, EndDate timestamp, ValidTo timestamp, PartnerComponentCode citext,
               PartnerComponentDescription citext, "Percent" numeric, Control_FormulaID integer, Price_FormulaID integer,
               Control_Value1 citext, Control_Value2 citext, Control_Value3 citext, Control_Value4 citext,
               Control_Value5 citext, FolderID integer) LANGUAGE sql STABLE AS $$
  SELECT DISTINCT ON (p.PriceListID, p.ComponentID, p.EntityType, coalesce(p.MinQty, 0))
    p.ID, p.PriceListID, p.ComponentID, p.EntityType, p.Price, p.MinQty, p.PriceQty, p.StartDate, p.EndDate, p.EndDate,
    p.PartnerComponentCode, p.PartnerComponentDescription, p."percent", p.Control_FormulaID, p.Price_FormulaID,
    p.Control_Value1, p.Control_Value2, p.Control_Value3, p.Control_Value4, p.Control_Value5, p.FolderID
  FROM PriceList2Component p
  WHERE coalesce(p.IsDeleted, 0) = 0 AND coalesce(p.StartDate, '-infinity') <= p_date
    AND (p.EndDate IS NULL OR p.EndDate >= p_date)
  ORDER BY p.PriceListID, p.ComponentID, p.EntityType, coalesce(p.MinQty, 0), p.StartDate DESC NULLS LAST, p.ID DESC $$;

-- exact.fBaseComponentID(component): the component it is made as a variant of (its class); NULL when it has none.
CREATE OR REPLACE FUNCTION exact.fBaseComponentID(p_comp text) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT ClassID FROM Component WHERE ID = p_comp AND ClassID <> ID $$;

-- EXEC procCoopOpers2 @from, @to, @supplier, @attribute (Postings.CoopOpersByAttributeShortToExcell): the
-- co-operation operations (OperationDef.IsCoop) done by a supplier (OperationDetail.EstSupplierID; empty: any) in
-- the period, per supplier, operation and finished component: the good quantity of the time cards that ended in
-- it, the operation's unit price and currency (OperationDetail.CurrencyID), the total; FolderName is the
-- component's value of the attribute given, else the name of its folder.
ALTER TABLE OperationDetail ADD COLUMN IF NOT EXISTS CurrencyID citext;
CREATE OR REPLACE FUNCTION procCoopOpers2(p_from timestamp, p_to timestamp, p_supplier text, p_attr text)
RETURNS TABLE (PartnerName citext, FolderName citext, OperName citext, EntityID citext, CompName citext, CompDesc citext,
               Qty numeric, UnitPrice numeric, Total numeric, CurrencyID citext) LANGUAGE sql STABLE AS $$
  SELECT p.PartnerName,
         coalesce((SELECT a.Value FROM ComponentAttr a WHERE a.ComponentID = c.ID AND a.AttrID = nullif(p_attr, '') LIMIT 1), f.Name),
         d.Name, l.ComponentFinish, c.Name, c.Description, sum(t.GoodQty), o.UnitPrice, sum(t.GoodQty) * o.UnitPrice, o.CurrencyID
  FROM TimeCard t
  JOIN OperationDetail o ON o.ID = t.OperationDetailID
  JOIN OperationDef d ON d.OperationID = o.OperationID
  JOIN MfgLot l ON l.MfgLotID = o.MfgLotID
  LEFT JOIN Component c ON c.ID = l.ComponentFinish
  LEFT JOIN ComponentFolder f ON f.ID = c.FolderID
  LEFT JOIN Partners p ON p.PartnersID = o.EstSupplierID
  WHERE coalesce(d.IsCoop, 0) = 1 AND t.EndTime >= p_from AND t.EndTime < p_to::date + 1
    AND (coalesce(p_supplier, '') = '' OR o.EstSupplierID = p_supplier::integer)
  GROUP BY p.PartnerName, c.ID, f.Name, d.Name, l.ComponentFinish, c.Name, c.Description, o.UnitPrice, o.CurrencyID $$;

-- exact.fIsComplete(component): 1 when the component has a value for every attribute its class sets (the class's
-- own ComponentAttr rows), else 0; a component without a class is complete.
CREATE OR REPLACE FUNCTION exact.fIsComplete(p_comp text) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN EXISTS (SELECT 1 FROM Component c JOIN ComponentAttr k ON k.ComponentID = c.ClassID
                           WHERE c.ID = p_comp AND c.ClassID <> c.ID
                             AND NOT EXISTS (SELECT 1 FROM ComponentAttr a WHERE a.ComponentID = c.ID
                                             AND a.AttrID = k.AttrID AND coalesce(a.Value, '') <> ''))
              THEN 0 ELSE 1 END $$;

-- EXEC exact.ComponentFolderAttr @ID, @ID2: the attributes the components of a folder carry, and those of a second
-- folder: a row per folder, attribute and value, with the attribute's name (one set, told apart by FolderID).
CREATE OR REPLACE FUNCTION exact.ComponentFolderAttr(id integer, id2 integer)
RETURNS TABLE (FolderID integer, AttrID citext, Name citext, Value citext) LANGUAGE sql STABLE AS $$
  SELECT DISTINCT c.FolderID, a.AttrID, t.Name, a.Value FROM Component c JOIN ComponentAttr a ON a.ComponentID = c.ID
  LEFT JOIN Attributes t ON t.ID = a.AttrID WHERE c.FolderID IN ($1, $2) ORDER BY 1, 2, 4 $$;

-- exact.GetChildGroups(component): the component and the groups (Type 3) under it in the structure, at any depth.
CREATE OR REPLACE FUNCTION exact.GetChildGroups(p_parent text) RETURNS TABLE (ID citext) LANGUAGE sql STABLE AS $$
  WITH RECURSIVE g(ID, Depth) AS (
    SELECT p_parent::citext, 0
    UNION
    SELECT s.ChildID, g.Depth + 1 FROM g JOIN ComponentStructure s ON s.ParentID = g.ID
      JOIN Component c ON c.ID = s.ChildID WHERE c.Type = 3 AND g.Depth < 50)
  SELECT DISTINCT ID FROM g $$;
