/*
 * Color scheme choices whose numeric values match the theme IDs that InfoModule maps from.
 */
namespace Galtarix.SDK.CaptureInfo
{
    public enum ColorScheme
    {
        XPLook = 0,
        Blue = 1,
        Black = 2,
        Silver = 3,
        Aqua = 4
    }
}
