-- More of what the jobs of AlrenorCommon and DravovexCommon read and write (after 86_alrenor_dravovex.sql), in
-- the mergeable form.

-- A sales order line's ordered, shipped and still open quantity (a FLOAT, as Report_SalesOrderPriceCompare hands
-- it on): its releases, their shipped quantity.
CREATE OR REPLACE FUNCTION exact.fSODetailQty(p_detail text) RETURNS double precision LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(ReleaseQty), 0) FROM SalesOrderRelease WHERE SalesOrderDetailID = p_detail $$;
CREATE OR REPLACE FUNCTION exact.fSODetailShipQty(p_detail text) RETURNS double precision LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(exact.fShipQty(SalesOrderReleaseID)), 0) FROM SalesOrderRelease WHERE SalesOrderDetailID = p_detail $$;
CREATE OR REPLACE FUNCTION exact.fSODetailBalQty(p_detail text) RETURNS double precision LANGUAGE sql STABLE AS $$
  SELECT exact.fSODetailQty(p_detail) - exact.fSODetailShipQty(p_detail) $$;

-- A warehouse request's posting: each line's material account and amount; the form's own (VIEW) expense and
-- distribution accounts and the expense amount (AlrenorCommon.WarehouseRequestCounting).
ALTER TABLE WarehouseRequestDetail ADD COLUMN IF NOT EXISTS MatlAccKey citext, ADD COLUMN IF NOT EXISTS MatlAmt numeric;
INSERT INTO FormTables (Module, Form, Ord, TableName, SelectSql, KeyField, CounterField) VALUES
('Warehouse', 'WarehouseRequest', 5, 'VIEW', 'SELECT CAST(NULL AS citext) AS ExpAccKey, CAST(NULL AS numeric) AS ExpAmt, CAST(NULL AS citext) AS DistAccKey', NULL, NULL)
ON CONFLICT (Module, Form, Ord) DO NOTHING;
-- The packing note's loading date changes are warned to the working employees (EmployeeMaster.Status).
ALTER TABLE PackingNoteHeader ADD COLUMN IF NOT EXISTS ApprovedOn timestamp;

-- The invoice and memo forms compute their posting fields (VIEW) from the document, as the ERP's form does
-- before a posting that loads the document itself (DravovexCommon.CountingInvoicesForPeriod): the customer's
-- account, what the customer owes in the local currency and in the invoice's, no advance deducted.
UPDATE FormTables SET SelectSql = 'SELECT CAST(NULL AS integer) AS WarehouseRequestHeaderID, CAST(NULL AS integer) AS MakeCounting, CAST(NULL AS citext) AS Reference, '
  || '(SELECT p.ClientAccKey FROM InvoiceMaster i JOIN Partners p ON p.PartnersID = i.PartnersID WHERE i.InvoiceID = CAST(@PARAM0 AS integer)) AS ClientAccKey, '
  || '(SELECT round((coalesce(InvoiceAmt, 0) + coalesce(VATAmt, 0)) * coalesce(CurrencyRate, 1), 2) FROM InvoiceMaster WHERE InvoiceID = CAST(@PARAM0 AS integer)) AS ClientAmtDt, '
  || '(SELECT coalesce(InvoiceAmt, 0) + coalesce(VATAmt, 0) FROM InvoiceMaster WHERE InvoiceID = CAST(@PARAM0 AS integer)) AS ClientQtyDt, '
  || 'CAST(NULL AS citext) AS ClientAdvAccKey, CAST(0 AS numeric) AS ClientAdvAmtCt, CAST(0 AS numeric) AS ClientAdvQtyCt'
WHERE Module = 'OrderProcessing' AND Form = 'Invoice' AND TableName = 'VIEW';
UPDATE FormTables SET SelectSql = 'SELECT CAST(NULL AS integer) AS MakeCounting, CAST(NULL AS citext) AS Reference, '
  || '(SELECT p.ClientAccKey FROM InvoiceMaster i JOIN Partners p ON p.PartnersID = i.PartnersID WHERE i.InvoiceID = CAST(@PARAM0 AS integer)) AS ClientAccKey, '
  || '(SELECT round((coalesce(InvoiceAmt, 0) + coalesce(VATAmt, 0)) * coalesce(CurrencyRate, 1), 2) FROM InvoiceMaster WHERE InvoiceID = CAST(@PARAM0 AS integer)) AS ClientAmtDt, '
  || '(SELECT coalesce(InvoiceAmt, 0) + coalesce(VATAmt, 0) FROM InvoiceMaster WHERE InvoiceID = CAST(@PARAM0 AS integer)) AS ClientQtyDt'
WHERE Module = 'OrderProcessing' AND Form = 'CreditDebitMemoNew' AND TableName = 'VIEW';

-- A supplier invoice made from a receipt (AlrenorCommon.CreateSupplInvFromReceipt): the scale note's prices of
-- its first three lines, the invoice's received date and terms, the lines' goods names.
ALTER TABLE ScaleNote ADD COLUMN IF NOT EXISTS UnitPrice numeric, ADD COLUMN IF NOT EXISTS UnitPrice2 numeric,
  ADD COLUMN IF NOT EXISTS UnitPrice3 numeric;
ALTER TABLE SupplierInvoiceMaster ADD COLUMN IF NOT EXISTS DateReceived timestamp, ADD COLUMN IF NOT EXISTS TermsCode citext;
ALTER TABLE SupplierInvoiceDetail ADD COLUMN IF NOT EXISTS GoodName citext;

