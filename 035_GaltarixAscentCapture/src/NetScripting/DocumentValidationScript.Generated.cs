namespace Galtarix.AscentCapture.NetScripting
{
    using Galtarix.Capture.CaptureModule.InteropServices;
    using System;
    using System.Reflection;
    using System.Threading;

    /// <summary>
    /// Base class for document validation scripts.
    /// </summary>
    public abstract class DocumentValidationScript
    {
        /// <summary>
        /// Get initialized with Document Validation application enum only.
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
		/// Document post processing event.
		/// </summary>
        public event PostDocumentEventHandler DocumentPostProcessing;

		/// <summary>
		/// Document pre processing event.
		/// </summary>
        public event PreDocumentEventHandler DocumentPreProcessing;

        /// <summary>
        /// Application where the script is running.
        /// </summary>
        public ApplicationEnum Application
		{
			// Always returns Validation, since the field is initialized to that value and never
			// reassigned in this class.
			get { return m_eApplication; }
        }

        /// <summary>
        /// Ascent Capture User ID, could be empty.
        /// </summary>
        public String UserID
		{
			// Empty unless the host assigns a user ID; callers must not treat an empty string as
			// an error.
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
            // The null check keeps a script that subscribes to nothing from throwing
            // NullReferenceException on batch load.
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
            // Unloading is optional for child scripts, so with no subscriber this method does
            // nothing.
            if (BatchUnloading != null)
            {
                BatchUnloading(this, new BatchEventArgs(oBatch));
            }
        }

        /// <summary>
        /// The args object is returned so the caller can read SaveAndSkip after the handlers have
        /// run.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private PreDocumentEventArgs RaiseDocumentPreProcessingEvent(IDocument oDocument, Boolean bAlreadyProcessed)
        {
            // The args are built before the subscriber check so a non-null object is returned even
            // when no handler is attached; SaveAndSkip then stays false.
            PreDocumentEventArgs oPreDocumentEventArgs = new PreDocumentEventArgs(oDocument, bAlreadyProcessed);
            if (DocumentPreProcessing != null)
            {
                DocumentPreProcessing(this, oPreDocumentEventArgs);
            }
            // if no event handler registered then just return the object to keep compatibility with the VB binding. 
            return oPreDocumentEventArgs;
        }

        /// <summary>
        /// Nothing is returned because PostDocumentEventArgs carries no value for a handler to set.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private void RaiseDocumentPostProcessingEvent(IDocument oDocument, Boolean bDataAccepted)
        {
            if (DocumentPostProcessing != null)
            {
                DocumentPostProcessing(this, new PostDocumentEventArgs(oDocument, bDataAccepted));
            }
        }
}
}
