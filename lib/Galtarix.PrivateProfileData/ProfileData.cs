/*
 * Wraps one admin database connection and runs every profile operation as parameterized SQL
 * through Command, Query, Execute and Exists. These take name-value pairs and bind bools as 1 or
 * 0. Users and groups are rows of one Profile table told apart by IsGroup, and the UserID column
 * holds a user's ID or a group's unique name. ReadUsers and ReadGroups turn rows into collections
 * with their domains attached, and most lookups are just those readers with a WHERE clause.
 * InitProfileData must come before any database call, callers open and close transactions, the
 * login session lives in fields, and the linked and unlinked collections stay cached until an add
 * or delete clears them.
 */
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Threading;
using Galtarix.Collection;
using Galtarix.IKdoLib;
using Galtarix.PlatSDK;
using Microsoft.Win32;

namespace Galtarix.PrivateProfileData
{
  /// <summary>
  /// The user-profile data layer over the admin database (tables Profile*, db/050_profiles.sql):
  /// login session, users and groups, their rights on items of each table type, default groups,
  /// and profiles linked to network domains. Users and groups share one key space.
  /// </summary>
  public class ProfileData : IDisposable
  {
    /// <summary>
    /// Fixed keys of built-in profiles; Everyone is also written literally as 2, and None as 3,
    /// inside SQL strings below, so those places must change together with these constants.
    /// </summary>
    internal const int AdminKey = 1;
    internal const int EveryoneKey = 2;
    internal const int NoneKey = 3;
    /// <summary>
    /// Table type and right ID of the Administration right, bound by ReadUsers to compute each
    /// user's IsAdmin column.
    /// </summary>
    private const int RightsTableType = 1;
    private const string AdminRightID = "1";
    /// <summary>
    /// Column list shared by ReadUsers and ReadGroups; both read their fields by these names.
    /// </summary>
    private const string ProfileColumns = "ProfilePrimaryKey, IsGroup, UserID, Name, Description, UserPwd, ReadOnly, Linked, DomainID, SID, IsTemp, TimeOut";
    /// <summary>Users holding a right (table @t{0}, item @r{0}) themselves, through Everyone or a group.</summary>
    private const string UsersWithRight = "SELECT p.ProfilePrimaryKey FROM Profile p WHERE p.IsGroup = 0 AND EXISTS (SELECT 1 FROM ProfileRight r " +
      "WHERE r.TableType = @t{0} AND r.RightID = @r{0} AND (r.ProfilePrimaryKey IN (p.ProfilePrimaryKey, 2) " +
      "OR r.ProfilePrimaryKey IN (SELECT GroupKey FROM ProfileMember m WHERE m.UserKey = p.ProfilePrimaryKey)))";
    /// <summary>
    /// PBKDF2 iteration count used by both HashPassword and VerifyPassword; changing it makes every
    /// stored hash fail to verify.
    /// </summary>
    private const int PasswordIterations = 10000;

    /// <summary>
    /// Null until InitProfileData and again after Dispose; while it is null the Database property
    /// throws InvalidOperationException.
    /// </summary>
    private KdoDatabase database;
    private string ascentPath;
    /// <summary>
    /// Key of the logged-in profile; 0 means nobody is logged in.
    /// </summary>
    private int userKey;
    private string userID;
    private string userName;
    private string userDescription;
    private int timeOut;
    private bool isLocalLogin;
    /// <summary>
    /// Caches filled by the InitLinkedUnlinked methods; adds and deletes set them to null so the
    /// Get accessors read them again.
    /// </summary>
    private UserInfoColl linkedUsers;
    private UserInfoColl unlinkedUsers;
    private GroupInfoColl linkedGroups;
    private GroupInfoColl unlinkedGroups;

    /// <summary>The server folder of the site (registry ServerPath unless set).</summary>
    public string AscentPath
    {
      get
      {
        // Read once from the registry and kept; a missing key or value gives an empty string, and
        // a value set through the setter replaces the registry value entirely.
        if (ascentPath == null)
          using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(@"Software\Galtarix Image Products\Ascent Capture\3.0"))
            ascentPath = oKey == null ? "" : Convert.ToString(oKey.GetValue("ServerPath"));
        return ascentPath;
      }
      set { ascentPath = value; }
    }

    /// <summary>Opens the admin database.</summary>
    public void InitProfileData()
    {
      // A second call keeps the connection already open.
      if (database != null)
        return;
      KdoDatabase oDatabase = new KdoDatabaseClass();
      oDatabase.Open();
      // The field is set only after Open succeeds, so a failing Open leaves the object
      // uninitialised.
      database = oDatabase;
    }

    //*************** Transactions ***************

    /// <summary>Begins a transaction, retrying a few times while the database is busy; returns 0.</summary>
    public int BeginTrans()
    {
      // Up to five attempts with 200 ms pauses: the filter swallows the first four failures of any
      // exception type, and the fifth failure propagates. For example, four failures and then a
      // success return 0 after about 800 ms of sleeping.
      for (int nTry = 1; ; nTry++)
      {
        try
        {
          return BeginTransactionWithoutRetries();
        }
        catch (Exception) when (nTry < 5)
        {
          Thread.Sleep(200);
        }
      }
    }

    public int BeginTransactionWithoutRetries()
    {
      // Goes through the Database property, so without InitProfileData this throws
      // InvalidOperationException, which BeginTrans also retries.
      Database.BeginTransaction();
      return 0;
    }

    public void CommitTrans()
    {
      Database.CommitTransaction();
    }

    public void RollBackTrans()
    {
      Database.RollbackTransaction();
    }

    //*************** Login session ***************

    public bool IsCurrentlyLoggedin
    {
      // Derived only from userKey, which Logout resets to 0.
      get { return userKey != 0; }
    }

    public string UserName
    {
      get { return userName; }
    }

    public string UserID
    {
      get { return userID; }
    }

