/*
 * Session settings passed to OpenSession and IAdminSession.Open: reporting switch, interactive
 * flag, site id and name, station, module id and name, user id and name.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces;

[ComVisible(true)]
[Guid("84D31E82-BEF6-4AFD-A5C4-69485149047B")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface ISessionInfo {
  bool ReportingEnabled { get; set; }
  bool IsInteractive { get; set; }
  int SiteId { get; set; }
  string SiteName { get; set; }
  string Station { get; set; }
  string ModuleId { get; set; }
  string ModuleName { get; set; }
  string UserId { get; set; }
  string UserName { get; set; }
}
