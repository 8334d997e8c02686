-- Stand-in for the ERP's named checks of its sheet import (RKbaseControlLib.ColumnDefinition.Validation):
-- the check "Name" or "Name;argument" finds a row with Sql, given @PARAM0 the value and @PARAM1 the argument.
CREATE TABLE ImportValidations (Name citext PRIMARY KEY, Sql text NOT NULL);
INSERT INTO ImportValidations VALUES ('ComponentExists', 'SELECT 1 FROM Component WHERE ID=@PARAM0');
