/*
 * Exposes the managed document class semaphore to COM callers by forwarding Seize, Relinquish and
 * Dispose to one inner instance made with the wrapper; no class interface is generated, so callers
 * reach it only through IDocumentClassSemaphore.
 */
using Galtarix.CaptureDataObjects;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.CaptureDataObjectsCom
{
    /// <summary>
    /// CaptureDataObjectsCom
    /// 
    /// DocumentClassSemaphore implements a Com wrapper around 
    /// DocumentClassSemaphore in .NET managed C# code.
    /// </summary>

    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public class DocumentClassSemaphore : IDocumentClassSemaphore
    {
        /// <summary>
        /// One inner semaphore per wrapper, created with it; every call below goes to this same
        /// instance.
        /// </summary>
        Galtarix.CaptureDataObjects.DocumentClassSemaphore documentClassSemaphore = new Galtarix.CaptureDataObjects.DocumentClassSemaphore();
        #region IDocumentClassSemaphore Members

        public void Seize(int nDocumentClassID)
        {
            documentClassSemaphore.Seize(nDocumentClassID);
        }

        public void Relinquish()
        {
            documentClassSemaphore.Relinquish();
        }

        public void Dispose()
        {
            documentClassSemaphore.Dispose();
        }

        #endregion
    }
}
