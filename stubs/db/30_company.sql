-- The ERP's companies and their accounting set-up (CompanyAccInfo).
CREATE TABLE Company (
  CompanyID integer PRIMARY KEY,
  CompanyName citext, City citext, Address citext, Zip citext, EIK citext, EIK_DDS citext,
  SalesVATAccKey citext, PurchaseVATAccKey citext, CAPurchaseVatAccKey citext, RCtVOPAccKey citext, RDtVOPAccKey citext,
  CustomAccKey citext, ImportVATAccKey citext, MOSAccKey citext, ExpDistribAccKey citext, ScrapDistribAccKey citext,
  ExpAdminAccKey citext, ExpSalesAccKey citext, RateIncomeAccKey citext, RateExpenseAccKey citext, ReEvalIncomeAccKey citext,
  PayableAccKey citext, ReceivableAccKey citext, DiscountTakenAccKey citext, DiscountGivenAccKey citext,
  ClosedPeriod timestamp, ClosedPeriodDim timestamp
);
