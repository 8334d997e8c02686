-- The ERP's companies and their accounting set-up (CompanyAccInfo, the Intrastat and bank files, the postings).
CREATE TABLE IF NOT EXISTS Company (CompanyID integer PRIMARY KEY);
ALTER TABLE Company
  ADD COLUMN IF NOT EXISTS CompanyName citext, ADD COLUMN IF NOT EXISTS City citext, ADD COLUMN IF NOT EXISTS Address citext,
  ADD COLUMN IF NOT EXISTS Zip citext, ADD COLUMN IF NOT EXISTS EIK citext, ADD COLUMN IF NOT EXISTS EIK_DDS citext,
  ADD COLUMN IF NOT EXISTS Manager citext, ADD COLUMN IF NOT EXISTS Phone1 citext, ADD COLUMN IF NOT EXISTS Phone2 citext,
  ADD COLUMN IF NOT EXISTS ContactPerson citext, ADD COLUMN IF NOT EXISTS Email citext, ADD COLUMN IF NOT EXISTS FiscalStartMonth integer,
  ADD COLUMN IF NOT EXISTS SalesVATAccKey citext, ADD COLUMN IF NOT EXISTS PurchaseVATAccKey citext, ADD COLUMN IF NOT EXISTS CAPurchaseVatAccKey citext,
  ADD COLUMN IF NOT EXISTS RCtVOPAccKey citext, ADD COLUMN IF NOT EXISTS RDtVOPAccKey citext, ADD COLUMN IF NOT EXISTS CustomAccKey citext,
  ADD COLUMN IF NOT EXISTS ImportVATAccKey citext, ADD COLUMN IF NOT EXISTS MOSAccKey citext, ADD COLUMN IF NOT EXISTS ExpDistribAccKey citext,
  ADD COLUMN IF NOT EXISTS ScrapDistribAccKey citext, ADD COLUMN IF NOT EXISTS ExpAdminAccKey citext, ADD COLUMN IF NOT EXISTS ExpSalesAccKey citext,
  ADD COLUMN IF NOT EXISTS RateIncomeAccKey citext, ADD COLUMN IF NOT EXISTS RateExpenseAccKey citext, ADD COLUMN IF NOT EXISTS ReEvalIncomeAccKey citext,
  ADD COLUMN IF NOT EXISTS PayableAccKey citext, ADD COLUMN IF NOT EXISTS ReceivableAccKey citext, ADD COLUMN IF NOT EXISTS DiscountTakenAccKey citext,
  ADD COLUMN IF NOT EXISTS DiscountGivenAccKey citext, ADD COLUMN IF NOT EXISTS AdjustmentGivenAccKey citext,
  ADD COLUMN IF NOT EXISTS AdvancePaymentReceivedAccKey citext,
  ADD COLUMN IF NOT EXISTS ClosedPeriod timestamp, ADD COLUMN IF NOT EXISTS ClosedPeriodDim timestamp;
