/*
 * Collection interface whose single member adds a document by id and returns it.
 */
using System.Runtime.InteropServices;

namespace Galtarix.Capture.ReportingCom.Interfaces;

[ComVisible(true)]
[Guid("531033FF-91E2-4849-95A4-BFB5608CAD6E")]
[InterfaceType(ComInterfaceType.InterfaceIsDual)]
public interface IDocumentCollection {
  IDocument AddDocument(string id);
}
