#!/usr/bin/env python3
"""Stub data: lays out a sample install of subject B for RebuildDB.exe in the folder given.

    stubs/sample_install.py <folder> [<folder of RebuildDB.exe>]

Beside RebuildDB.exe (by default 002_RebuildDB/src/bin/Debug/net48) it writes Subject_B.xml, the
subject's settings. In <folder>: Install/Xam10B_S.exe (main-program.sh), Database/ with the master
index IndexTbl_B.mdb, the subject database Xam10B.mdb, User/ and Update/ with the BootRebuild
marker, and Data2010/Word/ with the question and answer files of some 2010 questions. The .mdb
files are SQLite databases of schema.sql, as the OleDb stub reads them."""
import os, shutil, sqlite3, sys
from xml.sax.saxutils import quoteattr

stubs = os.path.dirname(os.path.abspath(__file__))
root = os.path.abspath(sys.argv[1])
exe_dir = sys.argv[2] if len(sys.argv) > 2 else os.path.join(stubs, '..', '002_RebuildDB', 'src', 'bin', 'Debug', 'net48')
install, database, data = (os.path.join(root, d) for d in ('Install', 'Database', 'Data2010'))

# DaimonNo, NendoCode, DocExistCode, AnsExistCode as they stand before the rebuild
rows = [('1001001', 2010, 0, 0),  # question and answer files
        ('1001002', 2010, 0, 1),  # question file only
        ('1002001', 2010, 1, 1),  # no files
        ('0901001', 2009, 1, 1)]  # another year: left as it is
files = ['1001/1001001.DOC', '1001/1001001a.DOC', '1001/1001002.DOC']

for d in (install, os.path.join(database, 'User'), os.path.join(database, 'Update')):
    os.makedirs(d, exist_ok=True)
for f in files:
    os.makedirs(os.path.dirname(os.path.join(data, 'Word', f)), exist_ok=True)
    open(os.path.join(data, 'Word', f), 'w').close()
open(os.path.join(database, 'Update', '___$$$BootRebuild$$$___.$$$'), 'w').close()
shutil.copy(os.path.join(stubs, 'main-program.sh'), os.path.join(install, 'Xam10B_S.exe'))

with open(os.path.join(stubs, 'schema.sql')) as f:
    schema = f.read()
for name, table, values in (('IndexTbl_B.mdb', 'MainIndex', rows),
                            ('Xam10B.mdb', 'YearSelect', [(2009, 1), (2010, 1)])):
    path = os.path.join(database, name)
    if os.path.exists(path):
        os.remove(path)
    with sqlite3.connect(path) as db:
        db.executescript(schema)
        db.executemany(f'INSERT INTO {table} VALUES ({",".join("?" * len(values[0]))})', values)
    db.close()

with open(os.path.join(exe_dir, 'Subject_B.xml'), 'w', encoding='utf-8') as f:
    f.write('<?xml version="1.0" encoding="utf-8"?>\n<Settings>\n  <Subject SubjectNameJP="サンプル"'
            f' InstallDir={quoteattr(install)} WpApp="word"\n           DatabaseDir={quoteattr(database)}'
            f' DataDir2010={quoteattr(data)} />\n</Settings>\n')
