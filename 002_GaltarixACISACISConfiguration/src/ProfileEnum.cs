/*
 * Profile kinds, saved as a number and cast back when AcisSiteProfile loads a record.
 */
namespace Galtarix.ACIS.ACISConfiguration
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ProfileEnum
    {
        NonSystem = 0,
        None      = 1,
        Default   = 2,
        Central   = 3
    }


}
