-- TelrariaCommon's jobs (tests/TelrariaTests.PaymentsAndMonthEnd.vb, .PayrollAndPayments.vb): the tables, columns and functions their month-end,
-- payment, import and report jobs read beyond the other schema files, in the mergeable form.

-- Period-closing patterns (MonthClose).
ALTER TABLE AccOperPatternMain ADD COLUMN IF NOT EXISTS DbCr citext, ADD COLUMN IF NOT EXISTS AccountKey citext,
  ADD COLUMN IF NOT EXISTS RecurreFrom timestamp, ADD COLUMN IF NOT EXISTS RecurrenceSum numeric,
  ADD COLUMN IF NOT EXISTS RecurrenceAmt numeric;
ALTER TABLE AccOperPatternCorresp ADD COLUMN IF NOT EXISTS AmountType citext, ADD COLUMN IF NOT EXISTS DbCr citext;

-- Entity-group details: the attribute value a group asks for, and how the class condition joins the others.
ALTER TABLE exact.EntityGroupDetail ADD COLUMN IF NOT EXISTS AttrValue citext;
ALTER TABLE exact.EntityGroup ADD COLUMN IF NOT EXISTS ClassIDOperation citext;

-- Payroll import (ImportTERES, ImportPOLICONT): the pay codes and the account patterns of each department.
ALTER TABLE ImportTERESCodes ADD COLUMN IF NOT EXISTS NRCode citext, ADD COLUMN IF NOT EXISTS DepartmentID integer,
  ADD COLUMN IF NOT EXISTS PersonalColumnNo integer, ADD COLUMN IF NOT EXISTS ExpAccountGroup integer,
  ADD COLUMN IF NOT EXISTS FinAccountGroup integer, ADD COLUMN IF NOT EXISTS AccAccountGroup integer,
  ADD COLUMN IF NOT EXISTS AccPersAccountGroup integer;
ALTER TABLE ImportTERESPattern ADD COLUMN IF NOT EXISTS IndexHFM integer, ADD COLUMN IF NOT EXISTS DimSelector1 citext,
  ADD COLUMN IF NOT EXISTS DimSelector2 citext, ADD COLUMN IF NOT EXISTS AccountType citext,
  ADD COLUMN IF NOT EXISTS AccountGroupNo integer, ADD COLUMN IF NOT EXISTS AccountKey citext,
  ADD COLUMN IF NOT EXISTS DimensionCode citext;
ALTER TABLE Departments ADD COLUMN IF NOT EXISTS ExternalID citext;
