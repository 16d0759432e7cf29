using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
    /// <summary>
    /// CaptureDataObjectsCom
    /// 
    /// IPublishSemaphore is the COM interface of PublishSemaphore.
    /// </summary>

    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComVisible(true)]
    public interface IPublishSemaphore
    {
        #region IPublishSemaphore Members

        /// <summary>
        /// IUnknown-only interface: member order fixes the vtable layout clients compile against.
        /// </summary>
        void Seize(string strName);

        void Relinquish();

        /// <summary>
        /// Declared here so COM clients, which cannot use IDisposable, can free the lock.
        /// </summary>
        void Dispose();
        #endregion
    }
}
