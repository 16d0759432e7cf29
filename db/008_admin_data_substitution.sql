-- Batch class definitions that part 008 (admin data substitution) rewrites, and part 009
-- (credential management) reads: batch and document classes, export connectors (release
-- scripts) and their setups per batch class, release links, custom properties, field storage.
CREATE TABLE IF NOT EXISTS BatchDef (BatchDefID INTEGER PRIMARY KEY, Name TEXT NOT NULL, ImageDir TEXT);
CREATE TABLE IF NOT EXISTS DocumentDef (DocDefID INTEGER PRIMARY KEY, Name TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS BatchDef_DocDef (BatchDefID INTEGER NOT NULL, DocDefID INTEGER NOT NULL, PRIMARY KEY (BatchDefID, DocDefID));
CREATE TABLE IF NOT EXISTS ReleaseScript (RelScriptID INTEGER PRIMARY KEY, DisplayName TEXT NOT NULL, SetupProgID TEXT,
  SupportsCustomEncryption INTEGER NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS ReleaseSetup (RelSetupID INTEGER PRIMARY KEY, BatchDefID INTEGER NOT NULL, DocDefID INTEGER NOT NULL,
  RelScriptID INTEGER NOT NULL, Name TEXT NOT NULL, UserName TEXT NOT NULL DEFAULT '', Password TEXT NOT NULL DEFAULT '',
  ConnectString TEXT, ReleaseDir TEXT, TextFileDir TEXT, GaltarixPDFDir TEXT);
-- SourceType: 0 index field, 1 text constant, 2 variable, 3 batch field. Destination names the
-- connector's target, e.g. "Default Storage Folder#<segment>#1" for a folder's path segments.
CREATE TABLE IF NOT EXISTS ReleaseLink (ReleaseLinkID INTEGER PRIMARY KEY, RelSetupID INTEGER NOT NULL, Source TEXT,
  SourceType INTEGER NOT NULL, Destination TEXT);
CREATE TABLE IF NOT EXISTS CustomProperty (CustomPropertyID INTEGER PRIMARY KEY, RelSetupID INTEGER NOT NULL,
  Name TEXT NOT NULL, Value TEXT, PathSubstitution INTEGER NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS FieldDef (FieldDefID INTEGER PRIMARY KEY, Name TEXT NOT NULL, OriginalName TEXT);
CREATE TABLE IF NOT EXISTS UserFldDef (FieldDefID INTEGER NOT NULL, BatchDefID INTEGER NOT NULL);
CREATE TABLE IF NOT EXISTS IndexField (FieldDefID INTEGER NOT NULL, DocDefID INTEGER NOT NULL);
CREATE TABLE IF NOT EXISTS FieldDefCustomStringStorage (FieldDefID INTEGER NOT NULL, Name TEXT NOT NULL, Value TEXT,
  PRIMARY KEY (FieldDefID, Name));

INSERT INTO KdoProcedure (Name, Body) VALUES ('qryBatchDef_FromID', 'SELECT * FROM BatchDef WHERE BatchDefID = @BatchDefID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('qryReleaseSetup_002',
  'SELECT * FROM ReleaseSetup WHERE BatchDefID = @BatchDefID ORDER BY RelSetupID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procGetReleaseSetupCustomProps',
  'SELECT CustomProperty.* FROM CustomProperty INNER JOIN ReleaseSetup ON ReleaseSetup.RelSetupID = CustomProperty.RelSetupID
   WHERE ReleaseSetup.BatchDefID = @lBatchDefID ORDER BY CustomProperty.RelSetupID, CustomProperty.CustomPropertyID');

-- Sample batch classes. User names and passwords are stored as the admin module stores them:
-- ACUtil-encoded (001); setup 2's connector encrypts them first (ReleaseLib stand-in, by its
-- setup ProgID), setup 3's with its Object_ID (TAPCommon Crypto). Plain: scan/secret1, dbuser/dbpass.
INSERT INTO BatchDef (BatchDefID, Name, ImageDir) VALUES (1, 'Invoices', '\\OLDSRV\Images\Invoices'), (2, 'Letters', 'C:\Images\Letters');
INSERT INTO DocumentDef (DocDefID, Name) VALUES (1, 'Invoice'), (2, 'Letter');
INSERT INTO BatchDef_DocDef (BatchDefID, DocDefID) VALUES (1, 1), (2, 2);
INSERT INTO ReleaseScript (RelScriptID, DisplayName, SetupProgID, SupportsCustomEncryption) VALUES
  (1, 'Text Export', 'Galtarix.TextRelease.Setup', 0), (2, 'Database Export', 'Galtarix.DBRelease.Setup', 1);
INSERT INTO ReleaseSetup (RelSetupID, BatchDefID, DocDefID, RelScriptID, Name, UserName, Password, ConnectString, ReleaseDir, TextFileDir, GaltarixPDFDir) VALUES
  (1, 1, 1, 1, 'Text Export', 'z0DbIsZLl3oArocWh7miYjw==', 'x6apLDGxQ0cgcLUoZZ+RZbQ==', '', '\\OLDSRV\Release', '', ''),
  (2, 1, 1, 2, 'Database Export', 't4jlLWDxWHeekcyVn8rCng8ex6T3ay5MF', 'uAjOF+UREOhWjfbtH0ZIba1lGpmQ6DCWH', 'DSN=OldDb', '', '', ''),
  (3, 2, 2, 1, 'Text Export',
   'spFX7hYRQvleaQUHpxqjSJCWTina9muGuFXxJT2osQtydW4P4JHHvvwV+dC5InRf1SS4al0O55rgxdz7EooO23StITqLjtm+rZitGJHPuLfhGYPaEaZSm6WflZksQYVGo',
   'y46rtsEzVdEPmhhbYxCwgSwH3RyyGN3mAOAzLw9tqadG49cTu3pxtihceJz++Vd9DucNOrnYPPl76e2gB2zqxRD6AQd6QyG5SqpFfLKpCTQ6MbqFqqtnV8qEhfj280eT5',
   '', '', '', '');
INSERT INTO ReleaseLink (RelSetupID, Source, SourceType, Destination) VALUES
  (1, '\\OLDSRV\Archive', 1, 'Archive Path'),
  (2, 'Amount', 0, 'AMOUNT'),
  (3, '\\OLDSRV', 1, 'Default Storage Folder#1#1'),
  (3, 'Letters', 1, 'Default Storage Folder#2#1');
INSERT INTO CustomProperty (RelSetupID, Name, Value, PathSubstitution) VALUES
  (1, 'Index Folder', '\\OLDSRV\Index', 1),
  (3, 'Object_ID', '{3F2A9C41-7B6D-4E8A-9C1F-2D5E6A7B8C90}', 0),
  (3, 'IMG Default Storage', 'True', 0);
