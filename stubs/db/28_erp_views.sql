-- Stand-in for the ERP database: the views the project's SQL reads, over the tables of 20_..26_erp_*.sql.
-- The columns a view needs from its tables are added here too (ADD COLUMN IF NOT EXISTS), so the file stands
-- on its own whichever file names the table first.
ALTER TABLE WHEmplInCharge ADD COLUMN IF NOT EXISTS IsDefault integer;
ALTER TABLE SalesOrderDetail ADD COLUMN IF NOT EXISTS UnitPrice numeric, ADD COLUMN IF NOT EXISTS Discount numeric;
ALTER TABLE InvoiceMaster ADD COLUMN IF NOT EXISTS DueDate timestamp, ADD COLUMN IF NOT EXISTS TaxBase numeric, ADD COLUMN IF NOT EXISTS VATAmount numeric;
ALTER TABLE SupplierInvoiceMaster ADD COLUMN IF NOT EXISTS TaxBase numeric;
ALTER TABLE ScaleNote ADD COLUMN IF NOT EXISTS LotMasterID integer, ADD COLUMN IF NOT EXISTS AddressNotes citext;
ALTER TABLE MfgLot ADD COLUMN IF NOT EXISTS LotStatus citext;
ALTER TABLE Materials ADD COLUMN IF NOT EXISTS Description citext, ADD COLUMN IF NOT EXISTS UnitCode citext, ADD COLUMN IF NOT EXISTS MinStoreQty numeric;
ALTER TABLE Instruments ADD COLUMN IF NOT EXISTS Description citext;
ALTER TABLE MeasurementInstruments ADD COLUMN IF NOT EXISTS Description citext;

-- The warehouses each employee is in charge of (a warehouse shows once per employee).
CREATE OR REPLACE VIEW vWarehouseMaster AS
  SELECT w.WarehouseMasterID, w.WarehouseName, w.Inactive, w.IsVirtual, w.CompanyID, e.EmployeeID, e.IsDefault
  FROM WarehouseMaster w JOIN WHEmplInCharge e ON e.WHMasterID = w.WarehouseMasterID;

-- Everything stock is kept of: components ('Comp'), materials ('Mats'), instruments, measurement instruments.
CREATE OR REPLACE VIEW vEntities AS
  SELECT ID, 'Comp'::citext AS EntityType, Description, UnitCode FROM Component
  UNION ALL SELECT MaterialCode, 'Mats'::citext, Description, UnitCode FROM Materials
  UNION ALL SELECT InstrumentID, 'Inst'::citext, Description, NULL::citext FROM Instruments
  UNION ALL SELECT ID, 'MInst'::citext, Description, NULL::citext FROM MeasurementInstruments;

-- A component with the attributes the jobs read, one column each (their text, as stored; NET_WEIGHT and LENGTH
-- the number), and its product category's code.
CREATE OR REPLACE VIEW vComponentWithAttributes AS
  SELECT c.ID, c.Name, c.Description, c.Code, c.Type, c.Status, c.FolderID, c.ClassID, c.UnitCode,
         pc.Code AS ProductCategoryCode,
         exact.ParseFloat((SELECT a.Value FROM ComponentAttr a WHERE a.ComponentID = c.ID AND a.AttrID = 'NET_WEIGHT' LIMIT 1)) AS NET_WEIGHT,
         exact.ParseFloat((SELECT a.Value FROM ComponentAttr a WHERE a.ComponentID = c.ID AND a.AttrID = 'LENGTH' LIMIT 1)) AS LENGTH,
         (SELECT a.Value FROM ComponentAttr a WHERE a.ComponentID = c.ID AND a.AttrID = 'MACS' LIMIT 1) AS MACS
  FROM Component c
  LEFT JOIN ComponentFolder f ON f.ID = c.FolderID
  LEFT JOIN ProductCategory pc ON pc.ID = f.ProductCategoryID;

-- A component with the class (the component it is a revision of).
CREATE OR REPLACE VIEW vCompWithRevision AS SELECT ID, ClassID, Name, Description FROM Component;

-- The codes a component is known by: its own and its suppliers'.
CREATE OR REPLACE VIEW vComponentCodes AS
  SELECT ID AS ComponentID, Code AS Value FROM Component WHERE Code IS NOT NULL
  UNION SELECT EntityID, VendorCode FROM EntityToSupplier WHERE VendorCode IS NOT NULL;

-- Components and materials that have a minimum stock.
CREATE OR REPLACE VIEW vMinStoreQty AS
  SELECT ID, MinStoreQty FROM Component WHERE MinStoreQty > 0
  UNION ALL SELECT MaterialCode, MinStoreQty FROM Materials WHERE MinStoreQty > 0;

