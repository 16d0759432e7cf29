#!/usr/bin/env python3
"""Makes a site as the previous version (9.0, SQL Server, batches in Access files) left it, for 031 Convert:
./031_Convert/previous_site.py SITE (a new site copied from site/, with no database yet). Its database is made from db/*.sql
as the IKdoLib stand-in makes it, then given the previous version's data: schema 900, batch catalog and batch
files (BatchDB/<ID as 8 hex digits>.MDB), a published batch class with its XML, batch class filters."""
import os, sqlite3, sys

root = os.path.dirname(os.path.dirname(os.path.abspath(__file__)))
site = sys.argv[1]

def run_sql(db, folder):
    for name in sorted(f for f in os.listdir(folder) if f.endswith('.sql')):
        db.executescript(open(os.path.join(folder, name)).read())
        if folder.endswith('db'):
            db.execute('INSERT INTO KdoDbFile (Name) VALUES (?)', (name,))

def write(path, text):
    os.makedirs(os.path.dirname(path), exist_ok=True)
    open(path, 'w').write(text)

os.makedirs(os.path.join(site, 'AdminDB'), exist_ok=True)
db = sqlite3.connect(os.path.join(site, 'AdminDB', 'ACSystem.db'))
db.execute('CREATE TABLE KdoDbFile (Name TEXT PRIMARY KEY)')
run_sql(db, os.path.join(root, 'db'))
db.executescript("""
UPDATE DatabaseVars SET SchemaVersion = 900, MajorVersion = 9, MinorVersion = 0, ServicePackNum = 2;
INSERT INTO Processes (ProcessID, UniqueID, Name, Description) VALUES (5, 'KTM.Server', 'KTM Server', 'Transformation server');
INSERT INTO PublishedBatchDef (PubBatchDefID, BatchDefID, Name, LastPublished) VALUES (7, 1, 'Invoices', '2025-03-01 10:00:00');
DELETE FROM BatchCatalog;
INSERT INTO BatchCatalog (BatchID, ProcessID, State, ExternalBatchID, BatchDefID, BatchName, ClassName, BatchGUID)
  VALUES (1, 2, 2, 26, 7, 'March invoices', 'Invoices', '{6F1D2A3B-0000-4000-8000-00000000001A}'),
         (2, 5, 2, 27, 7, 'April invoices', 'Invoices', '{6F1D2A3B-0000-4000-8000-00000000001B}');
INSERT INTO BatchClassFilter (UserID, BatchClassName, ProcessID) VALUES ('anna', 'Invoices', 2), ('anna', 'Letters', 2), ('ben', 'Letters', 3);
""")
db.commit()
db.close()
for batch_id, name, pages in ((26, 'March invoices', 2), (27, 'April invoices', 1)):
    path = os.path.join(site, 'BatchDB', '%08X.MDB' % batch_id)
    os.makedirs(os.path.dirname(path), exist_ok=True)
    batch = sqlite3.connect(path)
    run_sql(batch, os.path.join(root, 'db', 'batch'))
    batch.execute('INSERT INTO Batch (BatchID, PublishedBatchDefID, BatchName, State) VALUES (?, 3, ?, 2)', (batch_id, name))
    batch.execute('INSERT INTO Document (DocumentID, BatchID, FormTypeName) VALUES (1, ?, ?)', (batch_id, 'Invoice'))
    for page in range(1, pages + 1):
        batch.execute('INSERT INTO BatchPage (PageID, BatchID, DocumentID, ImageFile) VALUES (?, ?, 1, ?)', (page, batch_id, '%08X.tif' % page))
    batch.commit()
    batch.close()
write(os.path.join(site, 'PubTypes', '00000001.pub', '00000001.xml'), '<Admin/>\n')
write(os.path.join(site, 'PubTypes', 'Scripts', 'Invoices.sbl'), "' Invoices script\n")
write(os.path.join(site, 'PubTypes', 'Samples', '00000001', 'Sample1.tif'), 'sample\n')
os.makedirs(os.path.join(site, 'Logs'), exist_ok=True)
config = os.path.join(site, 'Config', 'ACConfig.xml')
text = open(config).read()
if '<PreviousVersion>' not in text:
    text = text.replace('</ACConfig>', '  <PreviousVersion>9.0</PreviousVersion>\n  <ObroVia>\n    <DBMS>SQLServer</DBMS>\n    <BatchStorageOption>0</BatchStorageOption>\n  </ObroVia>\n</ACConfig>')
    open(config, 'w').write(text)
