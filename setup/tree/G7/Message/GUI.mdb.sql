-- Global texts of the user interface: domain 0 GUI.GDeclaration.EGGUIDglobalMessages, domain 1 the
-- questions of GUI.GDeclaration.ETypeMessageBox
CREATE TABLE Message (Domain INTEGER NOT NULL, Number INTEGER NOT NULL, Text TEXT NOT NULL, PRIMARY KEY (Domain, Number));
INSERT INTO Message (Domain, Number, Text) VALUES
 (0, 0, 'Close'),
 (0, 1, 'Clear'),
 (0, 2, 'Print'),
 (0, 3, 'OK'),
 (0, 4, 'Cancel'),
 (0, 5, 'Help'),
 (0, 6, 'Code :'),
 (0, 7, 'Label :'),
 (0, 8, 'Company :'),
 (0, 9, 'Identification'),
 (0, 10, '&Add'),
 (0, 11, '&Remove'),
 (0, 12, 'New'),
 (0, 13, 'Copy'),
 (0, 14, '(read only)'),
 (0, 15, 'Printed on'),
 (0, 16, 'Code'),
 (0, 17, 'Label'),
 (0, 18, '(filtered)'),
 (1, 0, 'Remove this entry?'),
 (1, 1, 'Quit without saving the changes?');
