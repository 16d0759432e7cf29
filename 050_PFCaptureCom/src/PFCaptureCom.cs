using System;
using System.Runtime.InteropServices;
using rFrDb = Galtarix.PFCapture.FrDb;
using rProfileCapture = Galtarix.PFCapture.ProfileCapture;
using Galtarix.Capture.ReportingCom.Interfaces;

namespace PFCaptureCom
{
  /// <summary>
  /// It represents the ProfileCapture class to import from the Profile Capture assembly
  /// </summary>
  [ClassInterface(ClassInterfaceType.None)]
  [ComVisible(true), ProgId("Galtarix.PFCapture.ProfileCapture"),
  Guid(IDs.cProfileCapture)]
  public class ProfileCapture : IProfileCapture
  {
    /// <summary>
    /// The wrapped instance is created with this object and held for its whole COM lifetime, so
    /// login state, the title and the session all live on this one instance.
    /// </summary>
    private rProfileCapture profileCapture = new rProfileCapture();

    /// <summary>
    /// Initializes the class.
    /// </summary>
    public void InitProfileCapture()
    {
      // Every other member forwards to this same instance, so callers are expected to call this
      // first.
      profileCapture.InitProfileCapture();
    }

    /// <summary>
    /// Gets profiles data from E(asy) Login.
    /// </summary>
    public void LoadProfData()
    {
      profileCapture.LoadProfData();
    }

    /// <summary>
    /// Indicates whether Login dialog should be shown.
    /// </summary>
    /// <returns>True if Login dialog must be shown.</returns>
    public bool RequiresLogin()
    {
      return profileCapture.RequiresLogin();
    }

    /// <summary>
    /// Gets or sets the application title that is used in messages.
    /// </summary>
    public string ParentAppTitle
    {
      get
      {
        return profileCapture.ParentAppTitle;
      }

      set
      {
        // The title is stored on the wrapped object and used there for message boxes, so set it
        // before anything that can show a dialog.
        profileCapture.ParentAppTitle = value;
      }
    }

    /// <summary>
    /// Checks if the current user has a specified right in the given table.
    /// </summary>
    /// <param name="tableType">Table type.</param>
    /// <param name="rightId">Right identifier.</param>
    /// <returns>True if the user has the right.</returns>
    public bool HasRight(TableType tableType, string rightId)
    {
      // Unlike UsersWithTwoRightsCheckOk, this casts to the library's nested TableType rather than
      // eTableType, so the numeric values here must also match that enum.
      return profileCapture.HasRight((rProfileCapture.TableType)tableType, rightId);
    }

    /// <summary>
    ///  Checks if user profiles are enabled.
    /// </summary>
    /// <returns>True if user profiles are enabled.</returns>
    public bool EnableUserProfiles()
    {
      return profileCapture.EnableUserProfiles();
    }

    /// <summary>
    /// Returns the result of Login and optionally displays Login dialog.
    /// </summary>
    /// <param name="showDialog">TRUE to show  login dialog</param>
    /// <param name="userId">User id</param>
    /// <param name="password">Password</param>
    /// <returns>True if the user is logged in successfully.</returns>
    public bool ValidateUser(bool showDialog, string userId, string password)
    {
      // The userId and password are handed on as given; this wrapper adds no checks of its own.
      return profileCapture.ValidateUser(showDialog, userId, password);
    }

    /// <summary>
    /// Shows the dialog that's used to change profiles setup.
    /// </summary>
    public void ShowUserProfilesSetup()
    {
      profileCapture.ShowUserProfilesSetup();
    }

    /// <summary>
    /// Shows the dialog that contains only profiles assigned to the specified batch class.
    /// </summary>
    /// <param name="batchClassId">Batch class identifier.</param>
    /// <param name="name">Batch class name.</param>
    public void ShowAssignedProfiles(int batchClassId, string name)
    {
      profileCapture.ShowAssignedProfiles(batchClassId, name);
    }

    /// <summary>
    /// Links new batch definition to Default group.
    /// </summary>
    /// <param name="tableType">Table type.</param>
    /// <param name="rightId">Right identifier.</param>
    public void LinkToDefaultGroupForNewItem(int tableType, string rightId)
    {
      // The table type arrives as a plain int and is passed on unchecked, so COM callers must
      // supply the same numbers TableType defines (1, 2 or 3).
      profileCapture.LinkToDefaultGroupForNewItem(tableType, rightId);
    }

