-- Stand-in for the ERP database (SQL Server, default schema exact): purchasing: supplier invoices and payments, purchase orders and requests, receipts, the posting log TRANSACT, bank accounts.
-- Only the columns the project's SQL uses. Written so that files naming the same table combine:
-- CREATE TABLE IF NOT EXISTS with the key, then ADD COLUMN IF NOT EXISTS for the rest.

CREATE TABLE IF NOT EXISTS AddExpSupplInv ();
ALTER TABLE AddExpSupplInv
  ADD COLUMN IF NOT EXISTS AddExpInvoiceID integer,
  ADD COLUMN IF NOT EXISTS Amount numeric,
  ADD COLUMN IF NOT EXISTS MainInvoiceID integer;

CREATE TABLE IF NOT EXISTS BankAccounts ();
ALTER TABLE BankAccounts
  ADD COLUMN IF NOT EXISTS BankAccountID integer,
  ADD COLUMN IF NOT EXISTS BIC citext,
  ADD COLUMN IF NOT EXISTS IBAN citext,
  ADD COLUMN IF NOT EXISTS CompanyID integer,
  ADD COLUMN IF NOT EXISTS Currency citext,
  ADD COLUMN IF NOT EXISTS BankName citext,
  ADD COLUMN IF NOT EXISTS Inactive integer,
  ADD COLUMN IF NOT EXISTS AccountKey citext;

CREATE TABLE IF NOT EXISTS PODetail (PODetailID integer PRIMARY KEY);
ALTER TABLE PODetail
  ADD COLUMN IF NOT EXISTS POHeaderID integer,
  ADD COLUMN IF NOT EXISTS Status citext;

CREATE TABLE IF NOT EXISTS POHeader (POHeaderID integer PRIMARY KEY);
ALTER TABLE POHeader
  ADD COLUMN IF NOT EXISTS Status citext;

CREATE TABLE IF NOT EXISTS PORelease (POReleaseID integer PRIMARY KEY);
ALTER TABLE PORelease
  ADD COLUMN IF NOT EXISTS PODetailID integer;

CREATE TABLE IF NOT EXISTS PORequestDetail (PORequestDetailID integer PRIMARY KEY);
ALTER TABLE PORequestDetail
  ADD COLUMN IF NOT EXISTS PORequestMasterID integer,
  ADD COLUMN IF NOT EXISTS EntityType citext,
  ADD COLUMN IF NOT EXISTS EntityID citext,
  ADD COLUMN IF NOT EXISTS EntityCode citext,
  ADD COLUMN IF NOT EXISTS EntityDescription citext,
  ADD COLUMN IF NOT EXISTS Qty numeric,
  ADD COLUMN IF NOT EXISTS Notes citext,
  ADD COLUMN IF NOT EXISTS Status citext,
  ADD COLUMN IF NOT EXISTS ReceivedQty numeric;

CREATE TABLE IF NOT EXISTS PORequestMaster (PORequestMasterID integer PRIMARY KEY);
ALTER TABLE PORequestMaster
  ADD COLUMN IF NOT EXISTS Date timestamp,
  ADD COLUMN IF NOT EXISTS Notes citext,
  ADD COLUMN IF NOT EXISTS ApprovedOn timestamp,
  ADD COLUMN IF NOT EXISTS CreatedBy integer,
  ADD COLUMN IF NOT EXISTS ApprovedBy integer,
  ADD COLUMN IF NOT EXISTS Department integer,
  ADD COLUMN IF NOT EXISTS FromPlannedPO integer;

CREATE TABLE IF NOT EXISTS PositionToDepartments (PositionID integer PRIMARY KEY);
ALTER TABLE PositionToDepartments
  ADD COLUMN IF NOT EXISTS DepartmentID integer,
  ADD COLUMN IF NOT EXISTS QualificationID integer,
  ADD COLUMN IF NOT EXISTS PositionName citext;

CREATE TABLE IF NOT EXISTS Receipt (ReceiptID integer PRIMARY KEY);
ALTER TABLE Receipt
  ADD COLUMN IF NOT EXISTS POHeaderID integer,
  ADD COLUMN IF NOT EXISTS CreateLot integer,
  ADD COLUMN IF NOT EXISTS Date timestamp,
  ADD COLUMN IF NOT EXISTS ReceivedOn timestamp,
  ADD COLUMN IF NOT EXISTS ApprovedBy integer,
  ADD COLUMN IF NOT EXISTS ApprovedOn timestamp,
  ADD COLUMN IF NOT EXISTS Status citext,
  ADD COLUMN IF NOT EXISTS CreatedBy integer,
  ADD COLUMN IF NOT EXISTS CreatedOn timestamp,
  ADD COLUMN IF NOT EXISTS LastEditBy integer,
  ADD COLUMN IF NOT EXISTS LastEditOn timestamp,
  ADD COLUMN IF NOT EXISTS CashSalesID integer,
  ADD COLUMN IF NOT EXISTS SupplierInvoiceID integer,
  ADD COLUMN IF NOT EXISTS ReceiptType citext;

CREATE TABLE IF NOT EXISTS ReceiptToRelease (ReceiptToReleaseID integer PRIMARY KEY);
ALTER TABLE ReceiptToRelease
  ADD COLUMN IF NOT EXISTS ReceiptID integer,
  ADD COLUMN IF NOT EXISTS GroupedComponentQtyID integer,
  ADD COLUMN IF NOT EXISTS LotMasterID integer,
  ADD COLUMN IF NOT EXISTS LotIdentifier citext,
  ADD COLUMN IF NOT EXISTS Rejected integer,
  ADD COLUMN IF NOT EXISTS EntityToSupplierID integer,
  ADD COLUMN IF NOT EXISTS Qty numeric,
  ADD COLUMN IF NOT EXISTS SupplierInvoiceDetailID integer,
  ADD COLUMN IF NOT EXISTS OperationDetailID integer,
  ADD COLUMN IF NOT EXISTS RecProtocolSupplierID integer;

