-- Stand-in for the ERP database objects that the Alrenor, Dravovex and Lorrobex warehouse jobs
-- read and the other files lack: exact./dbo. functions and procedures computed from the stand-in tables,
-- and the columns those jobs use.

-- A component's attribute: its value (as stored) and the description of that value (the value set's entry, by
-- the row's ValueID or else by the attribute and value).
CREATE OR REPLACE FUNCTION exact.fCompAttrValue(p_comp text, p_attr text) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT a.Value FROM ComponentAttr a WHERE a.ComponentID = p_comp AND a.AttrID = p_attr ORDER BY a.ID LIMIT 1 $$;
CREATE OR REPLACE FUNCTION exact.fCompAttrDescription(p_comp text, p_attr text) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT v.Description FROM AttrValueSetValues v WHERE v.ID = a.ValueID),
                  (SELECT v.Description FROM AttrValueSetValues v WHERE v.AttrID = a.AttrID AND v.Value = a.Value ORDER BY v.ID LIMIT 1))
  FROM ComponentAttr a WHERE a.ComponentID = p_comp AND a.AttrID = p_attr ORDER BY a.ID LIMIT 1 $$;

-- vComponentWithAttributes: the columns of 28_erp_views.sql, then the component's product category, catalogue
-- prefix, minimum stock and label text, and the attributes the reports read (X_Value: the value, X_Description
-- and X_ValueDescription: its description; bare MACS, PACK_QTY: the value; NET_WEIGHT, LENGTH: the number).
ALTER TABLE Component ADD COLUMN IF NOT EXISTS LabelDescription citext;
CREATE OR REPLACE VIEW vComponentWithAttributes AS
  SELECT c.ID, c.Name, c.Description, c.Code, c.Type, c.Status, c.FolderID, c.ClassID, c.UnitCode,
         pc.Code AS ProductCategoryCode,
         exact.ParseFloat(exact.fCompAttrValue(c.ID, 'NET_WEIGHT')) AS NET_WEIGHT,
         exact.ParseFloat(exact.fCompAttrValue(c.ID, 'LENGTH')) AS LENGTH,
         exact.fCompAttrValue(c.ID, 'MACS') AS MACS,
         pc.ID AS ProductCategoryID, 'Comp'::citext AS EntityType, c.Name_Pref, c.MinStoreQty, c.LabelDescription,
         exact.fCompAttrValue(c.ID, 'PACK_QTY') AS PACK_QTY,
         exact.fCompAttrValue(c.ID, 'ABB') AS ABB_Value,
         exact.fCompAttrValue(c.ID, 'COVER') AS COVER_Value, exact.fCompAttrDescription(c.ID, 'COVER') AS COVER_Description,
         exact.fCompAttrValue(c.ID, 'COLOR') AS COLOR_Value, exact.fCompAttrDescription(c.ID, 'COLOR') AS COLOR_Description,
         exact.fCompAttrDescription(c.ID, 'FOIL_TYPE') AS FOIL_TYPE_Description,
         exact.fCompAttrDescription(c.ID, 'PROT_FOIL') AS PROT_FOIL_Description,
         exact.fCompAttrValue(c.ID, 'PROF_TYPE') AS PROF_TYPE_Value,
         exact.fCompAttrDescription(c.ID, 'PROF_TYPE') AS PROF_TYPE_ValueDescription,
         exact.fCompAttrValue(c.ID, 'LC_PRODUCT') AS LC_PRODUCT_Value, exact.fCompAttrDescription(c.ID, 'LC_PRODUCT') AS LC_PRODUCT_Description,
         exact.fCompAttrValue(c.ID, 'LC_PACK') AS LC_PACK_Value, exact.fCompAttrDescription(c.ID, 'LC_PACK') AS LC_PACK_Description,
         exact.fCompAttrValue(c.ID, 'LC_YEAR') AS LC_YEAR_Value, exact.fCompAttrDescription(c.ID, 'LC_YEAR') AS LC_YEAR_Description,
         exact.fCompAttrValue(c.ID, 'NET_WEIGHT') AS NET_WEIGHT_Value,
         exact.fCompAttrValue(c.ID, 'LOT_CODE') AS LOT_CODE_Value
  FROM Component c
  LEFT JOIN ComponentFolder f ON f.ID = c.FolderID
  LEFT JOIN ProductCategory pc ON pc.ID = f.ProductCategoryID;

