using Galtarix.CaptureDataObjects;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
    /// <summary>
    /// CaptureDataObjectsCom
    /// 
    /// AdminSemaphore implements a Com wrapper around AdminSemaphore in 
    /// .NET managed C# code.
    /// </summary>

    // Sets '.NET class interface' as 'None'
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public class AdminSemaphore : IAdminSemaphore
    {
        /// <summary>
        /// Each COM instance owns exactly one managed lock object, created with the wrapper, so all
        /// calls on this instance act on the same lock.
        /// </summary>
        Galtarix.CaptureDataObjects.AdminSemaphore adminSemaphore = new Galtarix.CaptureDataObjects.AdminSemaphore();

        #region IAdminSemaphore Members

        public void Seize()
        {
            adminSemaphore.Seize();
        }

        public void Relinquish()
        {
            adminSemaphore.Relinquish();
        }

        /// <summary>
        /// Only forwards to the wrapped lock; nothing here releases a held lock first, so callers
        /// should call Relinquish before Dispose.
        /// </summary>
        public void Dispose()
        {
            adminSemaphore.Dispose();
        }
        #endregion
    }
}