    public string UserDescription
    {
      get { return userDescription; }
    }

    public int UserProfileID
    {
      get { return userKey; }
    }

    public int TimeOut
    {
      get { return timeOut; }
    }

    /// <summary>True when the logged-in user is a local (not domain-linked) profile.</summary>
    public bool IsLocalLogin
    {
      get { return isLocalLogin; }
    }

    /// <summary>
    /// Logs the user in when the password matches: a local user's against its stored hash, a
    /// linked user's through the network directory.
    /// </summary>
    public bool ValidateUser(string sUserID, string sPwd)
    {
      // An unknown ID fails before any password check.
      UserInfo oUser = GetUserInfoByID(sUserID);
      if (oUser == null)
        return false;
      if (oUser.Linked)
      {
        // A linked user's password is checked against the directory account found by SID, not
        // against UserPwd, which AddUser leaves blank for linked users.
        INetAccount oAccount = NetDirectory.FindBySID(oUser.SID);
        if (oAccount == null || !oAccount.CheckPassword(sPwd))
          return false;
      }
      else if (!VerifyPassword(oUser.UserPwd, sPwd))
        return false;
      // Load marks the session local, so isLocalLogin has to be set afterwards to reflect whether
      // this user is linked.
      Load(oUser.Name, oUser.Description, oUser.PrimaryKey, oUser.UserID, oUser.TimeOut);
      isLocalLogin = !oUser.Linked;
      return true;
    }

    /// <summary>Takes over a login made elsewhere.</summary>
    public void Load(string userName, string userDescription, int userProfileId, string userId, int userTimeOut)
    {
      this.userName = userName;
      this.userDescription = userDescription;
      this.userKey = userProfileId;
      this.userID = userId;
      this.timeOut = userTimeOut;
      // A login taken over this way is always treated as local.
      this.isLocalLogin = true;
    }

    public void Logout()
    {
      userKey = 0;
      userID = userName = userDescription = null;
      timeOut = 0;
      isLocalLogin = false;
    }

    /// <summary>Sets a local user's new password when the old one matches.</summary>
    public bool ChangePassword(string sUserID, string sOldPwd, string sNewPwd)
    {
      UserInfo oUser = GetUserInfoByID(sUserID);
      // Linked users are refused because their password lives in the directory; a blank stored
      // password matches only a blank old password.
      if (oUser == null || oUser.Linked || !VerifyPassword(oUser.UserPwd, sOldPwd))
        return false;
      // The new password is hashed with a fresh salt; a blank new password is stored blank.
      Execute("UPDATE Profile SET UserPwd = @Pwd WHERE ProfilePrimaryKey = @Key", "Pwd", HashPassword(sNewPwd), "Key", oUser.PrimaryKey);
      return true;
    }

    public string GetAdminID()
    {
      // Looks up the built-in administrator by its fixed key, whatever its ID has become.
      return GetUserInfo(AdminKey).UserID;
    }

    /// <summary>The users holding the Administration right, keyed by user ID.</summary>
    public IDorvolinCollection GetAdminUsers()
    {
      DorvolinCollection oAdmins = new DorvolinCollection();
      // Filters all users through UserInfo.IsAdminUser; ReadUsers fills m_bIsAdmin from the
      // Administration right check for each row.
      foreach (UserInfo oUser in GetUsersColl().Values)
        if (oUser.IsAdminUser())
          oAdmins.Add(oUser, oUser.UserID);
      return oAdmins;
    }

    //*************** Rights ***************

    /// <summary>Does the logged-in user hold the right? The built-in administrator holds all.</summary>
    public bool HasRight(int lTableType, string strRightID)
    {
      if (!IsCurrentlyLoggedin)
        return false;
      // The built-in administrator returns true without a query.
      if (userKey == AdminKey)
        return true;
      // An empty suffix gives plain @t and @r parameters; the added condition narrows the user set
      // to the logged-in key.
      return Exists(string.Format(UsersWithRight, "") + " AND p.ProfilePrimaryKey = @Key", "t", lTableType, "r", strRightID, "Key", userKey);
    }

    /// <summary>Is the right given to this profile itself?</summary>
    public bool DoesProfileHaveRight(int lProfKey, int lTableType, string strRightID)
    {
      // Only direct grants count here; Everyone and group membership are ignored, unlike HasRight.
      return Exists("SELECT 1 FROM ProfileRight WHERE ProfilePrimaryKey = @Key AND TableType = @t AND RightID = @r",
        "Key", lProfKey, "t", lTableType, "r", strRightID);
    }

    public bool NoUsersAssignedToItem(int lTableType, string strItemID)
    {
      // True when no user reaches the item's right directly, through Everyone or through a group.
      return !Exists(string.Format(UsersWithRight, ""), "t", lTableType, "r", strItemID);
    }

    /// <summary>True when no user holds both rights.</summary>
    public bool NoUsersWithTwoRights(int lTbType1, string strItemID1, int lTbType2, string strItemID2)
    {
      // The template is formatted with suffixes 1 and 2, so the two copies bind distinct
      // parameters @t1/@r1 and @t2/@r2. The outer copy picks users with the first right, and the
      // IN keeps only those who also hold the second.
      return !Exists(string.Format(UsersWithRight, "1") + " AND p.ProfilePrimaryKey IN (" + string.Format(UsersWithRight, "2") + ")",
        "t1", lTbType1, "r1", strItemID1, "t2", lTbType2, "r2", strItemID2);
    }

    /// <summary>Gives a new item's right to the table type's default group (none for the None group).</summary>
    public void LinkToDefaultGroupForNewItem(int lTableType, string strRightID)
    {
      // Registers the item with its ID as its name; OR IGNORE keeps an existing row and its name.
      Execute("INSERT OR IGNORE INTO ProfileRightItem (TableType, RightID, Name) VALUES (@t, @r, @r)", "t", lTableType, "r", strRightID);
      int lGroup = GetDefaultGroupID(lTableType);
      // NoneKey doubles as "no default", which GetDefaultGroupID returns when the table type has
      // no row.
      if (lGroup != NoneKey)
        AddProfileRight(lGroup, lTableType, strRightID);
    }

