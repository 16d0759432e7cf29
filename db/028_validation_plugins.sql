-- Validation plug-ins (part 028) and their associations with document classes (AbsDB
-- AbsValidationPlugIn / AbsValidationPlugInAssoc); document classes and index fields as in 008.
CREATE TABLE IF NOT EXISTS DocumentDef (DocDefID INTEGER PRIMARY KEY, Name TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS FieldDef (FieldDefID INTEGER PRIMARY KEY, Name TEXT NOT NULL, OriginalName TEXT);
CREATE TABLE IF NOT EXISTS IndexField (FieldDefID INTEGER NOT NULL, DocDefID INTEGER NOT NULL);
CREATE TABLE ValidationPlugIn (ValidationPlugInID INTEGER PRIMARY KEY, Name TEXT NOT NULL,
  SetupProgID TEXT NOT NULL, RuntimeProgID TEXT NOT NULL);
CREATE TABLE ValidationPlugInAssoc (ValidationPlugInAssocID INTEGER PRIMARY KEY, DocDefID INTEGER NOT NULL,
  ValidationPlugInID INTEGER NOT NULL, Name TEXT NOT NULL, RuntimeEventsCaught INTEGER NOT NULL DEFAULT 0,
  ProcessOnlyIndexFieldName TEXT NOT NULL DEFAULT '', CustomStorageString TEXT NOT NULL DEFAULT '');
INSERT INTO KdoProcedure (Name, Body) VALUES ('qryDocumentDef_FromName', 'SELECT DocDefID, Name FROM DocumentDef WHERE Name = @Name');
INSERT INTO KdoProcedure (Name, Body) VALUES ('qryDocumentDef_FromID', 'SELECT DocDefID, Name FROM DocumentDef WHERE DocDefID = @DocDefID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('qryIndexFields_FromDocDef',
  'SELECT f.FieldDefID, f.Name FROM IndexField i JOIN FieldDef f ON f.FieldDefID = i.FieldDefID WHERE i.DocDefID = @DocDefID ORDER BY f.FieldDefID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('qryValPlugInAssoc_FromDocDef',
  'SELECT a.*, p.SetupProgID, p.RuntimeProgID FROM ValidationPlugInAssoc a JOIN ValidationPlugIn p ON p.ValidationPlugInID = a.ValidationPlugInID WHERE a.DocDefID = @DocDefID ORDER BY a.ValidationPlugInAssocID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('qryValPlugInAssoc_FromName',
  'SELECT a.*, p.SetupProgID, p.RuntimeProgID FROM ValidationPlugInAssoc a JOIN ValidationPlugIn p ON p.ValidationPlugInID = a.ValidationPlugInID JOIN DocumentDef d ON d.DocDefID = a.DocDefID WHERE d.Name = @DocDefName AND a.Name = @Name');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procUpdateValPlugInAssoc',
  'UPDATE ValidationPlugInAssoc SET Name = @Name, RuntimeEventsCaught = @RuntimeEventsCaught, ProcessOnlyIndexFieldName = @ProcessOnlyIndexFieldName, CustomStorageString = @CustomStorageString WHERE ValidationPlugInAssocID = @ValidationPlugInAssocID');
-- Part 016 (database lookup) on a customer form: look the customer number up, fill name and city.
INSERT INTO DocumentDef (DocDefID, Name) VALUES (16, 'Customer Form');
INSERT INTO FieldDef (FieldDefID, Name) VALUES (1601, 'CustomerNo'), (1602, 'CustomerName'), (1603, 'City');
INSERT INTO IndexField (FieldDefID, DocDefID) VALUES (1601, 16), (1602, 16), (1603, 16);
INSERT INTO ValidationPlugIn (ValidationPlugInID, Name, SetupProgID, RuntimeProgID) VALUES
  (16, 'Database Validation', 'DbValPlugin.DbValPluginSetup', 'DbValPlugin.DbValPluginRuntime');
INSERT INTO ValidationPlugInAssoc (ValidationPlugInAssocID, DocDefID, ValidationPlugInID, Name) VALUES
  (1, 16, 16, 'CustomerLookup');