-- exact.UpdateOneCompCodeAndDescr @ID, @NamePref, @DescrPref, @DescrEngPref, @Type, @CodeSep, @DescrSep: sets one
-- component's prefixes and type and composes its code (Name: the prefix, then the values of the attributes that
-- go into the code, in their order, each after CodeSep) and its descriptions (the description prefixes, then the
-- descriptions (else values) of its valued attributes, each after DescrSep).
CREATE OR REPLACE FUNCTION exact.UpdateOneCompCodeAndDescr(p_id text, p_name_pref text, p_descr_pref text, p_descr_eng_pref text,
  p_type integer, p_code_sep text, p_descr_sep text) RETURNS void LANGUAGE sql AS $$
  UPDATE Component c SET Name_Pref = p_name_pref, Description_Pref = p_descr_pref, DescriptionEng_Pref = p_descr_eng_pref,
    Type = coalesce(p_type, c.Type),
    Name = coalesce(p_name_pref, '') || coalesce((SELECT string_agg(p_code_sep || a.Value, '' ORDER BY a.Serial, a.ID)
      FROM ComponentAttr a WHERE a.ComponentID = c.ID AND coalesce(a.IncludeInCode, 0) = 1 AND coalesce(a.Value, '') <> ''), ''),
    Description = coalesce(p_descr_pref, '') || coalesce((SELECT string_agg(p_descr_sep || coalesce(v.Description, a.Value), '' ORDER BY a.Serial, a.ID)
      FROM ComponentAttr a LEFT JOIN AttrValueSetValues v ON v.ID = a.ValueID
      WHERE a.ComponentID = c.ID AND coalesce(a.Value, '') <> ''), ''),
    DescriptionEng = coalesce(p_descr_eng_pref, '') || coalesce((SELECT string_agg(p_descr_sep || coalesce(v.DescriptionEng, a.Value), '' ORDER BY a.Serial, a.ID)
      FROM ComponentAttr a LEFT JOIN AttrValueSetValues v ON v.ID = a.ValueID
      WHERE a.ComponentID = c.ID AND coalesce(a.Value, '') <> ''), '')
  WHERE c.ID = p_id $$;

-- exact.fRangeDate(from, to, unit, step): the moments from `from` to `to` (both included) every `step` units (DD
-- days, WK weeks, MM months, YY years, HH hours, MI minutes), as [Date].
CREATE OR REPLACE FUNCTION exact.fRangeDate(p_from timestamp, p_to timestamp, p_unit text, p_step integer)
RETURNS TABLE (Date timestamp) LANGUAGE sql IMMUTABLE AS $$
  SELECT g FROM generate_series(p_from, p_to, (coalesce(nullif(p_step, 0), 1) || ' ' ||
    CASE upper(p_unit) WHEN 'WK' THEN 'week' WHEN 'MM' THEN 'month' WHEN 'YY' THEN 'year' WHEN 'HH' THEN 'hour'
                       WHEN 'MI' THEN 'minute' ELSE 'day' END)::interval) g $$;

-- The access-control system's passes (the TrackAccess readers): an employee's entries (IN) and exits (OUT).
CREATE TABLE IF NOT EXISTS EmplInOutEvents (ID integer GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY);
ALTER TABLE EmplInOutEvents ADD COLUMN IF NOT EXISTS EmployeeNo integer, ADD COLUMN IF NOT EXISTS EventTime timestamp,
  ADD COLUMN IF NOT EXISTS Direction citext;
