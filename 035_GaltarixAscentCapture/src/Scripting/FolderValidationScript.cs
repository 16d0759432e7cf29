/*
 * Defines an abstract base for folder-level validation scripts, its event argument objects, and
 * the read-only context values Application, UserID and LocaleName. Handlers attach through four
 * public events: batch loading, batch unloading, before a folder and after a folder. Each event
 * stores its handlers in a private delegate field that a matching private Raise method invokes.
 * Only the pre-folder path returns its args, shared by every handler, so the caller can read
 * SaveAndSkip afterwards.
 */
using Galtarix.AscentCapture.Scripting;
using Galtarix.AscentCaptureModule;
using System;
using System.Reflection;
using System.Threading;

namespace Galtarix.AscentCapture.Scripting
{
    /// <summary>
    /// The constructor is protected, so only derived types can be created.
    /// </summary>
    public abstract class FolderValidationScript
    {
		/// <summary>
		/// A null backing delegate means no handlers; the Raise methods skip invocation in that
		/// case.
		/// </summary>
		private BatchEventHandler BatchLoadingEvent;
		private BatchEventHandler BatchUnloadingEvent;
		private PostFolderEventHandler FolderPostProcessingEvent;
		private PreFolderEventHandler FolderPreProcessingEvent;

        /// <summary>
        /// Starts as Validation and can be read through Application but not set from outside.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private ApplicationEnum m_eApplication = ApplicationEnum.Validation;

        /// <summary>
        /// Starts empty, like m_strLocaleName; both are exposed through getter-only properties.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private string m_strUserID = "";

        [Obfuscation(Exclude=true)]
        private string m_strLocaleName = "";

        protected FolderValidationScript()
        {
        }

        public event BatchEventHandler BatchLoading
        {
            // Publishes a combined delegate only if the field still holds the value first read.
            // Otherwise it retries with the newer value, so concurrent adds are not lost. Adding a
            // handler twice runs it twice.
            add { BatchEventHandler prev = BatchLoadingEvent; BatchEventHandler group; do { group = prev; BatchEventHandler trial  = (BatchEventHandler) Delegate.Combine(group, value); prev = Interlocked.CompareExchange(ref BatchLoadingEvent, trial, group); } while (prev != group); }
            // Uses the same retry loop for removal. Delegate.Remove takes out the last matching
            // entry and yields null when none remain.
            remove { BatchEventHandler prev = BatchLoadingEvent; BatchEventHandler group; do { group = prev; BatchEventHandler trial  = (BatchEventHandler) Delegate.Remove(group, value); prev = Interlocked.CompareExchange(ref BatchLoadingEvent, trial, group); } while (prev != group); }
        }

        /// <summary>
        /// Creates the args only when handlers exist, then calls them in the order they were added.
        /// A throwing handler stops the rest.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private void RaiseBatchLoadingEvent(Batch oBatch)
        {
            if (BatchLoadingEvent != null)
            {
                BatchLoadingEvent(this, new BatchEventArgs(oBatch));
            }
        }

        public event BatchEventHandler BatchUnloading
        {
            add { BatchEventHandler prev = BatchUnloadingEvent; BatchEventHandler group; do { group = prev; BatchEventHandler trial  = (BatchEventHandler) Delegate.Combine(group, value); prev = Interlocked.CompareExchange(ref BatchUnloadingEvent, trial, group); } while (prev != group); }
            remove { BatchEventHandler prev = BatchUnloadingEvent; BatchEventHandler group; do { group = prev; BatchEventHandler trial  = (BatchEventHandler) Delegate.Remove(group, value); prev = Interlocked.CompareExchange(ref BatchUnloadingEvent, trial, group); } while (prev != group); }
        }

        /// <summary>
        /// Works like RaiseBatchLoadingEvent, for unloading handlers.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private void RaiseBatchUnloadingEvent(Batch oBatch)
        {
            if (BatchUnloadingEvent != null)
            {
                BatchUnloadingEvent(this, new BatchEventArgs(oBatch));
            }
        }

