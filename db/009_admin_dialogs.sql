-- Credential history of part 009 (credential management): the export connectors' user names and
-- passwords (ACUtil-encoded) last applied, per batch class, document class and connector.
CREATE TABLE IF NOT EXISTS ExportCredentials (ExportCredentialsID INTEGER PRIMARY KEY, ConnectorType TEXT NOT NULL,
  UserName TEXT NOT NULL, Password TEXT NOT NULL, BatchClass TEXT NOT NULL, DocumentClass TEXT, ConnectorName TEXT NOT NULL,
  ModifiedData TEXT);