-- exact.fEmplInOfficeHrs(employee, day): the hours between each entry of the day and the exit that follows it;
-- ErrCode 1 when an entry has no exit that day or an exit no entry before it, else 0.
CREATE OR REPLACE FUNCTION exact.fEmplInOfficeHrs(p_empl integer, p_day timestamp)
RETURNS TABLE (InOfficeHrs numeric, ErrCode integer) LANGUAGE sql STABLE AS $$
  WITH e AS (SELECT EventTime, upper(Direction) AS Dir, lead(upper(Direction)) OVER w AS NextDir, lead(EventTime) OVER w AS NextTime,
                    lag(upper(Direction)) OVER w AS PrevDir
             FROM EmplInOutEvents WHERE EmployeeNo = p_empl AND EventTime >= date_trunc('day', p_day) AND EventTime < date_trunc('day', p_day) + interval '1 day'
             WINDOW w AS (ORDER BY EventTime))
  SELECT round(coalesce(sum(CASE WHEN Dir = 'IN' AND NextDir = 'OUT' THEN extract(epoch FROM NextTime - EventTime) / 3600 END), 0)::numeric, 2),
         CASE WHEN bool_or((Dir = 'IN' AND coalesce(NextDir, '') <> 'OUT') OR (Dir = 'OUT' AND coalesce(PrevDir, '') <> 'IN')) THEN 1 ELSE 0 END
  FROM e $$;

-- fRawMatlSuppl_Report(entity, folder, partner, from, to): the raw material supplied (receipt lines of the entity,
-- or of any entity in the folder, from the partner; an empty entity, folder or partner is every one) between the
-- dates, each with the supplier invoice it is on (its base, VAT, total, what was paid on it and the balance due)
-- and beside it each sales invoice made out to the same partner in the period (its payments and balance due).
CREATE OR REPLACE FUNCTION fRawMatlSuppl_Report(p_entity text, p_folder integer, p_partner integer, p_from timestamp, p_to timestamp)
RETURNS TABLE (ReceiptToReleaseID integer, ReceiptID integer, ReceiptDate timestamp, PartnersID integer, PartnerName citext,
  EntityID citext, Description citext, Qty numeric, UnitCode citext, UnitPrice numeric, ProductAmt numeric,
  SupplierInvoiceID integer, SupplierInvoiceNo citext, SupplierInvoiceDate timestamp, Amount numeric, VATAmt numeric,
  InvoiceAmt numeric, DirectPayd numeric, BalDue numeric,
  InvoiceID integer, InvoiceNo citext, InvoiceDate timestamp, InvoiceTotal numeric, DirectPaydInvoice numeric, BalDueInvoice numeric)
LANGUAGE sql STABLE AS $$
  WITH r AS (
    SELECT t.ReceiptToReleaseID, rc.ReceiptID, rc.Date, rc.SupplierID, t.EntityID, t.Qty, d.UnitPrice,
           coalesce(d.SupplierInvoiceID, rc.SupplierInvoiceID) AS SupplierInvoiceID
    FROM Receipt rc JOIN ReceiptToRelease t ON t.ReceiptID = rc.ReceiptID
    LEFT JOIN SupplierInvoiceDetail d ON d.SupplierInvoiceDetailID = t.SupplierInvoiceDetailID
    WHERE rc.Date >= p_from AND rc.Date < p_to + interval '1 day'
      AND (coalesce(p_entity, '') = '' OR t.EntityID = p_entity)
      AND (coalesce(p_folder, 0) = 0 OR EXISTS (SELECT 1 FROM exact.fGetComponentFolders(t.EntityID) f WHERE f.ID = p_folder))
      AND (coalesce(p_partner, 0) = 0 OR rc.SupplierID = p_partner)),
  si AS (
    SELECT s.SupplierInvoiceID, s.SupplierInvoiceNo, s.InvoiceDate, s.TaxBase, s.VATAmt, s.InvoiceAmt,
           coalesce((SELECT sum(p.Amount) FROM SupplierPayDetl p WHERE p.SupplierInvoiceID = s.SupplierInvoiceID), 0) AS Paid
    FROM SupplierInvoiceMaster s),
  inv AS (
    SELECT i.InvoiceID, i.InvoiceNo, i.InvoiceDate, i.PartnersID, i.InvoiceAmt,
           coalesce((SELECT sum(p.Amount) FROM CustomerPayDetl p WHERE p.InvoiceID = i.InvoiceID), 0) AS Paid
    FROM InvoiceMaster i WHERE i.InvoiceDate >= p_from AND i.InvoiceDate < p_to + interval '1 day' AND coalesce(i.Rejected, 0) = 0)
  SELECT r.ReceiptToReleaseID, r.ReceiptID, r.Date, r.SupplierID, pa.PartnerName, r.EntityID, c.Description, r.Qty, c.UnitCode,
         r.UnitPrice, r.Qty * r.UnitPrice, si.SupplierInvoiceID, si.SupplierInvoiceNo, si.InvoiceDate, si.TaxBase, si.VATAmt,
         si.InvoiceAmt, si.Paid, si.InvoiceAmt - si.Paid,
         inv.InvoiceID, inv.InvoiceNo, inv.InvoiceDate, inv.InvoiceAmt, inv.Paid, inv.InvoiceAmt - inv.Paid
  FROM r
  LEFT JOIN Partners pa ON pa.PartnersID = r.SupplierID
  LEFT JOIN Component c ON c.ID = r.EntityID
  LEFT JOIN si ON si.SupplierInvoiceID = r.SupplierInvoiceID
  LEFT JOIN inv ON inv.PartnersID = r.SupplierID
  ORDER BY r.SupplierID, r.Date, r.ReceiptToReleaseID, inv.InvoiceID $$;

