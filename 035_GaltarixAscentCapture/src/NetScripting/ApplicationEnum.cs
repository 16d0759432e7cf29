/*
 * Gives two application kinds fixed integer values starting at one.
 */
namespace Galtarix.AscentCapture.NetScripting
{
    public enum ApplicationEnum : int
    {
        Validation = 1,
        Verification = 2
    }
}
