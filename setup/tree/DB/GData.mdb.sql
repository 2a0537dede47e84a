-- General data of the installation: its company and reserved price group, the companies (those of
-- one configuration share their price groups), cashiers and their rights, price groups
CREATE TABLE GDConfig (CompanyCode TEXT NOT NULL, ReservedPriceGroup TEXT);
INSERT INTO GDConfig (CompanyCode, ReservedPriceGroup) VALUES ('01', 'RES');
CREATE TABLE Company (Code TEXT PRIMARY KEY, Name TEXT NOT NULL, ConfigCode TEXT NOT NULL, OtherConfigSuppliers INTEGER NOT NULL);
INSERT INTO Company VALUES ('01', 'Ride Company', 'C1', 0), ('02', 'Partner Company', 'C1', 0);
CREATE TABLE Cashier (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, Name TEXT, Password TEXT, PRIMARY KEY (CompanyCode, Code));
INSERT INTO Cashier VALUES ('01', 'MGR', 'Manager', 'MGR1'), ('01', 'VIEW', 'Viewer', 'VIEW1');
CREATE TABLE CashierRight (CompanyCode TEXT NOT NULL, Cashier_Code TEXT NOT NULL, Service TEXT NOT NULL);
INSERT INTO CashierRight VALUES ('01', 'MGR', 'SGDRideContract'), ('01', 'MGR', 'SGDRideContractUpd'), ('01', 'VIEW', 'SGDRideContract');
CREATE TABLE PriceGroup (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, Label TEXT, PRIMARY KEY (CompanyCode, Code));
INSERT INTO PriceGroup VALUES ('01', 'AD', 'Adults'), ('01', 'CH', 'Children'), ('01', 'SE', 'Seniors'), ('01', 'ST', 'Students'),
 ('01', 'VA', 'Valuation adults'), ('01', 'VC', 'Valuation children'), ('01', 'RES', 'Reserved'),
 ('02', 'AD', 'Partner adults'), ('02', 'FA', 'Families');
