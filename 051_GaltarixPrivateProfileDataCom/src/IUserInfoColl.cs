/*
 * Declares the dual COM interface for a user collection: a 16-bit Count, a VARIANT-keyed indexer,
 * an Add that takes every user field including the password, and Remove by short index.
 */
using System;
using System.Runtime.InteropServices;


namespace Galtarix.PrivateProfileDataCom
{
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Guid("5D397F18-5E2E-4E57-A3F1-057BC6B30D59")]
    public interface IUserInfoColl
    {

        /// <summary>
        /// Count is a short, so the size it can report tops out at 32767.
        /// </summary>
        short Count { get;}
        
        object this[object Index]
        {
            get;
        }
        object Add(int lKey, string strUserID, string sName, string sDesc, string Pwd, bool bRdOnly, bool bLinked, int lDomainID, string strSID, int lTimeOut);
        object Remove(short Index);
    }
}
