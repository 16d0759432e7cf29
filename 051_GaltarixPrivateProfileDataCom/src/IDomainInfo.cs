/*
 * Declares the COM-visible dual interface for a domain entry: its numeric ID, name, SID, connected
 * and local flags, the user and group collections tied to it, and a method that takes an ADsPath
 * by reference.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
    /// <summary>
    /// The fixed GUID is the interface ID that COM clients bind to, and member order sets the
    /// vtable layout, so changing either breaks clients already compiled against it.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("14CAEF41-B051-455D-8E51-6CB0EC609770")]
    [ComVisible(true)]
    public interface IDomainInfo
    {

        int DomainID
        {
            get;
        }

        string name
        {
            get;
            set;
        }

        string SID
        {
            get;
        }

        bool Connected
        {
            get;
            set;
        }

        IUserInfoColl Users
        {
            get;
            set;
        }

        IGroupInfoColl Groups
        {
            get;
            set;
        }

        bool IsLocal
        {
            get;
            set;
        }

        void GetDomainFromADsPath(ref string oADsPAth);
        
    }
}
