/*
 * Exposes the color scheme and form background color as read-only properties. Each read recomputes
 * its value through InfoModule from the theme ID.
 */
namespace Galtarix.SDK.CaptureInfo
{
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using System.Drawing;

    [OptionText]
    public class Theme
    {
        public ColorScheme ColorSchemeID
        {
            get
            {
                return InfoModule.ColorScheme();
            }
        }

        public Color BackgroundColor
        {
            get
            {
                return InfoModule.BackgroundColor();
            }
        }
    }
}
