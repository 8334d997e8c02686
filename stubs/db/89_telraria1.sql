-- Stand-in for the ERP database objects of TelrariaCommon's entity group, cash sale, warehouse and posting jobs:
-- the per-component rebuild of the entity groups' components, the supplier invoice line's accounting amount.

-- dbo.RebuildComponentEntityGroups(component, proposed): what EntityGroupHelper.RebuildEntityGroups runs after a
-- component is saved (TelrariaCommon.EntityGroups.vb). It rebuilds exact.ComponentEntityGroups of the component (every
-- component when NULL) from the active groups of the active types: a group holds the component when the group's
-- stored query (Query for accepted links, ProposedQuery for proposed ones; both when proposed is NULL) returns
-- it. Groups filtering on other groups come after them. An accepted link of a unique type stays only when the
-- component is in exactly one group of that type. Gives the number of links the component(s) now have.
CREATE OR REPLACE FUNCTION dbo.RebuildComponentEntityGroups(p_component text, p_proposed integer)
RETURNS integer LANGUAGE plpgsql AS $$
DECLARE
  flag integer;
  g record;
  q text;
BEGIN
  FOREACH flag IN ARRAY CASE WHEN p_proposed IS NULL THEN ARRAY[0, 1] ELSE ARRAY[p_proposed] END LOOP
    DELETE FROM exact.ComponentEntityGroups ceg
      WHERE (p_component IS NULL OR ceg.ComponentID = p_component) AND coalesce(ceg.IsProposed, 0) = flag
        AND ceg.EntityGroupType IN (SELECT t.ID::text FROM exact.EntityGroupType t WHERE t.Status = 1)
        AND ceg.EntityGroupID NOT IN (SELECT eg.ID FROM exact.EntityGroup eg WHERE eg.Status = 'ACTIVE');
    FOR g IN
      WITH RECURSIVE dep (ID, Lvl) AS (
        SELECT eg.ID, 0 FROM exact.EntityGroup eg
        UNION ALL
        SELECT d.EntityGroupID, dep.Lvl + 1 FROM dep JOIN exact.EntityGroupDetail d ON d.FilterEntityGroupID = dep.ID WHERE dep.Lvl < 20)
      SELECT eg.ID, eg.Type::text AS Type, CASE WHEN flag = 1 THEN eg.ProposedQuery ELSE eg.Query END AS Qry
        FROM exact.EntityGroup eg JOIN exact.EntityGroupType t ON t.ID::text = eg.Type::text
        WHERE eg.Status = 'ACTIVE' AND t.Status = 1
        ORDER BY (SELECT max(Lvl) FROM dep WHERE dep.ID = eg.ID), eg.ID
    LOOP
      DELETE FROM exact.ComponentEntityGroups ceg
        WHERE (p_component IS NULL OR ceg.ComponentID = p_component) AND coalesce(ceg.IsProposed, 0) = flag AND ceg.EntityGroupID = g.ID;
      CONTINUE WHEN coalesce(g.Qry, '') = '';
      -- The stored query is the one RebuildEntityGroupProposedQuery built: a folder scope opens it with ";WITH".
      q := regexp_replace(g.Qry, '^((\s*--[^\n]*\n)*)\s*;\s*WITH\M', '\1WITH RECURSIVE', 'i');
      EXECUTE format(E'INSERT INTO exact.ComponentEntityGroups (ComponentID, EntityGroupType, EntityGroupID, IsProposed)\n'
                     'SELECT DISTINCT q.ID, $2, $3, $4 FROM (%s\n) q WHERE $1 IS NULL OR q.ID = $1', q)
        USING p_component::citext, g.Type, g.ID, flag;
    END LOOP;
    IF flag = 0 THEN
      DELETE FROM exact.ComponentEntityGroups ceg
        WHERE (p_component IS NULL OR ceg.ComponentID = p_component) AND coalesce(ceg.IsProposed, 0) = 0
          AND ceg.EntityGroupType IN (SELECT t.ID::text FROM exact.EntityGroupType t WHERE t.Status = 1 AND coalesce(t.IsUnique, 0) = 1)
          AND (SELECT count(*) FROM exact.ComponentEntityGroups o WHERE o.ComponentID = ceg.ComponentID
                 AND o.EntityGroupType = ceg.EntityGroupType AND coalesce(o.IsProposed, 0) = 0) > 1;
    END IF;
  END LOOP;
  RETURN (SELECT count(*) FROM exact.ComponentEntityGroups ceg WHERE p_component IS NULL OR ceg.ComponentID = p_component);
