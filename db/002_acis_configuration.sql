-- Distributed capture (ACIS), parts 002 and 003: the central site's configuration (AcisC*: remote
-- sites, site profiles and their modules, batch classes, licences and site priorities, options,
-- failover central sites), the remote site's list of central sites (AcisR*), and the batch catalog
-- that both read (processes, batch classes and their queues; BCDBCom stand-in, whose users and rights
-- are the user profiles of 050_profiles.sql).
ALTER TABLE SiteInfo ADD COLUMN VersionNumber INTEGER NOT NULL DEFAULT 10;
CREATE TABLE DatabaseVersion (Version INTEGER NOT NULL, ServicePackNum TEXT NOT NULL);
INSERT INTO DatabaseVersion (Version, ServicePackNum) VALUES (10, '0');
UPDATE KdoProcedure SET Body = 'SELECT SiteID, SiteName, SiteGuid, VersionNumber FROM SiteInfo' WHERE Name = 'procGetSiteInfo';

CREATE TABLE AcisCSite (SiteGUID TEXT PRIMARY KEY COLLATE NOCASE, SiteName TEXT NOT NULL, SiteID INTEGER NOT NULL DEFAULT -1,
  ProfileID TEXT, Revision INTEGER NOT NULL DEFAULT 1, ACVersion TEXT, LastUpload DATETIME, LastDownloadStart DATETIME,
  LastDownloadComplete DATETIME, ACISAdminRevision INTEGER NOT NULL DEFAULT 0, BatchCatalogRevision INTEGER NOT NULL DEFAULT 0,
  LicenseVersion INTEGER NOT NULL DEFAULT 0, OldLicenseActivation TEXT, NewLicenseActivation TEXT,
  DatabaseVersion INTEGER NOT NULL DEFAULT 10);
CREATE TABLE AcisCProfile (ProfileID TEXT PRIMARY KEY COLLATE NOCASE, Name TEXT NOT NULL UNIQUE COLLATE NOCASE,
  System INTEGER NOT NULL DEFAULT 0, Revision INTEGER NOT NULL DEFAULT 1, CentralControl INTEGER NOT NULL DEFAULT 0,
  RSAPollingStart DATETIME, RSAPollingInterval INTEGER NOT NULL DEFAULT 86400, RSARetryInterval INTEGER NOT NULL DEFAULT 900,
  RSARetryUpto INTEGER NOT NULL DEFAULT 28800, RSAStatusPollingInterval INTEGER NOT NULL DEFAULT 300,
  InteractivePollingInterval INTEGER NOT NULL DEFAULT 10, AllowAllBatchClasses INTEGER NOT NULL DEFAULT 1,
  RescanLocation INTEGER NOT NULL DEFAULT 1, RetainImages INTEGER NOT NULL DEFAULT 1);
CREATE TABLE AcisCProcess (AcisCProcessID TEXT PRIMARY KEY, ProfileID TEXT NOT NULL COLLATE NOCASE, UniqueID TEXT NOT NULL COLLATE NOCASE,
  AcisCBatchClassID TEXT, Location INTEGER NOT NULL DEFAULT 1, SiteGUID TEXT COLLATE NOCASE);
CREATE TABLE AcisCBatchClass (AcisCBatchClassID TEXT PRIMARY KEY, ProfileID TEXT NOT NULL COLLATE NOCASE, BatchClassID INTEGER NOT NULL,
  OverrideModuleID TEXT, RescanLocation INTEGER NOT NULL DEFAULT 1, RetainImages INTEGER NOT NULL DEFAULT 1);
CREATE TABLE AcisCLicense (AcisCLicenseID TEXT PRIMARY KEY, ProfileID TEXT NOT NULL COLLATE NOCASE, LicenseID INTEGER NOT NULL,
  Count INTEGER NOT NULL DEFAULT 0);
CREATE TABLE AcisCVolLicenseLimit (AcisCVolLicenseLimitID TEXT PRIMARY KEY, ProfileID TEXT NOT NULL COLLATE NOCASE,
  LicenseID INTEGER NOT NULL, Period INTEGER NOT NULL, PeriodicLimit INTEGER NOT NULL DEFAULT 0, AbsoluteLimit INTEGER NOT NULL DEFAULT 0);
CREATE TABLE AcisCSitePriorityList (AcisCSitePriorityListID TEXT PRIMARY KEY, ProfileID TEXT NOT NULL COLLATE NOCASE,
  SiteGUID TEXT NOT NULL COLLATE NOCASE, Priority INTEGER NOT NULL DEFAULT 0);
