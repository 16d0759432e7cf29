/*
 * Gives COM clients indexed access to a data-layer group collection and wraps each returned record
 * in a new GroupInfo. A string index is looked up as a key; any other is a 1-based position, so
 * index 1 reads Values[0]. Add passes all seven fields through and wraps the result. Remove
 * accepts positions only.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using Galtarix.PrivateProfileData;

namespace Galtarix.PrivateProfileDataCom
{
  [ComVisible(true)]
  [ClassInterface(ClassInterfaceType.None)]
  [Guid("76CA57AC-3960-4AEC-8632-710AEB260753")]
  [ProgId("PrPFData.GroupInfoColl")]
  public class GroupInfoColl : IGroupInfoColl
  {
    private Galtarix.PrivateProfileData.GroupInfoColl collection;

    public GroupInfoColl()
    {
      this.collection = new Galtarix.PrivateProfileData.GroupInfoColl();
    }

    public GroupInfoColl(Galtarix.PrivateProfileData.GroupInfoColl collection)
    {
      this.collection = collection;
    }

    /// <summary>
    /// ProfileData.UpdateLinkedGroups and the Groups setter on DomainInfo unwrap collections
    /// through this.
    /// </summary>
    internal Galtarix.PrivateProfileData.GroupInfoColl UnderlyingObject
    {
      get { return this.collection; }
    }

    public short Count
    {
      get { return (short)this.collection.Count; }
    }

    public object this[object Index]
    {
      get
      {
        if (Index is string)
        {
          if (!this.collection.ContainsKey((string)Index))
            throw new ArgumentOutOfRangeException("Index");
          return new GroupInfo(this.collection[((string)Index)]);
        }
        else
        {
          // Non-string variants, doubles included, go through Convert.ToInt32, so 2.0 selects
          // Values[1].
          if (0 > Convert.ToInt32(Index) ||
              Convert.ToInt32(Index) > this.collection.Count)
            throw new ArgumentOutOfRangeException("Index");
          return new GroupInfo(this.collection.Values[Convert.ToInt32(Index) - 1]);
        }
      }
    }

    public object Add(int lKey, string sName, string sDesc, bool bRdOnly, bool bLinked, int lDomainID, string strSID)
    {
      Galtarix.PrivateProfileData.GroupInfo oGroupInfo = this.collection.Add(lKey, sName, sDesc, bRdOnly, bLinked, lDomainID, strSID);
      GroupInfo oWrappedGroupInfo = new GroupInfo(oGroupInfo);
      return oWrappedGroupInfo;
    }

    /// <summary>
    /// Always returns null; position 3 becomes RemoveAt(2).
    /// </summary>
    public object Remove(short Index)
    {
        if (0 > (int)Index ||
            (int)Index > this.collection.Count)
          throw new ArgumentOutOfRangeException("Index");
        this.collection.RemoveAt((int)Index - 1);
        return null;
    }
  }
}