CREATE TABLE IF NOT EXISTS SupplierInvoiceDetail (SupplierInvoiceDetailID integer PRIMARY KEY);
ALTER TABLE SupplierInvoiceDetail
  ADD COLUMN IF NOT EXISTS SupplierInvoiceID integer,
  ADD COLUMN IF NOT EXISTS Status citext,
  ADD COLUMN IF NOT EXISTS DirectRecvAmt numeric,
  ADD COLUMN IF NOT EXISTS UnitPrice numeric,
  ADD COLUMN IF NOT EXISTS Qty numeric,
  ADD COLUMN IF NOT EXISTS EntityType citext,
  ADD COLUMN IF NOT EXISTS IsTransport integer,
  ADD COLUMN IF NOT EXISTS EntityID citext,
  ADD COLUMN IF NOT EXISTS EntityDescription citext;

CREATE TABLE IF NOT EXISTS SupplierInvoiceMaster (SupplierInvoiceID integer PRIMARY KEY);
ALTER TABLE SupplierInvoiceMaster
  ADD COLUMN IF NOT EXISTS ReceivedStatus citext,
  ADD COLUMN IF NOT EXISTS PaymentStatus citext,
  ADD COLUMN IF NOT EXISTS InvoiceType citext,
  ADD COLUMN IF NOT EXISTS InvAmtPlusDisc numeric,
  ADD COLUMN IF NOT EXISTS DirectPaidAmt numeric,
  ADD COLUMN IF NOT EXISTS AccStatus citext,
  ADD COLUMN IF NOT EXISTS SupplierInvoiceNo citext,
  ADD COLUMN IF NOT EXISTS SupplierID integer,
  ADD COLUMN IF NOT EXISTS CurrencyRate numeric,
  ADD COLUMN IF NOT EXISTS CurrencyID citext,
  ADD COLUMN IF NOT EXISTS AcctApprovedBy integer,
  ADD COLUMN IF NOT EXISTS TransportInvoiceID integer,
  ADD COLUMN IF NOT EXISTS InvoiceDate timestamp,
  ADD COLUMN IF NOT EXISTS AcctApprovedOn timestamp,
  ADD COLUMN IF NOT EXISTS VATAmt numeric,
  ADD COLUMN IF NOT EXISTS SecurityStatus citext,
  ADD COLUMN IF NOT EXISTS CompanyID integer;

CREATE TABLE IF NOT EXISTS SupplierInvoiceToProform ();
ALTER TABLE SupplierInvoiceToProform
  ADD COLUMN IF NOT EXISTS ProformID integer,
  ADD COLUMN IF NOT EXISTS InvoiceID integer;

CREATE TABLE IF NOT EXISTS SupplierMaster (SupplierID integer PRIMARY KEY);
ALTER TABLE SupplierMaster
  ADD COLUMN IF NOT EXISTS SupplierName citext;

CREATE TABLE IF NOT EXISTS SupplierPay (SupplierPayID integer PRIMARY KEY);
ALTER TABLE SupplierPay
  ADD COLUMN IF NOT EXISTS Status citext,
  ADD COLUMN IF NOT EXISTS ClosedOn timestamp,
  ADD COLUMN IF NOT EXISTS BankFileGeneratedOn timestamp,
  ADD COLUMN IF NOT EXISTS BankAccountID integer,
  ADD COLUMN IF NOT EXISTS Currency citext,
  ADD COLUMN IF NOT EXISTS TotalPayment numeric,
  ADD COLUMN IF NOT EXISTS SupplierID integer,
  ADD COLUMN IF NOT EXISTS SupplBankName citext,
  ADD COLUMN IF NOT EXISTS SupplBIC citext,
  ADD COLUMN IF NOT EXISTS SupplIBAN citext,
  ADD COLUMN IF NOT EXISTS BankStatementNo citext,
  ADD COLUMN IF NOT EXISTS PaymentType citext,
  ADD COLUMN IF NOT EXISTS Origin citext;

CREATE TABLE IF NOT EXISTS SupplierPayDetl (SupplierPayDetlID integer PRIMARY KEY);
ALTER TABLE SupplierPayDetl
  ADD COLUMN IF NOT EXISTS SupplierPayID integer,
  ADD COLUMN IF NOT EXISTS Amount numeric,
  ADD COLUMN IF NOT EXISTS SupplierInvoiceID integer,
  ADD COLUMN IF NOT EXISTS Type citext,
  ADD COLUMN IF NOT EXISTS IsReduction integer;

CREATE TABLE IF NOT EXISTS SupplInvTermsApprovement ();
ALTER TABLE SupplInvTermsApprovement
  ADD COLUMN IF NOT EXISTS SupplierInvoiceTermsID integer,
  ADD COLUMN IF NOT EXISTS CreatedOn timestamp,
  ADD COLUMN IF NOT EXISTS CreatedBy integer;

CREATE TABLE IF NOT EXISTS TRANSACT (TRANSACTID integer PRIMARY KEY);
ALTER TABLE TRANSACT
  ADD COLUMN IF NOT EXISTS MasterID integer,
  ADD COLUMN IF NOT EXISTS "tran id" citext,
  ADD COLUMN IF NOT EXISTS SourceID integer,
  ADD COLUMN IF NOT EXISTS SourceID3 integer,
  ADD COLUMN IF NOT EXISTS Quantity numeric,
  ADD COLUMN IF NOT EXISTS Quantity2 numeric,
  ADD COLUMN IF NOT EXISTS "process date" timestamp;