    /// <summary>
    /// Returns the number of the currently logged in user.
    /// </summary>
    /// <returns>User id.</returns>
    public string GetUserId()
    {
      // The user id is returned as a string even though the docs speak of a number, so COM clients
      // should not expect an integer.
      return profileCapture.GetUserID();
    }

    /// <summary>
    /// Checks if the current user has rights to see batch class with the specified id.
    /// </summary>
    /// <param name="tbType">Table type.</param>
    /// <param name="itemId">Item identifier.</param>
    public bool UsersCheckOk(int tbType, string itemId)
    {
      // As with LinkToDefaultGroupForNewItem, tbType is a raw int passed through without
      // validation against TableType.
      return profileCapture.UsersCheckOK(tbType, itemId);
    }

    /// <summary>
    /// Checks if all users assigned to the right 1 are also assigned to the right 2.
    /// </summary>
    /// <param name="tbType1">Table type 1.</param>
    /// <param name="rightId1">Right identifier 1.</param>
    /// <param name="tbType2">Table type 2.</param>
    /// <param name="rightId2">Right identifier 2.</param>
    /// <returns>True if all users are assigned.</returns>
    public bool UsersWithTwoRightsCheckOk(TableType tbType1, string rightId1, TableType tbType2, string rightId2)
    {
      // The COM-facing TableType is cast straight to the library's eTableType, so both enums must
      // keep the same numeric values; reordering or renumbering either side silently maps one
      // table to another.
      return profileCapture.UsersWithTwoRightsCheckOK((rFrDb.eTableType)tbType1,
        rightId1, (rFrDb.eTableType)tbType2, rightId2);
    }

    /// <summary>
    /// Returns the name of the currently logged in user.
    /// </summary>
    /// <returns>User name.</returns>
    public string GetUserName()
    {
      return profileCapture.GetUserName();
    }

    /// <summary>
    /// Returns the final time of Login. 
    /// It is used to calculate the time before the next Login. 
    /// Login may be repeated any number of times during the session.
    /// </summary>
    /// <returns>User timeout.</returns>
    public long GetUserTimeOut()
    {
      // The library method is GetTimeOut; the COM name differs, so the value is whatever that call
      // yields, returned as a 64-bit long.
      return profileCapture.GetTimeOut();
    }

    /// <summary>
    /// Enables the user profile model without username and password
    /// </summary>
    public bool SharedUserProfileModel
    {
      get
      {
        return profileCapture.SharedUserProfileModel;
      }
      set
      {
        // Forwarded at once to the wrapped object, so setting it after login affects only later
        // behaviour driven by that object.
        profileCapture.SharedUserProfileModel = value;
      }
    }

    /// <summary>
    /// Enables Login at startup based on Windows account.
    /// </summary>
    public bool EnableSingleSignOn
    {
      get
      {
        return profileCapture.EnableSingleSignOn;
      }
      set
      {
        // Forwarded without checks; the value matters only for logins that happen after it is set.
        profileCapture.EnableSingleSignOn = value;
      }
    }

    /// <summary>
    /// Returns true if the user has done Login successfully.
    /// </summary>
    /// <returns>True if logged in.</returns>
    public bool LoggedIn()
    {
      // Exposed as a method here, although the wrapped member is a property; COM clients call it
      // with parentheses.
      return profileCapture.LoggedIn;
    }

    /// <summary>
    /// Gets user profile identifier.
    /// </summary>
    public int UserProfileId
    {
      get
      {
        // Read-only here; the profile id comes only from the wrapped object's own login state.
        return profileCapture.UserProfileID;
      }
    }

    /// <summary>
    /// Clears the general structure. Erases any Login information.
    /// For normal use call this routine before the user exits.
    /// </summary>
    public void Logout()
    {
      // Logout only clears login data; the wrapped object stays usable until Dispose is called.
      profileCapture.Logout();
    }

    /// <summary>
    /// Releases the wrapped profile capture object.
    /// </summary>
    public void Dispose()
    {
      // After this call the wrapper keeps its reference to the disposed object, so no other member
      // should be called on this instance afterwards.
      profileCapture.Dispose();
    }

