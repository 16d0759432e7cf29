/*
 * Declares the dual COM interface for a group collection, whose Add takes every field of a group.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Guid("56A666E9-2C93-468C-BEA8-8DA36268D5D3")]
    public interface IGroupInfoColl
    {

        short Count { get;}
        
        /// <summary>
        /// The indexer takes a VARIANT, while Remove takes a 16-bit index, so callers pass
        /// different types to each.
        /// </summary>
        object this[object Index]
        {
            get;
        }

        object Add(int lKey, string sName, string sDesc, bool bRdOnly, bool bLinked, int lDomainID, string strSID);

        object Remove(short Index);
    }
}
