namespace Galtarix.AscentCapture.NetScripting
{
    using Galtarix.Capture.CaptureModule.InteropServices;
    using System;
    using System.Reflection;
    using System.Threading;

    /// <summary>
    /// Base class for folder validation scripts.
    /// </summary>
    public abstract class FolderValidationScript
    {
        /// <summary>
        /// Get initialized with Validation application enum only.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private ApplicationEnum m_eApplication = ApplicationEnum.Validation;

        /// <summary>
        /// User ID set from Ascent Capture, can be blank.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private String m_strUserID = "";

        /// <summary>
        /// Locale name, such as en-us or fr-fr. set from Ascent Capture.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private String m_strLocaleName = "";

        /// <summary>
        /// Batch loading event.
        /// </summary>
        public event BatchEventHandler BatchLoading;

        /// <summary>
        /// Batch unloading event.
        /// </summary>
        public event BatchEventHandler BatchUnloading;

        /// <summary>
        /// Folder post processing event.
        /// </summary>
        public event PostFolderEventHandler FolderPostProcessing;

        /// <summary>
        /// Folder pre processing event.
        /// </summary>
        public event PreFolderEventHandler FolderPreProcessing;

        /// <summary>
        /// Application where the script is running.
        /// </summary>
        public ApplicationEnum Application
		{
			// Folder scripts also report Validation, since the field is initialized to that value
			// and never reassigned.
			get { return m_eApplication; }
        }

        /// <summary>
        /// Ascent Capture User ID, could be empty.
        /// </summary>
        public String UserID
		{
			get { return m_strUserID; }
        }

        /// <summary>
        /// Thread culture name
        /// </summary>
        public String LocaleName
		{
			get { return m_strLocaleName; }
        }

        /// <summary>
        /// Raise the batch loading event offered by the child implementation
        /// </summary>
        /// <param name="oBatch">Loaded batch.</param>
        [Obfuscation(Exclude = true)]
        private void RaiseBatchLoadingEvent(IBatch oBatch)
		{
            // With no subscriber the batch load passes silently.
            if (BatchLoading != null)
            {
                BatchLoading(this, new BatchEventArgs(oBatch));
            }
        }

        /// <summary>
        /// Raise the batch unloding event implemented in the child script
        /// </summary>
        /// <param name="oBatch">Batch to be unloaded.</param>
        [Obfuscation(Exclude = true)]
        private void RaiseBatchUnloadingEvent(IBatch oBatch)
		{
            // Unloading is optional; no handler means no action.
            if (BatchUnloading != null)
            {
                BatchUnloading(this, new BatchEventArgs(oBatch));
            }
        }
        
        /// <summary>
        /// Returned so the caller can read the handler's decisions; a new object is built on every
        /// call.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private PreFolderEventArgs RaiseFolderPreProcessingEvent(IFolder oFolder, Boolean bAlreadyProcessed)
        {
            // Created whether or not a handler is attached, so the return is never null.
            PreFolderEventArgs oPreFolderEventArgs = new PreFolderEventArgs(oFolder, bAlreadyProcessed);
            if (FolderPreProcessing != null)
            {
                FolderPreProcessing(this, oPreFolderEventArgs);
            }
            return oPreFolderEventArgs;
        }

        /// <summary>
        /// The accepted flag is passed on to handlers only and cannot be changed by them.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private void RaiseFolderPostProcessingEvent(IFolder oFolder, Boolean bDataAccepted)
        {
            if (FolderPostProcessing != null)
            {
                FolderPostProcessing(this, new PostFolderEventArgs(oFolder, bDataAccepted));
            }
        }
}
}
