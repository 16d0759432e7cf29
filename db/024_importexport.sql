-- Batch classes as import/export (024, lib/Galtarix.DBCopy with its AcMap.xml) and the admin API stand-in (048) move them:
-- the batch class, its batch fields and its document class links; RelVersion tells an old admin database's classes.
CREATE TABLE IF NOT EXISTS BatchDef (BatchDefID INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT NOT NULL, Description TEXT, ImageDir TEXT, RelVersion INTEGER NOT NULL DEFAULT 3);
CREATE TABLE IF NOT EXISTS UserFldDef (UserFldDefID INTEGER PRIMARY KEY AUTOINCREMENT, BatchDefID INTEGER NOT NULL, FieldDefID INTEGER, Name TEXT NOT NULL, DefaultValue TEXT);
CREATE TABLE IF NOT EXISTS DocumentDef (DocDefID INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS BatchDef_DocDef (BatchDefID INTEGER NOT NULL, DocDefID INTEGER NOT NULL);
-- The current name of each batch class by its ID.
CREATE VIEW IF NOT EXISTS BatchDefID AS SELECT BatchDefID AS OriginalBatchDefID, Name FROM BatchDef;
-- Published batch classes, each made from a batch class.
CREATE TABLE IF NOT EXISTS PublishedBatchDef (PubBatchDefID INTEGER PRIMARY KEY AUTOINCREMENT, BatchDefID INTEGER NOT NULL, Name TEXT NOT NULL);
-- User and group profiles; rights on items (TableType 1: batch class, RightID its name); IsDefault marks the default group.
CREATE TABLE IF NOT EXISTS UserProfile (ProfileID INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT NOT NULL, IsGroup INTEGER NOT NULL DEFAULT 0, IsDefault INTEGER NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS ProfileRight (ProfileID INTEGER NOT NULL, TableType INTEGER NOT NULL, RightID TEXT NOT NULL);
INSERT INTO UserProfile (Name, IsGroup, IsDefault) SELECT 'Administrators', 1, 1 WHERE NOT EXISTS (SELECT 1 FROM UserProfile WHERE IsDefault = 1);
-- Remote-site (KCNS) profiles and the batch classes assigned to them.
CREATE TABLE IF NOT EXISTS RSProfile (RSProfileID INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT NOT NULL, Description TEXT);
CREATE TABLE IF NOT EXISTS BatchDef_RSProfile (BatchDefID INTEGER NOT NULL, RSProfileID INTEGER NOT NULL);
INSERT INTO KdoProcedure (Name, Body) VALUES ('procLinkToDefaultGroup',
'DELETE FROM ProfileRight WHERE @bDeleteRelationships = 1 AND TableType = @lTableType AND RightID = @strRightID;
INSERT INTO ProfileRight (ProfileID, TableType, RightID) SELECT ProfileID, @lTableType, @strRightID FROM UserProfile p WHERE IsDefault = 1
 AND NOT EXISTS (SELECT 1 FROM ProfileRight r WHERE r.ProfileID = p.ProfileID AND r.TableType = @lTableType AND r.RightID = @strRightID)');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procGetRSProfWithoutBCs',
'SELECT Name FROM RSProfile WHERE RSProfileID NOT IN (SELECT RSProfileID FROM BatchDef_RSProfile)');
