/*
 * Runtime session lifecycle: open it with session info, open or create batches from batch info,
 * then close the session.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces;

[ComVisible(true)]
[Guid("384F1488-D317-4D99-99D2-FD7BE9DC1795")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IRuntimeSession {
  void OpenSession(ISessionInfo info);
  void CloseSession();
  IBatchSession OpenBatch(IBatchInfo info);
  IBatchSession CreateBatch(IBatchInfo info);
}
