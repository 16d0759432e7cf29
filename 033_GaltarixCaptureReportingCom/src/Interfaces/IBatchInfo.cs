/*
 * Describes a batch for COM callers: its class name and description, its own description, id, name
 * and integer priority.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces;

[ComVisible(true)]
[Guid("1BCFB421-4790-49F2-AA7A-57C10A9F165F")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IBatchInfo {
  string ClassName { get; set; }
  string ClassDescription { get; set; }
  string Description { get; set; }
  string Id { get; set; }
  string Name { get; set; }
  int Priority { get; set; }
}