		public event PreFolderEventHandler FolderPreProcessing
		{
			// Uses the same compare-and-swap add and remove loop, for pre-folder handlers.
			add { PreFolderEventHandler prev = FolderPreProcessingEvent; PreFolderEventHandler group; do { group = prev; PreFolderEventHandler trial  = (PreFolderEventHandler) Delegate.Combine(group, value); prev = Interlocked.CompareExchange(ref FolderPreProcessingEvent, trial, group); } while (prev != group); }
			remove { PreFolderEventHandler prev = FolderPreProcessingEvent; PreFolderEventHandler group; do { group = prev; PreFolderEventHandler trial  = (PreFolderEventHandler) Delegate.Remove(group, value); prev = Interlocked.CompareExchange(ref FolderPreProcessingEvent, trial, group); } while (prev != group); }
		}

        /// <summary>
        /// The args are built before the null check, so a result with SaveAndSkip false comes back
        /// even without handlers. Handlers share this instance, and the last one to set SaveAndSkip
        /// decides the returned value.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private PreFolderEventArgs RaiseFolderPreProcessingEvent(Folder oFolder, bool bAlreadyProcessed)
        {
            PreFolderEventArgs e = new PreFolderEventArgs(oFolder, bAlreadyProcessed);

            if (FolderPreProcessingEvent != null)
            {
                FolderPreProcessingEvent(this, e);
            }

            return e;
        }

		public event PostFolderEventHandler FolderPostProcessing
		{
			add { PostFolderEventHandler prev = FolderPostProcessingEvent; PostFolderEventHandler group; do { group = prev; PostFolderEventHandler trial  = (PostFolderEventHandler) Delegate.Combine(group, value); prev = Interlocked.CompareExchange(ref FolderPostProcessingEvent, trial, group); } while (prev != group); }
			remove { PostFolderEventHandler prev = FolderPostProcessingEvent; PostFolderEventHandler group; do { group = prev; PostFolderEventHandler trial  = (PostFolderEventHandler) Delegate.Remove(group, value); prev = Interlocked.CompareExchange(ref FolderPostProcessingEvent, trial, group); } while (prev != group); }
		}

        /// <summary>
        /// Returns nothing because PostFolderEventArgs exposes no setter. bDataAccepted reaches the
        /// handlers unchanged.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private void RaiseFolderPostProcessingEvent(Folder oFolder, bool bDataAccepted)
        {
            if (FolderPostProcessingEvent != null)
            {
                FolderPostProcessingEvent(this, new PostFolderEventArgs(oFolder, bDataAccepted));
            }
        }

        /// <summary>
        /// Getter-only views of the three context fields.
        /// </summary>
        public ApplicationEnum Application
        {
            get
            {
                return m_eApplication;
            }
        }

        public string UserID
        {
            get
            {
                return m_strUserID;
            }
        }

        public string LocaleName
        {
            get
            {
                return m_strLocaleName;
            }
        }
    }

    /// <summary>
    /// Folder and AlreadyProcessed are fixed at construction, and SaveAndSkip is the only value
    /// handlers can change.
    /// </summary>
    public sealed class PreFolderEventArgs
    {
        private Folder m_oFolder;
        private bool m_bAlreadyProcessed;
        /// <summary>
        /// Starts false, so the raiser returns false unless a handler sets it.
        /// </summary>
        private bool m_bSaveAndSkip = false;

        public PreFolderEventArgs(Folder oFolder, bool bAlreadyProcessed)
        {
            m_oFolder = oFolder;
            m_bAlreadyProcessed = bAlreadyProcessed;
        }

        public bool AlreadyProcessed
        {
            get { return m_bAlreadyProcessed; }
        }

        public Folder Folder
        {
            get { return m_oFolder; }
        }

        /// <summary>
        /// Unchecked read/write flag; each write replaces the previous one.
        /// </summary>
        public bool SaveAndSkip
        {
            get
            {
                return m_bSaveAndSkip;
            }
            set
            {
                m_bSaveAndSkip = value;
            }
        }
    }

    /// <summary>
    /// Both values are set once in the constructor and only getters follow.
    /// </summary>
    public sealed class PostFolderEventArgs
    {
        private Folder m_oFolder;
        private bool m_bDataAccepted;

        public PostFolderEventArgs(Folder oFolder, bool bDataAccepted)
        {
            m_oFolder = oFolder;
            m_bDataAccepted = bDataAccepted;
        }

        public bool DataAccepted
        {
            get { return m_bDataAccepted; }
        }

        public Folder Folder
        {
            get { return m_oFolder; }
        }
    }
}
