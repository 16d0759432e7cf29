/*
 * COM page collection that builds reporting pages from formatted ids, keeps them in insertion
 * order and returns a Page wrapper for each.
 */
using System.Linq;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using Kr = Galtarix.Reporting;

namespace Galtarix.Capture.ReportingCom;

[ClassInterface(ClassInterfaceType.None)]
[Guid("519362AC-153F-45EA-90C2-66769B8AEBB3")]
[ComVisible(true)]
[ProgId("Galtarix.Capture.ReportingCom.PageCollection")]
public class PageCollection : Interfaces.IPageCollection {
  internal List<Kr.Integration.IPage> Implementation = [];
  /// <summary>
  /// Builds a new id list on every read, in insertion order, with duplicates included.
  /// </summary>
  internal List<string> PageIds => Implementation.Select(i=>i.Id).ToList();

  public Interfaces.IPage AddPage(string id) {
    var ret = Kr.Integration.Reporting.CreatePage(CaptureObjectId.Format(id));
    Implementation.Add(ret);
    return new Page(ret);
  }
}
