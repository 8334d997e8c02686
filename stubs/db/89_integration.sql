-- Stand-in for the ERP database routines the integration, Renlalor and route jobs call.

-- The quantity a warehouse lot held at the end of a day: the sum of its warehouse operations up to that day
-- (RenlalorCommon.GetContainerInventory draws a container's materials from what each lot held on its
-- manufacturing date).
CREATE OR REPLACE FUNCTION exact.fGetLotQtyToDate(p_lot bigint, p_date timestamp) RETURNS numeric LANGUAGE sql STABLE AS $$
  SELECT coalesce(sum(SignQty), 0) FROM WarehouseOperations
  WHERE LotMasterID = p_lot AND (p_date IS NULL OR Date < p_date::date + 1) $$;
