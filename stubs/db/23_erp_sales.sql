-- Stand-in for the ERP database (SQL Server, default schema exact): sales: sales orders, invoices, cash sales, customer payments, partners and their addresses, customs entries.
-- Only the columns the project's SQL uses. Written so that files naming the same table combine:
-- CREATE TABLE IF NOT EXISTS with the key, then ADD COLUMN IF NOT EXISTS for the rest.

CREATE TABLE IF NOT EXISTS AccProtocol (ID integer PRIMARY KEY);
ALTER TABLE AccProtocol
  ADD COLUMN IF NOT EXISTS InvoiceID integer,
  ADD COLUMN IF NOT EXISTS Type citext,
  ADD COLUMN IF NOT EXISTS AccStatus citext;

CREATE TABLE IF NOT EXISTS BillOfLading (ID integer PRIMARY KEY);

CREATE TABLE IF NOT EXISTS CashOrder (ID integer PRIMARY KEY);
ALTER TABLE CashOrder
  ADD COLUMN IF NOT EXISTS Notes citext,
  ADD COLUMN IF NOT EXISTS Notes2 citext;

CREATE TABLE IF NOT EXISTS CashSales (ID integer PRIMARY KEY);
ALTER TABLE CashSales
  ADD COLUMN IF NOT EXISTS InvoiceID integer,
  ADD COLUMN IF NOT EXISTS WarehouseStatus citext,
  ADD COLUMN IF NOT EXISTS Status citext,
  ADD COLUMN IF NOT EXISTS FinishedOn timestamp,
  ADD COLUMN IF NOT EXISTS WarehouseRequestHeaderID integer,
  ADD COLUMN IF NOT EXISTS Type citext,
  ADD COLUMN IF NOT EXISTS WorkUnitsID integer,
  ADD COLUMN IF NOT EXISTS WarehouseMasterID integer,
  ADD COLUMN IF NOT EXISTS PartnersID integer,
  ADD COLUMN IF NOT EXISTS CompanyID integer;

CREATE TABLE IF NOT EXISTS CashSalesDetail ();
ALTER TABLE CashSalesDetail
  ADD COLUMN IF NOT EXISTS CashSalesID integer,
  ADD COLUMN IF NOT EXISTS Amount numeric,
  ADD COLUMN IF NOT EXISTS EntityID citext,
  ADD COLUMN IF NOT EXISTS EntityType citext;

CREATE TABLE IF NOT EXISTS Country (ID integer PRIMARY KEY);
ALTER TABLE Country
  ADD COLUMN IF NOT EXISTS EnglishName citext;

CREATE TABLE IF NOT EXISTS CustomerPay (CustomerPayID integer PRIMARY KEY);
ALTER TABLE CustomerPay
  ADD COLUMN IF NOT EXISTS BankReference citext,
  ADD COLUMN IF NOT EXISTS CustomerID integer,
  ADD COLUMN IF NOT EXISTS PaymentType citext,
  ADD COLUMN IF NOT EXISTS BankStatementNo citext,
  ADD COLUMN IF NOT EXISTS Origin citext;

CREATE TABLE IF NOT EXISTS CustomerPayDetl (CustomerPayDetlID integer PRIMARY KEY);
ALTER TABLE CustomerPayDetl
  ADD COLUMN IF NOT EXISTS CustomerPayID integer,
  ADD COLUMN IF NOT EXISTS CashSalesID integer,
  ADD COLUMN IF NOT EXISTS InvoiceID integer,
  ADD COLUMN IF NOT EXISTS DocType citext;

CREATE TABLE IF NOT EXISTS CustomsEntryDetail (ID integer PRIMARY KEY);
ALTER TABLE CustomsEntryDetail
  ADD COLUMN IF NOT EXISTS CustomAmount numeric,
  ADD COLUMN IF NOT EXISTS VATAmount numeric,
  ADD COLUMN IF NOT EXISTS InvoiceDetailID integer,
  ADD COLUMN IF NOT EXISTS Qty numeric;

CREATE TABLE IF NOT EXISTS CustomsEntryHeader (ID integer PRIMARY KEY);
ALTER TABLE CustomsEntryHeader
  ADD COLUMN IF NOT EXISTS AccStatus citext;

CREATE TABLE IF NOT EXISTS DailyDelivHeader (DailyDelivHeaderID integer PRIMARY KEY);
ALTER TABLE DailyDelivHeader
  ADD COLUMN IF NOT EXISTS Status citext;

CREATE TABLE IF NOT EXISTS DailyDelivToRel ();
ALTER TABLE DailyDelivToRel
  ADD COLUMN IF NOT EXISTS DailyDelivHeaderID integer,
  ADD COLUMN IF NOT EXISTS POReleaseID integer,
  ADD COLUMN IF NOT EXISTS Type citext,
  ADD COLUMN IF NOT EXISTS Status citext;

