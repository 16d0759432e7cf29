/*
 * Static helpers that read install paths and culture from AscentInfo and theme settings from
 * ThemeInfo for the public CaptureInfo and Theme classes. The theme helpers query the theme ID on
 * every call rather than caching it.
 */
namespace Galtarix.SDK.CaptureInfo
{
    using Galtarix.RENLETEC.Configuration;
    using Galtarix.UnattendedModules;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using System.Drawing;
    using System.Threading;

    [OptionText]
    [StandardModule]
    internal sealed class InfoModule
    {
        public static string ExePath()
        {
            return AscentInfo.ExePath;
        }

        public static string LocaleName()
        {
            return AscentInfo.GetCultureInfoName();
        }

        public static string ServerPath()
        {
            return AscentInfo.ServerPath;
        }

        public static string LocalPath()
        {
            return AscentInfo.LocalPath;
        }

        /// <summary>
        /// Maps theme IDs 0 through 4 to the enum member with the same value. Any other ID, such as
        /// 7 or -1, falls back to Blue rather than throwing.
        /// </summary>
        public static ColorScheme ColorScheme()
        {
            ColorScheme scheme;
            int themeID = ThemeInfo.GetThemeID();
            if (themeID == 0)
            {
                scheme = Galtarix.SDK.CaptureInfo.ColorScheme.XPLook;
            }
            else if (themeID == 1)
            {
                scheme = Galtarix.SDK.CaptureInfo.ColorScheme.Blue;
            }
            else if (themeID == 2)
            {
                scheme = Galtarix.SDK.CaptureInfo.ColorScheme.Black;
            }
            else if (themeID == 3)
            {
                scheme = Galtarix.SDK.CaptureInfo.ColorScheme.Silver;
            }
            else if (themeID == 4)
            {
                scheme = Galtarix.SDK.CaptureInfo.ColorScheme.Aqua;
            }
            else
            {
                scheme = Galtarix.SDK.CaptureInfo.ColorScheme.Blue;
            }
            return scheme;
        }

        /// <summary>
        /// Decodes a packed integer: the low byte is red, the next byte green and the third byte
        /// blue, and bits above the low 24 are ignored. For example, 0x336699 gives red 0x99 = 153,
        /// green 0x66 = 102 and blue 0x33 = 51. The three-argument FromArgb overload returns a
        /// fully opaque color.
        /// </summary>
        public static Color BackgroundColor()
        {
            int themeID = ThemeInfo.GetThemeID();
            int background = ThemeInfo.GetFormBackground(themeID);
            int red = background & 0xff;
            int green = (background & 0xff00) >> 8;
            int blue = (background & 0xff0000) >> 0x10;
            return Color.FromArgb(red, green, blue);
        }

        public static void SetThreadUILanguage(Thread oThread)
        {
            AscentInfo.SetThreadUILanguage(oThread);
        }
    }
}
