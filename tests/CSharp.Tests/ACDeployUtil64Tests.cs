/*
 * Runs the deploy utility's Main against the machine's Installer registry key with five arguments:
 * old path, new path, a flag, a not-found message format and a failure message. It checks that
 * folder value names under the old path are renamed and that component data is rewritten. It also
 * checks that the not-found message goes to standard error only when the flag is "true". Each test
 * deletes the Installer key first so no other test's values remain.
 */
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.Win32;
using Xunit;

public class ACDeployUtil64Tests
{
    const string Installer = @"Software\Microsoft\Windows\CurrentVersion\Installer";

    /// <summary>
    /// Main is not public, so it is found by reflection, and the string array is wrapped in an
    /// object array so it arrives as its single parameter.
    /// </summary>
    static void RunMain(params string[] args) =>
        typeof(ACDeployUtil64Helper.ACDeployUtil64).GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, new object[] { args });

    // A sibling folder whose name starts with the old path is left alone.
    [Fact]
    public void RenamesFolderValuesAndRewritesComponentData()
    {
        Registry.LocalMachine.DeleteSubKeyTree(Installer, false);
        using (var folders = Registry.LocalMachine.CreateSubKey(Installer + @"\Folders"))
        {
            folders.SetValue(@"C:\Old\Bin\", "");
            // "C:\Old" is a string prefix of this name, so the rename has to match whole folder
            // names, not characters.
            folders.SetValue(@"C:\Older\", "");
        }
        using (var component = Registry.LocalMachine.CreateSubKey(Installer + @"\UserData\S-1-5-18\Components\ABC"))
            component.SetValue("DEF", @"c:\old\Config\ACConfig.xml");

        RunMain(@"C:\Old", @"D:\New", "true", "nothing under {0}", "failed");

        using (var folders = Registry.LocalMachine.OpenSubKey(Installer + @"\Folders"))
            Assert.Equal(new[] { @"C:\Older\", @"D:\New\Bin\" }, folders.GetValueNames().OrderBy(n => n));
        using (var component = Registry.LocalMachine.OpenSubKey(Installer + @"\UserData\S-1-5-18\Components\ABC"))
            Assert.Equal(@"D:\New\Config\ACConfig.xml", component.GetValue("DEF"));
    }

    [Fact]
    public void ReportsAnUnknownPathOnlyWhenTheUserGaveIt()
    {
        Registry.LocalMachine.DeleteSubKeyTree(Installer, false);
        var error = new StringWriter();
        var old = System.Console.Error;
        // Standard error is captured here and restored in finally, so a failed assertion cannot
        // leave later tests writing into this writer.
        System.Console.SetError(error);
        try
        {
            RunMain(@"C:\Missing", @"D:\New", "false", "nothing under {0}", "failed");
            Assert.Equal("", error.ToString());
            RunMain(@"C:\Missing", @"D:\New", "true", "nothing under {0}", "failed");
        }
        finally { System.Console.SetError(old); }
        // With the flag "true", the old path is put into {0} of the message format; StartsWith
        // allows for a line end after it.
        Assert.StartsWith(@"nothing under C:\Missing", error.ToString());
    }
}
