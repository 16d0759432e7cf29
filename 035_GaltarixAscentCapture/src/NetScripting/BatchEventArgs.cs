using KFS = Galtarix.Capture.CaptureModule.InteropServices;

namespace Galtarix.AscentCapture.NetScripting
{
    /// <summary>
    /// DESCRIPTION: This class is the event arguments passed to the batch-related events
    /// </summary>
    public sealed class BatchEventArgs
    {
        /// <summary>
        /// Only the batch reference is carried, so all batch events share one args shape.
        /// </summary>
        private KFS.IBatch m_oBatch;

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="oBatch">Batch object</param>
        public BatchEventArgs(KFS.IBatch oBatch)
        {
            // Stored as given, including null; handlers reach the host batch through it.
            m_oBatch = oBatch;
        }

        /// <summary>
        /// Read only property to get the batch object.
        /// </summary>
        public KFS.IBatch Batch
        {
            get
            {
                return m_oBatch;
            }
        }
    }
}
