using System;
using Galtarix.PlatSDK;

namespace Galtarix.PrivateProfileData
{
  /// <summary>
  /// A user profile as the data layer reads it from the Profile table. UserPwd holds the stored
  /// salted hash, not the password.
  /// </summary>
  public class UserInfo
  {
    internal bool m_bIsAdmin;

    public int PrimaryKey { get; set; }
    public string UserID { get; set; }
    public string Name { get; set; }
    public string Description { get; set; }
    public string UserPwd { get; set; }
    public bool IsReadOnly { get; set; }
    public bool Linked { get; set; }
    public int DomainID { get; set; }
    public DomainInfo Domain { get; set; }
    public string SID { get; set; }
    public bool IsTemp { get; set; }
    public int TimeOut { get; set; }

    /// <summary>The built-in administrator, or a user holding the Administration right.</summary>
    public bool IsAdminUser()
    {
      return m_bIsAdmin || PrimaryKey == ProfileData.AdminKey;
    }

    /// <summary>A linked user is connected while the network directory knows its SID.</summary>
    public bool Connected
    {
      get { return !Linked || NetDirectory.FindBySID(SID) != null; }
    }

    public string LinkType
    {
      get { return Linked ? "Domain" : "Local"; }
    }

    /// <summary>The user ID: a linked user's carries its domain (DOMAIN\name).</summary>
    public string UniqueID
    {
      get { return UserID; }
    }
  }

  /// <summary>
  /// A group profile. The Everyone group holds every user; the None group, as a default group,
  /// assigns nothing.
  /// </summary>
  public class GroupInfo
  {
    internal string m_strUniqueID;

    public int PrimaryKey { get; set; }
    public string Name { get; set; }
    public string Description { get; set; }
    public bool IsReadOnly { get; set; }
    public bool Linked { get; set; }
    public int DomainID { get; set; }
    public DomainInfo Domain { get; set; }
    public string SID { get; set; }
    public int TimeOut { get; set; }

    public bool IsEveryOneGroup()
    {
      return PrimaryKey == ProfileData.EveryoneKey;
    }

    public bool IsNoneGroup()
    {
      return PrimaryKey == ProfileData.NoneKey;
    }

    public bool Connected
    {
      get { return !Linked || NetDirectory.FindBySID(SID) != null; }
    }

    public string LinkType
    {
      get { return Linked ? "Domain" : "Local"; }
    }

    /// <summary>The group name: a linked group's carries its domain (DOMAIN\name).</summary>
    public string UniqueID
    {
      get { return m_strUniqueID ?? Name; }
    }
  }

  /// <summary>
  /// A network domain (or the local machine, DomainID 0) with the users and groups that the
  /// network directory lists in it.
  /// </summary>
  public class DomainInfo
  {
    private UserInfoColl users = new UserInfoColl();
    private GroupInfoColl groups = new GroupInfoColl();

    public int DomainID { get; set; }
    public string Name { get; set; }
    public string SID { get; set; }
    public bool Connected { get; set; }
    public bool IsLocal { get; set; }

    public UserInfoColl Users
    {
      get { return users; }
      set { users = value ?? new UserInfoColl(); }
    }

    public GroupInfoColl Groups
    {
      get { return groups; }
      set { groups = value ?? new GroupInfoColl(); }
    }

    /// <summary>
    /// Fills this domain from the network directory: name, SID and the accounts not yet linked,
    /// as profiles to link. The path names the domain (WinNT://DOMAIN) or an account in it.
    /// </summary>
    public void GetDomainFromADsPath(ref string oADsPAth)
    {
      string strDomain, strName;
      if (!NetDirectory.SplitADsPath(oADsPAth, out strDomain, out strName))
        throw new ArgumentException("Not a directory path: " + oADsPAth, "oADsPAth");
      INetDomain oNetDomain = NetDirectory.GetDomain(strDomain);
      Name = strDomain;
      Connected = oNetDomain != null;
      IsLocal = false;
      users = new UserInfoColl();
      groups = new GroupInfoColl();
      if (oNetDomain == null)
        return;
      Name = oNetDomain.Name;
      SID = oNetDomain.SID;
      foreach (INetAccount oAccount in oNetDomain.Users)
        users.Add(0, Name + "\\" + oAccount.Name, oAccount.Name, oAccount.Description, "", false, false, DomainID, oAccount.SID, 0).Domain = this;
      foreach (INetAccount oAccount in oNetDomain.Groups)
        groups.Add(0, oAccount.Name, oAccount.Description, false, false, DomainID, oAccount.SID).Domain = this;
    }
  }

  /// <summary>An item that a right can be given on (a right, a module, a batch class).</summary>
  public class RightItem
  {
    public string RightID { get; set; }
    public string Name { get; set; }
    public string Description { get; set; }
    public bool Deleted { get; set; }
  }
}
