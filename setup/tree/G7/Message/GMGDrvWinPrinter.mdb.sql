-- Texts of the system-printer driver 004: domain 0 the dialog (its ELabel), domain 1 the errors
CREATE TABLE Message (Domain INTEGER NOT NULL, Number INTEGER NOT NULL, Text TEXT NOT NULL, PRIMARY KEY (Domain, Number));
INSERT INTO Message (Domain, Number, Text) VALUES
 (0, 0, 'System printer'),
 (0, 1, 'Underline'),
 (0, 2, 'Bold'),
 (0, 3, 'Reverse'),
 (0, 4, 'Left to right'),
 (0, 5, 'Right to left'),
 (0, 6, 'Top to bottom'),
 (0, 7, 'Bottom to top'),
 (0, 8, 'Testprint'),
 (1, 0, 'Printer not found:');