-- A lot with the quantity it holds (the sum of its warehouse operations).
CREATE OR REPLACE VIEW vLotMasterQty AS
  SELECT l.*, coalesce((SELECT sum(o.SignQty) FROM WarehouseOperations o WHERE o.LotMasterID = l.LotMasterID), 0) AS Qty
  FROM LotMaster l;

-- A lot with its quantity, the date it came in (its first operation), the state of its manufacturing lot and the
-- sales order release that lot was made for (through its manufacturing order).
CREATE OR REPLACE VIEW vLotMasterByDate AS
  SELECT l.LotMasterID, l.LotNo, l.EntityType, l.EntityID, l.WarehouseMasterID, l.MfgLotID, l.Closed, l.Quality, l.OTKStatus, l.Location,
         coalesce((SELECT sum(o.SignQty) FROM WarehouseOperations o WHERE o.LotMasterID = l.LotMasterID), 0) AS Qty,
         (SELECT min(o.Date) FROM WarehouseOperations o WHERE o.LotMasterID = l.LotMasterID) AS LotDate,
         m.LotStatus,
         CASE WHEN m.LotStatus = 'InProc' THEN 1 ELSE 0 END AS IsInProc,
         (SELECT min(r.SalesOrderReleaseID) FROM MfgOrder2MfgLot ml JOIN MfgOrder2Release r ON r.MfgOrderID = ml.MfgOrderID
          WHERE ml.MfgLotID = l.MfgLotID) AS SOReleaseID
  FROM LotMaster l LEFT JOIN MfgLot m ON m.MfgLotID = l.MfgLotID;

-- An operation with the manufacturing order of its lot.
CREATE OR REPLACE VIEW vOperationDetail AS
  SELECT o.*, (SELECT min(ml.MfgOrderID) FROM MfgOrder2MfgLot ml WHERE ml.MfgLotID = o.MfgLotID) AS MfgOrderID
  FROM OperationDetail o;

-- An operation with the next one in its lot ("Next"), that one's department and whether it is a cooperation.
CREATE OR REPLACE VIEW vNextOperDetails AS
  SELECT o.ID AS OperationDetailID, n.ID AS "next", w.DepartmentID, d.IsCoop
  FROM OperationDetail o
  JOIN OperationDetail n ON n.MfgLotID = o.MfgLotID
   AND n.OrderNum = (SELECT min(x.OrderNum) FROM OperationDetail x WHERE x.MfgLotID = o.MfgLotID AND x.OrderNum > o.OrderNum)
  LEFT JOIN WorkUnits w ON w.WorkUnitsID = n.EstWorkUnitsID
  LEFT JOIN OperationDef d ON d.OperationID = n.OperationID;

-- An operation with each earlier one in its lot.
CREATE OR REPLACE VIEW vPrevOperDetails AS
  SELECT o.ID AS OperationDetailID, p.ID AS PrevOperationDetailID, p.Status
  FROM OperationDetail o JOIN OperationDetail p ON p.MfgLotID = o.MfgLotID AND p.OrderNum < o.OrderNum;

-- Hours worked per time card, by day, with the component made and the work unit's department.
CREATE OR REPLACE VIEW vOperDetlByDateDist AS
  SELECT t.ID AS TimeCardID, date_trunc('day', t.EndTime) AS Date, w.DepartmentID, l.ComponentFinish,
         extract(epoch FROM t.EndTime - t.StartTime) / 3600 AS WorkHrs
  FROM TimeCard t
  JOIN OperationDetail o ON o.ID = t.OperationDetailID
  JOIN MfgLot l ON l.MfgLotID = o.MfgLotID
  LEFT JOIN WorkUnits w ON w.WorkUnitsID = t.WorkUnitsID;

