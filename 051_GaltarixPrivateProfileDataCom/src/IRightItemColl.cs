/*
 * Declares the dual COM interface for a right item collection, read through an Item method with a
 * 16-bit index rather than through an indexer.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("F5649634-859D-4712-A699-42CF036B6B5C")]
    public interface IRightItemColl
    {
        short Count { get;}

        object Item(short Index);
        
        object Remove(short Index);
    }
}
