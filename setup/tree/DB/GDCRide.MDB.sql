-- Ride contracts: their sale price groups and the valuation price group of each invoicing price group
CREATE TABLE Contract (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, Label TEXT, InsertDate DATE, UpdateDate DATE,
 PrivPG_CompanyCode TEXT, PrivilegedPriceGroup TEXT, InvoiceMode INTEGER NOT NULL, ContractCustomer_Code TEXT,
 PRIMARY KEY (CompanyCode, Code));
CREATE TABLE ContractPriceGroup (CompanyCode TEXT NOT NULL, Contract_Code TEXT NOT NULL, PriceGroup_CompanyCode TEXT NOT NULL, PriceGroup_Code TEXT NOT NULL,
 PRIMARY KEY (CompanyCode, Contract_Code, PriceGroup_CompanyCode, PriceGroup_Code));
CREATE TABLE ContractPriceGroupLink (CompanyCode TEXT NOT NULL, Contract_Code TEXT NOT NULL, IPriceGroup_CompanyCode TEXT NOT NULL, IPriceGroup_Code TEXT NOT NULL,
 RPriceGroup_CompanyCode TEXT NOT NULL, RPriceGroup_Code TEXT NOT NULL,
 PRIMARY KEY (CompanyCode, Contract_Code, IPriceGroup_CompanyCode, IPriceGroup_Code));
INSERT INTO Contract VALUES ('01', 'HOTEL', 'Hotel partners', '2025-11-01', '2025-11-01', '01', 'AD', 1, NULL),
 ('02', 'CLUB', 'Partner club', '2025-11-02', '2025-11-02', '02', 'FA', 0, NULL);
INSERT INTO ContractPriceGroup VALUES ('01', 'HOTEL', '01', 'AD'), ('01', 'HOTEL', '01', 'CH'), ('02', 'CLUB', '02', 'FA');
INSERT INTO ContractPriceGroupLink VALUES ('01', 'HOTEL', '01', 'AD', '01', 'VA'), ('01', 'HOTEL', '01', 'CH', '01', 'VC'),
 ('02', 'CLUB', '02', 'FA', '01', 'VA');
