/*
 * Declares the main dual COM interface of the profile data component, grouping the calls a client
 * uses for transactions, the logged-in session, right checks and assignment, user and group
 * profile upkeep, and linking users and groups to domains. Rights are addressed by a table type
 * number plus a right ID string, and profiles by an integer key. Results come back as the
 * IUserInfo, IGroupInfo and IRightItemColl types declared alongside it, so changing any of those
 * interfaces changes what this one returns to COM clients.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("7C7C1F0E-AAD1-4D51-B0CC-DD11B0303CD0")]
    public interface IProfileData
    {
        //*****************Profile Rights APIs***************
        string AscentPath
        {
            set;
            get;
        }
        void InitProfileData();

        bool ChangePassword(string sUserID, string sOldPwd, string sNewPwd);

        /// <summary>
        /// Both begin-transaction calls return an int, while CommitTrans and RollBackTrans take no
        /// arguments, so the returned value is never passed back to them.
        /// </summary>
        int BeginTrans();

        int BeginTransactionWithoutRetries();

        void CommitTrans();

        void RollBackTrans();
        
        
        /// <summary>
        /// The session properties below are get-only, and most are typed object, so COM callers
        /// receive VARIANTs; Load is the only member whose parameters match all five of them.
        /// </summary>
        bool IsCurrentlyLoggedin
        {
            get;
        }

        object UserName
        {
            get;
        }

        object UserID
        {
            get;
        }

        object UserDescription
        {
            get;
        }

        object UserProfileID
        {
            get;
        }

        object TimeOut
        {
            get;
        }

        void Logout();

        void Load(string userName, string userDescription, int userProfileId, string userId, int userTimeOut);

        string GetAdminID();

        Galtarix.Collection.IDorvolinCollection GetAdminUsers();

        bool ValidateUser(string sUserID, string sPwd);

        bool HasRight(int lTableType, string strRightID);

        /// <summary>
        /// Takes the profile key explicitly through lProfKey, where HasRight takes only the table
        /// type and right ID.
        /// </summary>
        bool DoesProfileHaveRight(int lProfKey, int lTableType, string strRightID);

        bool NoUsersAssignedToItem(int lTableType, string strItemID);

        bool NoUsersWithTwoRights(int lTbType1, string strItemID1, int lTbType2, string strItemID2);

        void LinkToDefaultGroupForNewItem(int lTableType, string strRightID);

        IUserInfoColl GetAssignedUsersColl(int lTbType, string strRightID);

        IUserInfoColl GetAvailableUsersColl(int lTbType, string strRightID);

        IGroupInfoColl GetAssignedGroupsColl(int lTbType, string strRightID);

        IGroupInfoColl GetAvailableGroupsColl(int lTbType, string strRightID);

        void AddProfileRight(int lProfKey, int lTbType, string strRightID);

        void RemoveProfileRight(int sProfKey, int lTbType, string strRightID);
          
        bool EnableUserProfiles
        {
            get;
            set;
        }

        //*****************User and Group Profiles************

        //Global users and groups. For administrator
        IUserInfoColl GetUsersColl();

        IGroupInfoColl GetGroupsColl();

        //Member users and Non-member users for the given group
        IGroupInfoColl GetMemberGroupsColl(int lProfileKey);

        IUserInfoColl GetMemberUsersColl(int lProfileKey);

        IGroupInfoColl GetNonMemberGroupsColl(int lProfileKey);

        IUserInfoColl GetNonMemberUsersColl(int lProfileKey);

        string GetDefaultGroup(int lTbType);

        int GetDefaultGroupID(int lTbType);

        /// <summary>
        /// The name and key are passed by ref, so COM sees in/out pointers and the implementation
        /// can write back to the caller's variable.
        /// </summary>
        void SetDefaultGroup(int lTbType, ref string sName);

        void SetDefaultGroupID(int lTbType, ref int lGroupPrimaryKey);

        /// <summary>
        /// AddUser and AddGroup return the created interface directly, while the Update methods
        /// below return a plain object that COM sees as a VARIANT.
        /// </summary>
        IUserInfo AddUser(string strUserID, string sPwd, string sName, string sDesc, bool bLinked, int lDomainID, string strSID, bool bTemp, int lTimeOut);

        void LinkUser(ref IUserInfo oUser);

        void LinkUserFromADsPath(ref string oADsPAth);

        IGroupInfo AddGroup(string sName, string sDesc, bool bLinked, int lDomainID, string strSID, int lTimeOut);

        void LinkGroup(ref IGroupInfo oGroup);

        void LinkGroupFromADsPath(ref string oADsPAth);

        void DeleteUser(int lKey);

        void DeleteGroup(int lKey);

        System.Object UpdateUser(int lProfKey, string strUserID, string sPwd, string sName, string sDesc, int lTimeOut);

        System.Object UpdateUserTimeOut(int lProfKey, int lTimeOut);

        System.Object UpdateGroup(int lProfKey, string sName, string sDesc, int lTimeOut);

        System.Object UpdateGroupTimeOut(int lProfKey, int lTimeOut);

        IRightItemColl GetAssignedRightItemsColl(int lProfileKey, int lTbType);

        IRightItemColl GetAvailableRightItemsColl(int lProfileKey, int lTbType);

        /// <summary>
        /// Adding takes both keys as object (VARIANT), while the matching remove takes int, so the
        /// two calls accept different argument types.
        /// </summary>
        void AddUserGroupRelationship(object lUser, object lGroup);

        void RemoveUserGroupRelationship(int lUser, int lGroup);

        IUserInfo GetUserInfo(int lKey);

        IGroupInfo GetGroupInfo(int lKey);

        IUserInfo GetUserInfoByID(string strUserID);

        //*****************User Profiles Domains************
        void InitUserProfilesSetup();

        void InitLinkedUnlinkedUsersGroups();

        void InitLinkedUnlinkedUsers();

        void InitLinkedUnlinkedGroups();

        /// <summary>
        /// The deleted collection is passed by ref, so the implementation may replace the caller's
        /// collection reference; the bool is the only other result.
        /// </summary>
        bool UpdateLinkedUsers(ref IUserInfoColl oDeletedUsers);

        bool UpdateLinkedGroups(ref IGroupInfoColl oDeletedGroups);

        void DeleteAllLinkedProfiles();

        bool IsEnterpriseLicenseEnabled();

        /// <summary>
        /// Takes a domain by ref, whereas the similarly named GetLinkedGroupsColl takes no
        /// argument.
        /// </summary>
        IGroupInfoColl GetLinkedGroupColl(ref IDomainInfo oDomain);

        IUserInfoColl GetLinkedUsersColl();

        IUserInfoColl GetUnlinkedUsersColl();

        IGroupInfoColl GetLinkedGroupsColl();

        IGroupInfoColl GetUnlinkedGroupsColl();

        bool EnableSingleSignOn
        {
            get;
            set;
        }
        bool IsLocalLogin
        {
            get;
        }
        /// <summary>
        /// Declared on the interface itself, so COM clients reaching the object only through this
        /// interface can still release it explicitly.
        /// </summary>
        void Dispose();
    }
}
