/*
 * Declares the IUnknown-based COM interface through which callers use the document class semaphore
 * wrapper: seize by document class ID, relinquish and dispose.
 */
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
    /// <summary>
    /// CaptureDataObjectsCom
    /// 
    /// IDocumentClassSemaphore is the COM interface of DocumentClassSemaphore.
    /// </summary>

    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComVisible(true)]
    public interface IDocumentClassSemaphore
    {
        #region IDocumentClassSemaphore Members

        void Seize(int nDocumentClassID);

        void Relinquish();

        void Dispose();
        #endregion
    }
}