-- Sales orders: the price list and the terms of payment the invoices made from them take (DravovexCommon.10);
-- invoice lines: the goods' name as printed (DravovexCommon.12 CreateInvoice), their order on the invoice and the
-- price groups whose price and weight they were priced by (frmCalcPrice).
ALTER TABLE SalesOrderHeader ADD COLUMN IF NOT EXISTS PriceListHeaderID integer, ADD COLUMN IF NOT EXISTS TermsOfPayment citext;
ALTER TABLE InvoiceDetail ADD COLUMN IF NOT EXISTS GoodName citext, ADD COLUMN IF NOT EXISTS LineNo integer,
  ADD COLUMN IF NOT EXISTS PriceGroupedComponentQtyID integer, ADD COLUMN IF NOT EXISTS WeightGroupedComponentQtyID integer;

-- dbo.IsComponentInEntityGroup(component, group, proposed): 1 when the component is a member of the entity group
-- (a proposed membership counts only when the third argument is 1), else 0.
CREATE OR REPLACE FUNCTION dbo.IsComponentInEntityGroup(p_comp text, p_group integer, p_proposed integer) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN EXISTS (SELECT 1 FROM ComponentEntityGroups WHERE ComponentID = p_comp AND EntityGroupID = p_group
    AND coalesce(IsProposed, 0) <= coalesce(p_proposed, 0)) THEN 1 ELSE 0 END $$;

