/*
 * Collection interface whose only member adds a batch field from a name and value and returns it.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces;

[ComVisible(true)]
[Guid("D75DAE80-87D5-491A-B9A8-D1ED9A5B22F6")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IBatchFieldCollection {
  IBatchField AddBatchField(string name, string value);
}
