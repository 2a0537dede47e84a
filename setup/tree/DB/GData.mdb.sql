-- General data of the installation
CREATE TABLE GDConfig (CompanyCode TEXT NOT NULL);
INSERT INTO GDConfig (CompanyCode) VALUES ('01');
-- Media supports and their types (ThermoRewrite 1: a rewritable thermal card)
CREATE TABLE SupportType (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, ThermoRewrite INTEGER NOT NULL, PRIMARY KEY (CompanyCode, Code));
CREATE TABLE Support (CompanyCode TEXT NOT NULL, Code TEXT NOT NULL, SupportType_CompanyCode TEXT NOT NULL, SupportType_Code TEXT NOT NULL, PRIMARY KEY (CompanyCode, Code));
