-- General data of the installation: its company and settings, the companies (those of one
-- configuration share their price groups), the users of the cash desks and their rights, payment
-- types, contract customers, units, tickets and groups of tickets, cash desks, supports, price groups
CREATE TABLE GDConfig (CompanyCode TEXT NOT NULL, TermPayment_Code TEXT, NewFontsCodingUnit INTEGER NOT NULL DEFAULT 1, ReservedPriceGroup TEXT);
INSERT INTO GDConfig (CompanyCode, TermPayment_Code, ReservedPriceGroup) VALUES ('59', 'TERM', 'RES');
CREATE TABLE Company (Code TEXT PRIMARY KEY, Name TEXT NOT NULL, ConfigCode TEXT NOT NULL, OtherConfigSuppliers INTEGER NOT NULL);
INSERT INTO Company (Code, Name, ConfigCode, OtherConfigSuppliers) VALUES ('59', 'Station', 'C1', 0);
CREATE TABLE Cashier (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, Name TEXT, Password TEXT NOT NULL, PRIMARY KEY (CompanyCode, Code));
INSERT INTO Cashier (CompanyCode, Code, Name, Password) VALUES
 ('59', 'CHEF1', 'Chef de caisse', 'chef'),
 ('59', 'CAIS1', 'Caissier', 'caisse');
CREATE TABLE CashierRight (CompanyCode TEXT NOT NULL, CashierCode TEXT NOT NULL, RightCode TEXT NOT NULL, PRIMARY KEY (CompanyCode, CashierCode, RightCode));
INSERT INTO CashierRight (CompanyCode, CashierCode, RightCode) VALUES
 ('59', 'CHEF1', 'SDeviceConfiguration'),
 ('59', 'CHEF1', 'SSale'),
 ('59', 'CHEF1', 'SGDRideContract'),
 ('59', 'CHEF1', 'SGDRideContractUpd'),
 ('59', 'CAIS1', 'SSale'),
 ('59', 'CAIS1', 'SGDRideContract');
CREATE TABLE PaymentType (Code TEXT PRIMARY KEY, Label TEXT NOT NULL);
INSERT INTO PaymentType (Code, Label) VALUES ('ESP', 'Espèces'), ('CB', 'Carte bancaire'), ('TERM', 'A terme');
CREATE TABLE ContractCustomer (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, Name TEXT NOT NULL, PRIMARY KEY (CompanyCode, Code));
INSERT INTO ContractCustomer (CompanyCode, Code, Name) VALUES
 ('59', 'CC001', 'Hotel du Lac'),
 ('59', 'CC002', 'Ecole de ski'),
 ('59', 'INT01', 'Personnel');
CREATE TABLE Unit (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, Label TEXT, NumberOfRefUnit INTEGER NOT NULL, PRIMARY KEY (CompanyCode, Code));
INSERT INTO Unit (CompanyCode, Code, Label, NumberOfRefUnit) VALUES ('59', 'J', 'Jour', 1), ('59', 'S', 'Semaine', 6);
-- Tickets by code and usage (number of units); CustomerType_Code AD adult, EN child
CREATE TABLE Ticket (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, Usage INTEGER NOT NULL, Label TEXT, CustomerType_Code TEXT, PRIMARY KEY (CompanyCode, Code, Usage));
INSERT INTO Ticket (CompanyCode, Code, Usage, Label, CustomerType_Code) VALUES
 ('59', 'FA', 1, 'Forfait adulte', 'AD'), ('59', 'FA', 2, 'Forfait adulte', 'AD'), ('59', 'FA', 6, 'Forfait adulte', 'AD'),
 ('59', 'FE', 1, 'Forfait enfant', 'EN'), ('59', 'FE', 6, 'Forfait enfant', 'EN'),
 ('59', 'AS', 1, 'Assurance adulte', 'AD'), ('59', 'AS', 2, 'Assurance adulte', 'AD'), ('59', 'AS', 6, 'Assurance adulte', 'AD'),
 ('59', 'AE', 1, 'Assurance enfant', 'EN'), ('59', 'AE', 6, 'Assurance enfant', 'EN'),
 ('59', 'FD', 1, 'Facture diverse', 'AD');
