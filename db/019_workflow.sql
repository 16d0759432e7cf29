-- Workflow (parts 019, 021, 027): batch classes and their modules, workflow agents and custom
-- storage, batches, states and sites; the engine's named queries (procWF*).
CREATE TABLE BatchClass (BatchClassID INTEGER PRIMARY KEY, Name TEXT NOT NULL);
CREATE TABLE BatchClassCustomStorage (BatchClassID INTEGER NOT NULL, Name TEXT NOT NULL COLLATE NOCASE, Value TEXT NOT NULL,
  PRIMARY KEY (BatchClassID, Name));
CREATE TABLE BatchClassModule (BatchClassID INTEGER NOT NULL, Sequence INTEGER NOT NULL, ModuleID TEXT NOT NULL,
  Name TEXT NOT NULL, QueueID INTEGER NOT NULL, ProcessID INTEGER NOT NULL, DefaultSiteID INTEGER NOT NULL);
CREATE TABLE BatchClassWorkflowAgent (BatchClassID INTEGER NOT NULL, Sequence INTEGER NOT NULL, ProgID TEXT NOT NULL);
CREATE TABLE WorkflowState (StateID INTEGER PRIMARY KEY, Name TEXT NOT NULL);
CREATE TABLE RemoteSite (SiteID INTEGER PRIMARY KEY, Name TEXT NOT NULL, GUID TEXT NOT NULL, IsCentral INTEGER NOT NULL);
CREATE TABLE Batch (BatchID INTEGER PRIMARY KEY, Name TEXT NOT NULL, BatchClassID INTEGER NOT NULL, BatchType INTEGER NOT NULL,
  Recalled INTEGER NOT NULL, CreationSiteID INTEGER NOT NULL, SiteID INTEGER NOT NULL);
CREATE TABLE BatchCustomStorage (BatchID INTEGER NOT NULL, Name TEXT NOT NULL COLLATE NOCASE, Value TEXT NOT NULL,
  PRIMARY KEY (BatchID, Name));
CREATE TABLE BatchAccess (BatchID INTEGER NOT NULL, Kind TEXT NOT NULL, Name TEXT NOT NULL);

INSERT INTO WorkflowState (StateID, Name) VALUES (1, 'Ready'), (2, 'In Progress'), (4, 'Suspended'), (8, 'Error');
INSERT INTO RemoteSite (SiteID, Name, GUID, IsCentral) VALUES
  (1, 'Site1', '{6B1D7E52-0C4A-4F7B-9D1E-3A2F5C8B9E01}', 1),
  (2, 'North', '{0F3C2A77-91B4-4D2E-8C5A-7E1B9D4F6A23}', 0);
-- Sample batch class: scan, recognition, validation, export; the CaptureHost example agent routes it.
INSERT INTO BatchClass (BatchClassID, Name) VALUES (1, 'Invoices'), (2, 'Letters');
INSERT INTO BatchClassModule (BatchClassID, Sequence, ModuleID, Name, QueueID, ProcessID, DefaultSiteID) VALUES
  (1, 1, 'scan.exe', 'Scan', 1, 11, 2),
  (1, 2, 'fp.exe', 'Recognition Server', 2, 12, 1),
  (1, 3, 'index.exe', 'Validation', 3, 13, 1),
  (1, 4, 'release.exe', 'Export', 4, 14, 1);
INSERT INTO BatchClassWorkflowAgent (BatchClassID, Sequence, ProgID) VALUES (1, 1, 'CaptureHost.SampleWorkflowAgent');
INSERT INTO BatchClassCustomStorage (BatchClassID, Name, Value) VALUES (1, 'Galtarix.ACWFSample.NET.Confidence', '90');
INSERT INTO Batch (BatchID, Name, BatchClassID, BatchType, Recalled, CreationSiteID, SiteID) VALUES (1, 'Batch 1', 1, 0, 0, 2, 2);

INSERT INTO KdoProcedure (Name, Body) VALUES ('procWFGetBatch',
  'SELECT b.Name, b.BatchClassID, c.Name AS BatchClassName, b.BatchType, b.Recalled, b.CreationSiteID, b.SiteID FROM Batch b JOIN BatchClass c ON c.BatchClassID = b.BatchClassID WHERE b.BatchID = @BatchID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procWFGetSites', 'SELECT SiteID, Name, GUID, IsCentral FROM RemoteSite ORDER BY SiteID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procWFGetStates', 'SELECT StateID, Name FROM WorkflowState ORDER BY StateID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procWFGetModules',
  'SELECT ModuleID, Name, QueueID, ProcessID, DefaultSiteID FROM BatchClassModule WHERE BatchClassID = @BatchClassID ORDER BY Sequence');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procWFGetAgents',
  'SELECT ProgID FROM BatchClassWorkflowAgent WHERE BatchClassID = @BatchClassID ORDER BY Sequence');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procWFGetBatchClassStorage',
  'SELECT Name, Value FROM BatchClassCustomStorage WHERE BatchClassID = @BatchClassID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procWFGetBatchStorage', 'SELECT Name, Value FROM BatchCustomStorage WHERE BatchID = @BatchID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procWFSetBatchStorage',
  'INSERT OR REPLACE INTO BatchCustomStorage (BatchID, Name, Value) VALUES (@BatchID, @Name, @Value)');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procWFGrantBatchAccess', 'INSERT INTO BatchAccess (BatchID, Kind, Name) VALUES (@BatchID, @Kind, @Name)');
