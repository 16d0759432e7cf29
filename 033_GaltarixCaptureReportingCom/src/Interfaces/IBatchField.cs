/*
 * COM-visible dual interface for one batch field, a readable and writable name and value pair.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces;

[ComVisible(true)]
[Guid("DAA59D58-9FE8-44C0-A0DC-0E9225C959A1")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IBatchField {
  string Name { get; set; }
  string Value { get; set; }
}