-- ApplySort @DocumentID, @TableName: numbers the document's rows of a form's table (the column pointing at the
-- document: the table's KeyField in FormTables) 1, 2, 3 … in LineNo (else SortOrder): numbered rows first in their
-- order, then the others in the order they were made. A table without either column is left as it is.
CREATE OR REPLACE FUNCTION ApplySort(p_id integer, p_table text) RETURNS void LANGUAGE plpgsql AS $$
DECLARE
  v_key text := (SELECT KeyField FROM FormTables WHERE TableName = p_table AND KeyField IS NOT NULL ORDER BY Ord LIMIT 1);
  v_col text := (SELECT column_name FROM information_schema.columns WHERE table_schema = 'exact' AND table_name = lower(p_table)
                 AND column_name IN ('lineno', 'sortorder') ORDER BY column_name LIMIT 1);
BEGIN
  IF v_key IS NULL OR v_col IS NULL THEN RETURN; END IF;
  EXECUTE format('UPDATE %I t SET %I = s.n FROM (SELECT ctid AS c, row_number() OVER (ORDER BY %I NULLS LAST, ctid) AS n FROM %I WHERE %I = $1) s WHERE t.ctid = s.c',
                 lower(p_table), v_col, v_col, lower(p_table), lower(v_key)) USING p_id;
END $$;

-- An operation's good and scrap quantity booked on the day (its time cards ending that day).
CREATE OR REPLACE FUNCTION exact.fActGoodQtyForDay(p_oper bigint, p_day timestamp) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT sum(GoodQty) FROM TimeCard WHERE OperationDetailID = p_oper AND CAST(EndTime AS date) = CAST(p_day AS date) $$;
CREATE OR REPLACE FUNCTION exact.fActScrapQtyForDay(p_oper bigint, p_day timestamp) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT sum(ScrapQty) FROM TimeCard WHERE OperationDetailID = p_oper AND CAST(EndTime AS date) = CAST(p_day AS date) $$;

-- exact.fGetComponentRawMaterials2(component, quantity, operation): the raw materials that quantity pieces of the
-- component take at the operation (its materials, OperationDetailToMatl, alternates left out): NormQty the rate
-- per piece times the quantity, or the rate itself for a fixed norm (FixedNorm 1: a set amount per operation);
-- Distrib 1 for a material whose day's receipts are shared out over the operations that used it.
ALTER TABLE OperationDetailToMatl ADD COLUMN IF NOT EXISTS FixedNorm integer, ADD COLUMN IF NOT EXISTS Distrib integer;
CREATE OR REPLACE FUNCTION exact.fGetComponentRawMaterials2(p_comp text, p_qty numeric, p_oper bigint)
RETURNS TABLE (ComponentID citext, RawMatlID citext, NormQty numeric, FixedNorm integer, Distrib integer) LANGUAGE sql STABLE AS $$
  SELECT p_comp::citext, m.MaterialCode,
         CASE WHEN coalesce(m.FixedNorm, 0) = 1 THEN coalesce(m.ExpenseRate, 0) ELSE coalesce(m.ExpenseRate, 0) * coalesce(p_qty, 0) END,
         coalesce(m.FixedNorm, 0), coalesce(m.Distrib, 0)
  FROM OperationDetailToMatl m
  WHERE m.OperationDetailID = p_oper AND coalesce(m.AlternateToMaterialCode, '') = '' ORDER BY m.ID $$;

-- Month-end costing over a period (AlrenorCommon MonthEndPackingReport, MondEndPacking, MonthEndCost3): what a
-- lot made and took in the period, by its time cards ending in it.
-- exact.fGetMfgLotsForPeriod(from, to): the lots worked on in the period (a time card of theirs ends in it).
CREATE OR REPLACE FUNCTION exact.fGetMfgLotsForPeriod(p_from timestamp, p_to timestamp) RETURNS SETOF exact.MfgLot LANGUAGE sql STABLE AS $$
  SELECT l.* FROM MfgLot l WHERE EXISTS (SELECT 1 FROM OperationDetail o JOIN TimeCard t ON t.OperationDetailID = o.ID
    WHERE o.MfgLotID = l.MfgLotID AND t.EndTime >= p_from AND t.EndTime < p_to::date + 1) $$;
-- exact.fMfgLotActQtyForPeriod(lot, from, to): the good quantity booked in the period on the lot's last operation.
CREATE OR REPLACE FUNCTION exact.fMfgLotActQtyForPeriod(p_lot bigint, p_from timestamp, p_to timestamp) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT (SELECT sum(t.GoodQty) FROM TimeCard t WHERE t.OperationDetailID = d.ID AND t.EndTime >= p_from AND t.EndTime < p_to::date + 1)
                   FROM OperationDetail d WHERE d.MfgLotID = p_lot ORDER BY d.OrderNum DESC, d.ID DESC LIMIT 1), 0) $$;
-- exact.fGetMfgLotCoopCostPeriod / fGetMfgLotLabourCostPeriod(lot, from, to): as fGetMfgLotCoopCost and
-- fGetMfgLotLabourCost, on the pieces booked in the period.
CREATE OR REPLACE FUNCTION exact.fGetMfgLotCoopCostPeriod(p_lot bigint, p_from timestamp, p_to timestamp) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(coalesce((SELECT sum(t.GoodQty) FROM TimeCard t WHERE t.OperationDetailID = o.ID AND t.EndTime >= p_from AND t.EndTime < p_to::date + 1), 0)
                      * coalesce(o.UnitPrice, 0)), 0)
  FROM OperationDetail o JOIN OperationDef d ON d.OperationID = o.OperationID
  WHERE o.MfgLotID = p_lot AND coalesce(d.IsCoop, 0) = 1 $$;
