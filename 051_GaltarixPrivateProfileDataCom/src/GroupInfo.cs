/*
 * Wraps one data-layer group record for COM callers, forwarding every member to it without keeping
 * state of its own. Several properties are typed object so they cross COM as variants. Their
 * setters cast to the exact type: a boxed short given to ProfilePrimaryKey, or a non-bool given to
 * ReadOnly, throws InvalidCastException. Domain is handed out and taken back as a DomainInfo
 * wrapper.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.PrivateProfileData;

namespace Galtarix.PrivateProfileDataCom
{
  [ComVisible(true)]
  [ClassInterface(ClassInterfaceType.None)]
  [Guid("26809EA8-6A4D-42C8-A6D6-BB09DFA3B300")]
  [ProgId("PrPFData.GroupInfo")]
  public class GroupInfo : IGroupInfo
  {
    private Galtarix.PrivateProfileData.GroupInfo groupInfo;

    public GroupInfo()
    {
      this.groupInfo = new Galtarix.PrivateProfileData.GroupInfo();
    }

    public GroupInfo(Galtarix.PrivateProfileData.GroupInfo groupInfo)
    {
      this.groupInfo = groupInfo;
    }

    /// <summary>
    /// ProfileData.LinkGroup reaches the data-layer group through this.
    /// </summary>
    internal Galtarix.PrivateProfileData.GroupInfo UnderlyingObject
    {
      get { return this.groupInfo; }
    }

    public bool IsEveryOneGroup()
    {
      return this.groupInfo.IsEveryOneGroup();
    }

    public bool IsNoneGroup()
    {
      return this.groupInfo.IsNoneGroup();
    }
    
    public object ProfilePrimaryKey
    {
      get { return this.groupInfo.PrimaryKey; }
      set { this.groupInfo.PrimaryKey = (int)value; }
    }
    
    public object name
    {
      get { return this.groupInfo.Name; }
      set { this.groupInfo.Name = (string)value; }
    }
    
    public object Description
    {
      get { return this.groupInfo.Description; }
      set { this.groupInfo.Description = (string)value; }
    }
    
    public object ReadOnly
    {
      get { return this.groupInfo.IsReadOnly; }
      set { this.groupInfo.IsReadOnly = (bool)value; }
    }
    
    public bool Linked
    {
      get { return this.groupInfo.Linked; }
      set { this.groupInfo.Linked = value; }
    }

    public int DomainID
    {
      get { return this.groupInfo.DomainID; }
      set { this.groupInfo.DomainID = value; }
    }
    
    public IDomainInfo Domain
    {
       // Each read creates a new wrapper. The setter throws InvalidCastException for any
       // IDomainInfo that is not this assembly's DomainInfo.
       get { return new DomainInfo(this.groupInfo.Domain); }
       set { this.groupInfo.Domain = ((DomainInfo)value).UnderlyingObject; }
    }

    public string SID
    {
        get { return this.groupInfo.SID; }
        set { this.groupInfo.SID = value; }
    }    

    /// <summary>
    /// Connected, LinkType and UniqueID have no setter in this wrapper.
    /// </summary>
    public bool Connected
    {
      get { return this.groupInfo.Connected; }
    }
    public string LinkType
    {
      get { return this.groupInfo.LinkType; }
    }    

    public string UniqueID
    {
        get { return groupInfo.UniqueID; }
    }
  }
}