    /// <summary>
    /// Indicates whether the user dismissed the Login dialog.
    /// </summary>
    public bool CanceledByUser
    {
      get
      {
        // Read this after ValidateUser with showDialog true to tell a cancelled dialog apart from
        // a failed login, since both return false.
        return profileCapture.CanceledByUser;
      }
    }

    /// <summary>
    /// Brings in any existing Reporting Admin Session properties.
    /// </summary>
    public void SetReportingAdminSession(IAdminSession rReportingAdminSession)
    {
      // The session object is stored by reference on the wrapped instance, not copied here, so
      // later changes the caller makes to it stay visible.
      profileCapture.ReportingAdminSession = rReportingAdminSession;
    }
  }

  /// <summary>
  /// It represents the ProfileCapture interface to import from the Profile Capture assembly
  /// </summary>
  [ComVisible(true)]
  [InterfaceType(ComInterfaceType.InterfaceIsDual)]
  [Guid(IDs.IProfileCapture)]
  public interface IProfileCapture
  {
    /// <summary>
    /// Initializes the class.
    /// </summary>
    void InitProfileCapture();

    /// <summary>
    /// Gets profiles data from E(asy) Login.
    /// </summary>
    void LoadProfData();

    /// <summary>
    /// Indicates whether Login dialog should be shown.
    /// </summary>
    /// <returns>True if Login dialog must be shown.</returns>
    bool RequiresLogin();

    /// <summary>
    /// Gets or sets the application title that is used in messages.
    /// </summary>
    string ParentAppTitle
    {
      get;
      set;
    }

    /// <summary>
    /// Checks if the current user has a specified right in the given table.
    /// </summary>
    /// <param name="tableType">Table type.</param>
    /// <param name="rightId">Right identifier.</param>
    /// <returns>True if the user has the right.</returns>
    bool HasRight(TableType tableType, string rightId);

    /// <summary>
    ///  Checks if user profiles are enabled.
    /// </summary>
    /// <returns>True if user profiles are enabled.</returns>
    bool EnableUserProfiles();

    /// <summary>
    /// Returns the result of Login and optionally displays Login dialog.
    /// </summary>
    /// <param name="showDialog">TRUE to show  login dialog</param>
    /// <param name="userId">User id</param>
    /// <param name="password">Password</param>
    /// <returns>True if the user is logged in successfully.</returns>
    bool ValidateUser(bool showDialog, string userId, string password);

    /// <summary>
    /// Shows the dialog that's used to change profiles setup.
    /// </summary>
    void ShowUserProfilesSetup();

    /// <summary>
    /// Shows the dialog that contains only profiles assigned to the specified batch class.
    /// </summary>
    /// <param name="batchClassId">Batch class identifier.</param>
    /// <param name="name">Batch class name.</param>
    void ShowAssignedProfiles(int batchClassId, string name);

    /// <summary>
    /// Links new batch definition to Default group.
    /// </summary>
    /// <param name="tableType">Table type.</param>
    /// <param name="rightId">Right identifier.</param>
    void LinkToDefaultGroupForNewItem(int tableType, string rightId);

    /// <summary>
    /// Returns the number of the currently logged in user.
    /// </summary>
    /// <returns>User id.</returns>
    string GetUserId();

    /// <summary>
    /// Checks if the current user has rights to see batch class with the specified id.
    /// </summary>
    /// <param name="tbType">Table type.</param>
    /// <param name="itemId">Item identifier.</param>
    bool UsersCheckOk(int tbType, string itemId);

    /// <summary>
    /// Checks if all users assigned to the right 1 are also assigned to the right 2.
    /// </summary>
    /// <param name="tbType1">Table type 1.</param>
    /// <param name="rightId1">Right identifier 1.</param>
    /// <param name="tbType2">Table type 2.</param>
    /// <param name="rightId2">Right identifier 2.</param>
    /// <returns>True if all users are assigned.</returns>
    bool UsersWithTwoRightsCheckOk(TableType tbType1, string rightId1, TableType tbType2, string rightId2);

    /// <summary>
    /// Returns the name of the currently logged in user.
    /// </summary>
    /// <returns>User name.</returns>
    string GetUserName();