CREATE OR REPLACE FUNCTION exact.fGetMfgLotLabourCostPeriod(p_lot bigint, p_from timestamp, p_to timestamp) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(coalesce((SELECT sum(coalesce(t.GoodQty, 0) + coalesce(t.ScrapQty, 0)) FROM TimeCard t
                                WHERE t.OperationDetailID = o.ID AND t.EndTime >= p_from AND t.EndTime < p_to::date + 1), 0)
                      * coalesce(o.TimeToPayPc, 0)), 0)
  FROM OperationDetail o LEFT JOIN OperationDef d ON d.OperationID = o.OperationID
  WHERE o.MfgLotID = p_lot AND coalesce(d.IsCoop, 0) = 0 $$;
-- exact.fGetPeriodInventory3(from, to): what production drew (ManufacUsed/ManufacComp, less what went back
-- through them) into each lot in the period, per entity; fGetMonthInventory3(month, year) the same for a month.
CREATE OR REPLACE FUNCTION exact.fGetPeriodInventory3(p_from timestamp, p_to timestamp)
RETURNS TABLE (MfgLotID bigint, EntityID citext, EntityType citext, UnitCode citext, SumQty numeric) LANGUAGE sql STABLE AS $$
  SELECT coalesce(i.MfgLotID, o.MfgLotID)::bigint, i.EntityID, coalesce(i.EntityType, 'Comp')::citext,
         coalesce(max(i.UnitCode), exact.GetEntityUnitCode(coalesce(i.EntityType, 'Comp'), i.EntityID)), sum(-i.SignQty)
  FROM InventoryOperations i LEFT JOIN OperationDetail o ON o.ID = i.OperationDetailID
  WHERE i.OperationCode IN ('ManufacUsed', 'ManufacComp') AND i.Date >= p_from AND i.Date < p_to::date + 1
  GROUP BY coalesce(i.MfgLotID, o.MfgLotID), i.EntityID, coalesce(i.EntityType, 'Comp') $$;
CREATE OR REPLACE FUNCTION exact.fGetMonthInventory3(p_month integer, p_year integer)
RETURNS TABLE (MfgLotID bigint, EntityID citext, EntityType citext, UnitCode citext, SumQty numeric) LANGUAGE sql STABLE AS $$
  SELECT * FROM exact.fGetPeriodInventory3(make_date(p_year, p_month, 1), (make_date(p_year, p_month, 1) + interval '1 month' - interval '1 day')::timestamp) $$;

-- exact.fGetAssemblyMainComponent(assembly, quantity): the component the assembly is mainly made of (the first
-- component, not material, of its structure, options left out) and how many of it quantity pieces take.
CREATE OR REPLACE FUNCTION exact.fGetAssemblyMainComponent(p_comp text, p_qty numeric)
RETURNS TABLE (ComponentID citext, Qty numeric) LANGUAGE sql STABLE AS $$
  SELECT s.ChildID, coalesce(s.Quantity, 1) * coalesce(p_qty, 0) FROM ComponentStructure s JOIN Component c ON c.ID = s.ChildID
  WHERE s.ParentID = p_comp AND coalesce(s.IsOption, 0) = 0 ORDER BY s.Serial NULLS LAST, s.ID LIMIT 1 $$;

-- exact.fGetEntityMatlKey(entity): the entity's stock account (vEntities.EntityAccKey, made by a later file).
CREATE OR REPLACE FUNCTION exact.fGetEntityMatlKey(p_id text) RETURNS citext LANGUAGE plpgsql STABLE AS $$
BEGIN
  RETURN (SELECT EntityAccKey FROM vEntities WHERE ID = p_id AND EntityAccKey IS NOT NULL LIMIT 1);
END $$;
-- exact.fGetEntityPackUnitPricePeriodBGN(entity, from, to): the entity's average sale price in BGN on the
-- invoices (not rejected, credit memos less) dated in the period.
CREATE OR REPLACE FUNCTION exact.fGetEntityPackUnitPricePeriodBGN(p_id text, p_from timestamp, p_to timestamp) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT sum(CASE WHEN m.InvoiceType = 'C' THEN -1 ELSE 1 END * d.AmountBGN) / nullif(sum(CASE WHEN m.InvoiceType = 'C' THEN -1 ELSE 1 END * d.Qty), 0)
  FROM InvoiceDetail d JOIN InvoiceMaster m ON m.InvoiceID = d.InvoiceID
  WHERE d.EntityID = p_id AND coalesce(m.Rejected, 0) = 0 AND m.InvoiceDate >= p_from AND m.InvoiceDate < p_to::date + 1 $$;

