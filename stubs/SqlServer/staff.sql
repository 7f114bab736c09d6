-- The HR staff directory's tables and a few sample staff, loaded when the stand-in starts.
-- SQL Server compares strings case-blind: so does empEmail here.
CREATE TABLE empDetail (empID TEXT PRIMARY KEY, empFirstName TEXT, empLastName TEXT);
CREATE TABLE empDirectory (empID TEXT, empEmail TEXT COLLATE NOCASE);
INSERT INTO empDetail VALUES ('7 ', 'ann', 'lee'), ('12', 'JOHN', 'MENSAH'), ('31', 'Esi ', 'Owusu ');
INSERT INTO empDirectory VALUES ('7 ', 'ann.lee@terminalhrm.local'), ('12', 'john.mensah@terminalhrm.local'),
    ('31', 'esi.owusu@terminalhrm.local');
