/*
 * Wraps one data-layer user record for COM callers, forwarding each member to it and keeping no
 * state of its own. Properties typed object cross COM as variants, and their setters convert with
 * a cast. The string ones accept a string or null. ProfilePrimaryKey and ReadOnly need exactly a
 * boxed int and bool, so a boxed short passed as the key throws InvalidCastException. Domain is
 * exchanged as a DomainInfo wrapper.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
  [ComVisible(true)]
  [ClassInterface(ClassInterfaceType.None)]
  [Guid("3294FB8E-4C91-4B6E-8DCB-D753A84AE692")]
  [ProgId("PrPFData.UserInfo")]  
  public class UserInfo : IUserInfo
  {
    private Galtarix.PrivateProfileData.UserInfo userInfo;

    public UserInfo()
    {
      this.userInfo = new Galtarix.PrivateProfileData.UserInfo();
    }

    public UserInfo(Galtarix.PrivateProfileData.UserInfo userInfo)
    {
      this.userInfo = userInfo;
    }

    /// <summary>
    /// ProfileData.LinkUser and UpdateLinkedUsers reach the data-layer objects through
    /// UnderlyingObject properties like this one.
    /// </summary>
    internal Galtarix.PrivateProfileData.UserInfo UnderlyingObject
    {
      get { return this.userInfo; }
    }

    public bool IsAdminUser()
    {
      return this.userInfo.IsAdminUser();
    }

    public object ProfilePrimaryKey
    {
      get { return this.userInfo.PrimaryKey; }
      set { this.userInfo.PrimaryKey = (int)value; }
    }
    public object UserID
    {
      get { return this.userInfo.UserID; }
      set { this.userInfo.UserID = (string)value; }
    }
    public object name
    {
      get { return this.userInfo.Name; }
      set { this.userInfo.Name = (string)value; }
    }
    public object Description
    {
      get { return this.userInfo.Description; }
      set { this.userInfo.Description = (string)value; }
    }
    /// <summary>
    /// Returns and stores whatever string the data layer holds, with no change made by this
    /// wrapper.
    /// </summary>
    public object UserPwd
    {
      get { return this.userInfo.UserPwd; }
      set { this.userInfo.UserPwd = (string)value; }
    }

    public object ReadOnly
    {
      get { return this.userInfo.IsReadOnly; }
      set { this.userInfo.IsReadOnly = (bool)value; }
    }
    public bool Linked
    {
      get { return this.userInfo.Linked; }
      set { this.userInfo.Linked = value; }
    }
    public int DomainID
    {
      get { return this.userInfo.DomainID; }
      set { this.userInfo.DomainID = value; }
    }
    /// <summary>
    /// Builds a new DomainInfo per read; the setter throws InvalidCastException for any IDomainInfo
    /// that is not this assembly's DomainInfo.
    /// </summary>
    public IDomainInfo Domain
    {
      get { return new DomainInfo(this.userInfo.Domain); }
      set { this.userInfo.Domain = ((DomainInfo)value).UnderlyingObject; }
    }
    public string SID
    {
      get { return this.userInfo.SID; }
      set { this.userInfo.SID = value; }
    }

    /// <summary>
    /// Connected, LinkType, IsTemp and UniqueID have no setter in this wrapper.
    /// </summary>
    public bool Connected
    {
      get { return this.userInfo.Connected; }
    }
    public string LinkType
    {
      get { return this.userInfo.LinkType; }
    }
    public bool IsTemp
    {
      get { return this.userInfo.IsTemp; }
    }

    public string UniqueID
    {
      get { return userInfo.UniqueID; }
    }
    public int TimeOut
    {
      get { return this.userInfo.TimeOut; }
      set { this.userInfo.TimeOut = value; }
    }
  }
}
