/*
 * Declares the COM-visible batch states and a batch session whose Close receives the final state
 * along with field, loose-page and document collections, and which supplies an edit session.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces;

[ComVisible(true)]
[Guid("578B9F31-FC7E-4ECC-A34A-6169AA02192C")]
public enum BatchState : int {
  /// <summary>
  /// Values are powers of two with gaps between them, not ordinals.
  /// </summary>
  Ready        = 0x00000002,
  InProgress   = 0x00000004,
  Suspended    = 0x00000008,
  Error        = 0x00000020,
  Completed    = 0x00000040,
  Reserved     = 0x00000080,
  InProgress2  = 0x00000200,
  Deleted      = 0x00000400
}

[ComVisible(true)]
[Guid("83DA01B8-93AE-4877-AA02-798AF46E2D04")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IBatchSession {
  void Close(BatchState state, IBatchFieldCollection batchFields, IPageCollection loosePages, IDocumentCollection documents);
  IBatchEditSession GetEditSession();
}