CREATE TABLE IF NOT EXISTS DeliveryAddress (DeliveryAddressID integer PRIMARY KEY);
ALTER TABLE DeliveryAddress
  ADD COLUMN IF NOT EXISTS PartnersID integer,
  ADD COLUMN IF NOT EXISTS Zip citext,
  ADD COLUMN IF NOT EXISTS City citext,
  ADD COLUMN IF NOT EXISTS Address citext,
  ADD COLUMN IF NOT EXISTS ExternalID integer;

CREATE TABLE IF NOT EXISTS InvInterest (InvInterestID integer PRIMARY KEY);
ALTER TABLE InvInterest
  ADD COLUMN IF NOT EXISTS PaymentStatus citext;

CREATE TABLE IF NOT EXISTS InvInterestDetl ();
ALTER TABLE InvInterestDetl
  ADD COLUMN IF NOT EXISTS InvInterestID integer,
  ADD COLUMN IF NOT EXISTS InvoiceID integer;

CREATE TABLE IF NOT EXISTS InvoiceDetail (InvoiceDetailID integer PRIMARY KEY);
ALTER TABLE InvoiceDetail
  ADD COLUMN IF NOT EXISTS InvoiceID integer,
  ADD COLUMN IF NOT EXISTS EntityID citext,
  ADD COLUMN IF NOT EXISTS AmountBGN numeric,
  ADD COLUMN IF NOT EXISTS DirectMaterialCost numeric,
  ADD COLUMN IF NOT EXISTS EntityType citext,
  ADD COLUMN IF NOT EXISTS Qty numeric,
  ADD COLUMN IF NOT EXISTS DirectLabourCost numeric,
  ADD COLUMN IF NOT EXISTS UnitCode citext,
  ADD COLUMN IF NOT EXISTS VariableProductionCost numeric,
  ADD COLUMN IF NOT EXISTS ProdAccKey citext,
  ADD COLUMN IF NOT EXISTS DirectSellingCost numeric,
  ADD COLUMN IF NOT EXISTS FixedProductionCost numeric;

CREATE TABLE IF NOT EXISTS InvoiceFrame ();
ALTER TABLE InvoiceFrame
  ADD COLUMN IF NOT EXISTS CompanyID integer,
  ADD COLUMN IF NOT EXISTS WarehouseMasterID integer,
  ADD COLUMN IF NOT EXISTS Frame citext,
  ADD COLUMN IF NOT EXISTS EmployeeID integer;

CREATE TABLE IF NOT EXISTS InvoiceMaster (InvoiceID integer PRIMARY KEY);
ALTER TABLE InvoiceMaster
  ADD COLUMN IF NOT EXISTS InvoiceType citext,
  ADD COLUMN IF NOT EXISTS PaymentStatus citext,
  ADD COLUMN IF NOT EXISTS InterestStatus citext,
  ADD COLUMN IF NOT EXISTS AccStatus citext,
  ADD COLUMN IF NOT EXISTS AccBy integer,
  ADD COLUMN IF NOT EXISTS AccDate timestamp,
  ADD COLUMN IF NOT EXISTS PostDate timestamp,
  ADD COLUMN IF NOT EXISTS VATDate timestamp,
  ADD COLUMN IF NOT EXISTS Rejected integer,
  ADD COLUMN IF NOT EXISTS InvoiceDate timestamp,
  ADD COLUMN IF NOT EXISTS WarehouseMasterID integer,
  ADD COLUMN IF NOT EXISTS CurrencyRate numeric,
  ADD COLUMN IF NOT EXISTS TermsCode citext,
  ADD COLUMN IF NOT EXISTS CompanyID integer,
  ADD COLUMN IF NOT EXISTS Status citext,
  ADD COLUMN IF NOT EXISTS PartnersID integer;

CREATE TABLE IF NOT EXISTS InvoiceToAdvance (InvoiceToAdvanceID integer GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY);
ALTER TABLE InvoiceToAdvance
  ADD COLUMN IF NOT EXISTS AdvanceInvoiceID integer,
  ADD COLUMN IF NOT EXISTS InvoiceAmt numeric,
  ADD COLUMN IF NOT EXISTS InvoiceID integer,
  ADD COLUMN IF NOT EXISTS CashSalesID integer;