END $$;

-- The folder a component takes from its class when it has none of its own, which an entity group's folder
-- condition reads (ISNULL(c.FolderID, c.InheritedFolderID), TelrariaCommon.vb).
ALTER TABLE Component ADD COLUMN IF NOT EXISTS InheritedFolderID integer;

-- The supplier invoice line's amount as booked (in the company's currency), which CustomsEntryCounting spreads
-- over the customs entry's quantity (TelrariaCommon.CustomsEntryAccounting.vb).
ALTER TABLE SupplierInvoiceDetail ADD COLUMN IF NOT EXISTS AccAmount numeric;

-- The cash-sale document the ERP hands to the cash-sale jobs (CreateInvoiceFromCashSales,
-- CreateCreditMemoFromCashSalesReturn, CreateWHRequest; TelrariaCommon.4/.5): the sale, its lines, the sale a
-- return refers to (RefCashSales) and the form's tax base (VIEW.DCBase, the form's own field).
ALTER TABLE CashSales ADD COLUMN IF NOT EXISTS UNP citext, ADD COLUMN IF NOT EXISTS Notes citext,
  ADD COLUMN IF NOT EXISTS VATPct numeric, ADD COLUMN IF NOT EXISTS VATAmount numeric, ADD COLUMN IF NOT EXISTS PaymentType citext,
  ADD COLUMN IF NOT EXISTS TermsOfPayment citext, ADD COLUMN IF NOT EXISTS IsInstrument integer, ADD COLUMN IF NOT EXISTS RefCashSalesID integer;
ALTER TABLE CashSalesDetail ADD COLUMN IF NOT EXISTS Qty numeric, ADD COLUMN IF NOT EXISTS UnitPriceNoVAT numeric,
  ADD COLUMN IF NOT EXISTS DiscountPct numeric, ADD COLUMN IF NOT EXISTS DiscountAmt numeric, ADD COLUMN IF NOT EXISTS AmountNoVAT numeric,
  ADD COLUMN IF NOT EXISTS WrhBalDue numeric, ADD COLUMN IF NOT EXISTS GroupedComponentQtyID integer;
DELETE FROM FormTables WHERE Module = 'OrderProcessing' AND Form = 'CashSales';
INSERT INTO FormTables (Module, Form, Ord, TableName, SelectSql, KeyField, CounterField) VALUES
('OrderProcessing', 'CashSales', 1, 'CashSales', 'SELECT * FROM CashSales WHERE ID = CAST(@PARAM0 AS integer)', 'ID', NULL),
('OrderProcessing', 'CashSales', 2, 'CashSalesDetail', 'SELECT * FROM CashSalesDetail WHERE CashSalesID = CAST(@PARAM0 AS integer)', 'CashSalesID', NULL),
('OrderProcessing', 'CashSales', 3, 'RefCashSales', 'SELECT * FROM CashSales WHERE ID = (SELECT RefCashSalesID FROM CashSales WHERE ID = CAST(@PARAM0 AS integer))', NULL, NULL),
('OrderProcessing', 'CashSales', 4, 'VIEW', 'SELECT CAST(NULL AS numeric) AS DCBase', NULL, NULL);

