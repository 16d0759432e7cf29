using ASCAPIS = Galtarix.AscentCaptureModule;

namespace Galtarix.AscentCapture.Scripting
{
    /// <summary>
    /// DESCRIPTION: This class is the event arguments passed to the batch-related events
    /// </summary>
    public sealed class BatchEventArgs
    {
        /// <summary>
        /// Only the batch reference is carried, so all batch events share one args shape.
        /// </summary>
        private ASCAPIS.Batch m_oBatch;

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="oBatch">Batch object</param>
        public BatchEventArgs(ASCAPIS.Batch oBatch)
        {
            // Stored as given, including null; handlers reach the host batch through it.
            m_oBatch = oBatch;
        }

        /// <summary>
        /// Read only property to get the batch object.
        /// </summary>
        public ASCAPIS.Batch Batch
        {
            get
            {
                return m_oBatch;
            }
        }
    }
}
