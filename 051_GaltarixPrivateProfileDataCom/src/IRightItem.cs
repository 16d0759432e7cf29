/*
 * Declares the dual COM interface for one right item, whose RightID, name, Description and Deleted
 * values are all typed object and so cross COM as VARIANTs of any type.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("330DE283-7A3C-482B-BEEE-B62263CAFC7B")]
    public interface IRightItem
    {
        object RightID
        {
            set;
            get;
        }
        object name
        {
            set;
            get;
        }
        object Description
        {
            set;
            get;
        }
        object Deleted
        {
            set;
            get;
        }
        
    }
}