-- An inspection run with the operation it inspects, the department that made it (the time card's work unit's,
-- else the operation's), its lot, component and that one's type, who made it, and the lot's operations
-- before and after.
CREATE OR REPLACE VIEW vFinalInspectionRun_Inventory AS
  SELECT r.*, h.OperationDetailID, coalesce(tw.DepartmentID, ow.DepartmentID) AS DepartmentID, l.ComponentFinish,
         o.MfgLotID, t.EmployeeID,
         (SELECT n.ID FROM OperationDetail n WHERE n.MfgLotID = o.MfgLotID AND n.OrderNum > o.OrderNum ORDER BY n.OrderNum LIMIT 1) AS Next_OperationDetailID,
         (SELECT p.ID FROM OperationDetail p WHERE p.MfgLotID = o.MfgLotID AND p.OrderNum < o.OrderNum ORDER BY p.OrderNum DESC LIMIT 1) AS Prev_OperationDetailID,
         c.Type::citext AS ComponentType
  FROM FinalInspectionRun r JOIN FinalInspectionHeader h ON h.ID = r.FinalInspectionHeaderID
  LEFT JOIN OperationDetail o ON o.ID = h.OperationDetailID
  LEFT JOIN MfgLot l ON l.MfgLotID = o.MfgLotID
  LEFT JOIN Component c ON c.ID = l.ComponentFinish
  LEFT JOIN TimeCard t ON t.ID = r.TimeCardID
  LEFT JOIN WorkUnits tw ON tw.WorkUnitsID = t.WorkUnitsID
  LEFT JOIN WorkUnits ow ON ow.WorkUnitsID = o.EstWorkUnitsID;

-- A sales order release with its line (component, price, discount) and order.
CREATE OR REPLACE VIEW vSalesOrderRelease AS
  SELECT r.*, d.SalesOrderHeaderID, d.ComponentID, d.EntityType, d.UnitPrice, d.Discount, h.OrderStatus, h.OrderDate
  FROM SalesOrderRelease r
  JOIN SalesOrderDetail d ON d.SalesOrderDetailID = r.SalesOrderDetailID
  JOIN SalesOrderHeader h ON h.SalesOrderHeaderID = d.SalesOrderHeaderID;

CREATE OR REPLACE VIEW vScaleNote AS SELECT * FROM ScaleNote;

-- Invoices past their due date and not paid.
CREATE OR REPLACE VIEW vInvoiceOverdue AS
  SELECT i.InvoiceID, i.PartnersID, i.InvoiceDate, i.DueDate
  FROM InvoiceMaster i
  WHERE i.DueDate < LOCALTIMESTAMP AND coalesce(i.PaymentStatus, '') NOT IN ('CLOSE', 'CLOSEUSR') AND coalesce(i.Rejected, 0) = 0;

-- Journal lines split by their AD_UNIT dimension (weighted).
CREATE OR REPLACE VIEW vGLJournalDetailAttributes_AD_UNIT AS
  SELECT d.ID AS GLJournalDetailID, d.GLJournalHeaderID, d.AccountKey, d.EntityID, a.Value AS AD_UNIT,
         d.DebitAmount, d.CreditAmount, d.DebitQty, d.CreditQty,
         d.DebitAmount * coalesce(a.Weight, 1) AS DebitAmountAdjusted, d.CreditAmount * coalesce(a.Weight, 1) AS CreditAmountAdjusted,
         d.DebitQty * coalesce(a.Weight, 1) AS DebitQtyAdjusted, d.CreditQty * coalesce(a.Weight, 1) AS CreditQtyAdjusted
  FROM GLJournalDetail d JOIN GLJournalDetailAttr a ON a.GLJournalDetailID = d.ID AND a.AttrID = 'AD_UNIT';

-- The price lists offered in the aluminium price calculation (frmCalcPrice): the price lists.
CREATE OR REPLACE VIEW vAluminiumPriceLists AS SELECT ID, Name, Currency FROM PriceListHeader;

-- The VAT sales ledger (one row per invoice): tax base and VAT; the columns per VAT article are not known
-- from the code and stay empty.
CREATE OR REPLACE VIEW vDDSJSales AS
  SELECT i.InvoiceID, i.InvoiceDate AS Date, i.TaxBase AS DOTotal, i.VATAmount AS DDSTotal,
         i.TaxBase AS DOWithDDS, i.VATAmount AS DDSBG,
         NULL::numeric AS DOVOP, NULL::numeric AS DO82, NULL::numeric AS DDSVOP, NULL::numeric AS DDSOthers,
         NULL::numeric AS DO7, NULL::numeric AS DDS7, NULL::numeric AS DOExport, NULL::numeric AS DOVOD,
         NULL::numeric AS DO173, NULL::numeric AS DOWithDC, NULL::numeric AS DOVOD21,
         NULL::numeric AS DOVOD69, NULL::numeric AS DOFree
  FROM InvoiceMaster i WHERE coalesce(i.Rejected, 0) = 0;

-- The VAT purchase ledger (one row per supplier invoice), same reserve as above.
CREATE OR REPLACE VIEW vDDSJDelivBase AS
  SELECT s.SupplierInvoiceID, s.InvoiceDate AS Date, NULL::numeric AS DONoDC, s.TaxBase AS DOWithDC, NULL::numeric AS DOPartDC,
         s.VATAmt AS DDSWithDC, NULL::numeric AS DDSPartDC, NULL::numeric AS AnualAdj
  FROM SupplierInvoiceMaster s;

-- Every value an attribute has among the components of a class (ComponentAttr.ClassID: the class of the component
-- the value is of), once.
CREATE OR REPLACE VIEW vAllClassAttr AS
  SELECT DISTINCT ClassID, AttrID, Value FROM ComponentAttr WHERE ClassID IS NOT NULL;
