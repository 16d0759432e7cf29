// Stand-in for the reporting service's client library Galtarix.Reporting.Integration: one batch's
// session and its edit events. Unless instant transfer is on, edits wait until SendPendingChanges.
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Galtarix.Reporting.Integration
{
    public interface IBatchSession
    {
        IEdit GetEditSession();
        void Close(BatchState state, List<IPage> loosePages, List<IDocument> documents, List<IBatchField> batchFields);
    }

    public interface IEdit
    {
        bool IsInteractive { get; set; }
        bool IsInstantTransfer { get; set; }
        void SendPendingChanges();
        void ChangeFormType(string docId);
        void CreateDocument(string docId);
        void DeleteDocument(string docId, List<string> pageIds);
        void DeletePage(string pageId, string docId);
        void ExportDocument(string docId, string exportName, string repositoryDocumentId);
        void MergeDocument(string removedDocId, string remainingDocId, List<string> pageIds);
        void MoveDocument(string docId, List<string> pageIds);
        void MoveDocumentIn(string docId, List<string> pageIds);
        void MoveDocumentOut(string docId, List<string> pageIds);
        void MovePage(string pageId, string destinationDocId);
        void MovePageIn(string pageId);
        void MovePageOut(string pageId);
        void RejectDocument(string docId, string rejectNote);
        void RejectPage(string pageId, string rejectNote, string docId);
        void ReplacePage(string pageId, string docId);
        void RotatePage(string pageId, string docId);
        void ScanPage(string pageId, string docId);
        void SplitDocument(string origDocId, string newDocId, List<string> pageIds);
        void UnrejectDocument(string docId);
        void UnrejectPage(string pageId, string docId);
    }

    class BatchSession : IBatchSession
    {
        readonly string _session, _batch;
        readonly Edit _edit;

        internal BatchSession(string session, string batch)
        {
            _session = session;
            _batch = batch;
            _edit = new Edit(this);
        }

        public IEdit GetEditSession() => _edit;

        public void Close(BatchState state, List<IPage> loosePages, List<IDocument> documents, List<IBatchField> batchFields)
        {
            Journal.Write(Entry("BatchClose", "State", state.ToString()).AddContent(
                (batchFields ?? new List<IBatchField>()).Select(f => ((BatchField)f).ToXml()),
                (loosePages ?? new List<IPage>()).Select(p => ((Page)p).ToXml()),
                (documents ?? new List<IDocument>()).Select(d => ((Document)d).ToXml())));
        }

        internal XElement Entry(string name, params string[] nameValues) =>
            new XElement(name, new XAttribute("Session", _session), Journal.Attributes("Batch", _batch),
                Journal.Attributes(nameValues));
    }

    static class XElementExtensions
    {
        public static XElement AddContent(this XElement e, params object[] content)
        {
            e.Add(content);
            return e;
        }
    }

    class Edit : IEdit
    {
        readonly BatchSession _batch;
        readonly List<XElement> _pending = new List<XElement>();

        internal Edit(BatchSession batch) { _batch = batch; }

        public bool IsInteractive { get; set; }
        public bool IsInstantTransfer { get; set; }

        public void SendPendingChanges()
        {
            if (_pending.Count == 0) return;
            Journal.Write(_pending);
            _pending.Clear();
        }

        void Report(XElement e)
        {
            e.Add(new XAttribute("Interactive", IsInteractive));
            if (IsInstantTransfer) Journal.Write(e);
            else _pending.Add(e);
        }

        void Report(string name, params string[] nameValues) => Report(_batch.Entry(name, nameValues));

        void Report(string name, List<string> pageIds, params string[] nameValues) =>
            Report(_batch.Entry(name, nameValues).AddContent(Journal.Pages(pageIds)));

        public void ChangeFormType(string docId) => Report(nameof(ChangeFormType), "DocId", docId);
        public void CreateDocument(string docId) => Report(nameof(CreateDocument), "DocId", docId);
        public void DeleteDocument(string docId, List<string> pageIds) => Report(nameof(DeleteDocument), pageIds, "DocId", docId);
        public void DeletePage(string pageId, string docId) => Report(nameof(DeletePage), "PageId", pageId, "DocId", docId);
        public void ExportDocument(string docId, string exportName, string repositoryDocumentId) =>
            Report(nameof(ExportDocument), "DocId", docId, "ExportName", exportName, "RepositoryDocumentId", repositoryDocumentId);
        public void MergeDocument(string removedDocId, string remainingDocId, List<string> pageIds) =>
            Report(nameof(MergeDocument), pageIds, "RemovedDocId", removedDocId, "RemainingDocId", remainingDocId);
        public void MoveDocument(string docId, List<string> pageIds) => Report(nameof(MoveDocument), pageIds, "DocId", docId);
        public void MoveDocumentIn(string docId, List<string> pageIds) => Report(nameof(MoveDocumentIn), pageIds, "DocId", docId);
        public void MoveDocumentOut(string docId, List<string> pageIds) => Report(nameof(MoveDocumentOut), pageIds, "DocId", docId);
        public void MovePage(string pageId, string destinationDocId) =>
            Report(nameof(MovePage), "PageId", pageId, "DestinationDocId", destinationDocId);
        public void MovePageIn(string pageId) => Report(nameof(MovePageIn), "PageId", pageId);
        public void MovePageOut(string pageId) => Report(nameof(MovePageOut), "PageId", pageId);
        public void RejectDocument(string docId, string rejectNote) => Report(nameof(RejectDocument), "DocId", docId, "RejectNote", rejectNote);
        public void RejectPage(string pageId, string rejectNote, string docId) =>
            Report(nameof(RejectPage), "PageId", pageId, "RejectNote", rejectNote, "DocId", docId);
        public void ReplacePage(string pageId, string docId) => Report(nameof(ReplacePage), "PageId", pageId, "DocId", docId);
        public void RotatePage(string pageId, string docId) => Report(nameof(RotatePage), "PageId", pageId, "DocId", docId);
        public void ScanPage(string pageId, string docId) => Report(nameof(ScanPage), "PageId", pageId, "DocId", docId);
        public void SplitDocument(string origDocId, string newDocId, List<string> pageIds) =>
            Report(nameof(SplitDocument), pageIds, "OrigDocId", origDocId, "NewDocId", newDocId);
        public void UnrejectDocument(string docId) => Report(nameof(UnrejectDocument), "DocId", docId);
        public void UnrejectPage(string pageId, string docId) => Report(nameof(UnrejectPage), "PageId", pageId, "DocId", docId);
    }
}
