using System;
using System.IO;
using System.Windows.Forms;
using System.Xml.Linq;
using Galtarix.Capture.ReportingCom.Interfaces;
using Galtarix.PrivateProfileData;
using Microsoft.Win32;

namespace Galtarix.PFCapture
{
  /// <summary>
  /// User profiles for a capture module: login (with or without the login dialog), the logged-in
  /// user's rights, and the profile dialogs. With user profiles disabled every user may do
  /// everything. A login is kept for the other modules of the station in
  /// &lt;LocalPath&gt;\EasyLogin.xml until Logout or the user's time-out (minutes, 0 none).
  /// </summary>
  public class ProfileCapture : IDisposable
  {
    public enum TableType
    {
      RightsTable = 1,
      ProcessTable = 2,
      BatchDefIDTable = 3,
      PTUserAllocationRights = 4
    }

    private ProfileData profileData;
    private bool loggedIn;
    private bool canceledByUser;
    private string parentAppTitle = "";

    public string ParentAppTitle
    {
      get { return parentAppTitle; }
      set { parentAppTitle = value ?? ""; }
    }

    public bool SharedUserProfileModel { get; set; }

    public bool EnableSingleSignOn { get; set; }

    /// <summary>Where audit events go (logon, logoff, profile setup); none when null.</summary>
    public IAdminSession ReportingAdminSession { get; set; }

    public bool LoggedIn
    {
      get { return loggedIn; }
    }

    public bool CanceledByUser
    {
      get { return canceledByUser; }
    }

    public int UserProfileID
    {
      get { return Data.UserProfileID; }
    }

    internal ProfileData Data
    {
      get
      {
        if (profileData == null)
          throw new InvalidOperationException("InitProfileCapture was not called.");
        return profileData;
      }
    }

    public void InitProfileCapture()
    {
      if (profileData != null)
        return;
      ProfileData oData = new ProfileData();
      oData.InitProfileData();
      profileData = oData;
      EnableSingleSignOn = profileData.EnableSingleSignOn;
    }

    /// <summary>Takes over the station's login made by another module, unless it timed out.</summary>
    public void LoadProfData()
    {
      string strFile = EasyLoginFile();
      if (!File.Exists(strFile))
        return;
      XElement oLogin = XElement.Load(strFile);
      int nTimeOut = (int)oLogin.Attribute("TimeOut");
      if (nTimeOut > 0 && DateTime.UtcNow > ((DateTime)oLogin.Attribute("Time")).ToUniversalTime().AddMinutes(nTimeOut))
        return;
      Data.Load((string)oLogin.Attribute("Name"), (string)oLogin.Attribute("Description"), (int)oLogin.Attribute("Key"), (string)oLogin.Attribute("UserID"), nTimeOut);
      loggedIn = true;
    }

    public bool EnableUserProfiles()
    {
      return Data.EnableUserProfiles;
    }

    /// <summary>The login dialog is needed while profiles are enabled and nobody is logged in.</summary>
    public bool RequiresLogin()
    {
      return Data.EnableUserProfiles && !loggedIn;
    }

    /// <summary>
    /// Logs the user in. With the dialog the user may correct the entry until it is valid or
    /// cancel (CanceledByUser). With profiles disabled there is nothing to check.
    /// </summary>
    public bool ValidateUser(bool showDialog, string userId, string password)
    {
      canceledByUser = false;
      if (!Data.EnableUserProfiles)
      {
        loggedIn = true;
        return true;
      }
      if (!showDialog)
        return Login(userId, password);
      using (LoginForm oForm = new LoginForm(parentAppTitle, userId))
      {
        while (true)
        {
          if (oForm.ShowDialog() != DialogResult.OK)
          {
            canceledByUser = true;
            return false;
          }
          if (Login(oForm.UserID, oForm.Password))
            return true;
          MessageBox.Show(oForm, "The user ID or password is not valid.", parentAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        }
      }
    }

    private bool Login(string userId, string password)
    {
      bool bSuccess = Data.ValidateUser(userId, password);
      if (ReportingAdminSession != null)
        ReportingAdminSession.Logon(userId, bSuccess ? Data.UserName : "", bSuccess);
      if (!bSuccess)
        return false;
      loggedIn = true;
      new XElement("EasyLogin", new XAttribute("Key", Data.UserProfileID), new XAttribute("UserID", Data.UserID),
        new XAttribute("Name", Data.UserName), new XAttribute("Description", Data.UserDescription ?? ""),
        new XAttribute("TimeOut", Data.TimeOut), new XAttribute("Time", DateTime.UtcNow)).Save(EasyLoginFile());
      return true;
    }

    public bool HasRight(TableType tableType, string rightId)
    {
      if (!Data.EnableUserProfiles)
        return true;
      return loggedIn && Data.HasRight((int)tableType, rightId);
    }

    /// <summary>Is some user given the item (always with profiles disabled)?</summary>
    public bool UsersCheckOK(int tbType, string itemId)
    {
      return !Data.EnableUserProfiles || !Data.NoUsersAssignedToItem(tbType, itemId);
    }

    /// <summary>Does some user hold both rights (always with profiles disabled)?</summary>
    public bool UsersWithTwoRightsCheckOK(FrDb.eTableType tbType1, string rightId1, FrDb.eTableType tbType2, string rightId2)
    {
      return !Data.EnableUserProfiles || !Data.NoUsersWithTwoRights((int)tbType1, rightId1, (int)tbType2, rightId2);
    }

    public void LinkToDefaultGroupForNewItem(int tableType, string rightId)
    {
      Data.LinkToDefaultGroupForNewItem(tableType, rightId);
    }

    public string GetUserID()
    {
      return Data.UserID;
    }

    public string GetUserName()
    {
      return Data.UserName;
    }

    public long GetTimeOut()
    {
      return Data.TimeOut;
    }

    public void ShowUserProfilesSetup()
    {
      using (UserProfilesSetupForm oForm = new UserProfilesSetupForm(this))
        oForm.ShowDialog();
    }

    public void ShowAssignedProfiles(int batchClassId, string name)
    {
      using (AssignedProfilesForm oForm = new AssignedProfilesForm(Data, batchClassId, name))
        oForm.ShowDialog();
    }

    /// <summary>Ends the login here and for the station's other modules.</summary>
    public void Logout()
    {
      if (loggedIn && ReportingAdminSession != null)
        ReportingAdminSession.Logoff();
      loggedIn = false;
      if (profileData != null)
        profileData.Logout();
      string strFile = EasyLoginFile();
      if (File.Exists(strFile))
        File.Delete(strFile);
    }

    public void Dispose()
    {
      if (profileData != null)
        profileData.Dispose();
      profileData = null;
    }

    private static string EasyLoginFile()
    {
      string strLocalPath = null;
      using (RegistryKey oKey = Registry.LocalMachine.OpenSubKey(@"Software\Galtarix Image Products\Ascent Capture\3.0"))
        if (oKey != null)
          strLocalPath = Convert.ToString(oKey.GetValue("LocalPath"));
      if (string.IsNullOrEmpty(strLocalPath))
        strLocalPath = Path.GetTempPath();
      return Path.Combine(strLocalPath, "EasyLogin.xml");
    }
  }
}
