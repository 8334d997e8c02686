-- Stand-in for the ERP database (SQL Server, schema exact): the manufacturing functions the shared core's jobs
-- call (reservations, order, lot and operation posting, container posting, department stock, lot
-- planning, material requirements), computed from the stand-in tables.

-- The customers whose sales order releases a manufacturing lot's orders make: the lot, the order, the release and
-- the sales order's partner.
CREATE OR REPLACE VIEW vMfgLotCustomers AS
  SELECT ml.MfgLotID, ml.MfgOrderID, mr.SalesOrderReleaseID, h.PartnersID FROM MfgOrder2MfgLot ml
    JOIN MfgOrder2Release mr ON mr.MfgOrderID = ml.MfgOrderID
    JOIN SalesOrderRelease r ON r.SalesOrderReleaseID = mr.SalesOrderReleaseID
    JOIN SalesOrderDetail d ON d.SalesOrderDetailID = r.SalesOrderDetailID
    JOIN SalesOrderHeader h ON h.SalesOrderHeaderID = d.SalesOrderHeaderID;

-- exact.fMfgLotNeededQuality(lot): the quality the lot's input stock must have at least (a lower number is a
-- better quality: stock of Quality up to it is drawn; 100 asks for none, as 0 does on a customer): the best
-- of the lot's own Quality, the NeededQuality of the customers whose sales order releases its orders make,
-- and the quality needed by the lots taking its output (PrevMfgLotID). 100 when nothing asks for a quality.
CREATE OR REPLACE FUNCTION exact.fMfgLotNeededQuality(p_lot bigint) RETURNS integer LANGUAGE sql STABLE AS $$
  WITH RECURSIVE lots(MfgLotID, Depth) AS (
    SELECT p_lot, 0
    UNION
    SELECT n.MfgLotID, l.Depth + 1 FROM lots l JOIN MfgLot n ON n.PrevMfgLotID = l.MfgLotID WHERE l.Depth < 50)
  SELECT coalesce(min(nullif(q, 0)), 100)::integer FROM (
    SELECT m.Quality AS q FROM MfgLot m JOIN lots l ON l.MfgLotID = m.MfgLotID
    UNION ALL
    SELECT p.NeededQuality FROM lots l
      JOIN vMfgLotCustomers c ON c.MfgLotID = l.MfgLotID
      JOIN Partners p ON p.PartnersID = c.PartnersID) x $$;

-- exact.fGetOperDetlMaterials(operation): the materials the operation uses per piece (OperationDetailToMatl;
-- a row standing as an alternate to another material is left out), with the material's entity type and unit
-- (vEntities; a code found nowhere counts as a material).
CREATE OR REPLACE FUNCTION exact.fGetOperDetlMaterials(p_oper bigint)
RETURNS TABLE (OperationDetailID integer, MaterialCode citext, EntityType citext, UnitCode citext, Description citext,
               ExpenseRate numeric, IsBasic integer) LANGUAGE sql STABLE AS $$
  SELECT m.OperationDetailID, m.MaterialCode, coalesce(e.EntityType, 'Mats'), e.UnitCode, e.Description,
         coalesce(m.ExpenseRate, 0), coalesce(m.IsBasic, 0)
  FROM OperationDetailToMatl m
  LEFT JOIN LATERAL (SELECT v.EntityType, v.UnitCode, v.Description FROM vEntities v WHERE v.ID = m.MaterialCode
                     ORDER BY v.EntityType = 'Mats' DESC LIMIT 1) e ON true
  WHERE m.OperationDetailID = p_oper AND coalesce(m.AlternateToMaterialCode, '') = '' $$;

