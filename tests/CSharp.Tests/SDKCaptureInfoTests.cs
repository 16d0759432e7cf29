using System.Drawing;
using System.IO;
using System.Threading;
using Galtarix.SDK.CaptureInfo;
using Microsoft.Win32;
using Xunit;

public class SDKCaptureInfoTests
{
    const string UserKey = @"Software\Galtarix Image Products\Ascent Capture";

    // 032a: the paths come from the product's registry settings; no language set gives "en".
    [Fact]
    public void PathsAndLocaleComeFromTheRegistry()
    {
        string site = TestSite.Create();
        var info = new CaptureInfo();
        Assert.Equal(site, info.ServerPath);
        Assert.Equal(Path.Combine(site, "Local"), info.LocalPath);
        Assert.Equal(System.AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/'), info.ExePath);
        Assert.Equal("en", info.LocaleName);
    }

    // 032b: the thread's UI culture becomes the product's locale.
    [Fact]
    public void SetThreadUILanguageSetsTheLocale()
    {
        TestSite.Create();
        var thread = new Thread(() => { });
        CaptureInfo.SetThreadUILanguage(thread);
        Assert.Equal("en", thread.CurrentUICulture.Name);
    }

    // 032c: site ID and name are read through the admin database's login.
    [Fact]
    public void SiteIdAndNameComeFromTheDatabase()
    {
        TestSite.Create();
        var info = new CaptureInfo();
        Assert.Equal("1", info.SiteID);
        Assert.Equal("Site1", info.SiteName);
    }

    // 032d: the theme ID picks the colour scheme (unknown IDs give Blue) and its background.
    [Fact]
    public void ThemeGivesSchemeAndBackground()
    {
        TestSite.Create();
        Registry.CurrentUser.CreateSubKey(UserKey).SetValue("ThemeID", 3);
        Registry.LocalMachine.CreateSubKey(TestSite.ProductKey + @"\Themes\3").SetValue("FormBackground", 0x00C08040);
        var theme = new Theme();
        Assert.Equal(ColorScheme.Silver, theme.ColorSchemeID);
        Assert.Equal(Color.FromArgb(0x40, 0x80, 0xC0), theme.BackgroundColor);
        Registry.CurrentUser.CreateSubKey(UserKey).SetValue("ThemeID", 9);
        Assert.Equal(ColorScheme.Blue, theme.ColorSchemeID);
        Registry.CurrentUser.CreateSubKey(UserKey).DeleteValue("ThemeID");
    }
}
