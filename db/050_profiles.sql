-- User profiles (Galtarix.PrivateProfileData, parts 050/051): users and groups share one key space.
-- Built-in profiles: 1 the administrator (blank password), 2 the Everyone group (every user is a
-- member), 3 the None group (a default group that assigns nothing).
CREATE TABLE ProfileDomain (DomainID INTEGER PRIMARY KEY, Name TEXT NOT NULL UNIQUE COLLATE NOCASE, SID TEXT NOT NULL DEFAULT '', IsLocal INTEGER NOT NULL DEFAULT 0);
CREATE TABLE Profile (ProfilePrimaryKey INTEGER PRIMARY KEY, IsGroup INTEGER NOT NULL, UserID TEXT NOT NULL COLLATE NOCASE, Name TEXT NOT NULL COLLATE NOCASE,
  Description TEXT NOT NULL DEFAULT '', UserPwd TEXT NOT NULL DEFAULT '', ReadOnly INTEGER NOT NULL DEFAULT 0, Linked INTEGER NOT NULL DEFAULT 0,
  DomainID INTEGER NOT NULL DEFAULT 0, SID TEXT NOT NULL DEFAULT '', IsTemp INTEGER NOT NULL DEFAULT 0, TimeOut INTEGER NOT NULL DEFAULT 0);
CREATE TABLE ProfileMember (GroupKey INTEGER NOT NULL, UserKey INTEGER NOT NULL, PRIMARY KEY (GroupKey, UserKey));
CREATE TABLE ProfileRightItem (TableType INTEGER NOT NULL, RightID TEXT NOT NULL, Name TEXT NOT NULL, Description TEXT NOT NULL DEFAULT '', Deleted INTEGER NOT NULL DEFAULT 0, PRIMARY KEY (TableType, RightID));
CREATE TABLE ProfileRight (ProfilePrimaryKey INTEGER NOT NULL, TableType INTEGER NOT NULL, RightID TEXT NOT NULL, PRIMARY KEY (ProfilePrimaryKey, TableType, RightID));
CREATE TABLE ProfileDefaultGroup (TableType INTEGER PRIMARY KEY, GroupKey INTEGER NOT NULL);
CREATE TABLE ProfileSetting (Name TEXT PRIMARY KEY, Value TEXT NOT NULL);
INSERT INTO Profile (ProfilePrimaryKey, IsGroup, UserID, Name, Description, ReadOnly) VALUES (1, 0, 'Admin', 'Administrator', 'Built-in administrator', 1);
INSERT INTO Profile (ProfilePrimaryKey, IsGroup, UserID, Name, Description, ReadOnly) VALUES (2, 1, 'Everyone', 'Everyone', 'All users', 1);
INSERT INTO Profile (ProfilePrimaryKey, IsGroup, UserID, Name, Description, ReadOnly) VALUES (3, 1, 'None', 'None', 'No users', 1);
INSERT INTO ProfileDefaultGroup (TableType, GroupKey) VALUES (2, 2);
INSERT INTO ProfileDefaultGroup (TableType, GroupKey) VALUES (3, 2);
INSERT INTO ProfileSetting (Name, Value) VALUES ('EnableUserProfiles', '0');
INSERT INTO ProfileSetting (Name, Value) VALUES ('EnableSingleSignOn', '0');
INSERT INTO ProfileRightItem (TableType, RightID, Name) VALUES (1, '1', 'Administration');
INSERT INTO ProfileRightItem (TableType, RightID, Name) VALUES (1, '2', 'Administration utilities');
INSERT INTO ProfileRightItem (TableType, RightID, Name) VALUES (1, '3', 'Profile editing');
INSERT INTO ProfileRightItem (TableType, RightID, Name) VALUES (1, '4', 'Batch editing');
INSERT INTO ProfileRightItem (TableType, RightID, Name) VALUES (1, '5', 'Tracking changes');
INSERT INTO ProfileRightItem (TableType, RightID, Name) VALUES (1, '6', 'Reports');
INSERT INTO ProfileRightItem (TableType, RightID, Name) VALUES (1, '7', 'Batch routing editing');
INSERT INTO ProfileRightItem (TableType, RightID, Name) VALUES (1, '8', 'Separation profile selection');
INSERT INTO ProfileRightItem (TableType, RightID, Name) VALUES (4, '1', 'Hide RSA workspace');
