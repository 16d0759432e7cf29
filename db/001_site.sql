-- The site's own row (AbsDB SiteInfo; procedure procGetSiteInfo).
CREATE TABLE SiteInfo (SiteID INTEGER PRIMARY KEY, SiteName TEXT NOT NULL, SiteGuid TEXT NOT NULL);
INSERT INTO SiteInfo (SiteID, SiteName, SiteGuid) VALUES (1, 'Site1', '{6B1D7E52-0C4A-4F7B-9D1E-3A2F5C8B9E01}');
INSERT INTO KdoProcedure (Name, Body) VALUES ('procGetSiteInfo', 'SELECT SiteID, SiteName, SiteGuid FROM SiteInfo');
