using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
    /// <summary>
    /// CaptureDataObjectsCom
    /// 
    /// IFieldTypeSemaphore is the COM interface of FieldTypeSemaphore.
    /// </summary>

    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFieldTypeSemaphore
    {
        #region IFieldTypeSemaphore Members

        /// <summary>
        /// IUnknown-only interface: member order fixes the vtable layout clients compile against.
        /// </summary>
        void Seize(int nFieldTypeID);

        void Relinquish();

        /// <summary>
        /// Declared here so COM clients, which cannot use IDisposable, can free the lock.
        /// </summary>
        void Dispose();
        #endregion
    }
}