CREATE TABLE AcisCFailoverSite (SiteGUID TEXT PRIMARY KEY COLLATE NOCASE, SiteName TEXT NOT NULL, SiteURL TEXT NOT NULL);
-- DefaultBehavior: AcisOption of the profile a new remote site gets (1: the Default profile).
CREATE TABLE AcisCOptions (DefaultBehavior INTEGER NOT NULL, LicenseCheckSum INTEGER NOT NULL DEFAULT 0,
  CentralSiteProfileID TEXT NOT NULL, AdminRevision INTEGER NOT NULL DEFAULT 0);
CREATE TABLE AcisCBatchRecall (BatchID INTEGER PRIMARY KEY);
CREATE TABLE AcisRProperty (Name TEXT PRIMARY KEY COLLATE NOCASE, Value TEXT NOT NULL);
CREATE TABLE AcisRCentralSite (SiteGUID TEXT PRIMARY KEY COLLATE NOCASE, SiteURL TEXT NOT NULL, SiteName TEXT NOT NULL,
  LocalizationID TEXT, DecimalSymbol TEXT, DateFormat TEXT, TimeFormat TEXT, BatchUploadOption INTEGER NOT NULL DEFAULT 0,
  PrimarySite INTEGER NOT NULL DEFAULT 0, UserID TEXT, Password TEXT, Domain TEXT, Priority INTEGER NOT NULL DEFAULT 0);
CREATE TABLE AcisRTransfer (BatchGUID TEXT PRIMARY KEY COLLATE NOCASE, CentralSiteGUID TEXT NOT NULL);

INSERT INTO AcisCOptions (DefaultBehavior, LicenseCheckSum, CentralSiteProfileID, AdminRevision)
  VALUES (1, 0, '{F5B31A9F-1511-49e5-AE47-D0C91C3AD2B3}', 0);
INSERT INTO AcisCProfile (ProfileID, Name, System) VALUES ('{0E3C6F7A-5B1D-4C2E-9A8F-1D2B3C4D5E60}', 'None', 1);
INSERT INTO AcisCProfile (ProfileID, Name, System) VALUES ('{0E3C6F7A-5B1D-4C2E-9A8F-1D2B3C4D5E61}', 'Default', 2);
INSERT INTO AcisCProfile (ProfileID, Name, System) VALUES ('{F5B31A9F-1511-49e5-AE47-D0C91C3AD2B3}', 'Central', 3);

-- The batch catalog: processes (modules), batch classes with their queues, batches' queue routing.
CREATE TABLE IF NOT EXISTS BatchDef (BatchDefID INTEGER PRIMARY KEY, Name TEXT NOT NULL, ImageDir TEXT, Description TEXT,
  PublishedBatchDefID INTEGER NOT NULL DEFAULT 0, OriginalBatchDefID INTEGER NOT NULL DEFAULT 0);
CREATE TABLE Processes (ProcessID INTEGER PRIMARY KEY, UniqueID TEXT NOT NULL COLLATE NOCASE, Name TEXT NOT NULL,
  Description TEXT NOT NULL DEFAULT '', Deleted INTEGER NOT NULL DEFAULT 0, PublishedBatchDefID INTEGER NOT NULL DEFAULT 0);
CREATE TABLE Queue (QueueID INTEGER NOT NULL, BatchDefID INTEGER NOT NULL, ProcessID INTEGER NOT NULL,
  PublishedBatchDefID INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (BatchDefID, QueueID));
CREATE TABLE BatchQueue (BatchID INTEGER NOT NULL, QueueID INTEGER NOT NULL, SiteGUID TEXT COLLATE NOCASE, SiteName TEXT,
  PRIMARY KEY (BatchID, QueueID));
INSERT INTO Processes (ProcessID, UniqueID, Name, Description) VALUES
  (1, 'scan.exe', 'Scan', 'Scanning'), (2, 'qc.exe', 'Quality Control', 'Quality control'),
  (3, 'index.exe', 'Validation', 'Validation'), (4, 'release.exe', 'Export', 'Export');
-- The queues of the sample batch classes Invoices (1) and Letters (2) of db/008_admin_data_substitution.sql.
INSERT INTO Queue (QueueID, BatchDefID, ProcessID) VALUES (1, 1, 1), (2, 1, 3), (3, 1, 4), (1, 2, 1), (2, 2, 4);
-- Two batches whose first queue is routed to a remote site.
INSERT INTO BatchQueue (BatchID, QueueID, SiteGUID, SiteName) VALUES
  (1, 1, '{2D0C4B8A-7E6F-4A1B-8C3D-5E9F0A1B2C3D}', 'Remote1'), (2, 1, '{2D0C4B8A-7E6F-4A1B-8C3D-5E9F0A1B2C3D}', 'Remote1');