    public void AddProfileRight(int lProfKey, int lTbType, string strRightID)
    {
      // OR IGNORE makes a repeated grant leave a single row.
      Execute("INSERT OR IGNORE INTO ProfileRight (ProfilePrimaryKey, TableType, RightID) VALUES (@Key, @t, @r)", "Key", lProfKey, "t", lTbType, "r", strRightID);
    }

    public void RemoveProfileRight(int sProfKey, int lTbType, string strRightID)
    {
      Execute("DELETE FROM ProfileRight WHERE ProfilePrimaryKey = @Key AND TableType = @t AND RightID = @r", "Key", sProfKey, "t", lTbType, "r", strRightID);
    }

    /// <summary>
    /// Profiles granted the item directly; groups and Everyone are not expanded, so the Available
    /// lists are simply the complement.
    /// </summary>
    private const string AssignedToItem = "ProfilePrimaryKey IN (SELECT ProfilePrimaryKey FROM ProfileRight WHERE TableType = @t AND RightID = @r)";

    public UserInfoColl GetAssignedUsersColl(int lTbType, string strRightID)
    {
      return ReadUsers(AssignedToItem, "t", lTbType, "r", strRightID);
    }

    public UserInfoColl GetAvailableUsersColl(int lTbType, string strRightID)
    {
      return ReadUsers("NOT " + AssignedToItem, "t", lTbType, "r", strRightID);
    }

    public GroupInfoColl GetAssignedGroupsColl(int lTbType, string strRightID)
    {
      return ReadGroups(AssignedToItem, "t", lTbType, "r", strRightID);
    }

    public GroupInfoColl GetAvailableGroupsColl(int lTbType, string strRightID)
    {
      return ReadGroups("NOT " + AssignedToItem, "t", lTbType, "r", strRightID);
    }

    /// <summary>The items of the table type given to the profile itself.</summary>
    public RightItemColl GetAssignedRightItemsColl(int lProfileKey, int lTbType)
    {
      // The LEFT JOIN keeps grants whose item has no ProfileRightItem row, showing the RightID as
      // name, an empty description and not deleted; deleted items still show while granted.
      return ReadRightItems("SELECT r.RightID, COALESCE(i.Name, r.RightID) AS Name, COALESCE(i.Description, '') AS Description, COALESCE(i.Deleted, 0) AS Deleted " +
        "FROM ProfileRight r LEFT JOIN ProfileRightItem i ON i.TableType = r.TableType AND i.RightID = r.RightID " +
        "WHERE r.ProfilePrimaryKey = @Key AND r.TableType = @t ORDER BY r.RightID", "Key", lProfileKey, "t", lTbType);
    }

    /// <summary>The items of the table type not given to the profile and not deleted.</summary>
    public RightItemColl GetAvailabledRightItemsColl(int lProfileKey, int lTbType)
    {
      // Deleted items are left out of what can still be granted.
      return ReadRightItems("SELECT RightID, Name, Description, Deleted FROM ProfileRightItem i WHERE TableType = @t AND Deleted = 0 AND NOT EXISTS " +
        "(SELECT 1 FROM ProfileRight r WHERE r.ProfilePrimaryKey = @Key AND r.TableType = i.TableType AND r.RightID = i.RightID) ORDER BY RightID",
        "Key", lProfileKey, "t", lTbType);
    }

    public bool EnableUserProfiles
    {
      // A missing setting reads as false, and so does any stored value other than "1".
      get { return GetSetting("EnableUserProfiles"); }
      set { SetSetting("EnableUserProfiles", value); }
    }

    public bool EnableSingleSignOn
    {
      get { return GetSetting("EnableSingleSignOn"); }
      set { SetSetting("EnableSingleSignOn", value); }
    }

    //*************** Users and groups ***************

    public UserInfoColl GetUsersColl()
    {
      // "1 = 1" selects every row while reusing the reader's WHERE composition.
      return ReadUsers("1 = 1");
    }

    public GroupInfoColl GetGroupsColl()
    {
      return ReadGroups("1 = 1");
    }

    /// <summary>The groups the user was made a member of (Everyone holds every user without it).</summary>
    public GroupInfoColl GetMemberGroupsColl(int lProfileKey)
    {
      // Everyone is not listed, since its implicit membership has no ProfileMember rows.
      return ReadGroups("ProfilePrimaryKey IN (SELECT GroupKey FROM ProfileMember WHERE UserKey = @Key)", "Key", lProfileKey);
    }

    public GroupInfoColl GetNonMemberGroupsColl(int lProfileKey)
    {
      // Everyone (2) and None (3) are never offered as groups to join.
      return ReadGroups("ProfilePrimaryKey NOT IN (2, 3) AND ProfilePrimaryKey NOT IN (SELECT GroupKey FROM ProfileMember WHERE UserKey = @Key)", "Key", lProfileKey);
    }

    public UserInfoColl GetMemberUsersColl(int lProfileKey)
    {
      // For Everyone (key 2) every user is a member; any other group lists its ProfileMember rows.
      return ReadUsers("(@Key = 2 OR ProfilePrimaryKey IN (SELECT UserKey FROM ProfileMember WHERE GroupKey = @Key))", "Key", lProfileKey);
    }

    public UserInfoColl GetNonMemberUsersColl(int lProfileKey)
    {
      // For Everyone the result is empty, because every user already belongs.
      return ReadUsers("@Key <> 2 AND ProfilePrimaryKey NOT IN (SELECT UserKey FROM ProfileMember WHERE GroupKey = @Key)", "Key", lProfileKey);
    }

