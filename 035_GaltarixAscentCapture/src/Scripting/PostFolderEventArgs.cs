using ASCAPIS = Galtarix.AscentCaptureModule;

namespace Galtarix.AscentCapture.Scripting
{
    /// <summary>
    /// DESCRIPTION: This classis the event arguments passed to the PostFolder event
    /// </summary>
    public sealed class PostFolderEventArgs
    {
        /// <summary>
        /// Both fields are read-only to handlers, so this event only reports the outcome and cannot
        /// alter it.
        /// </summary>
        private ASCAPIS.Folder m_oFolder;
        private bool m_bDataAccepted;

        /// <summary>
        /// constructor
        /// </summary>
        public PostFolderEventArgs(ASCAPIS.Folder oFolder, bool bDataAccepted)
        {
            // The folder is kept by reference, so handlers can still edit the host folder object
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
        public ASCAPIS.Folder Folder
        {
            get
            {
                return m_oFolder;
            }
        }
    }
}
