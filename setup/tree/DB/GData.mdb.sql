-- General data of the installation
CREATE TABLE GDConfig (CompanyCode TEXT NOT NULL, NewFontsCodingUnit INTEGER NOT NULL DEFAULT 1);
INSERT INTO GDConfig (CompanyCode) VALUES ('01');
-- Cash desks, and the workstation (lock key) each one runs on
CREATE TABLE CashDesk (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, LockKey TEXT, PRIMARY KEY (CompanyCode, Code));
INSERT INTO CashDesk (CompanyCode, Code, LockKey) VALUES ('01', 'C1', 'WS1');
-- Supports (ticket and keycard stocks), their types, and how a coder family prints and erases
-- them (CashDeskCode '' for every cash desk)
CREATE TABLE SupportType (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, Label TEXT, ThermoRewrite INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (CompanyCode, Code));
INSERT INTO SupportType (CompanyCode, Code, Label, ThermoRewrite) VALUES
 ('01', 'KC', 'Keycard', 0),
 ('01', 'TRW', 'Thermo-rewrite keycard', 1),
 ('01', 'PT', 'Paper ticket', 0);
CREATE TABLE Support (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, Label TEXT, SupportType_CompanyCode TEXT, SupportType_Code TEXT, PRIMARY KEY (CompanyCode, Code));
INSERT INTO Support (CompanyCode, Code, Label, SupportType_CompanyCode, SupportType_Code) VALUES
 ('01', 'KC1', 'Day keycard', '01', 'KC'),
 ('01', 'TRW1', 'Season keycard', '01', 'TRW'),
 ('01', 'P1', 'Paper ticket', '01', 'PT');
CREATE TABLE SupportPrintParameters (SupportCompanyCode TEXT NOT NULL, SupportCode TEXT NOT NULL, CoderFamily TEXT NOT NULL,
  CashDeskCompanyCode TEXT NOT NULL DEFAULT '', CashDeskCode TEXT NOT NULL DEFAULT '', UseMetamorphosis INTEGER NOT NULL,
  HeatingTime INTEGER NOT NULL, EraseTime INTEGER NOT NULL, FastEraseTime INTEGER NOT NULL, Pressure INTEGER NOT NULL, EraseLength INTEGER NOT NULL);
INSERT INTO SupportPrintParameters (SupportCompanyCode, SupportCode, CoderFamily, UseMetamorphosis, HeatingTime, EraseTime, FastEraseTime, Pressure, EraseLength) VALUES
 ('01', 'TRW1', '370TX', 0, 50, 60, 25, 0, 40);
