-- Messages of GTSKPrinting: domain 0 tray menu (frmGTSKPrinting), 1 print task (DMain)
CREATE TABLE Message (Domain INTEGER NOT NULL, Number INTEGER NOT NULL, Text TEXT NOT NULL, PRIMARY KEY (Domain, Number));
INSERT INTO Message (Domain, Number, Text) VALUES
 (0, 0, 'The print task is already running'),
 (0, 1, 'Open'),
 (0, 2, 'Configure'),
 (0, 3, 'Save requests'),
 (0, 4, 'Pause'),
 (0, 5, 'Quit'),
 (0, 6, 'Paused'),
 (1, 0, 'Request found'),
 (1, 1, 'Starting'),
 (1, 2, 'Printer'),
 (1, 3, 'Start not possible'),
 (1, 4, 'Printer not defined'),
 (1, 5, 'Finished'),
 (1, 6, 'Printer not ready:');
