-- Stand-in for the ERP's users' database (schema appmgr): the menu (APPMGR: one row per module, FUNCTION '0',
-- and per item of a module, ITEMTYPE VIEW, PROGRAM or REPORT; VIEWNAME, DATA1 and SVIEW1 say what a view item
-- opens), the users and their groups, which menu items and modules each may use, and the host's preferences.
CREATE TABLE appmgr.APPMGR (COUNTER integer PRIMARY KEY, MODULE citext, "function" citext, MENU citext, ITEMTYPE citext,
  VIEWNAME citext, DATA1 citext, SVIEW1 citext);
CREATE TABLE appmgr.tblUsers (UserUCode integer PRIMARY KEY, UserName citext, GroupUCode integer, EmployeeID integer);
CREATE TABLE appmgr.tblUsers2Menus (UserUCode integer, COUNTER integer, MenuAllowed citext, PRIMARY KEY (UserUCode, COUNTER));
CREATE TABLE appmgr.tblGroups2Menus (GroupUCode integer, COUNTER integer, MenuAllowed citext, PRIMARY KEY (GroupUCode, COUNTER));
CREATE TABLE appmgr.tblUsers2Modules (UserUCode integer, COUNTER integer, Rights citext, PRIMARY KEY (UserUCode, COUNTER));
CREATE TABLE appmgr.tblGroups2Modules (GroupUCode integer, COUNTER integer, Rights citext, PRIMARY KEY (GroupUCode, COUNTER));
CREATE TABLE appmgr.tblPreferences (Name citext PRIMARY KEY, Value citext);