    public void AddUserGroupRelationship(int lUser, int lGroup)
    {
      // OR IGNORE makes a repeated add leave a single row.
      Execute("INSERT OR IGNORE INTO ProfileMember (GroupKey, UserKey) VALUES (@Group, @User)", "Group", lGroup, "User", lUser);
    }

    public void RemoveUserGroupRelationhip(int lUser, int lGroup)
    {
      Execute("DELETE FROM ProfileMember WHERE GroupKey = @Group AND UserKey = @User", "Group", lGroup, "User", lUser);
    }

    /// <summary>The default group's name for new items of the table type.</summary>
    public string GetDefaultGroup(int lTbType)
    {
      // Goes through GetDefaultGroupID, so with no row set this is the None group's name.
      return GetGroupInfo(GetDefaultGroupID(lTbType)).Name;
    }

    /// <summary>The default group for new items of the table type; the None group when none is set.</summary>
    public int GetDefaultGroupID(int lTbType)
    {
      KdoRecordset oRecordset = Query("SELECT GroupKey FROM ProfileDefaultGroup WHERE TableType = @t", "t", lTbType);
      // EOF means the table type has no default row.
      return oRecordset.EOF ? NoneKey : oRecordset.get_FieldValueLong("GroupKey");
    }

    public void SetDefaultGroup(int lTbType, ref string sName)
    {
      // Only local (unlinked) groups can be chosen by name; a missing name throws
      // ArgumentException before anything is written.
      GroupInfoColl oGroups = ReadGroups("Name = @Name AND Linked = 0", "Name", sName);
      if (oGroups.Count == 0)
        throw new ArgumentException("No group named " + sName, "sName");
      int lKey = oGroups.Values[0].PrimaryKey;
      SetDefaultGroupID(lTbType, ref lKey);
    }

    public void SetDefaultGroupID(int lTbType, ref int lGroupPrimaryKey)
    {
      // INSERT OR REPLACE overwrites any existing default for the table type.
      Execute("INSERT OR REPLACE INTO ProfileDefaultGroup (TableType, GroupKey) VALUES (@t, @Group)", "t", lTbType, "Group", lGroupPrimaryKey);
    }

    /// <summary>Adds a user; a local user's password is stored as a salted hash.</summary>
    public UserInfo AddUser(string strUserID, string sPwd, string sName, string sDesc, bool bLinked, int lDomainID, string strSID, bool bTemp, int lTimeOut)
    {
      // An existing ID throws ArgumentException before the insert.
      if (GetUserInfoByID(strUserID) != null)
        throw new ArgumentException("A user with ID " + strUserID + " exists.", "strUserID");
      // Linked users store a blank password because they are checked through the directory; a null
      // description or SID is stored as an empty string.
      Execute("INSERT INTO Profile (IsGroup, UserID, Name, Description, UserPwd, Linked, DomainID, SID, IsTemp, TimeOut) " +
        "VALUES (0, @UserID, @Name, @Desc, @Pwd, @Linked, @Domain, @SID, @Temp, @TimeOut)",
        "UserID", strUserID, "Name", sName, "Desc", sDesc ?? "", "Pwd", bLinked ? "" : HashPassword(sPwd), "Linked", bLinked,
        "Domain", lDomainID, "SID", strSID ?? "", "Temp", bTemp, "TimeOut", lTimeOut);
      // Clears the cached linked and unlinked lists so the next read includes the new user.
      linkedUsers = unlinkedUsers = null;
      // last_insert_rowid gives this insert's key on the same connection, so the returned UserInfo
      // is read back from the stored row.
      return GetUserInfo(LastKey());
    }

    public GroupInfo AddGroup(string sName, string sDesc, bool bLinked, int lDomainID, string strSID, int lTimeOut)
    {
      // A linked group's unique name is the domain name, a backslash and the group name, e.g.
      // domain "CORP" and group "Staff" give "CORP\Staff"; a local group's is just its name.
      string strUniqueID = bLinked ? DomainName(lDomainID) + "\\" + sName : sName;
      if (Exists("SELECT 1 FROM Profile WHERE IsGroup = 1 AND UserID = @ID", "ID", strUniqueID))
        throw new ArgumentException("A group named " + strUniqueID + " exists.", "sName");
      Execute("INSERT INTO Profile (IsGroup, UserID, Name, Description, Linked, DomainID, SID, TimeOut) " +
        "VALUES (1, @ID, @Name, @Desc, @Linked, @Domain, @SID, @TimeOut)",
        "ID", strUniqueID, "Name", sName, "Desc", sDesc ?? "", "Linked", bLinked, "Domain", lDomainID, "SID", strSID ?? "", "TimeOut", lTimeOut);
      linkedGroups = unlinkedGroups = null;
      return GetGroupInfo(LastKey());
    }

    /// <summary>Makes a domain user (from a domain's Users) a linked profile; hands back the stored one.</summary>
    public void LinkUser(ref UserInfo oUser)
    {
      // Lookup by SID among linked users, so an account renamed in the directory still matches its
      // stored profile.
      UserInfo oStored = FindLinked(0, oUser.SID) as UserInfo;
      if (oStored == null)
      {
        // When the caller's object carries a Domain, its row is found or created by name;
        // otherwise its DomainID is used as given.
        int lDomainID = oUser.Domain == null ? oUser.DomainID : EnsureDomain(oUser.Domain.Name, oUser.Domain.SID);
        oStored = AddUser(oUser.UserID, "", oUser.Name, oUser.Description, true, lDomainID, oUser.SID, oUser.IsTemp, oUser.TimeOut);
      }
      // The caller's reference is replaced by the stored profile, whether it was found or newly
      // added.
      oUser = oStored;
    }

