-- Messages of the Co460 coder driver 009 (it asks for none)
CREATE TABLE Message (Domain INTEGER NOT NULL, Number INTEGER NOT NULL, Text TEXT NOT NULL, PRIMARY KEY (Domain, Number));
