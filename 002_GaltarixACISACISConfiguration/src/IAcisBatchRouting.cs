/*
 * COM dual interface for removing a batch's site routing from a given batch database and, through
 * Dispose, freeing held database connections.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;

namespace Galtarix.ACIS.ACISConfiguration
{
    [Guid("FE679282-B391-47e8-B54B-0154E821ACC0")]
    [ComVisible(true)]
    [InterfaceType( ComInterfaceType.InterfaceIsDual ) ]
    [CLSCompliant( false )]
    public interface IAcisBatchRouting
    {
        void RemoveSiteRouting(int nBatchID, IKdoDatabase oBatchDatabase);

        /// <summary>
        /// Free any held database connections
        /// </summary>
        /// <returns>Nothing</returns>
        void Dispose();
    }
}
