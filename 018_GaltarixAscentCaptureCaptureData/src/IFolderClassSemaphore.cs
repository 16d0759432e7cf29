using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
    /// <summary>
    /// CaptureDataObjectsCom
    /// 
    /// IFolderClassSemaphore is the COM interface of FolderClassSemaphore.
    /// </summary>

    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComVisible(true)]
    public interface IFolderClassSemaphore
    {
        #region IFolderClassSemaphore Members

        /// <summary>
        /// IUnknown-only interface: member order fixes the vtable layout clients compile against.
        /// </summary>
        void Seize(int nFolderClassID);

        void Relinquish();

        /// <summary>
        /// Declared here so COM clients, which cannot use IDisposable, can free the lock.
        /// </summary>
        void Dispose();
        #endregion
    }
}