-- Dravovex reports (DravovexCommon.8, .11): which partners are the group's own companies (CompanyID) and their
-- distributor; the entities each warehouse holds (its lots).
ALTER TABLE Partners ADD COLUMN IF NOT EXISTS CompanyID integer, ADD COLUMN IF NOT EXISTS DistributorID integer;
CREATE OR REPLACE VIEW vWarehouseEntities AS
  SELECT DISTINCT WarehouseMasterID, coalesce(EntityType, 'Comp')::citext AS EntityType, EntityID FROM LotMaster WHERE EntityID IS NOT NULL;

-- exact.fGetQtyOnHandWarehouseToDate(date, entity, entity type, warehouse, lot): what the entity's lots (of the
-- type, in the warehouse, the one lot; each NULL: any) held at the end of the date.
CREATE OR REPLACE FUNCTION exact.fGetQtyOnHandWarehouseToDate(p_date timestamp, p_id text, p_type text, p_wh integer, p_lot integer)
RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(coalesce(o.SignQty, o.Qty)), 0) FROM WarehouseOperations o JOIN LotMaster l ON l.LotMasterID = o.LotMasterID
  WHERE l.EntityID = p_id AND (p_type IS NULL OR coalesce(l.EntityType, 'Comp') = p_type) AND (p_wh IS NULL OR l.WarehouseMasterID = p_wh)
    AND (p_lot IS NULL OR l.LotMasterID = p_lot) AND o.Date < p_date::date + 1 $$;

-- exact.fSalesOborotDetail(warehouse, from, to, company, partner, with protocols): the sales turnover of the
-- period line by line: the invoices' lines (credit and debit memos with the quantity they correct, a credit
-- memo less), not rejected, and with protocols 1 also the accounting protocols' goods lines; each with its
-- amount in BGN, the piece's net weight (NET_WEIGHT) and length (LENGTH), and its unit price per kg and per
-- metre (NULL where the weight or length is not above 0.001). A NULL filter (warehouse, company,
-- partner) takes every one.
CREATE OR REPLACE FUNCTION exact.fSalesOborotDetail(p_wh integer, p_from timestamp, p_to timestamp, p_company integer, p_partner integer, p_protocols integer)
RETURNS TABLE (DocType citext, DocID integer, DocNo citext, DocDate timestamp, CompanyID integer, PartnersID integer, WarehouseMasterID integer,
  EntityType citext, EntityID citext, UnitCode citext, Qty numeric, UnitPrice numeric, Amount numeric, NetWeight numeric,
  NetWeightAttr numeric, Length numeric, UnitPriceKg numeric, UnitPriceM numeric) LANGUAGE plpgsql STABLE AS $$
