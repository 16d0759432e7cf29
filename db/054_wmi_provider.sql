-- 054 WMI provider: the capture queues (processes of the workflow) and the batches in them.
CREATE TABLE Process (ProcessID INTEGER PRIMARY KEY, Name TEXT NOT NULL, Description TEXT, Program TEXT);
CREATE TABLE BatchCatalog (BatchID INTEGER PRIMARY KEY, ProcessID INTEGER NOT NULL, State INTEGER NOT NULL);
INSERT INTO Process (ProcessID, Name, Description, Program) VALUES (1, 'Scan', 'Scanning', 'Scan.exe');
INSERT INTO Process (ProcessID, Name, Description, Program) VALUES (2, 'Validation', 'Index validation', 'Index.exe');
INSERT INTO Process (ProcessID, Name, Description, Program) VALUES (3, 'Export', 'Export of documents', 'Release.exe');
INSERT INTO BatchCatalog (BatchID, ProcessID, State) VALUES (1, 2, 1);
INSERT INTO BatchCatalog (BatchID, ProcessID, State) VALUES (2, 2, 2);
INSERT INTO BatchCatalog (BatchID, ProcessID, State) VALUES (3, 2, 4);
INSERT INTO BatchCatalog (BatchID, ProcessID, State) VALUES (4, 3, 1);
INSERT INTO KdoProcedure (Name, Body) VALUES ('qryProcess_002', 'SELECT ProcessID, Name, Description, Program FROM Process ORDER BY ProcessID');
