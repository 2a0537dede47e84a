-- Messages of GTSKPhoto: domain 0 tray, 1 SD350, 2 GGlobal
CREATE TABLE Message (Domain INTEGER NOT NULL, Number INTEGER NOT NULL, Text TEXT NOT NULL, PRIMARY KEY (Domain, Number));
INSERT INTO Message (Domain, Number, Text) VALUES
 (0, 0, 'Pause'),
 (0, 1, 'Quit'),
 (0, 2, 'Paused'),
 (0, 3, 'Off schedule'),
 (0, 4, 'Database error'),
 (1, 0, 'Photo name cannot be decoded'),
 (1, 1, 'Photo cannot be inserted'),
 (2, 0, 'File cannot be moved or deleted');