    public void LinkUserFromADsPath(ref string oADsPAth)
    {
      INetAccount oAccount = NetDirectory.GetAccount(oADsPAth);
      if (oAccount == null || oAccount.IsGroup)
        throw new ArgumentException("No user at " + oADsPAth, "oADsPAth");
      // An already linked SID is skipped without error; a new user gets the ID domain\name and no
      // time-out.
      if (FindLinked(0, oAccount.SID) == null)
        AddUser(oAccount.Domain.Name + "\\" + oAccount.Name, "", oAccount.Name, oAccount.Description, true,
          EnsureDomain(oAccount.Domain.Name, oAccount.Domain.SID), oAccount.SID, false, 0);
    }

    /// <summary>Makes a domain group (from a domain's Groups) a linked profile; hands back the stored one.</summary>
    public void LinkGroup(ref GroupInfo oGroup)
    {
      GroupInfo oStored = FindLinked(1, oGroup.SID) as GroupInfo;
      if (oStored == null)
      {
        int lDomainID = oGroup.Domain == null ? oGroup.DomainID : EnsureDomain(oGroup.Domain.Name, oGroup.Domain.SID);
        oStored = AddGroup(oGroup.Name, oGroup.Description, true, lDomainID, oGroup.SID, oGroup.TimeOut);
      }
      oGroup = oStored;
    }

    public void LinkGroupFromADsPath(ref string oADsPAth)
    {
      INetAccount oAccount = NetDirectory.GetAccount(oADsPAth);
      if (oAccount == null || !oAccount.IsGroup)
        throw new ArgumentException("No group at " + oADsPAth, "oADsPAth");
      // An already linked SID is skipped without error; AddGroup builds the domain\name unique
      // name from the domain row.
      if (FindLinked(1, oAccount.SID) == null)
        AddGroup(oAccount.Name, oAccount.Description, true, EnsureDomain(oAccount.Domain.Name, oAccount.Domain.SID), oAccount.SID, 0);
    }

    /// <summary>Deletes a user with its memberships and rights; built-in profiles stay.</summary>
    public void DeleteUser(int lKey)
    {
      // A built-in profile makes DeleteProfile throw InvalidOperationException before anything is
      // removed.
      DeleteProfile(lKey, 0);
    }

    public void DeleteGroup(int lKey)
    {
      DeleteProfile(lKey, 1);
    }

    /// <summary>Updates a user; a password other than the stored value is stored hashed.</summary>
    public void UpdateUser(int lProfKey, string strUserID, string sPwd, string sName, string sDesc, int lTimeOut)
    {
      UserInfo oUser = GetUserInfo(lProfKey);
      if (oUser == null)
        throw new ArgumentException("No user " + lProfKey, "lProfKey");
      // An unchanged password arrives as the stored hash string itself and is kept; anything else
      // is hashed anew with a fresh salt, and a blank one is stored blank.
      string strPwd = sPwd == oUser.UserPwd ? sPwd : HashPassword(sPwd);
      Execute("UPDATE Profile SET UserID = @UserID, UserPwd = @Pwd, Name = @Name, Description = @Desc, TimeOut = @TimeOut WHERE ProfilePrimaryKey = @Key",
        "UserID", strUserID, "Pwd", strPwd, "Name", sName, "Desc", sDesc ?? "", "TimeOut", lTimeOut, "Key", lProfKey);
    }

    public void UpdateUserTimeOut(int lProfKey, int lTimeOut)
    {
      // IsGroup = 0 keeps a group's row from being changed through the user method.
      Execute("UPDATE Profile SET TimeOut = @TimeOut WHERE ProfilePrimaryKey = @Key AND IsGroup = 0", "TimeOut", lTimeOut, "Key", lProfKey);
    }

    public void UpdateGroup(int lProfKey, string sName, string sDesc, int lTimeOut)
    {
      // A local group's unique name follows its new name, while a linked group keeps its
      // domain\name ID.
      Execute("UPDATE Profile SET UserID = CASE Linked WHEN 0 THEN @Name ELSE UserID END, Name = @Name, Description = @Desc, TimeOut = @TimeOut " +
        "WHERE ProfilePrimaryKey = @Key AND IsGroup = 1", "Name", sName, "Desc", sDesc ?? "", "TimeOut", lTimeOut, "Key", lProfKey);
    }

    public void UpdateGroupTimeOut(int lProfKey, int lTimeOut)
    {
      Execute("UPDATE Profile SET TimeOut = @TimeOut WHERE ProfilePrimaryKey = @Key AND IsGroup = 1", "TimeOut", lTimeOut, "Key", lProfKey);
    }

    public UserInfo GetUserInfo(int lKey)
    {
      UserInfoColl oUsers = ReadUsers("ProfilePrimaryKey = @Key", "Key", lKey);
      // Null when the key is missing or belongs to a group, since ReadUsers filters on IsGroup =
      // 0.
      return oUsers.Count == 0 ? null : oUsers.Values[0];
    }

    public GroupInfo GetGroupInfo(int lKey)
    {
      GroupInfoColl oGroups = ReadGroups("ProfilePrimaryKey = @Key", "Key", lKey);
      return oGroups.Count == 0 ? null : oGroups.Values[0];
    }

    public UserInfo GetUserInfoByID(string strUserID)
    {
      // A null ID is looked up as an empty string.
      UserInfoColl oUsers = ReadUsers("UserID = @UserID", "UserID", strUserID ?? "");
      return oUsers.Count == 0 ? null : oUsers.Values[0];
    }

    //*************** Domains ***************

    /// <summary>Prepares the setup: the linked and unlinked users and groups.</summary>
    public void InitUserProfilesSetup()
    {
      // Fills all four caches afresh, discarding their previous contents.
      InitLinkedUnlinkedUsersGroups();
    }

    public void InitLinkedUnlinkedUsersGroups()
    {
      InitLinkedUnlinkedUsers();
      InitLinkedUnlinkedGroups();
    }

    public void InitLinkedUnlinkedUsers()
    {
      linkedUsers = ReadUsers("Linked = 1");
      unlinkedUsers = ReadUsers("Linked = 0");
    }

