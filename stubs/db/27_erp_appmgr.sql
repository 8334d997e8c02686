-- Stand-in for the ERP's users database (on SQL Server a database of its own, here the schema appmgr): menus,
-- modules, users and their groups' rights, preferences. Mergeable form, as in 20_..26_erp_*.sql.
CREATE TABLE IF NOT EXISTS appmgr.APPMGR (COUNTER integer PRIMARY KEY);
ALTER TABLE appmgr.APPMGR
  ADD COLUMN IF NOT EXISTS MODULE citext,
  ADD COLUMN IF NOT EXISTS "function" citext,
  ADD COLUMN IF NOT EXISTS VIEWNAME citext,
  ADD COLUMN IF NOT EXISTS DATA1 citext,
  ADD COLUMN IF NOT EXISTS SVIEW1 citext;

CREATE TABLE IF NOT EXISTS appmgr.tblUsers (UserUCode integer PRIMARY KEY);
ALTER TABLE appmgr.tblUsers
  ADD COLUMN IF NOT EXISTS UserName citext,
  ADD COLUMN IF NOT EXISTS GroupUCode integer,
  ADD COLUMN IF NOT EXISTS EmployeeID integer;

CREATE TABLE IF NOT EXISTS appmgr.tblUsers2Menus (UserUCode integer NOT NULL, COUNTER integer NOT NULL, PRIMARY KEY (UserUCode, COUNTER));
ALTER TABLE appmgr.tblUsers2Menus ADD COLUMN IF NOT EXISTS MenuAllowed integer;

CREATE TABLE IF NOT EXISTS appmgr.tblGroups2Menus (GroupUCode integer NOT NULL, COUNTER integer NOT NULL, PRIMARY KEY (GroupUCode, COUNTER));
ALTER TABLE appmgr.tblGroups2Menus ADD COLUMN IF NOT EXISTS MenuAllowed integer;

CREATE TABLE IF NOT EXISTS appmgr.tblUsers2Modules (UserUCode integer NOT NULL, COUNTER integer NOT NULL, PRIMARY KEY (UserUCode, COUNTER));
ALTER TABLE appmgr.tblUsers2Modules ADD COLUMN IF NOT EXISTS Rights citext;

CREATE TABLE IF NOT EXISTS appmgr.tblGroups2Modules (GroupUCode integer NOT NULL, COUNTER integer NOT NULL, PRIMARY KEY (GroupUCode, COUNTER));
ALTER TABLE appmgr.tblGroups2Modules ADD COLUMN IF NOT EXISTS Rights citext;

CREATE TABLE IF NOT EXISTS appmgr.tblPreferences (Name citext PRIMARY KEY);
ALTER TABLE appmgr.tblPreferences ADD COLUMN IF NOT EXISTS Value citext;
