/*
 * Gives COM clients access to a data-layer user collection, wrapping each record it returns in a
 * new UserInfo. The indexer treats a string as a key and anything else as a 1-based position.
 * Remove accepts positions only. Add forwards its ten arguments unchanged and wraps the new
 * record.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
  [ComVisible(true)]
  [ClassInterface(ClassInterfaceType.None)]
  [Guid("D3AE96FB-068B-43A6-A12B-1200A6425851")]
  [ProgId("PrPFData.UserInfoColl")]  
  public class UserInfoColl : IUserInfoColl
  {
    private Galtarix.PrivateProfileData.UserInfoColl collection;

    public UserInfoColl()
    {
      this.collection = new Galtarix.PrivateProfileData.UserInfoColl();
    }

    public UserInfoColl(Galtarix.PrivateProfileData.UserInfoColl collection)
    {
      this.collection = collection;
    }

    /// <summary>
    /// ProfileData.UpdateLinkedUsers and the Users setter on DomainInfo unwrap collections through
    /// this.
    /// </summary>
    internal Galtarix.PrivateProfileData.UserInfoColl UnderlyingObject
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
          return new UserInfo(this.collection[((string)Index)]);
        }
        else
        {
          // Convert.ToInt32 rounds halves to even, so 2.5 selects position 2 and reads Values[1].
          if (0 > Convert.ToInt32(Index) ||
              Convert.ToInt32(Index) > this.collection.Count)
            throw new ArgumentOutOfRangeException("Index");

          return new UserInfo(this.collection.Values[Convert.ToInt32(Index) - 1]);
        }
      }
    }

    public object Add(int lKey, string strUserID, string sName, string sDesc, string Pwd, bool bRdOnly, bool bLinked, int lDomainID, string strSID, int lTimeOut)
    {
      Galtarix.PrivateProfileData.UserInfo oUnderlyingUserInfo = this.collection.Add(lKey, strUserID, sName, sDesc, Pwd, bRdOnly, bLinked, lDomainID, strSID, lTimeOut);
      return new UserInfo(oUnderlyingUserInfo);
    }

    /// <summary>
    /// Always returns null; position 1 becomes RemoveAt(0).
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
