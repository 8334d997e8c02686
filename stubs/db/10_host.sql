-- Stand-in for the ERP's own tables that its libraries read: company settings, table counters, the forms'
-- table layouts (RKbaseDSManager) and the users' roles.
CREATE TABLE Settings (Name citext PRIMARY KEY, Value citext);
CREATE TABLE TableCounters (TableName citext PRIMARY KEY, Counter integer NOT NULL);
CREATE TABLE FormTables (Module citext, Form citext, Ord integer, TableName citext, SelectSql text, KeyField citext, CounterField citext, ParentTable citext, ParentKey citext, PRIMARY KEY (Module, Form, Ord));
CREATE TABLE appmgr.tblUserRoles (EmployeeID integer, RoleName citext, PRIMARY KEY (EmployeeID, RoleName));
CREATE TABLE HostStrings (Name citext PRIMARY KEY, Value citext);
INSERT INTO HostStrings VALUES
 ('strPart', 'Part'), ('strAssembly', 'Assembly'), ('strGroup', 'Group'), ('strPackage', 'Package'),
 ('strClassParts', 'Class of parts'), ('strFolderParts', 'Folder of parts'), ('strAsmDef', 'Assembly definition'),
 ('strPartDef', 'Part definition'), ('strPriceGroup', 'Price group'), ('strMaterial', 'Material'), ('strService', 'Service'),
 ('strInstrument', 'Instrument'), ('strMeasurementInstrument', 'Measurement instrument'), ('str3DPart', '3D part'),
 ('str3DSB', '3D assembly'), ('strCompStatusArch', 'Archived'), ('strCompStatusDev', 'In development'),
 ('strCompStatusProd', 'In production'), ('strCompStatusRet', 'Retired'), ('strDraft', 'Draft'), ('strPatent', 'Patent'),
 ('strPlan', 'Plan'), ('strStandart', 'Standard');
