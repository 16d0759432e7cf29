/*
 * Passes a batch's page and document edit events to the reporting library's edit object,
 * normalizing each object id first. CaptureObjectId turns ids into upper-case GUIDs in braces.
 * Required ids go through Format, which throws on null or malformed text. Ids that may be absent,
 * mostly document ids, go through FormatPossiblyNull, which maps null or empty to null. Page lists
 * must be this library's PageCollection, whose PageIds are handed over. When BatchSession has no
 * reporting session, it creates this object around a null edit object, and then every member does
 * nothing.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.Capture.ReportingCom.Interfaces;
using Galtarix.Reporting.Integration;
using Guid = System.Runtime.InteropServices.GuidAttribute;

namespace Galtarix.Capture.ReportingCom
{
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("Galtarix.Capture.ReportingCom.BatchEditSession")]
    [GuidAttribute("D959483D-F258-41CC-874F-1C380AA9185C")]
    public class BatchEditSession : IBatchEditSession
    {
        /// <summary>
        /// The constructor is internal, so COM cannot create this class directly; callers get it
        /// from BatchSession.GetEditSession. The edit argument may be null.
        /// </summary>
        internal BatchEditSession(IEdit edit)
        {
            Implementation = edit;
        }

        #region IBatchEditSession Methods

        /// <summary>
        /// Example: a docId of "a1b2c3d4-0000-0000-0000-000000000001" reaches the reporting call as
        /// "{A1B2C3D4-0000-0000-0000-000000000001}".
        /// </summary>
        public void ChangeFormType(string docId)
        {
            if (Implementation != null)
                Implementation.ChangeFormType(CaptureObjectId.Format(docId));
        }

        public void CreateDocument(string docId)
        {
            if (Implementation != null)
                Implementation.CreateDocument(CaptureObjectId.Format(docId));
        }

        /// <summary>
        /// The pages argument is cast to PageCollection without a check. A null collection raises
        /// NullReferenceException, and any other IPageCollection implementation raises
        /// InvalidCastException; the same holds for every method here that takes pages.
        /// </summary>
        public void DeleteDocument(string docId, IPageCollection pages)
        {
            if (Implementation != null)
                Implementation.DeleteDocument(CaptureObjectId.Format(docId), ((PageCollection)pages).PageIds);
        }

        /// <summary>
        /// The page id is required, but an empty or null docId is passed on as null, so a page that
        /// belongs to no document can still be reported.
        /// </summary>
        public void DeletePage(string pageId, string docId)
        {
            if (Implementation != null)
                Implementation.DeletePage(CaptureObjectId.Format(pageId), CaptureObjectId.FormatPossiblyNull(docId));
        }

        public void ExportDocument(string docId, string exportName, string repositoryDocumentId)
        {
            if (Implementation != null)
                Implementation.ExportDocument(CaptureObjectId.Format(docId), exportName, repositoryDocumentId);
        }

        /// <summary>
        /// Both document ids are required and go in the order removed, then remaining, followed by
        /// the page list.
        /// </summary>
        public void MergeDocument(string removedDocId, string remainingDocId, IPageCollection pages)
        {
            if (Implementation != null)
                Implementation.MergeDocument(CaptureObjectId.Format(removedDocId), 
                    CaptureObjectId.Format(remainingDocId), ((PageCollection)pages).PageIds);
        }

        /// <summary>
        /// This is the only document-level move that accepts a missing document id; MoveDocumentIn
        /// and MoveDocumentOut require one.
        /// </summary>
        public void MoveDocument(string docId, IPageCollection pages)
        {
            if (Implementation != null)
                Implementation.MoveDocument(CaptureObjectId.FormatPossiblyNull(docId), ((PageCollection)pages).PageIds);
        }

        public void MoveDocumentIn(string docId, IPageCollection pages)
        {
            if (Implementation != null)
                Implementation.MoveDocumentIn(CaptureObjectId.Format(docId), ((PageCollection)pages).PageIds);
        }

        public void MoveDocumentOut(string docId, IPageCollection pages)
        {
            if (Implementation != null)
                Implementation.MoveDocumentOut(CaptureObjectId.Format(docId), ((PageCollection)pages).PageIds);
        }

        public void MovePage(string pageId, string destinationDocId)
        {
            if (Implementation != null)
                Implementation.MovePage(CaptureObjectId.Format(pageId), CaptureObjectId.FormatPossiblyNull(destinationDocId));
        }

        public void MovePageIn(string pageId)
        {
            if (Implementation != null)
                Implementation.MovePageIn(CaptureObjectId.Format(pageId));
        }

        public void MovePageOut(string pageId)
        {
            if (Implementation != null)
                Implementation.MovePageOut(CaptureObjectId.Format(pageId));
        }

        /// <summary>
        /// An empty docId is sent as null here, and the note text is passed unchanged.
        /// </summary>
        public void RejectDocument(string docId, string rejectNote)
        {
            if (Implementation != null)
                Implementation.RejectDocument(CaptureObjectId.FormatPossiblyNull(docId), rejectNote);
        }

        public void RejectPage(string pageId, string rejectNote, string docId)
        {
            if (Implementation != null)
                Implementation.RejectPage(CaptureObjectId.Format(pageId), rejectNote, CaptureObjectId.FormatPossiblyNull(docId));
        }

        public void ReplacePage(string pageId, string docId)
        {
            if (Implementation != null)
                Implementation.ReplacePage(CaptureObjectId.Format(pageId), CaptureObjectId.FormatPossiblyNull(docId));
        }

        public void RotatePage(string pageId, string docId)
        {
            if (Implementation != null)
                Implementation.RotatePage(CaptureObjectId.Format(pageId), CaptureObjectId.FormatPossiblyNull(docId));
        }

        public void ScanPage(string pageId, string docId)
        {
            if (Implementation != null)
                Implementation.ScanPage(CaptureObjectId.Format(pageId), CaptureObjectId.FormatPossiblyNull(docId));
        }

        /// <summary>
        /// Both ids are required, so a malformed new document id throws before anything is
        /// reported.
        /// </summary>
        public void SplitDocument(string origDocId, string newDocId, IPageCollection pages)
        {
            if (Implementation != null)
                Implementation.SplitDocument(CaptureObjectId.Format(origDocId), 
                    CaptureObjectId.Format(newDocId), ((PageCollection)pages).PageIds);
        }

        public void UnrejectDocument(string docId)
        {
            if (Implementation != null)
                Implementation.UnrejectDocument(CaptureObjectId.Format(docId));
        }

        public void UnrejectPage(string pageId, string docId)
        {
            if (Implementation != null)
                Implementation.UnrejectPage(CaptureObjectId.Format(pageId), CaptureObjectId.FormatPossiblyNull(docId));
        }

        /// <summary>
        /// Reads as false and ignores writes when there is no edit object. BatchSession sets this
        /// at creation from its interactive flag.
        /// </summary>
        public bool IsInteractive
        {
            get
            {
                return Implementation?.IsInteractive ?? false;
            }
            set
            {
                if (Implementation != null)
                    Implementation.IsInteractive = value;
            }
        }

        /// <summary>
        /// BatchSession copies the interactive value into this at creation. At Close, it sends
        /// pending changes first when this is false.
        /// </summary>
        public bool IsInstantTransfer
        {
            get
            {
                return Implementation?.IsInstantTransfer ?? false;
            }
            set
            {
                if (Implementation != null)
                    Implementation.IsInstantTransfer = value;
            }
        }
        #endregion
        /// <summary>
        /// Internal so that BatchSession.Close can reach the edit object to flush pending changes.
        /// Because the field is readonly, whether it is null is fixed at construction.
        /// </summary>
        internal readonly IEdit Implementation;
    }
}
