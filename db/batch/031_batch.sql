-- Schema of a batch database (one SQLite file per batch, <ServerPath>/BatchDB/<BatchID as 8 hex digits>.mdb), made
-- by the IKdoLib stand-in's CreateBatch from db/batch/*.sql in name order. A previous version's batch file has the
-- same tables under its own batch ID.
CREATE TABLE Batch (BatchID INTEGER PRIMARY KEY, PublishedBatchDefID INTEGER NOT NULL, BatchName TEXT NOT NULL,
  BatchGUID TEXT, State INTEGER NOT NULL DEFAULT 2, QueueID INTEGER, AcisPUtilSignature INTEGER NOT NULL DEFAULT 0);
CREATE TABLE Document (DocumentID INTEGER PRIMARY KEY, BatchID INTEGER NOT NULL, FormTypeName TEXT);
CREATE TABLE BatchPage (PageID INTEGER PRIMARY KEY, BatchID INTEGER NOT NULL, DocumentID INTEGER, ImageFile TEXT,
  PageSignature INTEGER NOT NULL DEFAULT 0);
CREATE TABLE ImageDirCopy (ImageDir TEXT);
-- The stand-in's named procedures and queries (none in a batch database).
CREATE TABLE KdoProcedure (Name TEXT PRIMARY KEY COLLATE NOCASE, Body TEXT NOT NULL);
