-- Stub: the tables of the subject's Jet databases that RebuildDB reads and writes, for the SQLite
-- files that stand in for them here (sample_install.py).
CREATE TABLE MainIndex (DaimonNo TEXT PRIMARY KEY, NendoCode INTEGER, DocExistCode BOOLEAN, AnsExistCode BOOLEAN);
CREATE TABLE YearSelect (Year INTEGER PRIMARY KEY, [Select] BOOLEAN);
