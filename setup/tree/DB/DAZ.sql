-- Photo database (DAZ): photos of the access controls, and the workstation mapping of OCC
CREATE TABLE UAF (chid INTEGER, rsnr TEXT, gsnr INTEGER, kanr INTEGER, esnr INTEGER, vfdt DATETIME, andt DATETIME,
  bect INTEGER, adnr INTEGER, grnr INTEGER, btyp INTEGER, psnr TEXT, bmps BLOB);
CREATE TABLE GKI (kanr INTEGER PRIMARY KEY, grnr INTEGER, wsid INTEGER);
CREATE TABLE GGR (grnr INTEGER PRIMARY KEY, ponr INTEGER);
CREATE TABLE PPO (ponr INTEGER PRIMARY KEY, gsnr INTEGER);
