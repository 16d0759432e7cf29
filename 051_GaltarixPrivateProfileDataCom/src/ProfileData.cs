/*
 * Acts as the COM entry point to profile, user, group and rights data, delegating every operation
 * except IsEnterpriseLicenseEnabled to one data-layer ProfileData. Plain values pass straight
 * through. Most records and collections come back wrapped in this assembly's COM classes, and
 * wrapper arguments are cast back and unwrapped before the call. Deriving from MarshalByRefObject
 * means callers in another application domain reach it through a proxy, not a copy. Any login,
 * transaction or initialization state lives in the wrapped object, the only field this class has.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.Collection;

namespace Galtarix.PrivateProfileDataCom
{
  [ComVisible(true)]
  [ClassInterface(ClassInterfaceType.None)]
  [Guid("F2790C86-F477-4D3A-9E3A-B069960EF189")]
  [ProgId("PrPFData.ProfileData")]
  public class ProfileData : MarshalByRefObject, IProfileData
  {
    /// <summary>
    /// The second constructor stores the caller's instance itself, so this wrapper shares it with
    /// whoever created it.
    /// </summary>
    private Galtarix.PrivateProfileData.ProfileData profileData;

    public ProfileData()
    {
      this.profileData = new Galtarix.PrivateProfileData.ProfileData();
    }

    public ProfileData(Galtarix.PrivateProfileData.ProfileData profileData)
    {
      this.profileData = profileData;
    }

    internal Galtarix.PrivateProfileData.ProfileData UnderlyingObject
    {
      get { return this.profileData; }
    }

    public string AscentPath
    {
      get { return this.profileData.AscentPath; }
      set { this.profileData.AscentPath = value; }
    }
    
    public void InitProfileData()
    {
     profileData.InitProfileData();
    }

    /// <summary>
    /// The result is whatever the data layer reports; this wrapper adds no checks on the user ID or
    /// either password.
    /// </summary>
    public bool ChangePassword(string sUserID, string sOldPwd, string sNewPwd)
    {
      return this.profileData.ChangePassword(sUserID, sOldPwd, sNewPwd);
    }

    /// <summary>
    /// The four transaction methods only forward, so an open transaction belongs to the wrapped
    /// object and is shared by every caller holding this wrapper.
    /// </summary>
    public int BeginTrans()
    {
      return this.profileData.BeginTrans();
    }
    public int BeginTransactionWithoutRetries()
    {
      return this.profileData.BeginTransactionWithoutRetries();
    }
    public void CommitTrans()
    {
      this.profileData.CommitTrans();
    }
    public void RollBackTrans()
    {
      this.profileData.RollBackTrans();
    }
    
    public bool IsCurrentlyLoggedin
    {
      get { return this.profileData.IsCurrentlyLoggedin; }
    }
    
    /// <summary>
    /// The session values are typed object so they reach COM as variants, and none of them has a
    /// setter here.
    /// </summary>
    public object UserName
    {
      get { return this.profileData.UserName; }
    }
    
    public object UserID
    {
        get { return this.profileData.UserID; }
    }

    public object UserDescription
    {
      get { return this.profileData.UserDescription; }
    }

    public object UserProfileID
    {
      get { return this.profileData.UserProfileID; }
    }

    public object TimeOut
    {
      get { return this.profileData.TimeOut; }
    }
    public void Logout()
    {
      this.profileData.Logout();
    }

    /// <summary>
    /// Passes the five session values to the data layer unchanged and in the same order.
    /// </summary>
    public void Load(string userName, string userDescription, int userProfileId, string userId, int userTimeOut)
    {
      this.profileData.Load(userName, userDescription, userProfileId, userId, userTimeOut);
    }

    public string GetAdminID()
    {
       return this.profileData.GetAdminID();
    }

    /// <summary>
    /// Unlike the other collection getters, this returns the data layer's collection directly, with
    /// no COM wrapper.
    /// </summary>
    public IDorvolinCollection GetAdminUsers()
    {
      return this.profileData.GetAdminUsers();
    }

    public bool ValidateUser(string sUserID, string sPwd)
    {
      return this.profileData.ValidateUser(sUserID, sPwd);
    }

    /// <summary>
    /// The rights checks pass table type, profile key and right or item IDs through unchanged; the
    /// answers come from the data layer.
    /// </summary>
    public bool HasRight(int lTableType, string strRightID)
    {
        return this.profileData.HasRight(lTableType, strRightID);
    }
    public bool DoesProfileHaveRight(int lProfKey, int lTableType, string strRightID)
    {
      return this.profileData.DoesProfileHaveRight(lProfKey, lTableType, strRightID);
    }
    public bool NoUsersAssignedToItem(int lTableType, string strItemID)
    {
    
      return this.profileData.NoUsersAssignedToItem (lTableType, strItemID);
    }
    public bool NoUsersWithTwoRights(int lTbType1, string strItemID1, int lTbType2, string strItemID2)
    {
      return this.profileData.NoUsersWithTwoRights(lTbType1, strItemID1, lTbType2, strItemID2);
    }
    public void LinkToDefaultGroupForNewItem(int lTableType, string strRightID)
    {
        profileData.LinkToDefaultGroupForNewItem(lTableType, strRightID);
    }
    /// <summary>
    /// Each collection getter wraps the data-layer result in a new UserInfoColl or GroupInfoColl
    /// that keeps the reference rather than a copy, so edits made through it reach that result.
    /// </summary>
    public IUserInfoColl GetAssignedUsersColl(int lTbType, string strRightID)
    {
      return new UserInfoColl(this.profileData.GetAssignedUsersColl(lTbType, strRightID));
    }
    public IUserInfoColl GetAvailableUsersColl(int lTbType, string strRightID)
    {
      return new UserInfoColl(this.profileData.GetAvailableUsersColl(lTbType, strRightID));
    }
    public IGroupInfoColl GetAssignedGroupsColl(int lTbType, string strRightID)
    {
      Galtarix.PrivateProfileData.GroupInfoColl oUnderlyingObject = this.profileData.GetAssignedGroupsColl(lTbType, strRightID);
      return new GroupInfoColl(oUnderlyingObject);
    }
    public IGroupInfoColl GetAvailableGroupsColl(int lTbType, string strRightID)
    {
      Galtarix.PrivateProfileData.GroupInfoColl oUnderlyingObject = this.profileData.GetAvailableGroupsColl(lTbType, strRightID);
      return new GroupInfoColl(oUnderlyingObject);
    }
    public void AddProfileRight(int lProfKey, int lTbType, string strRightID)
    {
      this.profileData.AddProfileRight(lProfKey, lTbType, strRightID);
    }

    public void RemoveProfileRight(int sProfKey, int lTbType, string strRightID)
    {
      this.profileData.RemoveProfileRight(sProfKey, lTbType, strRightID);
    }

    public bool EnableUserProfiles
    {
      get { return this.profileData.EnableUserProfiles; }
      set { this.profileData.EnableUserProfiles = value; }
    }
  
    public IUserInfoColl GetUsersColl()
    {
      return new UserInfoColl(this.profileData.GetUsersColl());
    }
    public IGroupInfoColl GetGroupsColl()
    {
      Galtarix.PrivateProfileData.GroupInfoColl oGroupColl = this.profileData.GetGroupsColl();
      return new GroupInfoColl(oGroupColl);
    }
    public IGroupInfoColl GetMemberGroupsColl(int lProfileKey)
    {
      return new GroupInfoColl(this.profileData.GetMemberGroupsColl(lProfileKey));
    }
    public IUserInfoColl GetMemberUsersColl(int lProfileKey)
    {
      return new UserInfoColl(this.profileData.GetMemberUsersColl(lProfileKey));
    }
    public IGroupInfoColl GetNonMemberGroupsColl(int lProfileKey)
    {
      return new GroupInfoColl(this.profileData.GetNonMemberGroupsColl(lProfileKey));
    }
    public IUserInfoColl GetNonMemberUsersColl(int lProfileKey)
    {
      return new UserInfoColl(this.profileData.GetNonMemberUsersColl(lProfileKey));
    }
    public string GetDefaultGroup(int lTbType)
    {
      return this.profileData.GetDefaultGroup(lTbType);
    }
    public int GetDefaultGroupID(int lTbType)
    {
      return this.profileData.GetDefaultGroupID(lTbType);
    }
    /// <summary>
    /// sName travels by reference straight through, so a value the data layer writes into it
    /// reaches the COM caller; SetDefaultGroupID does the same with the key.
    /// </summary>
    public void SetDefaultGroup(int lTbType, ref string sName)
    {
      this.profileData.SetDefaultGroup(lTbType, ref sName);
    }
    public void SetDefaultGroupID(int lTbType, ref int lGroupPrimaryKey)
    {
      this.profileData.SetDefaultGroupID(lTbType, ref lGroupPrimaryKey);
    }
    /// <summary>
    /// Forwards all nine arguments in order and wraps the created record. The user ID comes before
    /// the password here, while UserInfoColl.Add takes a key first.
    /// </summary>
    public IUserInfo AddUser(string strUserID, string sPwd, string sName, string sDesc, bool bLinked, int lDomainID, string strSID, bool bTemp, int lTimeOut)
    {
      return new UserInfo(this.profileData.AddUser(strUserID, sPwd, sName, sDesc, bLinked, lDomainID, strSID, bTemp, lTimeOut));
    }
    /// <summary>
    /// Needs a UserInfo from this assembly, or the cast throws. The data layer gets a ref to a
    /// local, so if it replaces the user, oUser still refers to the original wrapper.
    /// </summary>
    public void LinkUser(ref IUserInfo oUser)
    {
      Galtarix.PrivateProfileData.UserInfo oUnderlyingUser = ((UserInfo)oUser).UnderlyingObject;
      this.profileData.LinkUser(ref oUnderlyingUser);
   }
    /// <summary>
    /// The path is passed by reference end to end, here and in LinkGroupFromADsPath, so changes the
    /// data layer makes are seen by the caller.
    /// </summary>
    public void LinkUserFromADsPath(ref string oADsPAth)
    {
      this.profileData.LinkUserFromADsPath(ref oADsPAth);
    }
    public IGroupInfo AddGroup(string sName, string sDesc, bool bLinked, int lDomainID, string strSID, int lTimeOut)
    {
        return new GroupInfo(this.profileData.AddGroup(sName, sDesc, bLinked, lDomainID, strSID, lTimeOut));
    }
    /// <summary>
    /// Same unwrapping rule as LinkUser: anything other than this assembly's GroupInfo throws, and
    /// a replaced group is not written back to oGroup.
    /// </summary>
    public void LinkGroup(ref IGroupInfo oGroup)
    {
      Galtarix.PrivateProfileData.GroupInfo oUnderlyingGroup = ((GroupInfo)oGroup).UnderlyingObject;
      this.profileData.LinkGroup(ref oUnderlyingGroup);
    }
    
    public void LinkGroupFromADsPath(ref string oADsPAth)
    {
      this.profileData.LinkGroupFromADsPath(ref oADsPAth);
    }

    public void DeleteUser(int lKey)
    {
      this.profileData.DeleteUser(lKey);
    }
    public void DeleteGroup(int lKey)
    {
      this.profileData.DeleteGroup(lKey);
    }
    /// <summary>
    /// The four update methods always return null; their object return type carries no value.
    /// </summary>
    public object UpdateUser(int lProfKey, string strUserID, string sPwd, string sName, string sDesc, int lTimeOut)
    {
      this.profileData.UpdateUser(lProfKey, strUserID, sPwd, sName, sDesc, lTimeOut);
      return null;
    }
    
    public object UpdateUserTimeOut(int lProfKey, int lTimeOut)
    {
      this.profileData.UpdateUserTimeOut(lProfKey, lTimeOut);
      return null;
    }
    public object UpdateGroup(int lProfKey, string sName, string sDesc, int lTimeOut)
    {
      this.profileData.UpdateGroup(lProfKey, sName, sDesc, lTimeOut);
      return null;
    }
    public object UpdateGroupTimeOut(int lProfKey, int lTimeOut)
    {
      this.profileData.UpdateGroupTimeOut(lProfKey, lTimeOut);
      return null;
    }

    public IRightItemColl GetAssignedRightItemsColl(int lProfileKey, int lTbType)
    {
      return new RightItemColl(this.profileData.GetAssignedRightItemsColl(lProfileKey, lTbType));
    }
    
    public IRightItemColl GetAvailableRightItemsColl(int lProfileKey, int lTbType)
    {
      return new RightItemColl(this.profileData.GetAvailabledRightItemsColl(lProfileKey, lTbType));
    }

    /// <summary>
    /// Both keys arrive as variants and are unboxed with (int), so a boxed 16-bit integer throws
    /// InvalidCastException. RemoveUserGroupRelationship takes typed ints instead.
    /// </summary>
    public void AddUserGroupRelationship(object lUser, object lGroup)
    {
        this.profileData.AddUserGroupRelationship((int)lUser, (int)lGroup);
    }
    public void RemoveUserGroupRelationship(int lUser, int lGroup)
    {
      this.profileData.RemoveUserGroupRelationhip(lUser, lGroup);
    }
    
    /// <summary>
    /// Each lookup builds a new wrapper around whatever the data layer returns for the key or user
    /// ID.
    /// </summary>
    public IUserInfo GetUserInfo(int lKey)
    {
      return new UserInfo(this.profileData.GetUserInfo(lKey));
    }
    
    public IGroupInfo GetGroupInfo(int lKey)
    {
      return new GroupInfo(this.profileData.GetGroupInfo(lKey));
    }

    public IUserInfo GetUserInfoByID(string strUserID)
    {
      return new UserInfo(profileData.GetUserInfoByID(strUserID));
    }
    
    /// <summary>
    /// This wrapper imposes no order on the initialization calls; each one forwards directly.
    /// </summary>
    public void InitUserProfilesSetup()
    {
      this.profileData.InitUserProfilesSetup();
    }

    public void InitLinkedUnlinkedUsersGroups()
    {
      this.profileData.InitLinkedUnlinkedUsersGroups();
    }

    public void InitLinkedUnlinkedUsers()
    {
      this.profileData.InitLinkedUnlinkedUsers();
    }

    public void InitLinkedUnlinkedGroups()
    {
      this.profileData.InitLinkedUnlinkedGroups();
    }
    
    /// <summary>
    /// The collection must be this assembly's UserInfoColl. Changes the data layer makes inside
    /// that shared collection are visible to the caller, but a replacement collection written to
    /// the ref stays in the local.
    /// </summary>
    public bool UpdateLinkedUsers(ref IUserInfoColl oDeletedUsers)
    {
      Galtarix.PrivateProfileData.UserInfoColl oUnderlyingUsers = ((UserInfoColl)oDeletedUsers).UnderlyingObject;
      return this.profileData.UpdateLinkedUsers(ref oUnderlyingUsers);
    }
    
    public bool UpdateLinkedGroups(ref IGroupInfoColl oDeletedGroups)
    {
      Galtarix.PrivateProfileData.GroupInfoColl oUnderlyingGroups = ((GroupInfoColl)oDeletedGroups).UnderlyingObject;
      return this.profileData.UpdateLinkedGroups(ref oUnderlyingGroups);
    }

    public void DeleteAllLinkedProfiles()
    {
      this.profileData.DeleteAllLinkedProfiles();
    }
    
    /// <summary>
    /// Returns true on every call without consulting the wrapped object.
    /// </summary>
    public bool IsEnterpriseLicenseEnabled()
    {
      return true;
    }

    /// <summary>
    /// Unwraps the domain the same way; oDomain itself is never reassigned.
    /// </summary>
    public IGroupInfoColl GetLinkedGroupColl(ref IDomainInfo oDomain)
    {
      Galtarix.PrivateProfileData.DomainInfo oUnderlyingDomain = ((DomainInfo)oDomain).UnderlyingObject;
      return new GroupInfoColl(this.profileData.GetLinkedGroupColl(ref oUnderlyingDomain));
    }
    public IUserInfoColl GetLinkedUsersColl()
    {
      return new UserInfoColl(this.profileData.GetLinkedUsersColl());
    }
    public IUserInfoColl GetUnlinkedUsersColl()
    {
      return new UserInfoColl(this.profileData.GetUnlinkedUsersColl());
    }
    public IGroupInfoColl GetLinkedGroupsColl()
    {
      return new GroupInfoColl(this.profileData.GetLinkedGroupsColl());
    }
    public IGroupInfoColl GetUnlinkedGroupsColl()
    {
       return new GroupInfoColl(this.profileData.GetUnlinkedGroupsColl());
    }

    public bool EnableSingleSignOn
    {
      get { return profileData.EnableSingleSignOn; }
      set { profileData.EnableSingleSignOn = value; }
    }

    public bool IsLocalLogin
    {
      get { return profileData.IsLocalLogin; }
    }

    /// <summary>
    /// The field is not cleared, so members called after this still forward to the disposed object.
    /// </summary>
    public void Dispose()
    {
      profileData.Dispose();
    }
  }
}
