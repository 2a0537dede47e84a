-- Global texts of the user interface (GUI.GDeclaration.EGGUIDglobalMessages), domain 0
CREATE TABLE Message (Domain INTEGER NOT NULL, Number INTEGER NOT NULL, Text TEXT NOT NULL, PRIMARY KEY (Domain, Number));
INSERT INTO Message (Domain, Number, Text) VALUES
 (0, 0, 'Close'),
 (0, 1, 'Clear'),
 (0, 2, 'Print'),
 (0, 3, 'OK'),
 (0, 4, 'Cancel');
