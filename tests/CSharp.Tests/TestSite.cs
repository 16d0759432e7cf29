using System;
using System.IO;
using Microsoft.Win32;

/// <summary>A scratch site made from the repository's site/ folder, with the product's registry keys pointing at it.</summary>
public static class TestSite
{
    public const string ProductKey = @"Software\Galtarix Image Products\Ascent Capture\3.0";

    public static string RepoRoot
    {
        get
        {
            var root = Environment.GetEnvironmentVariable("REPO_ROOT");
            if (!string.IsNullOrEmpty(root)) return root;
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (dir != null && !File.Exists(Path.Combine(dir.FullName, "Galtarix.sln"))) dir = dir.Parent;
            return dir?.FullName;
        }
    }

    /// <summary>Makes a new site folder and points ServerPath, LocalPath and ExePath at it.</summary>
    public static string Create()
    {
        var site = Path.Combine(Path.GetTempPath(), "site-" + Guid.NewGuid().ToString("N"));
        Copy(Path.Combine(RepoRoot, "site"), site);
        Directory.CreateDirectory(Path.Combine(site, "Local"));
        using (var key = Registry.LocalMachine.CreateSubKey(ProductKey))
        {
            key.SetValue("ServerPath", site);
            key.SetValue("LocalPath", Path.Combine(site, "Local"));
            key.SetValue("ExePath", AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/'));
        }
        // Part 046 set up as the SharePoint validation plug-in.
        using (var key = Registry.LocalMachine.CreateSubKey(@"Software\Galtarix Image Products\Validation Plugins\SharePoint"))
            key.SetValue("Assembly", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Galtarix.SharePoint.Validation.dll"));
        return site;
    }

    static void Copy(string from, string to)
    {
        Directory.CreateDirectory(to);
        if (!Directory.Exists(from)) return;
        foreach (var f in Directory.GetFiles(from)) File.Copy(f, Path.Combine(to, Path.GetFileName(f)));
        foreach (var d in Directory.GetDirectories(from)) Copy(d, Path.Combine(to, Path.GetFileName(d)));
    }
}