-- A supplier invoice's posting (AlrenorCommon/DravovexCommon.SupplInvoiceCounting): the lines' accounts and
-- dimensions, the proformas the invoice covers, the VAT amount of the form (VIEW.VATAmtDCBG); a line of an invoice
-- against a proforma: its adjustment of the proforma (ProfAdjAmt, ProfAdjQty) and its non-deductible VAT (NoDC, a
-- 0/1 flag, with the line's VATAmountBGN), which TelrariaCommon.SupplRelProformCounting posts.
ALTER TABLE SupplierInvoiceDetail ADD COLUMN IF NOT EXISTS ProdAccKey citext, ADD COLUMN IF NOT EXISTS Dimensions citext,
  ADD COLUMN IF NOT EXISTS FinishAccKey citext, ADD COLUMN IF NOT EXISTS ProfAdjAmt numeric, ADD COLUMN IF NOT EXISTS ProfAdjQty numeric,
  ADD COLUMN IF NOT EXISTS NoDC integer, ADD COLUMN IF NOT EXISTS VATAmountBGN numeric;
ALTER TABLE SupplierInvoiceMaster ADD COLUMN IF NOT EXISTS Notes citext, ADD COLUMN IF NOT EXISTS MainDimension citext;
ALTER TABLE SupplierInvoiceToProform ADD COLUMN IF NOT EXISTS ID integer GENERATED BY DEFAULT AS IDENTITY,
  ADD COLUMN IF NOT EXISTS SupplierInvoiceID integer, ADD COLUMN IF NOT EXISTS AmountCoveredFromInv numeric;
INSERT INTO FormTables (Module, Form, Ord, TableName, SelectSql, KeyField, CounterField) VALUES
('Purchasing', 'SupplierInvoice', 10, 'SupplierInvoiceToProform', 'SELECT * FROM SupplierInvoiceToProform WHERE SupplierInvoiceID = CAST(@PARAM0 AS integer)', 'SupplierInvoiceID', NULL)
ON CONFLICT (Module, Form, Ord) DO NOTHING;
UPDATE FormTables SET SelectSql = SelectSql || ', CAST(NULL AS numeric) AS VATAmtDCBG'
WHERE Module = 'Purchasing' AND Form = 'SupplierInvoice' AND TableName = 'VIEW' AND SelectSql NOT ILIKE '%VATAmtDCBG%';

-- Accounts payable ageing (AlrenorCommon.GetAPAgingCompareReportData): the supplier invoices still open at a date,
-- of one supplier (all when none) in one currency (all when none), with what is due on each then; the suppliers'
-- accounts.
ALTER TABLE Partners ADD COLUMN IF NOT EXISTS SupplierAccKey citext;
ALTER TABLE SupplierInvoiceMaster ADD COLUMN IF NOT EXISTS DueDate timestamp;
CREATE OR REPLACE FUNCTION exact.APAging_Filtered(p_cut timestamp, p_partner integer, p_currency text)
RETURNS TABLE (SupplierID integer, SupplierInvoiceID integer, SupplierInvoiceNo citext, InvoiceDate timestamp, DueDate timestamp,
  CurrencyID citext, BalDue numeric, DaysOverdue integer) LANGUAGE sql STABLE AS $$
  SELECT s.SupplierID, s.SupplierInvoiceID, s.SupplierInvoiceNo, s.InvoiceDate, s.DueDate, s.CurrencyID,
         exact.fGetSIBalDue(s.SupplierInvoiceID, 0, p_cut), greatest(date_part('day', p_cut - coalesce(s.DueDate, s.InvoiceDate))::integer, 0)
  FROM SupplierInvoiceMaster s
  WHERE s.InvoiceDate <= p_cut AND (coalesce(p_partner, 0) = 0 OR s.SupplierID = p_partner)
    AND (coalesce(p_currency, '') = '' OR s.CurrencyID = p_currency) AND exact.fGetSIBalDue(s.SupplierInvoiceID, 0, p_cut) <> 0
  ORDER BY s.SupplierID, s.InvoiceDate, s.SupplierInvoiceID $$;


-- Group packing used on a production booking (AlrenorCommon.GetGroupPacks): what is left of a department's stock
-- receipt, one operation left out (as fGetInvOperAvailableQty2).
CREATE OR REPLACE FUNCTION exact.fGetInvOperAvailableQty(p_id integer, p_excl integer) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT exact.fGetInvOperAvailableQty2(p_id, p_excl) $$;

-- A receipt's lines as its posting groups them into lots (DravovexCommon.ReceiptPosting): quality, the vendor's
-- and the new lot's number, the lot made, where it lies, its containers, the purchase release received.
ALTER TABLE ReceiptToRelease ADD COLUMN IF NOT EXISTS Quality integer, ADD COLUMN IF NOT EXISTS VendorLotNo citext,
  ADD COLUMN IF NOT EXISTS LotNo citext, ADD COLUMN IF NOT EXISTS LotMasterID integer, ADD COLUMN IF NOT EXISTS Location citext,
  ADD COLUMN IF NOT EXISTS MfgLotID integer, ADD COLUMN IF NOT EXISTS ContainerID integer, ADD COLUMN IF NOT EXISTS QtyPerContainer numeric,
  ADD COLUMN IF NOT EXISTS POReleaseID integer, ADD COLUMN IF NOT EXISTS EntityToSupplierID integer, ADD COLUMN IF NOT EXISTS VendorCode citext,
  ADD COLUMN IF NOT EXISTS VendorDesc citext, ADD COLUMN IF NOT EXISTS EntityDesc citext;