INSERT INTO KdoProcedure (Name, Body) VALUES ('procGetAcisRProperty', 'SELECT Value FROM AcisRProperty WHERE Name = @strName');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procSetAcisRProperty',
  'INSERT OR REPLACE INTO AcisRProperty (Name, Value) VALUES (@strName, @strValue)');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procUpdateAcisAdminRevision', 'UPDATE AcisCOptions SET AdminRevision = AdminRevision + 1');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procGetAcisCSitePriorityList',
  'SELECT * FROM AcisCSitePriorityList ORDER BY ProfileID, Priority');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procDeleteProfileChildren',
  'DELETE FROM AcisCProcess WHERE ProfileID = @strProfileID; DELETE FROM AcisCBatchClass WHERE ProfileID = @strProfileID;
   DELETE FROM AcisCVolLicenseLimit WHERE ProfileID = @strProfileID; DELETE FROM AcisCSitePriorityList WHERE ProfileID = @strProfileID;
   DELETE FROM AcisCLicense WHERE ProfileID = @strProfileID AND @bDeleteLicense <> 0');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procDeleteProfile',
  'DELETE FROM AcisCProcess WHERE ProfileID = @strProfileID; DELETE FROM AcisCBatchClass WHERE ProfileID = @strProfileID;
   DELETE FROM AcisCVolLicenseLimit WHERE ProfileID = @strProfileID; DELETE FROM AcisCSitePriorityList WHERE ProfileID = @strProfileID;
   DELETE FROM AcisCLicense WHERE ProfileID = @strProfileID; DELETE FROM AcisCProfile WHERE ProfileID = @strProfileID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procGetProfilesWithBchRtgToSit',
  'SELECT DISTINCT AcisCProfile.Name FROM AcisCProfile INNER JOIN AcisCProcess ON AcisCProcess.ProfileID = AcisCProfile.ProfileID
   WHERE AcisCProcess.SiteGUID = @strSiteGUID ORDER BY AcisCProfile.Name');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procAddAcisCFailoverSite',
  'INSERT INTO AcisCFailoverSite (SiteGUID, SiteName, SiteURL) VALUES (@strSiteGUID, @strSiteName, @strSiteURL)');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procUpdateAcisCFailoverSite',
  'UPDATE AcisCFailoverSite SET SiteName = @strSiteName, SiteURL = @strSiteURL WHERE SiteGUID = @strSiteGUID');
-- Returns the profiles that list the site among their site priorities, then removes the site and
-- those entries.
INSERT INTO KdoProcedure (Name, Body) VALUES ('procRemoveAcisCFailoverSite',
  'SELECT AcisCFailoverSite.SiteName, AcisCProfile.Name, AcisCProfile.ProfileID, AcisCSitePriorityList.Priority
   FROM AcisCSitePriorityList INNER JOIN AcisCProfile ON AcisCProfile.ProfileID = AcisCSitePriorityList.ProfileID
   INNER JOIN AcisCFailoverSite ON AcisCFailoverSite.SiteGUID = AcisCSitePriorityList.SiteGUID
   WHERE AcisCSitePriorityList.SiteGUID = @strSiteGUID;
   DELETE FROM AcisCSitePriorityList WHERE SiteGUID = @strSiteGUID; DELETE FROM AcisCFailoverSite WHERE SiteGUID = @strSiteGUID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procFixAcisCSitePriorities',
  'UPDATE AcisCSitePriorityList SET Priority = Priority - 1 WHERE ProfileID = @strProfileID AND Priority > @nPriority');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procRemoveSiteRouting',
  'UPDATE BatchQueue SET SiteGUID = @strCentralSiteGUID, SiteName = @strCentralSiteName WHERE BatchID = @lBatchID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procIsBatchRecalled',
  'SELECT COUNT(*) AS bRecalled FROM AcisCBatchRecall WHERE BatchID = @lBatchID');

INSERT INTO KdoProcedure (Name, Body) VALUES ('procGetVersion', 'SELECT Version FROM DatabaseVersion');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procGetSiteInfo2', 'SELECT ServicePackNum FROM DatabaseVersion');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procSelectAcisRCentralSite', 'SELECT * FROM AcisRCentralSite ORDER BY rowid');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procSetAcisRCentralSiteUrl',
  'UPDATE AcisRCentralSite SET SiteURL = @strSiteURL WHERE SiteGUID = @strSiteGUID');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procAddAcisRCentralSite',
  'INSERT OR REPLACE INTO AcisRCentralSite (SiteGUID, SiteURL, SiteName, LocalizationID, DecimalSymbol, DateFormat, TimeFormat,
   BatchUploadOption, PrimarySite, UserID, Password, Domain, Priority) VALUES (@strSiteGUID, @strSiteURL, @strSiteName,
   @strLocalizationID, @strDecimalSymbol, @strDateFormat, @strTimeFormat, @nBatchUploadOption, @bPrimarySite, @strUserID,
   @strPassword, @strDomain, @nPriority)');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procGetAcisRTransfer',
  'SELECT CentralSiteGUID FROM AcisRTransfer WHERE BatchGUID = @strBatchGUID');
