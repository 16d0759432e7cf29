using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
    /// <summary>
    /// CaptureDataObjectsCom
    /// 
    /// IBatchClassSemaphore is the COM interface of BatchClassSemaphore.
    /// </summary>

    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComVisible(true)]
    public interface IBatchClassSemaphore
    {
        #region IBatchClassSemaphore Members

        /// <summary>
        /// IUnknown-only interface: member order fixes the vtable layout clients compile against.
        /// </summary>
        void Seize(int nBatchClassID);

        void Relinquish();

        /// <summary>
        /// Declared here so COM clients, which cannot use IDisposable, can free the lock.
        /// </summary>
        void Dispose();
        #endregion
    }
}
