/*
 * An empty internal placeholder class with no members or behaviour.
 */
namespace Galtarix.AscentCapture.NetScripting
{
    class NamespaceDoc
    {
    }
}
