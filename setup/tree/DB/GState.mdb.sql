-- State database of the journals: insurance rates per usage duration and organisation (ASSU),
-- insured-day values per price group (ValJourAss), and the tables the journals fill for their
-- reports (AssTmp, InsuredDay; JournalTmp is made by the turnover journal)
CREATE TABLE ASSU (duree INTEGER PRIMARY KEY, CLUBEnfant DOUBLE, STGMEnfant DOUBLE, SNTFEnfant DOUBLE, CLUBAdulte DOUBLE, STGMAdulte DOUBLE, SNTFAdulte DOUBLE);
INSERT INTO ASSU VALUES (1, 0.5, 0.3, 0.2, 1.0, 0.8, 0.4), (6, 2.0, 1.5, 1.0, 4.0, 3.0, 2.0);
CREATE TABLE ValJourAss (PriceGroup_Code TEXT PRIMARY KEY, ValAss DOUBLE, ValSansAss DOUBLE);
INSERT INTO ValJourAss VALUES ('ADU', 30, 25), ('ENF', 20, 15);
CREATE TABLE AssTmp (duree INTEGER PRIMARY KEY, QuantiteE INTEGER, QuantiteA INTEGER, MontantE DOUBLE, MontantA DOUBLE,
  PrixCLUBEnfant DOUBLE, PrixSTGMEnfant DOUBLE, PrixSTNFEnfant DOUBLE, PrixCLUBAdulte DOUBLE, PrixSTGMAdulte DOUBLE, PrixSTNFAdulte DOUBLE);
CREATE TABLE InsuredDay (DateAnalyse DATETIME, QteAss INTEGER, QteNonAss INTEGER, QteTotale INTEGER, Montant DOUBLE);