    public void InitLinkedUnlinkedGroups()
    {
      linkedGroups = ReadGroups("Linked = 1");
      unlinkedGroups = ReadGroups("Linked = 0");
    }

    public UserInfoColl GetLinkedUsersColl()
    {
      // Filled on first use or after an add or delete cleared it.
      if (linkedUsers == null) InitLinkedUnlinkedUsers();
      return linkedUsers;
    }

    public UserInfoColl GetUnlinkedUsersColl()
    {
      if (unlinkedUsers == null) InitLinkedUnlinkedUsers();
      return unlinkedUsers;
    }

    public GroupInfoColl GetLinkedGroupsColl()
    {
      if (linkedGroups == null) InitLinkedUnlinkedGroups();
      return linkedGroups;
    }

    public GroupInfoColl GetUnlinkedGroupsColl()
    {
      if (unlinkedGroups == null) InitLinkedUnlinkedGroups();
      return unlinkedGroups;
    }

    /// <summary>The linked groups of the domain.</summary>
    public GroupInfoColl GetLinkedGroupColl(ref DomainInfo oDomain)
    {
      // Matches domains by name, not ID, so only the DomainInfo's Name is used.
      return ReadGroups("Linked = 1 AND DomainID IN (SELECT DomainID FROM ProfileDomain WHERE Name = @Name)", "Name", oDomain.Name);
    }

    /// <summary>
    /// Brings linked users in line with the network directory: a user whose domain answers but no
    /// longer holds its SID is deleted and handed back; a renamed one takes the new name.
    /// True when users were deleted.
    /// </summary>
    public bool UpdateLinkedUsers(ref UserInfoColl oDeletedUsers)
    {
      // The caller may pass a collection to add to; the result is true when it holds any users,
      // including entries it held before the call.
      if (oDeletedUsers == null)
        oDeletedUsers = new UserInfoColl();
      foreach (UserInfo oUser in ReadUsers("Linked = 1").Values)
      {
        // Users of a domain that does not answer are left alone, so an offline domain never causes
        // deletions.
        if (!oUser.Domain.Connected)
          continue;
        // Lookup is by SID, so a renamed account is still found, and only its ID and name are
        // rewritten to domain\name and name.
        INetAccount oAccount = NetDirectory.FindBySID(oUser.SID);
        if (oAccount == null)
        {
          // DeleteUser also removes the user's memberships and rights, and throws for a built-in
          // profile.
          DeleteUser(oUser.PrimaryKey);
          oDeletedUsers.Add(oUser);
        }
        else if (oAccount.Name != oUser.Name)
          Execute("UPDATE Profile SET UserID = @UserID, Name = @Name WHERE ProfilePrimaryKey = @Key",
            "UserID", oAccount.Domain.Name + "\\" + oAccount.Name, "Name", oAccount.Name, "Key", oUser.PrimaryKey);
      }
      // The caches are cleared once more after the loop, since renames do not clear them.
      linkedUsers = unlinkedUsers = null;
      return oDeletedUsers.Count > 0;
    }

    public bool UpdateLinkedGroups(ref GroupInfoColl oDeletedGroups)
    {
      if (oDeletedGroups == null)
        oDeletedGroups = new GroupInfoColl();
      foreach (GroupInfo oGroup in ReadGroups("Linked = 1").Values)
      {
        if (!oGroup.Domain.Connected)
          continue;
        INetAccount oAccount = NetDirectory.FindBySID(oGroup.SID);
        // Same rule as for users: a SID missing from a connected domain deletes the group with its
        // rights, memberships and default-group rows.
        if (oAccount == null)
        {
          DeleteGroup(oGroup.PrimaryKey);
          oDeletedGroups.Add(oGroup);
        }
        else if (oAccount.Name != oGroup.Name)
          Execute("UPDATE Profile SET UserID = @ID, Name = @Name WHERE ProfilePrimaryKey = @Key",
            "ID", oAccount.Domain.Name + "\\" + oAccount.Name, "Name", oAccount.Name, "Key", oGroup.PrimaryKey);
      }
      linkedGroups = unlinkedGroups = null;
      return oDeletedGroups.Count > 0;
    }

    public void DeleteAllLinkedProfiles()
    {
      // Users are deleted before groups; a linked profile marked ReadOnly would throw
      // InvalidOperationException and stop the loop at that point.
      foreach (UserInfo oUser in ReadUsers("Linked = 1").Values)
        DeleteUser(oUser.PrimaryKey);
      foreach (GroupInfo oGroup in ReadGroups("Linked = 1").Values)
        DeleteGroup(oGroup.PrimaryKey);
      linkedUsers = unlinkedUsers = null;
      linkedGroups = unlinkedGroups = null;
    }

    public void Dispose()
    {
      // A second call finds the field null and does nothing.
      if (database != null)
        database.Close();
      database = null;
    }

    //*************** Helpers ***************

    private KdoDatabase Database
    {
      get
      {
        if (database == null)
          throw new InvalidOperationException("InitProfileData was not called.");
        return database;
      }
    }

    private KdoCommand Command(string strSQL, object[] aoParams)
    {
      KdoCommand oCommand = Database.GetNewCommand(strSQL, CommandType.kdoCmdSQLText);
      // Pairs are walked two at a time, and a trailing name without a value is ignored; booleans
      // are bound as 1 or 0, e.g. ("Linked", true) binds @Linked = 1.
      for (int i = 0; i + 1 < aoParams.Length; i += 2)
        oCommand.AddParameter((string)aoParams[i], aoParams[i + 1] is bool ? ((bool)aoParams[i + 1] ? 1 : 0) : aoParams[i + 1], 0);
      return oCommand;
    }

    /// <summary>Parameters come as name, value pairs.</summary>
    private KdoRecordset Query(string strSQL, params object[] aoParams)
    {
      return Command(strSQL, aoParams).OpenRecordset();
    }

