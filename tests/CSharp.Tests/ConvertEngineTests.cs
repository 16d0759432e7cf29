/*
 * Tests that OldVersionInfo reads the previous product version from a test site's ACConfig, and
 * then either opens that version's database and backup folder or refuses a version it cannot
 * convert.
 */
using System;
using System.IO;
using Galtarix.ConvertEngine;
using Galtarix.IKdoLib;
using Galtarix.IObroVia;
using Xunit;

public class ConvertEngineTests
{
    static string SiteOfVersion(string version)
    {
        string site = TestSite.Create();
        string config = Path.Combine(site, "Config", "ACConfig.xml");
        // Puts a PreviousVersion element just before the closing ACConfig tag, so the rest of the
        // config stays as TestSite.Create wrote it.
        File.WriteAllText(config, File.ReadAllText(config).Replace("</ACConfig>", "<PreviousVersion>" + version + "</PreviousVersion></ACConfig>"));
        return site;
    }

    [Fact]
    public void OpensThePreviousVersionsDatabaseAndFindsItsBackupFolder()
    {
        string site = SiteOfVersion("9.0");
        var info = new OldVersionInfo(site + @"\", "<KDOLIB_ACTIVATE_PASSWORD>");
        KdoDatabase database = info.OpenDatabase(true);
        Assert.True(database.IsOpen);
        Assert.Equal(ACVersionsEnum.acAscent9, info.Version);
        Assert.Equal(1100, info.SchemaVersion.SchemaVersion);
        Assert.Equal("11.0", info.DatabaseVersion.ToString());
        // Backslashes become slashes and doubled slashes collapse, so a folder built from the site
        // path plus a trailing backslash compares equal to the Path.Combine result.
        Assert.Equal(Path.Combine(site, "Capture9") + "/", info.Folder.Replace('\\', '/').Replace("//", "/"));
        database.Close();
    }

    [Fact]
    public void AVersionWithoutBackupFolderIsRefused()
    {
        var info = new OldVersionInfo(SiteOfVersion("10.1") + @"\", "<KDOLIB_ACTIVATE_PASSWORD>");
        var error = Assert.Throws<InvalidOperationException>(() => info.OpenDatabase());
        Assert.Equal("The previous version of the product cannot be converted by this version.", error.Message);
        Assert.Equal(ACVersionsEnum.acAscent10_1, info.Version);
    }
}