-- exact.fGetAssemblyInComponents(lot, assembly, quantity): the components going into quantity pieces of the
-- assembly (its structure's direct children, options left out), each with its Serial; where the lot names an
-- alternative for a component (MfgAlternativeComp), the alternative goes in instead.
CREATE OR REPLACE FUNCTION exact.fGetAssemblyInComponents(p_lot bigint, p_comp text, p_qty double precision)
RETURNS TABLE (ComponentID citext, Qty numeric, Serial integer, OriginalCompID citext, UnitCode citext) LANGUAGE sql STABLE AS $$
  SELECT coalesce(a.AlternativeCompID, s.ChildID), coalesce(s.Quantity, 1) * p_qty::numeric, s.Serial, s.ChildID,
         c.UnitCode
  FROM ComponentStructure s
  LEFT JOIN LATERAL (SELECT x.AlternativeCompID FROM MfgAlternativeComp x
                     WHERE x.MfgLotID = p_lot AND x.OriginalCompID = s.ChildID ORDER BY x.ID LIMIT 1) a ON true
  LEFT JOIN Component c ON c.ID = coalesce(a.AlternativeCompID, s.ChildID)
  WHERE s.ParentID = p_comp AND coalesce(s.IsOption, 0) = 0 $$;

-- exact.fGetComponentTree(component, quantity): the component's structure tree, one row per place a component
-- stands in it (the top at Depth 0; options left out), with the quantity needed there for quantity pieces of
-- the top.
CREATE OR REPLACE FUNCTION exact.fGetComponentTree(p_comp text, p_qty double precision)
RETURNS TABLE (ComponentID citext, ParentID citext, Qty numeric, Depth integer, Serial integer) LANGUAGE sql STABLE AS $$
  WITH RECURSIVE t(ComponentID, ParentID, Qty, Depth, Serial) AS (
    SELECT p_comp::citext, NULL::citext, p_qty::numeric, 0, NULL::integer
    UNION ALL
    SELECT s.ChildID, s.ParentID, t.Qty * coalesce(s.Quantity, 1), t.Depth + 1, s.Serial
    FROM t JOIN ComponentStructure s ON s.ParentID = t.ComponentID WHERE coalesce(s.IsOption, 0) = 0 AND t.Depth < 50)
  SELECT * FROM t $$;

-- exact.fMfgLotActQty(lot): the quantity the lot actually made: the good quantity booked on its last operation
-- (0 when none is booked).
CREATE OR REPLACE FUNCTION exact.fMfgLotActQty(p_lot bigint) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT (SELECT sum(t.GoodQty) FROM TimeCard t WHERE t.OperationDetailID = d.ID)
                    FROM OperationDetail d WHERE d.MfgLotID = p_lot ORDER BY d.OrderNum DESC, d.ID DESC LIMIT 1), 0) $$;

-- exact.fGetMfgLotMfgType(lot): how the lot is made: the MfgType of its first order ('A' assembly, 'M' from a
-- starting component), else the RouteType of its first operation.
CREATE OR REPLACE FUNCTION exact.fGetMfgLotMfgType(p_lot bigint) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT coalesce(
    (SELECT o.MfgType FROM MfgOrder2MfgLot m JOIN MfgOrder o ON o.MfgOrderID = m.MfgOrderID
     WHERE m.MfgLotID = p_lot AND o.MfgType IS NOT NULL ORDER BY m.MfgOrderID LIMIT 1),
    (SELECT d.RouteType FROM OperationDetail d WHERE d.MfgLotID = p_lot AND d.RouteType IS NOT NULL
     ORDER BY d.OrderNum, d.ID LIMIT 1)) $$;

-- exact.fGetMfgLotStartCompQty(lot): how many pieces of its starting component (ComponentBegin) the lot takes:
-- its first operation's ProcessQty over that operation's MultValue (pieces made of one; none or 0 counts 1),
-- rounded up to whole pieces.
CREATE OR REPLACE FUNCTION exact.fGetMfgLotStartCompQty(p_lot bigint) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT ceil(coalesce(d.ProcessQty, 0) / coalesce(nullif(d.MultValue, 0), 1))
  FROM OperationDetail d WHERE d.MfgLotID = p_lot ORDER BY d.OrderNum, d.ID LIMIT 1 $$;

-- exact.fActEndTime(operation): when the work booked on the operation ended: the latest end (else start) of its
-- time cards; for an operation nobody books work on (a waiting step), that of the operations before it in
-- its lot.
CREATE OR REPLACE FUNCTION exact.fActEndTime(p_oper bigint) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT coalesce(
    (SELECT max(coalesce(t.EndTime, t.StartTime)) FROM TimeCard t WHERE t.OperationDetailID = p_oper),
    (SELECT max(coalesce(t.EndTime, t.StartTime)) FROM OperationDetail d
       JOIN OperationDetail o ON o.MfgLotID = d.MfgLotID AND o.OrderNum < d.OrderNum
       JOIN TimeCard t ON t.OperationDetailID = o.ID
     WHERE d.ID = p_oper)) $$;

-- exact.fMfgLotMfgDate(lot): the lot's manufacturing date: when the last work booked on its operations ended;
-- without any, the date it already has.
CREATE OR REPLACE FUNCTION exact.fMfgLotMfgDate(p_lot bigint) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT max(exact.fActEndTime(d.ID)) FROM OperationDetail d WHERE d.MfgLotID = p_lot),
                  (SELECT m.MfgDate FROM MfgLot m WHERE m.MfgLotID = p_lot)) $$;

