-- Stand-in for the ERP's own tables that its libraries read: company settings, table counters, the forms'
-- table layouts (RKbaseDSManager) and the users' roles.
CREATE TABLE Settings (Name citext PRIMARY KEY, Value citext);
CREATE TABLE TableCounters (TableName citext PRIMARY KEY, Counter integer NOT NULL);
CREATE TABLE FormTables (Module citext, Form citext, Ord integer, TableName citext, SelectSql text, PRIMARY KEY (Module, Form, Ord));
CREATE TABLE appmgr.tblUserRoles (EmployeeID integer, RoleName citext, PRIMARY KEY (EmployeeID, RoleName));
