/*
 * Collection interface whose one member adds a page by id and returns it.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces;

[ComVisible(true)]
[Guid("EF1D0071-6520-46C3-8118-12A6B8E95AFA")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IPageCollection {
  IPage AddPage(string id);
}