    /// <summary>
    /// Returns the final time of Login. 
    /// It is used to calculate the time before the next Login. 
    /// Login may be repeated any number of times during the session.
    /// </summary>
    /// <returns>User timeout.</returns>
    long GetUserTimeOut();

    /// <summary>
    /// Enables the user profile model without username and password
    /// </summary>
    bool SharedUserProfileModel
    {
      get;
      set;

    }

    /// <summary>
    /// Enables Login at startup based on Windows account.
    /// </summary>
    bool EnableSingleSignOn
    {
      get;
      set;
    }

    /// <summary>
    /// Returns true if the user has done Login successfully.
    /// </summary>
    /// <returns>True if logged in.</returns>
    bool LoggedIn();

    /// <summary>
    /// Gets user profile identifier.
    /// </summary>
    int UserProfileId
    {
      get;
    }

    /// <summary>
    /// Clears the general structure. Erases any Login information.
    /// For normal use call this routine before the user exits.
    /// </summary>
    void Logout();

    /// <summary>
    /// Releases the wrapped profile capture object.
    /// </summary>
    void Dispose();

    /// <summary>
    /// Indicates whether the user dismissed the Login dialog.
    /// </summary>
    bool CanceledByUser
    {
      get;
    }

    /// <summary>
    /// Brings in any existing Reporting Admin Session properties.
    /// </summary>
    void SetReportingAdminSession(IAdminSession rReportingAdminSession);
  }

  /// <summary>
  /// Represents the ProfileCapture Right
  /// </summary>
  [ComVisible(true)]
  [Guid(IDs.ProfileRight)]
  public enum ProfileRight
  {
    /// <summary>
    /// It represents eRightAdmin right type.
    /// </summary>
    AdminRight = 1,

    /// <summary>
    /// It represents eRightAdminUtility right type.
    /// </summary>
    AdminUtilityRight = 2,

    /// <summary>
    /// It represents eRightProfiles right type.
    /// </summary>
    ProfilesEditingRight = 3,

    /// <summary>
    /// It represents eRightEBatch right type.
    /// </summary>
    BatchEditingRight = 4,

    /// <summary>
    /// These members have no doc comments, but their numeric values are part of the COM contract
    /// just like the documented ones above; keep them stable once clients are built.
    /// </summary>
    TrackingChangeRight = 5,

    ReportsRight = 6,

    BatchRoutingEditRight = 7,

    SelectingSeparationProfileRight = 8
  }

  /// <summary>
  /// Represents the profile table type
  /// </summary>
  [ComVisible(true)]
  [Guid(IDs.TableType)]
  public enum TableType
  {
    /// <summary>
    /// It represents eeRightsTable.
    /// </summary>
    RightsTable = 1,

    /// <summary>
    /// It represents eeProcessTable.
    /// </summary>
    ProcessTable = 2,

    /// <summary>
    /// It represents eeBatchDefIDTable.
    /// </summary>
    BatchDefIDTable = 3,

    /// <summary>
    /// It represents eePTUserAllocationRights.
    /// </summary>
    PTUserAllocationRights = 4
  }

  /// <summary>
  /// Represents the rights of the PTUserAllocationRights table
  /// </summary>
  [ComVisible(true)]
  [Guid(IDs.ProfileRights)]
  public enum ProfileRights
  {
    PTRightHideRSAWorkspace = 1
  }

  /// <summary>
  /// These GUIDs are the COM identities of the exported types; changing any of them breaks
  /// registration and every client compiled against the old type library.
  /// </summary>
  internal class IDs
  {
    /// <summary>
    /// Dual interface GUID; the interface layout must not change under the same GUID, so new
    /// members belong at the end or on a new interface.
    /// </summary>
    public const string IProfileCapture = "B72AA419-C28F-48D4-806A-B33356ED0EDF";
    /// <summary>
    /// Class GUID paired with the ProgId on ProfileCapture; clients created by either name depend
    /// on it staying fixed.
    /// </summary>
    public const string cProfileCapture = "70641664-AEA9-4765-86ED-6D748DA8EFEB";
    public const string ProfileRight = "B1ED800B-2CD3-4CAE-9D8A-C1C869E8B385";
    public const string TableType = "0FA9628D-C135-42E6-91A0-29A4E380A23B";
    public const string ProfileRights = "5E0C2A51-8D3B-4F6E-9A71-2C4B8E6D1F93";
  }
}