CREATE TABLE IF NOT EXISTS Partners (PartnersID integer PRIMARY KEY);
ALTER TABLE Partners
  ADD COLUMN IF NOT EXISTS PartnerName citext,
  ADD COLUMN IF NOT EXISTS BritetecID integer,
  ADD COLUMN IF NOT EXISTS DefaultTermsOfPayment citext,
  ADD COLUMN IF NOT EXISTS EIK citext,
  ADD COLUMN IF NOT EXISTS Status citext,
  ADD COLUMN IF NOT EXISTS Notes citext,
  ADD COLUMN IF NOT EXISTS PriceProfileID integer,
  ADD COLUMN IF NOT EXISTS EIK_DDS citext,
  ADD COLUMN IF NOT EXISTS CustomerType citext,
  ADD COLUMN IF NOT EXISTS ClientAccKey citext,
  ADD COLUMN IF NOT EXISTS ExternalID citext;

CREATE TABLE IF NOT EXISTS PartnersBankAccounts (ID integer GENERATED BY DEFAULT AS IDENTITY PRIMARY KEY);
ALTER TABLE PartnersBankAccounts
  ADD COLUMN IF NOT EXISTS BIC citext,
  ADD COLUMN IF NOT EXISTS BankName citext,
  ADD COLUMN IF NOT EXISTS CurrencyID citext,
  ADD COLUMN IF NOT EXISTS PartnersID integer,
  ADD COLUMN IF NOT EXISTS Active integer,
  ADD COLUMN IF NOT EXISTS IBAN citext;

CREATE TABLE IF NOT EXISTS SalesLog ();
ALTER TABLE SalesLog
  ADD COLUMN IF NOT EXISTS OrderNum integer,
  ADD COLUMN IF NOT EXISTS PrtSerialNum integer;

CREATE TABLE IF NOT EXISTS SalesOrderDetail (SalesOrderDetailID citext PRIMARY KEY);
ALTER TABLE SalesOrderDetail
  ADD COLUMN IF NOT EXISTS SalesOrderHeaderID integer,
  ADD COLUMN IF NOT EXISTS ComponentID citext,
  ADD COLUMN IF NOT EXISTS EntityType citext,
  ADD COLUMN IF NOT EXISTS IsSet integer,
  ADD COLUMN IF NOT EXISTS SetID citext,
  ADD COLUMN IF NOT EXISTS Status citext,
  ADD COLUMN IF NOT EXISTS CompName citext,
  ADD COLUMN IF NOT EXISTS CompDesc citext,
  ADD COLUMN IF NOT EXISTS GroupedComponentQtyID integer,
  ADD COLUMN IF NOT EXISTS LineNo integer;

CREATE TABLE IF NOT EXISTS SalesOrderHeader (SalesOrderHeaderID integer PRIMARY KEY);
ALTER TABLE SalesOrderHeader
  ADD COLUMN IF NOT EXISTS OrderStatus citext,
  ADD COLUMN IF NOT EXISTS InternalOrder integer,
  ADD COLUMN IF NOT EXISTS CloseDate timestamp,
  ADD COLUMN IF NOT EXISTS CloseBy integer,
  ADD COLUMN IF NOT EXISTS MasterSystemID citext,
  ADD COLUMN IF NOT EXISTS OrderDate timestamp,
  ADD COLUMN IF NOT EXISTS SecurityStatus citext,
  ADD COLUMN IF NOT EXISTS ProductionConfirmDate timestamp,
  ADD COLUMN IF NOT EXISTS SalesConfirmDate timestamp,
  ADD COLUMN IF NOT EXISTS PONotes citext,
  ADD COLUMN IF NOT EXISTS ProductDate timestamp,
  ADD COLUMN IF NOT EXISTS ProductionEmployeeID integer,
  ADD COLUMN IF NOT EXISTS CurrencyID citext;

CREATE TABLE IF NOT EXISTS SalesOrderRelease (SalesOrderReleaseID citext PRIMARY KEY);
ALTER TABLE SalesOrderRelease
  ADD COLUMN IF NOT EXISTS SalesOrderDetailID citext,
  ADD COLUMN IF NOT EXISTS ReleaseQty numeric,
  ADD COLUMN IF NOT EXISTS ManufactStatus citext,
  ADD COLUMN IF NOT EXISTS AllocEntityID integer,
  ADD COLUMN IF NOT EXISTS ProductDate timestamp,
  ADD COLUMN IF NOT EXISTS IsBlanket integer,
  ADD COLUMN IF NOT EXISTS DocumentID integer,
  ADD COLUMN IF NOT EXISTS CustomerPONo citext;

CREATE TABLE IF NOT EXISTS SODocuments ();
ALTER TABLE SODocuments
  ADD COLUMN IF NOT EXISTS SalesOrderHeaderID integer,
  ADD COLUMN IF NOT EXISTS DocumentID integer;

CREATE TABLE IF NOT EXISTS TermsOfPayCustomer (TermsCode citext PRIMARY KEY);
ALTER TABLE TermsOfPayCustomer
  ADD COLUMN IF NOT EXISTS PaymentType citext;
