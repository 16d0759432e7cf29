/*
 * COM-visible dual interface that exposes a page only through its writable id.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces;

[ComVisible(true)]
[Guid("89CD4E2C-1059-496F-8D92-93F892F435FC")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IPage {
    string Id { get; set; }
}
