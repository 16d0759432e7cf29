// Host side of part 032 (SDKCaptureInfo): loads the SDK assembly by name, as its callers do,
// and prints what it tells about the installation, the site and the theme.
using System;
using System.Reflection;
using System.Threading;

namespace CaptureHost
{
    public static partial class Program
    {
        [Command("capture-info", ": paths, locale, UI language, site ID and name, theme")]
        static int CaptureInfo(string[] args)
        {
            Assembly assembly = Assembly.Load("Galtarix.SDK.CaptureInfo");
            Type infoType = assembly.GetType("Galtarix.SDK.CaptureInfo.CaptureInfo", true);
            object info = Activator.CreateInstance(infoType);
            foreach (string name in new[] { "ExePath", "ServerPath", "LocalPath", "LocaleName", "SiteID", "SiteName" })
                Console.WriteLine(name + ": " + infoType.GetProperty(name).GetValue(info, null));
            infoType.GetMethod("SetThreadUILanguage").Invoke(null, new object[] { Thread.CurrentThread });
            Console.WriteLine("UI language: " + Thread.CurrentThread.CurrentUICulture.Name);
            Type themeType = assembly.GetType("Galtarix.SDK.CaptureInfo.Theme", true);
            object theme = Activator.CreateInstance(themeType);
            Console.WriteLine("Theme: " + themeType.GetProperty("ColorSchemeID").GetValue(theme, null)
                + ", background " + themeType.GetProperty("BackgroundColor").GetValue(theme, null));
            return 0;
        }
    }
}
