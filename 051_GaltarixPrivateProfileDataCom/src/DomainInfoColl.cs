/*
 * Presents the data layer's domain collection to COM clients through one variant-indexed accessor,
 * plus add and remove operations. Numeric indexes are 1-based positions, so index 1 reads the
 * first entry in Values. The Add methods let the data layer build the record and hand it back
 * inside a DomainInfo wrapper. AddDomainInfo goes the other way, unwrapping a caller's DomainInfo
 * before it is stored.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Galtarix.PlatSDK;
using BCDBCom;

namespace Galtarix.PrivateProfileDataCom
{
  [ComVisible(true)]
  [ProgId("PrPFData.DomainInfoColl")]
  [ClassInterface(ClassInterfaceType.None)]
  [Guid("BA1A85F2-D746-4F47-BDAE-B686172CC621")]
  public class DomainInfoColl : IDomainInfoColl
  {
    private Galtarix.PrivateProfileData.DomainInfoColl collection;

    public DomainInfoColl()
    {
      this.collection = new Galtarix.PrivateProfileData.DomainInfoColl();
    }

    public DomainInfoColl(Galtarix.PrivateProfileData.DomainInfoColl collection)
    {
      this.collection = collection;
    }

    /// <summary>
    /// Narrowed to short for the COM interface, so only counts up to 32767 come through as-is.
    /// </summary>
    public short Count
    {
      get { return (short)this.collection.Count; }
    }

    /// <summary>
    /// A string index is looked up as a key; any other index is converted to int.
    /// </summary>
    public object this[object varIndex]
    {
      get
      {
        if (varIndex is string)
        {
          if (!this.collection.ContainsKey((string)varIndex))
            throw new ArgumentOutOfRangeException("varIndex");
          return new DomainInfo(this.collection[((string)varIndex)]);
        }
        else
        {
          // Convert.ToInt32 rounds non-integral variants, so a double 2.6 becomes 3 and reads
          // Values[2].
          if (0 > Convert.ToInt32(varIndex) ||
              Convert.ToInt32(varIndex) > this.collection.Count)
            throw new ArgumentOutOfRangeException("varIndex");

          // Items are wrapped in the COM DomainInfo class, as the Add methods do.
          return new DomainInfo(this.collection.Values[Convert.ToInt32(varIndex) - 1]);
        }
      }
    }

    public object AddDomainRow(ref DomainRow oDomainRow)
    {
      // The row goes to the data layer by reference, so changes it makes to oDomainRow are visible
      // to the caller.
      Galtarix.PrivateProfileData.DomainInfo oDomainInfo = this.collection.AddDomainRow(ref oDomainRow);

      DomainInfo oWrapperDomain = new DomainInfo(oDomainInfo);
      return oWrapperDomain;
    }

    public object AddNetDomain(ref INetDomain oNetDomain)
    {
      Galtarix.PrivateProfileData.DomainInfo oDomainInfo = this.collection.AddNetDomain(ref oNetDomain);

      DomainInfo oWrapperDomain = new DomainInfo(oDomainInfo);
      return oWrapperDomain;
    }

    public void AddDomainInfo(IDomainInfo oDomainInfo)
    {
      // The argument must be this assembly's DomainInfo, or the cast throws. Only a local is
      // passed by ref, so a replacement record from the data layer is not handed back to the
      // caller.
      Galtarix.PrivateProfileData.DomainInfo oUnderlyingDomainInfo = ((DomainInfo)oDomainInfo).UnderlyingObject;
      this.collection.AddDomainInfo(ref oUnderlyingDomainInfo);
    }

    public void Remove(object varIndex)
    {
      // Uses the same key-or-position rule as the indexer; position 2 becomes RemoveAt(1).
      if (varIndex is string)
      {
        if (!this.collection.ContainsKey((string)varIndex))
          throw new ArgumentOutOfRangeException("varIndex");
        this.collection.Remove(((string)varIndex));
      }
      else
      {
        if (0 > Convert.ToInt32(varIndex) ||
            Convert.ToInt32(varIndex) > this.collection.Count)
          throw new ArgumentOutOfRangeException("varIndex");
        this.collection.RemoveAt(Convert.ToInt32(varIndex) - 1);
      }
    }
  }
}
