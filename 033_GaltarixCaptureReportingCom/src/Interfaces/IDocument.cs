/*
 * A document record carrying its id, class, form type, form-identification confidence and
 * completion flags, with methods that add index fields and pages and return them.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces;

[ComVisible(true)]
[Guid("B3C4797D-F139-4530-99A5-856A8EAABDC8")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IDocument {
  string Id { get; set; }
  string DocumentClassName { get; set; }
  string FormTypeName { get; set; }
  int FormIdConfidence { get; set; }
  bool IsFormIdConfident { get; set; }
  bool IsCompleted { get; set; }
  IIndexField AddField(string name, string value);
  IPage AddPage(string id);
}