    private void Execute(string strSQL, params object[] aoParams)
    {
      Command(strSQL, aoParams).Execute(false);
    }

    private bool Exists(string strSQL, params object[] aoParams)
    {
      // True when the query returns at least one row.
      return !Query(strSQL, aoParams).EOF;
    }

    private int LastKey()
    {
      // Must run on the same connection right after the INSERT whose key is wanted.
      return Query("SELECT last_insert_rowid() AS LastKey").get_FieldValueLong("LastKey");
    }

    private bool GetSetting(string strName)
    {
      KdoRecordset oRecordset = Query("SELECT Value FROM ProfileSetting WHERE Name = @Name", "Name", strName);
      return !oRecordset.EOF && oRecordset.get_FieldValueString("Value") == "1";
    }

    private void SetSetting(string strName, bool bValue)
    {
      // Stored as the text "1" or "0", matching what GetSetting compares with.
      Execute("INSERT OR REPLACE INTO ProfileSetting (Name, Value) VALUES (@Name, @Value)", "Name", strName, "Value", bValue ? "1" : "0");
    }

    private void DeleteProfile(int lKey, int nIsGroup)
    {
      // The ReadOnly check comes first, so a built-in profile throws before any row is deleted.
      if (Exists("SELECT 1 FROM Profile WHERE ProfilePrimaryKey = @Key AND ReadOnly = 1", "Key", lKey))
        throw new InvalidOperationException("Profile " + lKey + " is built in.");
      // The subquery deletes rights only when the key is of the expected kind, e.g. DeleteUser on
      // a group's key removes none of that group's rights.
      Execute("DELETE FROM ProfileRight WHERE ProfilePrimaryKey = @Key AND @Key IN (SELECT ProfilePrimaryKey FROM Profile WHERE IsGroup = @IsGroup)", "Key", lKey, "IsGroup", nIsGroup);
      // Memberships are removed from the side matching the kind: for a group all its member rows,
      // for a user all its group rows.
      Execute("DELETE FROM ProfileMember WHERE " + (nIsGroup == 1 ? "GroupKey" : "UserKey") + " = @Key", "Key", lKey);
      // A deleted group is also removed as a default, so GetDefaultGroupID falls back to None for
      // those table types.
      if (nIsGroup == 1)
        Execute("DELETE FROM ProfileDefaultGroup WHERE GroupKey = @Key", "Key", lKey);
      // IsGroup in the WHERE leaves the profile row in place when the kind does not match.
      Execute("DELETE FROM Profile WHERE ProfilePrimaryKey = @Key AND IsGroup = @IsGroup", "Key", lKey, "IsGroup", nIsGroup);
      linkedUsers = unlinkedUsers = null;
      linkedGroups = unlinkedGroups = null;
    }

    /// <summary>The linked user (nIsGroup 0) or group (1) with the SID, else null.</summary>
    private object FindLinked(int nIsGroup, string strSID)
    {
      // Returns object so one helper serves both kinds; callers cast the result with as.
      if (nIsGroup == 0)
      {
        UserInfoColl oUsers = ReadUsers("Linked = 1 AND SID = @SID", "SID", strSID ?? "");
        return oUsers.Count == 0 ? null : oUsers.Values[0];
      }
      GroupInfoColl oGroups = ReadGroups("Linked = 1 AND SID = @SID", "SID", strSID ?? "");
      return oGroups.Count == 0 ? null : oGroups.Values[0];
    }

    /// <summary>The domain's row ID, adding the row when the domain is new.</summary>
    private int EnsureDomain(string strName, string strSID)
    {
      // OR IGNORE keeps an existing domain row; the ID is then read by name whether the row was
      // new or not.
      Execute("INSERT OR IGNORE INTO ProfileDomain (Name, SID) VALUES (@Name, @SID)", "Name", strName, "SID", strSID ?? "");
      return Query("SELECT DomainID FROM ProfileDomain WHERE Name = @Name", "Name", strName).get_FieldValueLong("DomainID");
    }

    private string DomainName(int lDomainID)
    {
      return ReadDomain(lDomainID).Name;
    }

    /// <summary>The domain row, or the local machine for DomainID 0.</summary>
    private DomainInfo ReadDomain(int lDomainID)
    {
      KdoRecordset oRecordset = Query("SELECT DomainID, Name, SID, IsLocal FROM ProfileDomain WHERE DomainID = @ID", "ID", lDomainID);
      // A missing row, as for DomainID 0, yields the local machine, marked local and connected.
      if (oRecordset.EOF)
        return new DomainInfo { DomainID = lDomainID, Name = Environment.MachineName, SID = "", IsLocal = true, Connected = true };
      string strName = oRecordset.get_FieldValueString("Name");
      // Rows marked IsLocal count as connected without asking the directory.
      bool bIsLocal = oRecordset.get_FieldValueLong("IsLocal") != 0;
      return new DomainInfo
      {
        DomainID = lDomainID, Name = strName, SID = oRecordset.get_FieldValueString("SID"), IsLocal = bIsLocal,
        Connected = bIsLocal || NetDirectory.GetDomain(strName) != null
      };
    }

