/*
 * Declares an empty non-public class with no members or behavior.
 */
using Galtarix.AscentCapture.Scripting;
using Galtarix.AscentCaptureModule;

namespace Galtarix.AscentCapture.Scripting
{
    class NamespaceDoc
    {
    }
}
