/*
 * Declares the dual COM interface for one group profile: its key, name, description and read-only
 * values, link and domain data, a SID, the read-only Connected, LinkType and UniqueID, and two
 * tests for special groups.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("3380A635-EF72-4024-AE97-1B82E69D3CBA")]
    public interface IGroupInfo
    {
        bool IsEveryOneGroup();

        bool IsNoneGroup();

        /// <summary>
        /// ProfilePrimaryKey, name, Description and ReadOnly are typed object, so they cross COM as
        /// VARIANTs of any type, while Linked, DomainID and SID are strongly typed.
        /// </summary>
        object ProfilePrimaryKey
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
        object ReadOnly
        {
            set;
            get;
        }
        bool Linked
        {
            set;
            get;
        }

        int DomainID
        {
            set;
            get;
        }
        IDomainInfo Domain
        {
            set;
            get;
        }
        string SID
        {
            set;
            get;
        }
        bool Connected
        {
            
            get;
        }

        string LinkType
        {
            
            get;
        }

        string UniqueID
        {
            
            get;
        }

    }
}
