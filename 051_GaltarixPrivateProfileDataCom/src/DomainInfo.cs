/*
 * Lets COM clients read and change one domain record by holding a single data-layer DomainInfo and
 * forwarding every member to it. The parameterless constructor, which COM activation needs, makes
 * a fresh record. The other constructor wraps an existing one, so collections can hand out live
 * views rather than copies.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
  [ComVisible(true)]
  [ClassInterface(ClassInterfaceType.None)]
  [Guid("28F75803-7011-4E7A-9C0E-7E222C4EB8FD")]
  [ProgId("PrPFData.DomainInfo")]
  public class DomainInfo : IDomainInfo
  {
    private Galtarix.PrivateProfileData.DomainInfo domainInfo;

    public DomainInfo()
    {
      this.domainInfo = new Galtarix.PrivateProfileData.DomainInfo();
    }

    public DomainInfo(Galtarix.PrivateProfileData.DomainInfo domainInfo)
    {
      this.domainInfo = domainInfo;
    }

    /// <summary>
    /// UserInfo and GroupInfo unwrap domains through this in their Domain setters.
    /// </summary>
    internal Galtarix.PrivateProfileData.DomainInfo UnderlyingObject
    {
      get { return domainInfo; }
    }

    public int DomainID
    {
      get { return domainInfo.DomainID; }
    }

    public string name
    {
      get { return domainInfo.Name; }
      set { domainInfo.Name = value; }
    }

    public string SID
    {
      get { return domainInfo.SID; }
    }

    public bool Connected
    {
      get { return domainInfo.Connected; }
      set { domainInfo.Connected = value; }
    }

    /// <summary>
    /// Each read builds a new wrapper around the collection the data layer returns. The setter only
    /// accepts this assembly's UserInfoColl; any other IUserInfoColl fails the cast, and Groups
    /// follows the same rule.
    /// </summary>
    public IUserInfoColl Users
    {
      get { return new UserInfoColl(this.domainInfo.Users); }
      set { this.domainInfo.Users = ((UserInfoColl)value).UnderlyingObject; }
    }

    public IGroupInfoColl Groups
    {
      get { return new GroupInfoColl(this.domainInfo.Groups); }
      set { this.domainInfo.Groups = ((GroupInfoColl)value).UnderlyingObject; }
    }

    public bool IsLocal
    {
      get { return domainInfo.IsLocal; }
      set { domainInfo.IsLocal = value; }
    }

    /// <summary>
    /// The path is passed by reference end to end, so anything the data layer writes into it
    /// reaches the COM caller.
    /// </summary>
    public void GetDomainFromADsPath(ref string oADsPAth)
    {
      domainInfo.GetDomainFromADsPath(ref oADsPAth);
    }
  }
}
