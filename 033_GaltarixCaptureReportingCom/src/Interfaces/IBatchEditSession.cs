/*
 * Declares edit operations on an open batch, each naming the documents or pages affected and, for
 * document moves, merges, splits and deletions, a page collection; two flags mark the edits as
 * interactive or instant-transfer.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces;

[ComVisible(true)]
[Guid("814C93A4-0DC1-4200-A2CF-0CE8D9AB13EF")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IBatchEditSession {
  void ChangeFormType(string docId);
  void CreateDocument(string docId);
  void DeleteDocument(string docId, IPageCollection pages);
  void DeletePage(string pageId, string docId);
  void ExportDocument(string docId, string exportName, string repositoryDocumentId);
  /// <summary>
  /// The removed document comes first and the remaining one second.
  /// </summary>
  void MergeDocument(string removedDocId, string remainingDocId, IPageCollection pages);
  void MoveDocument(string docId, IPageCollection pages);
  void MoveDocumentIn(string docId, IPageCollection pages);
  void MoveDocumentOut(string docId, IPageCollection pages);
  void MovePage(string pageId, string destinationDocId);
  void MovePageIn(string pageId);
  void MovePageOut(string pageId);
  void RejectDocument(string docId, string rejectNote);
  /// <summary>
  /// Unlike RejectDocument, rejecting a page also takes a document id.
  /// </summary>
  void RejectPage(string pageId, string rejectNote, string docId);
  void ReplacePage(string pageId, string docId);
  void RotatePage(string pageId, string docId);
  void ScanPage(string pageId, string docId);
  /// <summary>
  /// The original document id comes before the new one.
  /// </summary>
  void SplitDocument(string origDocId, string newDocId, IPageCollection pages);
  void UnrejectDocument(string docId);
  void UnrejectPage(string pageId, string docId);
  bool IsInteractive { get; set; }
  bool IsInstantTransfer { get; set; }
}
