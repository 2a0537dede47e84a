-- Ride contracts: their sale price groups and the valuation price group of each invoicing price group
CREATE TABLE Contract (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, Label TEXT, InsertDate DATE, UpdateDate DATE,
 PrivPG_CompanyCode TEXT, PrivilegedPriceGroup TEXT, InvoiceMode INTEGER NOT NULL, ContractCustomer_Code TEXT,
 PRIMARY KEY (CompanyCode, Code));
CREATE TABLE ContractPriceGroup (CompanyCode TEXT NOT NULL, Contract_Code TEXT NOT NULL, PriceGroup_CompanyCode TEXT NOT NULL, PriceGroup_Code TEXT NOT NULL,
 PRIMARY KEY (CompanyCode, Contract_Code, PriceGroup_CompanyCode, PriceGroup_Code));
CREATE TABLE ContractPriceGroupLink (CompanyCode TEXT NOT NULL, Contract_Code TEXT NOT NULL, IPriceGroup_CompanyCode TEXT NOT NULL, IPriceGroup_Code TEXT NOT NULL,
 RPriceGroup_CompanyCode TEXT NOT NULL, RPriceGroup_Code TEXT NOT NULL,
 PRIMARY KEY (CompanyCode, Contract_Code, IPriceGroup_CompanyCode, IPriceGroup_Code));
INSERT INTO Contract VALUES ('59', 'HOTEL', 'Hotel partners', '2025-11-01', '2025-11-01', '59', 'AD', 1, NULL);
INSERT INTO ContractPriceGroup VALUES ('59', 'HOTEL', '59', 'AD'), ('59', 'HOTEL', '59', 'CH');
INSERT INTO ContractPriceGroupLink VALUES ('59', 'HOTEL', '59', 'AD', '59', 'VA'), ('59', 'HOTEL', '59', 'CH', '59', 'VC');