-- Groups of tickets: TYPE JASS main tickets of the insured days, COMPT ASSUR insurance tickets,
-- FACTU DIV miscellaneous invoices
CREATE TABLE GroupTicket (Group_Type TEXT NOT NULL, Group_Code TEXT NOT NULL, Ticket_Code TEXT NOT NULL, Ticket_MinUnit TEXT NOT NULL);
INSERT INTO GroupTicket (Group_Type, Group_Code, Ticket_Code, Ticket_MinUnit) VALUES
 ('TYPE', 'JASS', 'FA', 'J'), ('TYPE', 'JASS', 'FE', 'J'),
 ('COMPT', 'ASSUR', 'AS', 'J'), ('COMPT', 'ASSUR', 'AE', 'J'),
 ('FACTU', 'DIV', 'FD', 'J');
-- Cash desks, and the workstation (lock key) each one runs on
CREATE TABLE CashDesk (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, LockKey TEXT, PRIMARY KEY (CompanyCode, Code));
INSERT INTO CashDesk (CompanyCode, Code, LockKey) VALUES ('59', 'C1', 'WS1');
-- Supports (ticket and keycard stocks), their types, and how a coder family prints and erases
-- them (CashDeskCode '' for every cash desk)
CREATE TABLE SupportType (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, Label TEXT, ThermoRewrite INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Code));
INSERT INTO SupportType (CompanyCode, Code, Label, ThermoRewrite) VALUES
 ('59', 'KC', 'Keycard', 0),
 ('59', 'TRW', 'Thermo-rewrite keycard', 1),
 ('59', 'PT', 'Paper ticket', 0);
CREATE TABLE Support (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, Label TEXT, SupportType_CompanyCode TEXT, SupportType_Code TEXT, PRIMARY KEY (CompanyCode, Code));
INSERT INTO Support (CompanyCode, Code, Label, SupportType_CompanyCode, SupportType_Code) VALUES
 ('59', 'KC1', 'Day keycard', '59', 'KC'),
 ('59', 'TRW1', 'Season keycard', '59', 'TRW'),
 ('59', 'P1', 'Paper ticket', '59', 'PT');
CREATE TABLE SupportPrintParameters (SupportCompanyCode TEXT NOT NULL, SupportCode TEXT NOT NULL, CoderFamily TEXT NOT NULL,
  CashDeskCompanyCode TEXT NOT NULL DEFAULT '', CashDeskCode TEXT NOT NULL DEFAULT '', UseMetamorphosis INTEGER NOT NULL,
  HeatingTime INTEGER NOT NULL, EraseTime INTEGER NOT NULL, FastEraseTime INTEGER NOT NULL, Pressure INTEGER NOT NULL, EraseLength INTEGER NOT NULL);
INSERT INTO SupportPrintParameters (SupportCompanyCode, SupportCode, CoderFamily, UseMetamorphosis, HeatingTime, EraseTime, FastEraseTime, Pressure, EraseLength) VALUES
 ('59', 'TRW1', '370TX', 0, 50, 60, 25, 0, 40),
 ('59', 'TRW1', 'Unlimited', 0, 40, 60, 30, 0, 40);
CREATE TABLE PriceGroup (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, Label TEXT, PRIMARY KEY (CompanyCode, Code));
INSERT INTO PriceGroup (CompanyCode, Code, Label) VALUES
 ('59', 'AD', 'Adults'), ('59', 'CH', 'Children'), ('59', 'SE', 'Seniors'), ('59', 'ST', 'Students'),
 ('59', 'VA', 'Valuation adults'), ('59', 'VC', 'Valuation children'), ('59', 'RES', 'Reserved');
