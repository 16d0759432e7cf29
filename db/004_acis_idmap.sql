-- ACIS ID translations (part 004): original to new IDs per batch-class GUID, table and column.
CREATE TABLE AcisIdMap (
  BatchDefGUID TEXT NOT NULL COLLATE NOCASE,
  TableName TEXT NOT NULL COLLATE NOCASE,
  ColumnName TEXT NOT NULL COLLATE NOCASE,
  OriginalID INTEGER NOT NULL,
  NewID INTEGER NOT NULL);
INSERT INTO KdoProcedure (Name, Body) VALUES ('procGetAcisIdMapTranslations',
  'SELECT TableName, ColumnName, OriginalID, NewID FROM AcisIdMap WHERE BatchDefGUID = @strBatchDefGUID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procRetrieveNewIdFromAcisIdMap',
  'SELECT NewID FROM AcisIdMap WHERE BatchDefGUID = @strBatchDefGUID AND TableName = @strTableName AND ColumnName = @strColumnName AND OriginalID = @nInputID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procRetrieveOrigiIDFrmAciIDMap',
  'SELECT OriginalID FROM AcisIdMap WHERE BatchDefGUID = @strBatchDefGUID AND TableName = @strTableName AND ColumnName = @strColumnName AND NewID = @nInputID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procDeleteAcisIDMapTranslation',
  'DELETE FROM AcisIdMap WHERE BatchDefGUID = @strBatchDefGUID');
