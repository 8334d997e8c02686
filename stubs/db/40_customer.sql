-- The ERP's general ledger and the few catalogue tables the customer classes' own code reads
-- (AccountDAL, CompFuncs.FormulaToSQL, DravovexCommon.UpdateWarehouseRequestWeights): only the
-- columns used. Balances sum GLYearEntity (opening balances at a date) and the journal lines after it.

-- Journal orders and their lines (JournalHeader/JournalDetail); deleting an order deletes its lines.
CREATE TABLE IF NOT EXISTS GLJournalHeader (
  ID serial PRIMARY KEY,
  OrderNum integer,
  Date timestamp,
  ReferenceID citext,
  JournalCode citext,
  Description citext,
  Reference citext,
  Rejected integer,
  CompanyCode integer,
  CreatedOn timestamp, CreatedBy integer,
  ModifiedOn timestamp, ModifiedBy integer
);
CREATE TABLE IF NOT EXISTS GLJournalDetail (
  ID serial PRIMARY KEY,
  GLJournalHeaderID integer REFERENCES GLJournalHeader(ID) ON DELETE CASCADE,
  SortOrder integer,
  AccountKey citext,
  EntityID citext,
  Notes citext,
  ExpenseCenterID integer,
  DebitAmount numeric, DebitQty numeric,
  CreditAmount numeric, CreditQty numeric,
  FinishAccKey citext,
  FinishGLJournalHeaderID integer
);
CREATE INDEX IF NOT EXISTS GLJournalDetail_Header ON GLJournalDetail (GLJournalHeaderID);
CREATE INDEX IF NOT EXISTS GLJournalDetail_Account ON GLJournalDetail (AccountKey);
-- The dimensions (attributes) of a journal line.
CREATE TABLE IF NOT EXISTS GLJournalDetailAttr (
  ID serial PRIMARY KEY,
  GLJournalDetailID integer REFERENCES GLJournalDetail(ID) ON DELETE CASCADE,
  AttrID citext,
  Value citext,
  AttrValueSetID integer,
  Weight numeric
);
-- Opening balances at a date: per account and entity (AttrKey NULL), or per dimension key
-- ("AD_ENTITY,X|AD_UNIT,MAN").
CREATE TABLE IF NOT EXISTS GLYearEntity (
  ID serial PRIMARY KEY,
  Date timestamp,
  AccountKey citext,
  EntityID citext,
  AmountBal numeric,
  QtyBal numeric,
  AttrKey citext,
  CompanyID integer
);
-- The chart of accounts per year and company; Property1 holds the HFM code.
CREATE TABLE IF NOT EXISTS AccountMaster (
  AccountKey citext,
  Year integer,
  CompanyCode integer,
  AccountDescription citext,
  AccountType citext,
  Currency citext,
  UnitCode citext,
  Property1 citext
);
CREATE TABLE IF NOT EXISTS EmployeeMaster (
  EmployeeNo integer PRIMARY KEY,
  EmployeeName citext
);

-- Component attributes (read as exact.ComponentAttr and as ComponentAttr), the texts of attribute
-- values and the formula constants.
CREATE TABLE IF NOT EXISTS exact.ComponentAttr ();
ALTER TABLE exact.ComponentAttr ADD COLUMN IF NOT EXISTS ComponentID citext, ADD COLUMN IF NOT EXISTS AttrID citext,
  ADD COLUMN IF NOT EXISTS Value citext, ADD COLUMN IF NOT EXISTS AttrValueSetID integer;
CREATE TABLE IF NOT EXISTS exact.AttrValueSetValues ();
ALTER TABLE exact.AttrValueSetValues ADD COLUMN IF NOT EXISTS AttrValueSetID integer, ADD COLUMN IF NOT EXISTS Value citext,
  ADD COLUMN IF NOT EXISTS Description citext, ADD COLUMN IF NOT EXISTS DescriptionEng citext;
CREATE TABLE IF NOT EXISTS exact.FormulaConst ();
ALTER TABLE exact.FormulaConst ADD COLUMN IF NOT EXISTS Name citext, ADD COLUMN IF NOT EXISTS Type integer,
  ADD COLUMN IF NOT EXISTS Value citext;
