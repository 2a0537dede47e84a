-- Access-control settings and the ski companies' photo databases
CREATE TABLE SDCommonConfig (UseOcc INTEGER NOT NULL, RegionId INTEGER NOT NULL, SqlPassword TEXT);
INSERT INTO SDCommonConfig (UseOcc, RegionId, SqlPassword) VALUES (0, 99, '');
CREATE TABLE SkiCompany (CompanyCode TEXT PRIMARY KEY, DAZServer TEXT, DAZDatabase TEXT);
INSERT INTO SkiCompany (CompanyCode, DAZServer, DAZDatabase) VALUES ('59', '127.0.0.1', 'DAZ');
