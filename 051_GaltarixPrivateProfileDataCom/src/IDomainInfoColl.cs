/*
 * Declares the dual COM interface for a collection of domain entries, indexed by a VARIANT key,
 * with adders that accept a database row, a platform domain object or an existing IDomainInfo.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("45116278-7317-4B7E-9E8C-CD08CFAB3F4D")]
    public interface IDomainInfoColl
    {

        short Count { get;}

        object this[object varIndex]
        {
            get;
        }
        object AddDomainRow(ref BCDBCom.DomainRow oDomainRow);

        object AddNetDomain(ref Galtarix.PlatSDK.INetDomain oNetDomain);

        void AddDomainInfo(IDomainInfo oDomainInfo);

        void Remove(object varIndex);
    }
}
