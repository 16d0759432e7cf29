-- Remote synchronization agent (part 013, lib/Galtarix.ACIClient): the remote site's batches to
-- send (at this site, with no distributed-capture GUID yet: neither sent nor taken from a central
-- site), what was sent (AcisRTransfer; the batch's GUID in its custom storage), batches and batch
-- classes taken from the central site, and the agent's properties (admin revision, polling
-- schedule, volume counts) in AcisRProperty.
INSERT INTO KdoProcedure (Name, Body) VALUES ('procRsaCentralSite', 'SELECT SiteURL, UserID, Password FROM AcisRCentralSite WHERE SiteGUID = @strSiteGUID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procRsaBatch', 'SELECT BatchID, Name, BatchClassID FROM Batch WHERE BatchID = @nBatchID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procRsaBatchesToSend',
  'SELECT BatchID, Name, BatchClassID FROM Batch WHERE SiteID = (SELECT MIN(SiteID) FROM SiteInfo)
   AND BatchID NOT IN (SELECT BatchID FROM BatchCustomStorage WHERE Name = ''AcisBatchGUID'') ORDER BY BatchID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procRsaBatchSent',
  'UPDATE Batch SET SiteID = @nCentralSiteID WHERE BatchID = @nBatchID;
   INSERT OR REPLACE INTO AcisRTransfer (BatchGUID, CentralSiteGUID) VALUES (@strBatchGUID, @strSiteGUID);
   INSERT OR REPLACE INTO BatchCustomStorage (BatchID, Name, Value) VALUES (@nBatchID, ''AcisBatchGUID'', @strBatchGUID)');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procRsaSentBatches',
  'SELECT Value FROM BatchCustomStorage WHERE Name = ''AcisBatchGUID'' AND (@nBatchID = 0 OR BatchID = @nBatchID)');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procRsaSaveBatchClass',
  'INSERT OR REPLACE INTO BatchClass (BatchClassID, Name) VALUES (@nBatchClassID, @strName)');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procRsaSaveDownloadedBatch',
  'INSERT INTO Batch (Name, BatchClassID, BatchType, Recalled, CreationSiteID, SiteID)
   VALUES (@strName, @nBatchClassID, 0, 0, @nCentralSiteID, (SELECT MIN(SiteID) FROM SiteInfo));
   INSERT INTO BatchCustomStorage (BatchID, Name, Value) VALUES (last_insert_rowid(), ''AcisBatchGUID'', @strBatchGUID)');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procRsaSetProperty',
  'INSERT OR REPLACE INTO AcisRProperty (Name, Value) VALUES (@strName, @strValue)');
