using ASCAPIS = Galtarix.AscentCaptureModule;

namespace Galtarix.AscentCapture.Scripting
{
    /// <summary>
    /// DESCRIPTION: This class is the event arguments passed to the PreFolder event
    /// </summary>
    public sealed class PreFolderEventArgs
    {
        private ASCAPIS.Folder m_oFolder;
        private bool m_bAlreadyProcessed;
        /// <summary>
        /// The constructor does not set this, so it always starts false until a handler sets it.
        /// </summary>
        private bool m_bSaveAndSkip;

        /// <summary>
        /// constructor
        /// </summary>
        public PreFolderEventArgs(ASCAPIS.Folder oFolder, bool bAlreadyProcessed)
        {
            // The folder reference is kept as given, so handlers act on the host's folder object
            // itself.
            m_oFolder = oFolder;
            m_bAlreadyProcessed = bAlreadyProcessed;
        }

        /// <summary>
        /// read-only property to get the AlreadyProcessed
        /// </summary>
	    public bool AlreadyProcessed
	    {
		    get { return m_bAlreadyProcessed; }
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

        /// <summary>
        /// Property to get/set whether to save and skip
        /// </summary>
        public bool SaveAndSkip
        {
            get
            {
                return m_bSaveAndSkip;
            }
            set
            {
                // This is the only writable value in these args; the caller reads it back after
                // the event.
                m_bSaveAndSkip = value;
            }
        }
    }
}