-- A lot status that ends it.
CREATE OR REPLACE FUNCTION exact.fIsMfgLotStatusClosed(p_status text) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$
  SELECT coalesce(p_status, '') IN ('Close', 'CloseUsr', 'InCompGo', 'InCompStop') $$;

-- exact.fCheckFirstOperIsActive(operation, lot): 1 when the first operation of the lot (the given one, or that
-- of the operation) can start: every lot it takes input from has ended: the lot whose output it takes
-- (PrevMfgLotID) and the lots of the orders feeding its orders (MfgOrderRelations ChildID of ParentID);
-- else 0.
CREATE OR REPLACE FUNCTION exact.fCheckFirstOperIsActive(p_oper bigint, p_lot bigint) RETURNS integer LANGUAGE sql STABLE AS $$
  WITH lot AS (SELECT coalesce(p_lot, (SELECT d.MfgLotID FROM OperationDetail d WHERE d.ID = p_oper)) AS MfgLotID),
  feeders AS (
    SELECT m.PrevMfgLotID AS MfgLotID FROM MfgLot m JOIN lot ON lot.MfgLotID = m.MfgLotID WHERE m.PrevMfgLotID IS NOT NULL
    UNION
    SELECT c.MfgLotID FROM lot JOIN MfgOrder2MfgLot ml ON ml.MfgLotID = lot.MfgLotID
      JOIN MfgOrderRelations r ON r.ParentID = ml.MfgOrderID JOIN MfgOrder2MfgLot c ON c.MfgOrderID = r.ChildID)
  SELECT CASE WHEN EXISTS (SELECT 1 FROM feeders f JOIN MfgLot m ON m.MfgLotID = f.MfgLotID
                           WHERE NOT exact.fIsMfgLotStatusClosed(m.LotStatus)) THEN 0 ELSE 1 END $$;

