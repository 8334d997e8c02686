-- Stand-in for the ERP's named checks of its sheet import (RKbaseControlLib.ColumnDefinition.Validation):
-- the check "Name" or "Name;argument" finds a row with Sql, given @PARAM0 the value and @PARAM1 the argument.
CREATE TABLE ImportValidations (Name citext PRIMARY KEY, Sql text NOT NULL);
INSERT INTO ImportValidations VALUES ('ComponentExists', 'SELECT 1 FROM Component WHERE ID=@PARAM0');
-- A component of the price list @PARAM1 (a row of PriceList2Component not deleted).
INSERT INTO ImportValidations VALUES ('PriceListPartnerComponentID',
  'SELECT 1 FROM PriceList2Component WHERE PriceListID=CAST(@PARAM1 AS integer) AND ComponentID=@PARAM0 AND COALESCE(IsDeleted, 0)=0');
-- A component of the partner @PARAM1: in one of the partner's own price lists (PriceListHeader.PartnersID).
INSERT INTO ImportValidations VALUES ('PartnerEntity',
  'SELECT 1 FROM PriceList2Component p JOIN PriceListHeader h ON h.ID=p.PriceListID WHERE h.PartnersID=CAST(@PARAM1 AS integer) AND p.ComponentID=@PARAM0 AND COALESCE(p.IsDeleted, 0)=0');
