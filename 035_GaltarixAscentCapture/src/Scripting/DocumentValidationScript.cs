/*
 * Defines an abstract base for document-level validation scripts, the argument objects its
 * notifications pass, and the read-only context values Application, UserID and LocaleName. Code
 * subscribes to four events: batch loading, batch unloading, before a document and after a
 * document. Each event keeps its handlers in a private delegate field. A matching private Raise
 * method reads that field and invokes the handlers. The pre-document path gives all handlers one
 * shared PreDocumentEventArgs and returns it, so the caller can read SaveAndSkip afterwards. The
 * other three paths return nothing.
 */
using Galtarix.AscentCapture.Scripting;
using Galtarix.AscentCaptureModule;
using System;
using System.Reflection;
using System.Threading;

namespace Galtarix.AscentCapture.Scripting
{
    /// <summary>
    /// The constructor is protected, so instances exist only as derived types.
    /// </summary>
    public abstract class DocumentValidationScript
    {
		/// <summary>
		/// Each backing delegate is null until a handler is added. It returns to null once the last
		/// handler is removed, which is what the Raise methods test for.
		/// </summary>
		private BatchEventHandler BatchLoadingEvent;
		private BatchEventHandler BatchUnloadingEvent;
		private PostDocumentEventHandler DocumentPostProcessingEvent;
		private PreDocumentEventHandler DocumentPreProcessingEvent;

        /// <summary>
        /// Starts as Validation and is exposed only through the read-only Application property.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private ApplicationEnum m_eApplication = ApplicationEnum.Validation;

        /// <summary>
        /// Starts as an empty string and is readable through UserID, as m_strLocaleName is through
        /// LocaleName.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private string m_strUserID = "";

        [Obfuscation(Exclude=true)]
        private string m_strLocaleName = "";

        protected DocumentValidationScript()
        {
        }

        public event BatchEventHandler BatchLoading
        {
            // Adds the handler without a lock. It snapshots the field, builds a new combined
            // delegate and stores it only if the field still holds the snapshot. If another thread
            // changed the field in between, CompareExchange returns the newer value and the loop
            // retries on it. Adding the same handler twice makes it run twice per raise.
            add { BatchEventHandler prev = BatchLoadingEvent; BatchEventHandler group; do { group = prev; BatchEventHandler trial  = (BatchEventHandler) Delegate.Combine(group, value); prev = Interlocked.CompareExchange(ref BatchLoadingEvent, trial, group); } while (prev != group); }
            // Uses the same retry loop for removal. Delegate.Remove drops the last matching entry
            // and leaves the list as it was when the handler is absent.
            remove { BatchEventHandler prev = BatchLoadingEvent; BatchEventHandler group; do { group = prev; BatchEventHandler trial  = (BatchEventHandler) Delegate.Remove(group, value); prev = Interlocked.CompareExchange(ref BatchLoadingEvent, trial, group); } while (prev != group); }
        }

        /// <summary>
        /// Wraps the batch in a new BatchEventArgs and calls the handlers in the order they were
        /// added. With no handlers nothing is created or called. An exception from one handler
        /// stops the later ones and reaches the caller.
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
        /// Works like RaiseBatchLoadingEvent, over the unloading handler list.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private void RaiseBatchUnloadingEvent(Batch oBatch)
        {
            if (BatchUnloadingEvent != null)
            {
                BatchUnloadingEvent(this, new BatchEventArgs(oBatch));
            }
        }

		public event PreDocumentEventHandler DocumentPreProcessing
		{
			// Uses the same compare-and-swap loop as BatchLoading, applied to the pre-document
			// handler field.
			add { PreDocumentEventHandler prev = DocumentPreProcessingEvent; PreDocumentEventHandler group; do { group = prev; PreDocumentEventHandler trial  = (PreDocumentEventHandler) Delegate.Combine(group, value); prev = Interlocked.CompareExchange(ref DocumentPreProcessingEvent, trial, group); } while (prev != group); }
			remove { PreDocumentEventHandler prev = DocumentPreProcessingEvent; PreDocumentEventHandler group; do { group = prev; PreDocumentEventHandler trial  = (PreDocumentEventHandler) Delegate.Remove(group, value); prev = Interlocked.CompareExchange(ref DocumentPreProcessingEvent, trial, group); } while (prev != group); }
		}

