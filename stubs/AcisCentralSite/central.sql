-- The central site's own database (stand-in server): batch classes it hands out, batches (sent
-- from remote sites, or held for one: ForSite), its admin data (revision, the remote profile's
-- polling schedule in seconds) and the volumes remote sites report.
CREATE TABLE CBatchClass (BatchClassID INTEGER PRIMARY KEY, Name TEXT NOT NULL);
CREATE TABLE CBatch (BatchGUID TEXT PRIMARY KEY COLLATE NOCASE, Name TEXT NOT NULL, BatchClassID INTEGER NOT NULL,
  FromSite TEXT COLLATE NOCASE, ForSite TEXT COLLATE NOCASE, Downloaded INTEGER NOT NULL DEFAULT 0);
CREATE TABLE CAdmin (Name TEXT PRIMARY KEY, Value TEXT NOT NULL);
CREATE TABLE CVolume (SiteGUID TEXT NOT NULL COLLATE NOCASE, Reported DATETIME NOT NULL, Count INTEGER NOT NULL);
INSERT INTO CBatchClass (BatchClassID, Name) VALUES (101, 'Orders'), (102, 'Claims');
INSERT INTO CAdmin (Name, Value) VALUES ('Revision', '1'), ('RSAPollingStart', '2020-01-01T00:00:00'),
  ('RSAPollingInterval', '3600'), ('RSARetryInterval', '900'), ('RSARetryUpto', '28800'),
  ('RSAStatusPollingInterval', '300'), ('InteractivePollingInterval', '10');
