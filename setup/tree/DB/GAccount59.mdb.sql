-- Accounting of company 59: cash states (sale point, accounting day), their sale operations
-- (an insurance line points at its main ticket line through MSaleOperation_InternalRef) and
-- payment operations. Sale points P1 and P2 form group 1 of GUIState.ini, P3 group 2.
CREATE TABLE CashState (CompanyCode TEXT NOT NULL, InternalRef INTEGER NOT NULL, CashDeskModelCode TEXT NOT NULL, AccountingDate DATETIME NOT NULL, PRIMARY KEY (CompanyCode, InternalRef));
INSERT INTO CashState (CompanyCode, InternalRef, CashDeskModelCode, AccountingDate) VALUES
 ('59', 1, 'P1', '2025-02-01 00:00:00'),
 ('59', 2, 'P2', '2025-02-01 00:00:00'),
 ('59', 3, 'P3', '2025-02-02 00:00:00'),
 ('59', 4, 'P1', '2025-02-03 00:00:00');
CREATE TABLE SaleOperation (CompanyCode TEXT NOT NULL, CashState_InternalRef INTEGER NOT NULL, InternalRef INTEGER NOT NULL, MSaleOperation_InternalRef INTEGER,
  TransactionCode TEXT, TicketCode TEXT, TicketUsage INTEGER, TicketMinUnit TEXT, PriceGroupCode TEXT, TicketQuantity INTEGER, Amount DOUBLE, ContractCustomerCode TEXT);
INSERT INTO SaleOperation VALUES
 ('59', 1, 1, NULL, 'T1', 'FA', 1, 'J', 'ADU', 3, 120, NULL),
 ('59', 1, 2, 1, 'T1', 'AS', 1, 'J', 'ADU', 2, 6, NULL),
 ('59', 1, 3, NULL, 'T2', 'FE', 1, 'J', 'ENF', 2, 50, NULL),
 ('59', 1, 4, 3, 'T2', 'AE', 1, 'J', 'ENF', 2, 4, NULL),
 ('59', 2, 5, NULL, 'T3', 'FA', 6, 'J', 'ADU', 1, 200, 'CC001'),
 ('59', 2, 6, 5, 'T3', 'AS', 6, 'J', 'ADU', 1, 15, 'CC001'),
 ('59', 3, 7, NULL, 'T4', 'FA', 1, 'J', 'ADU', 4, 160, NULL),
 ('59', 3, 8, NULL, 'T5', 'FA', 2, 'J', 'ADU', 1, 75, NULL),
 ('59', 3, 9, 8, 'T5', 'AS', 2, 'J', 'ADU', 1, 5, NULL),
 ('59', 3, 10, NULL, 'T6', 'FD', 1, 'J', 'ADU', 1, 40, 'CC002'),
 ('59', 3, 11, NULL, 'T7', 'FA', 1, 'J', 'SEN', 2, 70, NULL),
 ('59', 4, 12, NULL, 'T8', 'FA', 1, 'J', 'ADU', 1, 40, NULL);
CREATE TABLE PaymentOperation (CompanyCode TEXT NOT NULL, CashState_InternalRef INTEGER NOT NULL, TransactionCode TEXT, PaymentTypeCode TEXT NOT NULL, ContractCustomerCode TEXT, Amount DOUBLE);
INSERT INTO PaymentOperation VALUES
 ('59', 1, 'T1', 'ESP', NULL, 126),
 ('59', 1, 'T2', 'CB', NULL, 54),
 ('59', 2, 'T3', 'ESP', NULL, 10),
 ('59', 2, 'T3', 'TERM', 'CC001', 205),
 ('59', 3, 'T4', 'ESP', NULL, 160),
 ('59', 3, 'T5', 'CB', NULL, 80),
 ('59', 3, 'T6', 'TERM', 'CC002', 40),
 ('59', 3, 'T7', 'ESP', NULL, 70),
 ('59', 4, 'T8', 'ESP', NULL, 40);
