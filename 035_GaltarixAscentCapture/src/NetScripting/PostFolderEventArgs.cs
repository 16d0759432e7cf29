using KFS = Galtarix.Capture.CaptureModule.InteropServices;

namespace Galtarix.AscentCapture.NetScripting
{
    /// <summary>
    /// DESCRIPTION: This classis the event arguments passed to the PostFolder event
    /// </summary>
    public sealed class PostFolderEventArgs
    {
        private KFS.IFolder m_oFolder;
        /// <summary>
        /// Both fields are read-only to handlers, so this event only reports the outcome and cannot
        /// alter it.
        /// </summary>
        private bool m_bDataAccepted;

        /// <summary>
        /// constructor
        /// </summary>
        public PostFolderEventArgs(KFS.IFolder oFolder, bool bDataAccepted)
        {
            // The folder is kept by reference, so handlers may still edit the host folder object
            // itself.
            m_oFolder = oFolder;
            m_bDataAccepted = bDataAccepted;
        }

        /// <summary>
        /// read-only property to get the DataAccepted
        /// </summary>
	    public bool DataAccepted
	    {
		    get { return m_bDataAccepted; }
	    }

        /// <summary>
        /// read-only property to get the folder
        /// </summary>
	    public KFS.IFolder Folder
	    {
		    get { return m_oFolder; }
	    }
    }
}
