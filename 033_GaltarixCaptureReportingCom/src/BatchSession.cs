/*
 * Wraps a reporting-library batch session for COM and pairs it with one BatchEditSession for page
 * and document edits. The constructor sets the edit object's interactive and instant-transfer
 * modes. Close sends any held-back edits, converts the batch state and hands the collections to
 * the reporting session. With no reporting session, both Close and the edit session do nothing.
 */
using System;
using System.Runtime.InteropServices;
using Guid = System.Runtime.InteropServices.GuidAttribute;
using Galtarix.Capture.ReportingCom.Interfaces;
using Galtarix.Reporting.Integration;

namespace Galtarix.Capture.ReportingCom
{

    [ComVisible(true)]
    [ProgId("Galtarix.Capture.ReportingCom.BatchSession")]
    [ClassInterface(ClassInterfaceType.None)]
    [GuidAttribute("BC29A6F1-B6B1-4542-BAAD-ABFFF7734321")]
    public class BatchSession : Interfaces.IBatchSession
    {
        #region Constructors
        /// <summary>
        /// Instant transfer is set by reading IsInteractive back after writing it, so the two
        /// match. With interactive=true both end up true, and Close skips SendPendingChanges.
        /// </summary>
        internal BatchSession(Galtarix.Reporting.Integration.IBatchSession batchSession, bool interactive)
        {
            Implementation = batchSession;
            if (batchSession != null)
            {
                var edit = batchSession.GetEditSession();
                edit.IsInteractive = interactive;
                edit.IsInstantTransfer = edit.IsInteractive;
                EditImplementation = new BatchEditSession(edit);
            }
            else
                EditImplementation = new BatchEditSession(null);
        }
        #endregion

        #region IBatchSession
        public void Close(Interfaces.BatchState state, IBatchFieldCollection batchFields,
                        IPageCollection loosePages, IDocumentCollection documents)
        {
            if (Implementation != null)
            {
                // The cast cannot fail and edit is not null here, because the constructor built
                // EditImplementation from this same non-null session.
                var edit = ((BatchEditSession)EditImplementation).Implementation;
                // Pending edits are sent before the batch is closed; with instant transfer on,
                // this step is skipped.
                if (!edit.IsInstantTransfer)
                    edit.SendPendingChanges();
                // A null collection is passed as null, and any non-null one must be this library's
                // concrete class or the cast throws. The reporting call takes pages, documents,
                // then batch fields, which is not this method's parameter order. An unmapped state
                // throws ArgumentException after pending changes have already been sent.
                Implementation.Close(AbsStateToReportingState(state),
                                     loosePages == null ? null : ((PageCollection)loosePages).Implementation,
                                     documents == null ? null : ((DocumentCollection)documents).Implementation,
                                     batchFields == null ? null : ((BatchFieldCollection)batchFields).Implementation);
            }
        }

        public IBatchEditSession GetEditSession()
        {
            return EditImplementation;
        }
        #endregion

        #region Private methods
        // Convert ABS batch state into reporting lib batch state. Raise an exception
        // for "Invalid", since it is "state" from an uninitialized batch, and probably
        // indicates a calling sequence problem.
        private static Galtarix.Reporting.Integration.BatchState AbsStateToReportingState(Interfaces.BatchState state)
        {
            // Each of the eight named states maps one to one; InProgress and InProgress2 become
            // InProc and InProc2.
            switch (state)
            {
                case Interfaces.BatchState.Ready:
                    return Galtarix.Reporting.Integration.BatchState.Ready;

                case Interfaces.BatchState.InProgress:
                    return Galtarix.Reporting.Integration.BatchState.InProc;

                case Interfaces.BatchState.Suspended:
                    return Galtarix.Reporting.Integration.BatchState.Suspended;

                case Interfaces.BatchState.Error:
                    return Galtarix.Reporting.Integration.BatchState.Error;

                case Interfaces.BatchState.Completed:
                    return Galtarix.Reporting.Integration.BatchState.Completed;

                case Interfaces.BatchState.Reserved:
                    return Galtarix.Reporting.Integration.BatchState.Reserved;

                case Interfaces.BatchState.InProgress2:
                    return Galtarix.Reporting.Integration.BatchState.InProc2;

                case Interfaces.BatchState.Deleted:
                    return Galtarix.Reporting.Integration.BatchState.Deleted;

                // Any other value lands here, including an arbitrary integer passed in as the enum
                // by a COM caller.
                default:
                    throw new ArgumentException(state.ToString());
            }
        }
        #endregion

        #region Private Variables
        private readonly Galtarix.Reporting.Integration.IBatchSession Implementation;
        /// <summary>
        /// Never null: the constructor always creates a BatchEditSession, wrapping null when there
        /// is no reporting session.
        /// </summary>
        private readonly IBatchEditSession EditImplementation;
        #endregion
    }
}