    private UserInfoColl ReadUsers(string strWhere, params object[] aoParams)
    {
      UserInfoColl oUsers = new UserInfoColl();
      Dictionary<int, DomainInfo> oDomains = new Dictionary<int, DomainInfo>();
      // IsAdmin is a per-row subquery bound with the Admin-suffixed parameters, so a caller's own
      // @t and @r (as in GetAssignedUsersColl) do not clash; Append puts the admin pairs after the
      // caller's.
      KdoRecordset oRecordset = Query("SELECT " + ProfileColumns + ", (" + string.Format(UsersWithRight, "Admin") + " AND p.ProfilePrimaryKey = Profile.ProfilePrimaryKey) AS IsAdmin " +
        "FROM Profile WHERE IsGroup = 0 AND (" + strWhere + ")", Append(aoParams, "tAdmin", RightsTableType, "rAdmin", AdminRightID));
      for (; !oRecordset.EOF; oRecordset.MoveNext())
      {
        UserInfo oUser = new UserInfo
        {
          PrimaryKey = oRecordset.get_FieldValueLong("ProfilePrimaryKey"), UserID = oRecordset.get_FieldValueString("UserID"),
          Name = oRecordset.get_FieldValueString("Name"), Description = oRecordset.get_FieldValueString("Description"),
          UserPwd = oRecordset.get_FieldValueString("UserPwd"), IsReadOnly = oRecordset.get_FieldValueLong("ReadOnly") != 0,
          Linked = oRecordset.get_FieldValueLong("Linked") != 0, DomainID = oRecordset.get_FieldValueLong("DomainID"),
          SID = oRecordset.get_FieldValueString("SID"), IsTemp = oRecordset.get_FieldValueLong("IsTemp") != 0,
          TimeOut = oRecordset.get_FieldValueLong("TimeOut"), m_bIsAdmin = oRecordset.get_FieldValueLong("IsAdmin") != 0
        };
        // Each DomainID is read once per call through the local cache, so many users of one domain
        // cost one domain query and at most one directory lookup.
        oUser.Domain = CachedDomain(oDomains, oUser.DomainID);
        oUsers.Add(oUser);
      }
      return oUsers;
    }

    private GroupInfoColl ReadGroups(string strWhere, params object[] aoParams)
    {
      GroupInfoColl oGroups = new GroupInfoColl();
      Dictionary<int, DomainInfo> oDomains = new Dictionary<int, DomainInfo>();
      KdoRecordset oRecordset = Query("SELECT " + ProfileColumns + " FROM Profile WHERE IsGroup = 1 AND (" + strWhere + ")", aoParams);
      for (; !oRecordset.EOF; oRecordset.MoveNext())
      {
        // The UserID column goes into m_strUniqueID, since groups have no separate ID column.
        GroupInfo oGroup = new GroupInfo
        {
          PrimaryKey = oRecordset.get_FieldValueLong("ProfilePrimaryKey"), m_strUniqueID = oRecordset.get_FieldValueString("UserID"),
          Name = oRecordset.get_FieldValueString("Name"), Description = oRecordset.get_FieldValueString("Description"),
          IsReadOnly = oRecordset.get_FieldValueLong("ReadOnly") != 0, Linked = oRecordset.get_FieldValueLong("Linked") != 0,
          DomainID = oRecordset.get_FieldValueLong("DomainID"), SID = oRecordset.get_FieldValueString("SID"),
          TimeOut = oRecordset.get_FieldValueLong("TimeOut")
        };
        oGroup.Domain = CachedDomain(oDomains, oGroup.DomainID);
        // Stored under its UniqueID, so rows whose keys differ only by case replace each other.
        oGroups.Add(oGroup);
      }
      return oGroups;
    }

    private DomainInfo CachedDomain(Dictionary<int, DomainInfo> oDomains, int lDomainID)
    {
      DomainInfo oDomain;
      if (!oDomains.TryGetValue(lDomainID, out oDomain))
        oDomains[lDomainID] = oDomain = ReadDomain(lDomainID);
      return oDomain;
    }

    private RightItemColl ReadRightItems(string strSQL, params object[] aoParams)
    {
      RightItemColl oItems = new RightItemColl();
      for (KdoRecordset oRecordset = Query(strSQL, aoParams); !oRecordset.EOF; oRecordset.MoveNext())
        oItems.Add(new RightItem
        {
          RightID = oRecordset.get_FieldValueString("RightID"), Name = oRecordset.get_FieldValueString("Name"),
          Description = oRecordset.get_FieldValueString("Description"), Deleted = oRecordset.get_FieldValueLong("Deleted") != 0
        });
      return oItems;
    }

    private static object[] Append(object[] aoFirst, params object[] aoMore)
    {
      // The caller's pairs come first, then the extra ones, e.g. ["Key", 5] plus the two admin
      // pairs gives six items.
      object[] aoAll = new object[aoFirst.Length + aoMore.Length];
      aoFirst.CopyTo(aoAll, 0);
      aoMore.CopyTo(aoAll, aoFirst.Length);
      return aoAll;
    }

    /// <summary>A salted PBKDF2 hash as "salt:hash" (Base64); a blank password is stored blank.</summary>
    private static string HashPassword(string strPassword)
    {
      if (string.IsNullOrEmpty(strPassword))
        return "";
      // A fresh 16-byte random salt on each call, so hashing the same password twice gives
      // different strings.
      byte[] abSalt = new byte[16];
      using (RandomNumberGenerator oRandom = RandomNumberGenerator.Create())
        oRandom.GetBytes(abSalt);
      using (Rfc2898DeriveBytes oHash = new Rfc2898DeriveBytes(strPassword, abSalt, PasswordIterations))
        return Convert.ToBase64String(abSalt) + ":" + Convert.ToBase64String(oHash.GetBytes(32));
    }

    private static bool VerifyPassword(string strStored, string strPassword)
    {
      // A blank stored password accepts only a blank entry.
      if (string.IsNullOrEmpty(strStored))
        return string.IsNullOrEmpty(strPassword);
      // A blank entry never matches a stored hash.
      if (string.IsNullOrEmpty(strPassword))
        return false;
      string[] astrParts = strStored.Split(':');
      // Derives again with the stored salt, the same iteration count and length, and compares the
      // Base64 texts.
      using (Rfc2898DeriveBytes oHash = new Rfc2898DeriveBytes(strPassword, Convert.FromBase64String(astrParts[0]), PasswordIterations))
        return Convert.ToBase64String(oHash.GetBytes(32)) == astrParts[1];
    }
  }
}
