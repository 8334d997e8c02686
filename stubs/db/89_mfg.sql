-- Stand-in for the ERP database (SQL Server, schema exact): the manufacturing functions the shared core's jobs
-- J11-J17 call (reservations, order, lot and operation posting, container posting, department stock, lot
-- planning, material requirements), computed from the stand-in tables.

-- exact.fMfgLotNeededQuality(lot): the quality the lot's input stock must not exceed (stock of a higher
-- Quality is kept for those who need it): the highest of the lot's own Quality, the NeededQuality of the
-- customers whose sales order releases its orders make, and the quality needed by the lots taking its output
-- (PrevMfgLotID). 0 when nothing asks for a quality.
CREATE OR REPLACE FUNCTION exact.fMfgLotNeededQuality(p_lot bigint) RETURNS integer LANGUAGE sql STABLE AS $$
  WITH RECURSIVE lots(MfgLotID, Depth) AS (
    SELECT p_lot, 0
    UNION
    SELECT n.MfgLotID, l.Depth + 1 FROM lots l JOIN MfgLot n ON n.PrevMfgLotID = l.MfgLotID WHERE l.Depth < 50)
  SELECT coalesce(max(q), 0)::integer FROM (
    SELECT m.Quality AS q FROM MfgLot m JOIN lots l ON l.MfgLotID = m.MfgLotID
    UNION ALL
    SELECT p.NeededQuality FROM lots l
      JOIN MfgOrder2MfgLot ml ON ml.MfgLotID = l.MfgLotID
      JOIN MfgOrder2Release mr ON mr.MfgOrderID = ml.MfgOrderID
      JOIN SalesOrderRelease r ON r.SalesOrderReleaseID = mr.SalesOrderReleaseID
      JOIN SalesOrderDetail d ON d.SalesOrderDetailID = r.SalesOrderDetailID
      JOIN SalesOrderHeader h ON h.SalesOrderHeaderID = d.SalesOrderHeaderID
      JOIN Partners p ON p.PartnersID = h.PartnersID) x $$;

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
