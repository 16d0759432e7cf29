-- The conversion of a previous version's site (031 Convert, 043 ConvertEngine, lib/Galtarix.DatabaseMaintenance); named to
-- run after 054_wmi_provider.sql, whose tables it extends.
-- The database's version: SchemaVersion (lib/Galtarix.DatabaseMaintenance Updater.CurrentSchemaVersion) and the
-- product version whose database it is; ServicePackNum of that version.
CREATE TABLE DatabaseVars (DatabaseID INTEGER PRIMARY KEY, SchemaVersion INTEGER NOT NULL, MajorVersion INTEGER NOT NULL,
  MinorVersion INTEGER NOT NULL, ServicePackNum INTEGER NOT NULL DEFAULT 0);
INSERT INTO DatabaseVars (DatabaseID, SchemaVersion, MajorVersion, MinorVersion) VALUES (1, 1100, 11, 0);
-- The batch catalog (054_wmi_provider.sql) with each batch's name, class and file (BatchDB/<ExternalBatchID as 8 hex digits>.mdb);
-- FilterFlags 1: the batch filters of the modules see the batch.
ALTER TABLE BatchCatalog ADD COLUMN ExternalBatchID INTEGER;
ALTER TABLE BatchCatalog ADD COLUMN BatchDefID INTEGER;
ALTER TABLE BatchCatalog ADD COLUMN BatchName TEXT;
ALTER TABLE BatchCatalog ADD COLUMN ClassName TEXT;
ALTER TABLE BatchCatalog ADD COLUMN BatchGUID TEXT;
ALTER TABLE BatchCatalog ADD COLUMN ValProfileKey INTEGER NOT NULL DEFAULT 0;
ALTER TABLE BatchCatalog ADD COLUMN FilterFlags INTEGER NOT NULL DEFAULT 0;
CREATE TABLE BatchCatCustomStringStorage (ExternalBatchID INTEGER NOT NULL, Name TEXT NOT NULL, Value TEXT);
-- Batch classes as published: the latest publication of each, when it was made, deleted classes.
ALTER TABLE BatchDef ADD COLUMN Deleted INTEGER NOT NULL DEFAULT 0;
ALTER TABLE PublishedBatchDef ADD COLUMN LastPublished TEXT;
DROP VIEW BatchDefID;
CREATE VIEW BatchDefID AS SELECT b.BatchDefID AS OriginalBatchDefID, b.Name, p.PubBatchDefID AS PublishedBatchDefID,
  p.LastPublished, b.Deleted FROM BatchDef b
  LEFT JOIN PublishedBatchDef p ON p.PubBatchDefID = (SELECT MAX(PubBatchDefID) FROM PublishedBatchDef WHERE BatchDefID = b.BatchDefID);
-- The previous version's batch class filters (a user's batch classes in a module) and the stored filters (filter XML).
CREATE TABLE BatchClassFilter (UserID TEXT NOT NULL, BatchClassName TEXT NOT NULL, ProcessID INTEGER NOT NULL);
CREATE TABLE BatchFilter (UserID TEXT NOT NULL, ProcessID INTEGER NOT NULL, FilterID TEXT NOT NULL, BatchFilter TEXT,
  PRIMARY KEY (UserID, ProcessID, FilterID));
INSERT INTO KdoProcedure (Name, Body) VALUES ('procAddBatchFilter',
'INSERT OR REPLACE INTO BatchFilter (UserID, ProcessID, FilterID, BatchFilter) VALUES (@UserID, @ProcessID, @FilterID, @BatchFilter)');
-- Batches in a KTM module (Processes of 002_acis_configuration.sql whose UniqueID begins with KTM) get FilterFlags 1.
INSERT INTO KdoProcedure (Name, Body) VALUES ('procUpgradeFilterFlags',
'UPDATE BatchCatalog SET FilterFlags = 1 WHERE FilterFlags = 0 AND ProcessID IN (SELECT ProcessID FROM Processes WHERE UniqueID LIKE ''KTM%'')');
-- The schema upgrade from an earlier version's schema: the tables are current already, the version is recorded.
INSERT INTO KdoProcedure (Name, Body) VALUES ('procUpgradeSchema',
'UPDATE DatabaseVars SET SchemaVersion = @ToVersion, MajorVersion = @ToVersion / 100, MinorVersion = @ToVersion % 100 WHERE DatabaseID = 1 AND SchemaVersion = @FromVersion');
-- SQL Server's REVERT (043 sends it after opening the database): SQLite has no execution context to return to.
INSERT INTO KdoProcedure (Name, Body) VALUES ('REVERT', 'SELECT 1');
