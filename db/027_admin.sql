-- Administration objects that the admin host lists (part 027): document and folder classes,
-- field types (batch classes and remote sites are in 019_workflow.sql, users and groups in 050_profiles.sql).
CREATE TABLE DocumentClass (DocumentClassID INTEGER PRIMARY KEY, Name TEXT NOT NULL);
CREATE TABLE FolderClass (FolderClassID INTEGER PRIMARY KEY, Name TEXT NOT NULL);
CREATE TABLE FieldType (FieldTypeID INTEGER PRIMARY KEY, Name TEXT NOT NULL);
INSERT INTO DocumentClass (DocumentClassID, Name) VALUES (1, 'Invoice'), (2, 'Letter');
INSERT INTO FolderClass (FolderClassID, Name) VALUES (1, 'Customer');
INSERT INTO FieldType (FieldTypeID, Name) VALUES (1, 'Amount'), (2, 'Date'), (3, 'Name');