-- The operations next to an operation (the given lot and OrderNum stand for the operation's own when given):
-- exact.fGetPrevOperInLot: the operations with the highest OrderNum below it in its lot;
-- exact.fGetPrevOper: the same, and for the first operation of a lot the last operations of the lot whose
--   output it takes (PrevMfgLotID);
-- exact.fGetNextOper: the operations with the lowest OrderNum above it in its lot, and for the last operation
--   of a lot the first operations of the lots taking its output.
CREATE OR REPLACE FUNCTION exact.fGetPrevOperInLot(p_oper bigint, p_lot bigint, p_ordernum integer)
RETURNS TABLE (OperationDetailID integer, MfgLotID integer, LotNo citext, OrderNum integer, Status citext, OperationID integer, IsOptional boolean)
LANGUAGE sql STABLE AS $$
  WITH cur AS (SELECT coalesce(p_lot, d.MfgLotID) AS MfgLotID, coalesce(p_ordernum, d.OrderNum) AS OrderNum
               FROM (SELECT 1) x LEFT JOIN OperationDetail d ON d.ID = p_oper)
  SELECT d.ID, d.MfgLotID, m.LotNo, d.OrderNum, d.Status, d.OperationID, d.IsOptional
  FROM cur JOIN OperationDetail d ON d.MfgLotID = cur.MfgLotID LEFT JOIN MfgLot m ON m.MfgLotID = d.MfgLotID
  WHERE d.OrderNum = (SELECT max(o.OrderNum) FROM OperationDetail o WHERE o.MfgLotID = cur.MfgLotID AND o.OrderNum < cur.OrderNum)
  ORDER BY d.ID $$;

CREATE OR REPLACE FUNCTION exact.fGetPrevOper(p_oper bigint, p_lot bigint, p_ordernum integer)
RETURNS TABLE (OperationDetailID integer, MfgLotID integer, LotNo citext, OrderNum integer, Status citext, OperationID integer, IsOptional boolean)
LANGUAGE sql STABLE AS $$
  WITH inlot AS (SELECT * FROM exact.fGetPrevOperInLot(p_oper, p_lot, p_ordernum)),
  cur AS (SELECT coalesce(p_lot, d.MfgLotID) AS MfgLotID FROM (SELECT 1) x LEFT JOIN OperationDetail d ON d.ID = p_oper)
  SELECT * FROM inlot
  UNION ALL
  SELECT d.ID, d.MfgLotID, pm.LotNo, d.OrderNum, d.Status, d.OperationID, d.IsOptional
  FROM cur JOIN MfgLot m ON m.MfgLotID = cur.MfgLotID JOIN OperationDetail d ON d.MfgLotID = m.PrevMfgLotID
  LEFT JOIN MfgLot pm ON pm.MfgLotID = d.MfgLotID
  WHERE NOT EXISTS (SELECT 1 FROM inlot)
    AND d.OrderNum = (SELECT max(o.OrderNum) FROM OperationDetail o WHERE o.MfgLotID = m.PrevMfgLotID) $$;

CREATE OR REPLACE FUNCTION exact.fGetNextOper(p_oper bigint, p_lot bigint, p_ordernum integer)
RETURNS TABLE (OperationDetailID integer, MfgLotID integer, LotNo citext, OrderNum integer, Status citext, OperationID integer, IsOptional boolean)
LANGUAGE sql STABLE AS $$
  WITH cur AS (SELECT coalesce(p_lot, d.MfgLotID) AS MfgLotID, coalesce(p_ordernum, d.OrderNum) AS OrderNum
               FROM (SELECT 1) x LEFT JOIN OperationDetail d ON d.ID = p_oper),
  inlot AS (
    SELECT d.* FROM cur JOIN OperationDetail d ON d.MfgLotID = cur.MfgLotID
    WHERE d.OrderNum = (SELECT min(o.OrderNum) FROM OperationDetail o WHERE o.MfgLotID = cur.MfgLotID AND o.OrderNum > cur.OrderNum))
  SELECT d.ID, d.MfgLotID, m.LotNo, d.OrderNum, d.Status, d.OperationID, d.IsOptional
  FROM inlot d LEFT JOIN MfgLot m ON m.MfgLotID = d.MfgLotID
  UNION ALL
  SELECT d.ID, d.MfgLotID, n.LotNo, d.OrderNum, d.Status, d.OperationID, d.IsOptional
  FROM cur JOIN MfgLot n ON n.PrevMfgLotID = cur.MfgLotID JOIN OperationDetail d ON d.MfgLotID = n.MfgLotID
  WHERE NOT EXISTS (SELECT 1 FROM inlot)
    AND d.OrderNum = (SELECT min(o.OrderNum) FROM OperationDetail o WHERE o.MfgLotID = n.MfgLotID) $$;

-- exact.fGetInvOperMfgLot(department stock operation): the manufacturing lot that made the stock: the row's own
-- MfgLotID; for an output (Manufac) the lot of its operation; else that of the stock it was drawn from
-- (SourceOperID), of the sending row of a receipt (DeptRecv, Reprocess: SourceID), or of its warehouse lot.
CREATE OR REPLACE FUNCTION exact.fGetInvOperMfgLot(p_id bigint) RETURNS integer LANGUAGE sql STABLE AS $$
  WITH RECURSIVE chain(ID, Found, Depth) AS (
    SELECT i.ID, NULL::integer, 0 FROM InventoryOperations i WHERE i.ID = p_id
    UNION ALL
    SELECT n.Next, n.Found, c.Depth + 1
    FROM chain c JOIN InventoryOperations i ON i.ID = c.ID
    CROSS JOIN LATERAL (SELECT coalesce(i.MfgLotID,
                                        CASE WHEN i.OperationCode = 'Manufac' THEN (SELECT d.MfgLotID FROM OperationDetail d WHERE d.ID = i.OperationDetailID) END,
                                        (SELECT l.MfgLotID FROM LotMaster l WHERE l.LotMasterID = i.LotMasterID)) AS Found,
                               coalesce(i.SourceOperID, CASE WHEN i.OperationCode IN ('DeptRecv', 'Reprocess') THEN i.SourceID END) AS Next) n
    WHERE c.Found IS NULL AND c.ID IS NOT NULL AND c.Depth < 50)
  SELECT Found FROM chain WHERE Found IS NOT NULL ORDER BY Depth LIMIT 1 $$;

-- exact.fMfgLotCorresp(lot, stock's lot, mode): 1 when the stock was made for the lot, else 0 (callers draw
-- such stock first): for an assembly (mode 'A') stock made by a lot of an order feeding one of the lot's
-- orders (MfgOrderRelations); otherwise stock made by the lot whose output the lot takes (PrevMfgLotID) or by
-- an earlier run of the lot's order.
CREATE OR REPLACE FUNCTION exact.fMfgLotCorresp(p_lot bigint, p_stocklot bigint, p_mode text) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN p_lot IS NULL OR p_stocklot IS NULL THEN 0
    WHEN p_mode = 'A' THEN
      CASE WHEN EXISTS (SELECT 1 FROM MfgOrder2MfgLot ml JOIN MfgOrderRelations r ON r.ParentID = ml.MfgOrderID
                        JOIN MfgOrder2MfgLot c ON c.MfgOrderID = r.ChildID
                        WHERE ml.MfgLotID = p_lot AND c.MfgLotID = p_stocklot) THEN 1 ELSE 0 END
    ELSE
      CASE WHEN EXISTS (SELECT 1 FROM MfgLot m WHERE m.MfgLotID = p_lot AND m.PrevMfgLotID = p_stocklot)
             OR EXISTS (SELECT 1 FROM MfgOrder2MfgLot a JOIN MfgOrder2MfgLot b ON b.MfgOrderID = a.MfgOrderID
                        WHERE a.MfgLotID = p_lot AND b.MfgLotID = p_stocklot AND b.RunNo < a.RunNo) THEN 1 ELSE 0 END
  END $$;

-- exact.fGetMfgLotCustomerType(lot): the CustomerType of the customer whose sales order the lot's (first) order
-- makes.
CREATE OR REPLACE FUNCTION exact.fGetMfgLotCustomerType(p_lot bigint) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT p.CustomerType FROM vMfgLotCustomers c JOIN Partners p ON p.PartnersID = c.PartnersID
  WHERE c.MfgLotID = p_lot AND p.CustomerType IS NOT NULL ORDER BY c.MfgOrderID, c.SalesOrderReleaseID LIMIT 1 $$;

-- exact.fGetOperPartner(operation detail): the customer (PartnersID) of the sales order that the operation's lot
-- is made for (its first order's first release, as exact.fGetMfgLotCustomerType takes it).
CREATE OR REPLACE FUNCTION exact.fGetOperPartner(p_od bigint) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT c.PartnersID FROM OperationDetail od JOIN vMfgLotCustomers c ON c.MfgLotID = od.MfgLotID
  WHERE od.ID = p_od AND c.PartnersID IS NOT NULL ORDER BY c.MfgOrderID, c.SalesOrderReleaseID LIMIT 1 $$;

-- exact.fGetAvailableQty(entity, entity type): the stock on hand (exact.fGetQtyOnHand) less what is reserved
-- of it (ProductAllocations; a material is 'Matl' or 'Mats').
CREATE OR REPLACE FUNCTION exact.fGetAvailableQty(p_id text, p_type text) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce(exact.fGetQtyOnHand(p_id, p_type), 0)
       - coalesce((SELECT sum(a.Qty) FROM ProductAllocations a
                   WHERE a.EntityID = p_id
                     AND (coalesce(a.EntityType, p_type) = p_type
                          OR (a.EntityType IN ('Matl', 'Mats') AND p_type IN ('Matl', 'Mats')))), 0) $$;

-- exact.fGetMaterialConsum(operation, material): what of the material the operation has used (its ManufacUsed and
-- ManufacComp department stock operations, less what went back through them).
CREATE OR REPLACE FUNCTION exact.fGetMaterialConsum(p_oper bigint, p_id text) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(-SignQty), 0) FROM InventoryOperations
  WHERE OperationDetailID = p_oper AND EntityID = p_id AND OperationCode IN ('ManufacUsed', 'ManufacComp') $$;

-- exact.fMfgLotSOStr(lot): the sales order releases the lot's orders make, comma-separated ('' when none).
CREATE OR REPLACE FUNCTION exact.fMfgLotSOStr(p_lot bigint) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT coalesce(string_agg(DISTINCT r.SalesOrderReleaseID, ', ' ORDER BY r.SalesOrderReleaseID), '')::citext
  FROM MfgOrder2MfgLot l JOIN MfgOrder2Release r ON r.MfgOrderID = l.MfgOrderID WHERE l.MfgLotID = p_lot $$;

-- The set-up of an operation is checked by a first-piece inspection made for the set-up's time card:
-- exact.fSetupStatus(operation detail): the status letter of its latest first-piece inspection (N when made, waiting
-- for QC; A approved; R rejected; NULL: none yet); exact.fOperRunning(operation detail): 1 while a time card of the
-- operation other than a set-up's is open (started, not ended), else 0.
CREATE OR REPLACE FUNCTION exact.fSetupStatus(p_od bigint) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT Status FROM FirstPieceInspectionHeader WHERE OperationDetailID = p_od ORDER BY ID DESC LIMIT 1 $$;
CREATE OR REPLACE FUNCTION exact.fOperRunning(p_od bigint) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN EXISTS (SELECT 1 FROM TimeCard t WHERE t.OperationDetailID = p_od AND t.StartTime IS NOT NULL
                             AND t.EndTime IS NULL
                             AND NOT EXISTS (SELECT 1 FROM FirstPieceInspectionHeader h WHERE h.TimeCardID = t.ID))
              THEN 1 ELSE 0 END $$;
