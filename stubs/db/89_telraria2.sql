-- Stand-in for the ERP database: the routines and columns TelrariaCommon's month-end, fixed-asset, report and
-- master-data jobs (issue 12, survey G4 J22-J42) read beyond the other schema files, in the mergeable form.

-- exact.fCurrencyRate(from, to, date): what one unit of the currency `from` is worth in `to` on the date,
-- through the rates in BGN (CurrencyRates, the rate last set on or before the date; BGN itself is 1).
CREATE OR REPLACE FUNCTION exact.fCurrencyRate(p_from text, p_to text, p_date timestamp) RETURNS numeric
LANGUAGE sql STABLE AS $$
  SELECT (CASE WHEN upper(p_from) = 'BGN' THEN 1 ELSE exact.fGetCurencyRate(p_from, p_date) END)
       / nullif(CASE WHEN upper(p_to) = 'BGN' THEN 1 ELSE exact.fGetCurencyRate(p_to, p_date) END, 0) $$;

-- vEntities with each entity's stock account (EntityAccKey: a component's own key, else its folder's
-- Materials, Production or Stock key, as GetEntityMaterialKey2 looks them up) and IsLion (components only).
CREATE OR REPLACE VIEW vEntities AS
  SELECT v.ID, v.EntityType, v.Description, v.UnitCode,
         coalesce(v.OwnKey, exact.fGetEntityAccKey(v.EntityType, v.ID, 'Materials', NULL),
                  exact.fGetEntityAccKey(v.EntityType, v.ID, 'Production', NULL),
                  exact.fGetEntityAccKey(v.EntityType, v.ID, 'Stock', NULL)) AS EntityAccKey,
         v.IsLion
  FROM (SELECT ID, 'Comp'::citext AS EntityType, Description, UnitCode, EntityAccKey AS OwnKey, IsLion FROM Component
        UNION ALL SELECT MaterialCode, 'Mats'::citext, Description, UnitCode, NULL, NULL FROM Materials
        UNION ALL SELECT InstrumentID, 'Inst'::citext, Description, NULL::citext, NULL, NULL FROM Instruments
        UNION ALL SELECT ID, 'MInst'::citext, Description, NULL::citext, NULL, NULL FROM MeasurementInstruments) v;