#variable_conflict use_column
BEGIN
  RETURN QUERY
  WITH s AS (
    SELECT ('Invoice' || m.InvoiceType)::citext AS DocType, m.InvoiceID AS DocID, m.InvoiceNo::citext AS DocNo, m.InvoiceDate AS DocDate,
           m.CompanyID, m.PartnersID, m.WarehouseMasterID, coalesce(d.EntityType, 'Comp')::citext AS EntityType, d.EntityID, d.UnitCode,
           CASE WHEN m.InvoiceType IN ('C', 'D') THEN exact.fInvDetlCDMemoCorrQty(d.InvoiceDetailID) ELSE d.Qty END AS Qty,
           CASE WHEN m.InvoiceType = 'C' THEN -1 ELSE 1 END * coalesce(d.AmountBGN, d.Amount) AS Amount
    FROM InvoiceDetail d JOIN InvoiceMaster m ON m.InvoiceID = d.InvoiceID
    WHERE coalesce(m.Rejected, 0) = 0 AND m.InvoiceDate >= p_from AND m.InvoiceDate < p_to::date + 1
    UNION ALL
    SELECT 'Protocol'::citext, p.ID, p.ID::text::citext, p.Date, p.CompanyID, p.PartnersID, NULL::integer,
           coalesce(d.EntityType, 'Comp')::citext, d.EntityID, exact.GetEntityUnitCode(coalesce(d.EntityType, 'Comp'), d.EntityID), d.Qty, d.Amount
    FROM AccProtocolDetail d JOIN AccProtocol p ON p.ID = d.AccProtocolID
    WHERE coalesce(p_protocols, 0) = 1 AND d.EntityID IS NOT NULL AND p.Date >= p_from AND p.Date < p_to::date + 1)
  SELECT s.DocType, s.DocID, s.DocNo, s.DocDate, s.CompanyID, s.PartnersID, s.WarehouseMasterID, s.EntityType, s.EntityID,
         coalesce(s.UnitCode, exact.GetEntityUnitCode(s.EntityType, s.EntityID)), s.Qty, u.v, s.Amount,
         w.v, w.v, l.v, CASE WHEN w.v > 0.001 THEN u.v / w.v END, CASE WHEN l.v > 0.001 THEN u.v / l.v END
  FROM s CROSS JOIN LATERAL (SELECT s.Amount / nullif(s.Qty, 0) AS v) u
  CROSS JOIN LATERAL (SELECT exact.ParseFloat(exact.fCompAttrValue(s.EntityID, 'NET_WEIGHT'))::numeric AS v) w
  CROSS JOIN LATERAL (SELECT exact.ParseFloat(exact.fCompAttrValue(s.EntityID, 'LENGTH'))::numeric AS v) l
  WHERE (p_wh IS NULL OR s.WarehouseMasterID = p_wh) AND (p_company IS NULL OR s.CompanyID = p_company)
    AND (p_partner IS NULL OR s.PartnersID = p_partner);
END $$;

-- exact.fAccValueForPeriod(entity, from, to, company): the entity's unit value in the books over the period: what
-- came onto its stock account (the journals' debit lines naming it) over the quantity that came.
CREATE OR REPLACE FUNCTION exact.fAccValueForPeriod(p_id text, p_from timestamp, p_to timestamp, p_company integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT sum(d.DebitAmount) / nullif(sum(d.DebitQty), 0)
  FROM GLJournalDetail d JOIN GLJournalHeader h ON h.ID = d.GLJournalHeaderID
  WHERE d.EntityID = p_id AND coalesce(d.DebitAmount, 0) <> 0 AND coalesce(h.Rejected, 0) = 0 AND coalesce(h.CompanyCode, 1) = coalesce(p_company, 1)
    AND h.Date >= p_from AND h.Date < p_to::date + 1 AND d.AccountKey LIKE '3%' $$;

-- SQL Server converts a text to a FLOAT or DECIMAL column on assignment.
DO $$ BEGIN
  CREATE CAST (citext AS double precision) WITH INOUT AS ASSIGNMENT;
EXCEPTION WHEN duplicate_object THEN NULL;
END $$;
DO $$ BEGIN
  CREATE CAST (citext AS numeric) WITH INOUT AS ASSIGNMENT;
EXCEPTION WHEN duplicate_object THEN NULL;
END $$;

-- exact.MaintainTableCountersFrame @TableName, @Frame: the next number of a table's documents in a numbering frame
-- (the field its forms number, FormTables' CounterField, counted in TableCounters per table, field and frame):
-- txtCounterName (that field) and intCurrentValue.
CREATE OR REPLACE FUNCTION exact.MaintainTableCountersFrame(p_table text, p_frame integer)
RETURNS TABLE (txtCounterName citext, intCurrentValue integer) LANGUAGE sql AS $$
  INSERT INTO TableCounters AS c (TableName, Counter)
  SELECT p_table || '.' || f.CounterField || '.' || p_frame, 1
  FROM (SELECT t.CounterField FROM FormTables t WHERE t.TableName = p_table AND coalesce(t.CounterField, '') <> '' LIMIT 1) f
  ON CONFLICT (TableName) DO UPDATE SET Counter = c.Counter + 1
  RETURNING split_part(c.TableName, '.', 2)::citext, c.Counter $$;
