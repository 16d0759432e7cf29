/*
 * Defines the keyed collections ProfileData fills: users and groups as sorted lists keyed
 * case-insensitively by each item's UniqueID, domains keyed by name, and right items as a plain
 * list. Items are stored through the indexer, so an item whose key is already present replaces the
 * earlier one instead of throwing; for example "Staff" and "STAFF" end up as a single entry.
 */
using System;
using System.Collections.Generic;
using BCDBCom;
using Galtarix.PlatSDK;

namespace Galtarix.PrivateProfileData
{
  /// <summary>Users keyed by UniqueID, in key order (case-insensitive).</summary>
  public class UserInfoColl : SortedList<string, UserInfo>
  {
    public UserInfoColl() : base(StringComparer.OrdinalIgnoreCase)
    {
    }

    /// <summary>
    /// Builds a UserInfo from the arguments and files it under its UniqueID; the object returned is
    /// the one now stored.
    /// </summary>
    public UserInfo Add(int lKey, string strUserID, string sName, string sDesc, string Pwd, bool bRdOnly, bool bLinked, int lDomainID, string strSID, int lTimeOut)
    {
      UserInfo oUser = new UserInfo
      {
        PrimaryKey = lKey, UserID = strUserID, Name = sName, Description = sDesc, UserPwd = Pwd,
        IsReadOnly = bRdOnly, Linked = bLinked, DomainID = lDomainID, SID = strSID, TimeOut = lTimeOut
      };
      Add(oUser);
      return oUser;
    }

    internal void Add(UserInfo oUser)
    {
      // Indexer assignment rather than SortedList.Add, so a duplicate key overwrites instead of
      // throwing ArgumentException.
      this[oUser.UniqueID] = oUser;
    }
  }

  /// <summary>Groups keyed by UniqueID, in key order (case-insensitive).</summary>
  public class GroupInfoColl : SortedList<string, GroupInfo>
  {
    public GroupInfoColl() : base(StringComparer.OrdinalIgnoreCase)
    {
    }

    public GroupInfo Add(int lKey, string sName, string sDesc, bool bRdOnly, bool bLinked, int lDomainID, string strSID)
    {
      GroupInfo oGroup = new GroupInfo
      {
        PrimaryKey = lKey, Name = sName, Description = sDesc, IsReadOnly = bRdOnly,
        Linked = bLinked, DomainID = lDomainID, SID = strSID
      };
      Add(oGroup);
      return oGroup;
    }

    internal void Add(GroupInfo oGroup)
    {
      // Same overwrite-on-duplicate rule as for users, keyed on the group's UniqueID.
      this[oGroup.UniqueID] = oGroup;
    }
  }

  /// <summary>Domains keyed by name (case-insensitive).</summary>
  public class DomainInfoColl : SortedList<string, DomainInfo>
  {
    public DomainInfoColl() : base(StringComparer.OrdinalIgnoreCase)
    {
    }

    /// <summary>A domain as the admin database holds it.</summary>
    public DomainInfo AddDomainRow(ref DomainRow oDomainRow)
    {
      // A local domain counts as connected without asking the network directory; any other counts
      // as connected when NetDirectory.GetDomain finds it by name.
      DomainInfo oDomain = new DomainInfo
      {
        DomainID = oDomainRow.DomainID, Name = oDomainRow.Name, SID = oDomainRow.SID, IsLocal = oDomainRow.IsLocal,
        Connected = oDomainRow.IsLocal || NetDirectory.GetDomain(oDomainRow.Name) != null
      };
      AddDomainInfo(ref oDomain);
      return oDomain;
    }

    /// <summary>A domain as the network directory lists it, with its accounts.</summary>
    public DomainInfo AddNetDomain(ref INetDomain oNetDomain)
    {
      DomainInfo oDomain = new DomainInfo();
      // The domain is read from a WinNT ADs path built from its name, and the key used below is
      // whatever Name GetDomainFromADsPath leaves in the object.
      string strPath = "WinNT://" + oNetDomain.Name;
      oDomain.GetDomainFromADsPath(ref strPath);
      AddDomainInfo(ref oDomain);
      return oDomain;
    }

    public void AddDomainInfo(ref DomainInfo oDomainInfo)
    {
      // Domains with equal names, compared case-insensitively, replace each other.
      this[oDomainInfo.Name] = oDomainInfo;
    }
  }

  /// <summary>Right items in the order read.</summary>
  public class RightItemColl : List<RightItem>
  {
  }
}
