/*
 * Drives the configuration object and the config utility directly against a test site. The config
 * object writes XML built from what PreWrite returns and reads it back. It reports a change after
 * its own Write and after an outside edit that moves the file's timestamp. Each Read clears that
 * change state. The utility's mode 1 and mode 0 calls are checked to undo each other only when
 * given the same init token.
 */
using System;
using System.IO;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Xml;
using Xunit;

public class ACConfigurationTests
{
    [Fact]
    public void ReadWriteAndChangeDetectionOnTheSitesConfig()
    {
        var site = TestSite.Create();
        var file = Path.Combine(site, "Config", "ACConfig.xml");
        IACConfig config = new ACConfig();
        config.Initialize("", "");   // falls back to the registry's ServerPath

        var root = new DataElement();
        // The tree to write starts from PreWrite's XML, and the slash path names the nested Cache
        // element that is read back through the same path.
        root.SetXmlString(config.PreWrite());
        root.CreateChildElement("ACIServer/Cache").SetStringAttribute("Timeout", "42");
        config.Write(root.GetXmlString(false));
        // The object's own Write counts as a change until the next Read, which clears it.
        Assert.True(config.IsChanged());
        root.SetXmlString(config.Read());
        Assert.False(config.IsChanged());
        Assert.Equal("42", root.FindSingleChildElementByName("ACIServer/Cache").GetStringAttribute("Timeout"));
        // An unclosed root element must make Write throw, and the file must still hold the value
        // written before.
        Assert.ThrowsAny<Exception>(() => config.Write("<ACConfig>"));
        Assert.Contains("Timeout=\"42\"", File.ReadAllText(file));

        File.WriteAllText(file, "<ACConfig><ACIServer><Cache Timeout=\"7\"/></ACIServer></ACConfig>");
        // The timestamp is moved a minute ahead so the file differs from the time recorded at the
        // last Read, even if both writes land in the same clock tick.
        File.SetLastWriteTime(file, DateTime.Now.AddMinutes(1));
        Assert.True(config.IsChanged());
        Assert.True(config.IsChangedCompareTo(config.ContentsDateTime()));

        root.SetXmlString(config.Read());
        Assert.False(config.IsChanged());
        Assert.Equal(7, root.FindChildElementByName("ACIServer/Cache").GetLongAttribute("Timeout", 0));
        // A missing element gives null from FindChildElementByName but an element whose IsNull is
        // true from FindSingleChildElementByName.
        Assert.Null(root.FindChildElementByName("ACIServer/BatchRouting"));
        Assert.True(root.FindSingleChildElementByName("ACIServer/BatchRouting").IsNull());
    }

    [Fact]
    public void ConfigUtilRoundTripsOnlyWithItsInitToken()
    {
        IACConfigUtil util = new ACConfigUtil();
        var encrypted = util.ACUtil(1, "SECRET_INIT_PLACEHOLDER", "pass word");
        Assert.NotEqual("pass word", encrypted);
        Assert.Equal("pass word", util.ACUtil(0, "SECRET_INIT_PLACEHOLDER", encrypted));
        // The wrong token gives an empty string rather than an exception.
        Assert.Equal("", util.ACUtil(0, "ENCRYPTION_KEY_PLACEHOLDER", encrypted));
    }
}
