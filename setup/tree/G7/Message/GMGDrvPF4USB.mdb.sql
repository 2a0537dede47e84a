-- Texts of the PF4 printer driver 010: domain 0 its test dialog, domain 1 the image dialog
CREATE TABLE Message (Domain INTEGER NOT NULL, Number INTEGER NOT NULL, Text TEXT NOT NULL, PRIMARY KEY (Domain, Number));
INSERT INTO Message (Domain, Number, Text) VALUES
 (0, 0, 'Printer test'),
 (0, 1, 'Printer Info'),
 (0, 2, 'Send Command'),
 (0, 3, 'Print Sample'),
 (0, 4, 'Print Image'),
 (0, 5, 'Load File'),
 (0, 6, 'The printer does not answer'),
 (1, 0, 'Print image'),
 (1, 1, 'Image');
