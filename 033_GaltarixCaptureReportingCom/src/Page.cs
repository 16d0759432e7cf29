/*
 * COM wrapper that forwards its page id to a wrapped reporting page and keeps no state of its own.
 */
using System.Runtime.InteropServices;
using Galtarix.Capture.ReportingCom.Interfaces;
using IP=Galtarix.Reporting.Integration.IPage;

namespace Galtarix.Capture.ReportingCom;

[ClassInterface(ClassInterfaceType.None)]
[Guid("4DA0B83F-D3E9-43E3-8B1B-1731894B23DC")]
[ComVisible(true)]
[ProgId("Galtarix.Capture.ReportingCom.Page")]
public class Page : IPage {
  internal IP Implementation;

  internal Page(IP item) {
    Implementation = item;
  }

  public string Id {
    get => Implementation.Id;
    // Written ids pass through CaptureObjectId.Format, but reads return the stored value
    // unchanged, so a read may differ from what was written.
    set => Implementation.Id = CaptureObjectId.Format(value);
  }
}