        /// <summary>
        /// Builds the args before the null check so a result always comes back; with no handlers,
        /// SaveAndSkip is false. All handlers share this one instance, so a later handler sees, and
        /// can overwrite, the SaveAndSkip set by an earlier one; the last write wins.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private PreDocumentEventArgs RaiseDocumentPreProcessingEvent(Document oDocument, bool bAlreadyProcessed)
        {
            PreDocumentEventArgs e = new PreDocumentEventArgs(oDocument, bAlreadyProcessed);

            if (DocumentPreProcessingEvent != null)
            {
                DocumentPreProcessingEvent(this, e);
            }

            return e;
        }

		public event PostDocumentEventHandler DocumentPostProcessing
		{
			add { PostDocumentEventHandler prev = DocumentPostProcessingEvent; PostDocumentEventHandler group; do { group = prev; PostDocumentEventHandler trial  = (PostDocumentEventHandler) Delegate.Combine(group, value); prev = Interlocked.CompareExchange(ref DocumentPostProcessingEvent, trial, group); } while (prev != group); }
			remove { PostDocumentEventHandler prev = DocumentPostProcessingEvent; PostDocumentEventHandler group; do { group = prev; PostDocumentEventHandler trial  = (PostDocumentEventHandler) Delegate.Remove(group, value); prev = Interlocked.CompareExchange(ref DocumentPostProcessingEvent, trial, group); } while (prev != group); }
		}

        /// <summary>
        /// Returns nothing because PostDocumentEventArgs has no settable member. bDataAccepted
        /// reaches the handlers unchanged.
        /// </summary>
        [Obfuscation(Exclude=true)]
        private void RaiseDocumentPostProcessingEvent(Document oDocument, bool bDataAccepted)
        {
            if (DocumentPostProcessingEvent != null)
            {
                DocumentPostProcessingEvent(this, new PostDocumentEventArgs(oDocument, bDataAccepted));
            }
        }

        /// <summary>
        /// The three context properties below have getters only, so scripts can read these values
        /// but not change them.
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
    /// Carries one document into pre-processing handlers. Document and AlreadyProcessed are fixed
    /// at construction, and SaveAndSkip is the only value handlers can change.
    /// </summary>
    public sealed class PreDocumentEventArgs
    {
        private Document m_oDocument;
        private bool m_bAlreadyProcessed;
        /// <summary>
        /// Starts false, so the returned result is false unless some handler sets it.
        /// </summary>
        private bool m_bSaveAndSkip = false;

        public PreDocumentEventArgs(Document oDocument, bool bAlreadyProcessed)
        {
            m_oDocument = oDocument;
            m_bAlreadyProcessed = bAlreadyProcessed;
        }

        public bool AlreadyProcessed
        {
            get { return m_bAlreadyProcessed; }
        }

        public Document Document
        {
            get { return m_oDocument; }
        }

        /// <summary>
        /// Plain read/write flag with no checks; each write replaces the last.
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
    /// Both values are set once in the constructor and only getters follow, so post-processing
    /// handlers can read but not alter them.
    /// </summary>
    public sealed class PostDocumentEventArgs
    {
        private Document m_oDocument;
        private bool m_bDataAccepted;

        public PostDocumentEventArgs(Document oDocument, bool bDataAccepted)
        {
            m_oDocument = oDocument;
            m_bDataAccepted = bDataAccepted;
        }

        public bool DataAccepted
        {
            get { return m_bDataAccepted; }
        }

        public Document Document
        {
            get { return m_oDocument; }
        }
    }
}
