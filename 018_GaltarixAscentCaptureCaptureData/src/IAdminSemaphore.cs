using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
    /// <summary>
    /// CaptureDataObjectsCom
    /// 
    /// IAdminSemaphore is the COM interface of AdminSemaphore.
    /// </summary>

    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IAdminSemaphore
    {
        #region IAdminSemaphore Members

        /// <summary>
        /// IUnknown-only interface: clients bind through the vtable, so member order here is part
        /// of the contract.
        /// </summary>
        void Seize();

        void Relinquish();

        /// <summary>
        /// Declared here so COM clients, which cannot use IDisposable, can free the lock.
        /// </summary>
        void Dispose();
        #endregion
    }
}
