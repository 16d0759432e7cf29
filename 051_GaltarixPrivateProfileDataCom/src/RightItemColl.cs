/*
 * Lets COM callers read and remove right items by 1-based position in a data-layer collection,
 * wrapping each read in a new RightItem. It offers no key lookup and no way to add items.
 */
using System;
using System.Linq;

using System.Runtime.InteropServices;
using Galtarix.PrivateProfileData;

namespace Galtarix.PrivateProfileDataCom
{
  [ComVisible(true)]
  [ClassInterface(ClassInterfaceType.None)]
  [Guid("8EA76FD2-F0E2-49DF-9FAB-41801447FE1D")]
  [ProgId("PrPFData.RightItemColl")]  
  public class RightItemColl : IRightItemColl
  {
    private Galtarix.PrivateProfileData.RightItemColl collection;

    public RightItemColl()
    {
      this.collection = new Galtarix.PrivateProfileData.RightItemColl();
    }

    public RightItemColl(Galtarix.PrivateProfileData.RightItemColl collection)
    {
      this.collection = collection;
    }

    public short Count
    {
      get { return (short) this.collection.Count; }
    }
    /// <summary>
    /// Index 1 reads collection[0]; positions above Count throw ArgumentOutOfRangeException.
    /// </summary>
    public object Item(short Index)
    {
      if (0 > Index ||
          Index > this.collection.Count)
        throw new ArgumentOutOfRangeException("Index");
      return new RightItem(collection[Index - 1]);
    }

    /// <summary>
    /// Always returns null; position 2 becomes RemoveAt(1).
    /// </summary>
    public object Remove(short Index)
    {
      if (0 > Index ||
          Index > this.collection.Count)
        throw new ArgumentOutOfRangeException("Index");
      collection.RemoveAt(Index - 1);
      return null;
    }
  }
}