-- exact.fGetCashSalesWrhStatus(cash sale): how many of the sale's goods (lines other than Mats, by entity) its
-- warehouse requests have not issued in full yet; 0 when all is issued (SetCashSalesWarehouseStatus, TelrariaCommon.CostEstimates.vb).
CREATE OR REPLACE FUNCTION exact.fGetCashSalesWrhStatus(p_id integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT count(*)::integer FROM (
    SELECT d.EntityID, sum(d.Qty) AS Qty FROM CashSalesDetail d
    WHERE d.CashSalesID = p_id AND coalesce(d.EntityType, '') <> 'Mats' GROUP BY d.EntityID) s
  WHERE s.Qty - coalesce((SELECT sum(r.Qty) FROM WarehouseRequestDetail r
                          JOIN WarehouseRequestHeader h ON h.WarehouseRequestHeaderID = r.WarehouseRequestHeaderID
                          WHERE h.CashSalesID = p_id AND r.EntityID = s.EntityID), 0) > 0.0001 $$;

-- The customs entry (import declaration) the ERP hands to CustomsEntryCounting (TelrariaCommon.CustomsEntryAccounting.vb): the
-- header, its lines (each on a supplier invoice line), its transport invoice (TransportDocID) and the form's
-- own fields (VIEW).
ALTER TABLE CustomsEntryHeader ADD COLUMN IF NOT EXISTS Date timestamp, ADD COLUMN IF NOT EXISTS Type citext,
  ADD COLUMN IF NOT EXISTS TransportDocID integer, ADD COLUMN IF NOT EXISTS DimGroupID integer, ADD COLUMN IF NOT EXISTS MainDimension citext,
  ADD COLUMN IF NOT EXISTS TotalCustom numeric, ADD COLUMN IF NOT EXISTS TotalAmount numeric, ADD COLUMN IF NOT EXISTS VATAmount numeric;
-- The company whose customs and VAT accounts the posting uses (AlrenorCommon.CustomsEntryCounting: company 1 when
-- empty; DravovexCommon._CustomsEntryCounting).
ALTER TABLE CustomsEntryHeader ADD COLUMN IF NOT EXISTS CompanyID integer;
ALTER TABLE CustomsEntryDetail ADD COLUMN IF NOT EXISTS CustomsEntryHeaderID integer, ADD COLUMN IF NOT EXISTS ProdAccKey citext,
  ADD COLUMN IF NOT EXISTS AddAmount numeric, ADD COLUMN IF NOT EXISTS Dimensions citext, ADD COLUMN IF NOT EXISTS EntityID citext;
DELETE FROM FormTables WHERE Module = 'Purchasing' AND Form = 'CustomsEntry';
INSERT INTO FormTables (Module, Form, Ord, TableName, SelectSql, KeyField, CounterField) VALUES
('Purchasing', 'CustomsEntry', 1, 'CustomsEntryHeader', 'SELECT * FROM CustomsEntryHeader WHERE ID = CAST(@PARAM0 AS integer)', 'ID', NULL),
('Purchasing', 'CustomsEntry', 2, 'CustomsEntryDetail', 'SELECT * FROM CustomsEntryDetail WHERE CustomsEntryHeaderID = CAST(@PARAM0 AS integer) ORDER BY ID', 'CustomsEntryHeaderID', NULL),
('Purchasing', 'CustomsEntry', 3, 'SupplierInvoiceMaster', 'SELECT * FROM SupplierInvoiceMaster WHERE SupplierInvoiceID = (SELECT TransportDocID FROM CustomsEntryHeader WHERE ID = CAST(@PARAM0 AS integer))', NULL, NULL),
('Purchasing', 'CustomsEntry', 4, 'VIEW', 'SELECT CAST(NULL AS citext) AS Reference, CAST(NULL AS citext) AS ForwDeliveryAccKey', NULL, NULL);

-- The cash order the ERP hands to CashOrderCounting (TelrariaCommon.CashOrderAccounting.vb): the order, its bank account (a bank
-- payment's AccountKey), its company (ConsolidationCompanyID) and the form's own fields (VIEW: the client's
-- account, amount and quantity, the consolidating company's account).
DELETE FROM FormTables WHERE Module = 'Accounting' AND Form = 'CashOrder';
INSERT INTO FormTables (Module, Form, Ord, TableName, SelectSql, KeyField, CounterField) VALUES
('Accounting', 'CashOrder', 1, 'CashOrder', 'SELECT * FROM CashOrder WHERE ID = CAST(@PARAM0 AS integer)', 'ID', NULL),
('Accounting', 'CashOrder', 2, 'BankAccounts', 'SELECT * FROM BankAccounts WHERE BankAccountID IN (SELECT BankAccountID FROM CashOrder WHERE ID = CAST(@PARAM0 AS integer))', NULL, NULL),
('Accounting', 'CashOrder', 3, 'Company', 'SELECT * FROM Company WHERE CompanyID IN (SELECT CompanyID FROM CashOrder WHERE ID = CAST(@PARAM0 AS integer))', NULL, NULL),
('Accounting', 'CashOrder', 4, 'VIEW', 'SELECT CAST(NULL AS citext) AS ClientAccKey, CAST(NULL AS numeric) AS ClientAmt, CAST(NULL AS numeric) AS ClientQty, CAST(NULL AS citext) AS KAOAccKey', NULL, NULL);

-- A new invoice is a plain invoice ('I') until its form or job says otherwise (CreateInvoiceFromCashSales).
ALTER TABLE InvoiceMaster ALTER COLUMN InvoiceType SET DEFAULT 'I';
