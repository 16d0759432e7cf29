/*
 * Wraps one data-layer right item for COM and forwards four variant-typed properties to it. The
 * setters cast the incoming variant. A non-string RightID, name or Description throws
 * InvalidCastException, while null passes through. Deleted needs a boxed bool, and null there
 * throws NullReferenceException.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
  [ComVisible(true)]
  [ClassInterface(ClassInterfaceType.None)]
  [Guid("6BDB6F57-2A0B-4C94-9DB6-7FC51BE53773")]
  [ProgId("PrPFData.RightItem")]  
  public class RightItem : IRightItem
  {
    private Galtarix.PrivateProfileData.RightItem rightItem;

    public RightItem()
    {
      this.rightItem = new Galtarix.PrivateProfileData.RightItem();
    }

    public RightItem(Galtarix.PrivateProfileData.RightItem rightItem)
    {
      this.rightItem = rightItem;
    }

    public object RightID
    {
      get { return rightItem.RightID; }
      set { rightItem.RightID = (string)value; }
    }
    public object name
    {
      get { return rightItem.Name; }
      set { rightItem.Name = (string)value; }
    }
    public object Description
    {
      get { return rightItem.Description; }
      set { rightItem.Description = (string)value; }
    }
    public object Deleted
    {
      get { return rightItem.Deleted; }
      set { rightItem.Deleted = (bool)value; }
    }
  }
}
