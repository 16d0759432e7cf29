-- Batch classes as import/export moves them (024, lib/Galtarix.DBCopy with its AcMap.xml; the tables are in
-- 008_admin_data_substitution.sql) and as the admin API stand-in (048) publishes and assigns them.
-- RelVersion: the release a batch class was made with; an old admin database offers those above 2.
ALTER TABLE BatchDef ADD COLUMN RelVersion INTEGER NOT NULL DEFAULT 3;
-- The current name of each batch class by its ID.
CREATE VIEW BatchDefID AS SELECT BatchDefID AS OriginalBatchDefID, Name FROM BatchDef;
-- Published batch classes, each made from a batch class.
CREATE TABLE PublishedBatchDef (PubBatchDefID INTEGER PRIMARY KEY, BatchDefID INTEGER NOT NULL, Name TEXT NOT NULL);
-- Remote-site (KCNS) profiles and the batch classes assigned to them.
CREATE TABLE RSProfile (RSProfileID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Description TEXT);
CREATE TABLE BatchDef_RSProfile (BatchDefID INTEGER NOT NULL, RSProfileID INTEGER NOT NULL);
-- Rights on batch classes (050_profiles.sql: ProfileRight TableType 3, RightID the batch class name).
INSERT INTO KdoProcedure (Name, Body) VALUES ('procLinkToDefaultGroup',
'DELETE FROM ProfileRight WHERE @bDeleteRelationships = 1 AND TableType = @lTableType AND RightID = @strRightID;
INSERT OR IGNORE INTO ProfileRight (ProfilePrimaryKey, TableType, RightID) SELECT GroupKey, @lTableType, @strRightID FROM ProfileDefaultGroup WHERE TableType = @lTableType');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procGetRSProfWithoutBCs',
'SELECT Name FROM RSProfile WHERE RSProfileID NOT IN (SELECT RSProfileID FROM BatchDef_RSProfile)');
