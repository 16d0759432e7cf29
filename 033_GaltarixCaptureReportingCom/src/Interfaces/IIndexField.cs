/*
 * One index field value with its row id, keystroke count, validity flag, confidence and count of
 * confident characters, all readable and writable.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces;

[ComVisible(true)]
[Guid("C21E76D2-DFED-4808-B204-7D5BC72CA2C3")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IIndexField {
  string Name { get; set; }
  string Value { get; set; }
  int RowId { get; set; }
  int KeyStrokes { get; set; }
  bool IsValid { get; set; }
  int Confidence { get; set; }
  int ConfidentCharacters { get; set; }
}
