-- General data of the installation
CREATE TABLE GDConfig (CompanyCode TEXT NOT NULL);
INSERT INTO GDConfig (CompanyCode) VALUES ('01');
