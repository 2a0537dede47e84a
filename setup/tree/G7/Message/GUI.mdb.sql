-- Global texts of the user interface: domain 0 GUI.GDeclaration.EGGUIDglobalMessages, domain 1 the
-- questions of GUI.GDeclaration.ETypeMessageBox
CREATE TABLE Message (Domain INTEGER NOT NULL, Number INTEGER NOT NULL, Text TEXT NOT NULL, PRIMARY KEY (Domain, Number));
INSERT INTO Message (Domain, Number, Text) VALUES
 (0, 0, 'Close'),
 (0, 1, '&OK'),
 (0, 2, '&Cancel'),
 (0, 3, '&Help'),
 (0, 4, 'Code :'),
 (0, 5, 'Label :'),
 (0, 6, 'Company :'),
 (0, 7, 'Identification'),
 (0, 8, '&Add'),
 (0, 9, '&Remove'),
 (0, 10, 'New'),
 (0, 11, 'Copy'),
 (0, 12, '(read only)'),
 (0, 13, 'Printed on'),
 (0, 14, 'Code'),
 (0, 15, 'Label'),
 (0, 16, '(filtered)'),
 (1, 0, 'Remove this entry?'),
 (1, 1, 'Quit without saving the changes?');
