/*
 * Checks the registration wrapper in two ways. First it compiles small assemblies at run time and
 * asks which ones the wrapper recognizes as extending the admin module. Then it registers and
 * unregisters the wrapper's own assembly and reads the resulting keys under HKEY_CLASSES_ROOT. The
 * second test writes to the machine registry, so it needs the rights to do so.
 */
using System.CodeDom.Compiler;
using System.IO;
using Galtarix.RENLETEC.ACRegAsm;
using Microsoft.CSharp;
using Microsoft.Win32;
using Xunit;

public class ACRegAsmTests
{
    /// <summary>
    /// Compiles the source into dir\name.dll against the given reference paths, fails the test on
    /// any compiler error, and returns the DLL's path.
    /// </summary>
    static string Compile(string dir, string name, string source, params string[] references)
    {
        var options = new CompilerParameters(references) { OutputAssembly = Path.Combine(dir, name + ".dll") };
        var result = new CSharpCodeProvider().CompileAssemblyFromSource(options, source);
        Assert.Empty(result.Errors);
        return options.OutputAssembly;
    }

    [Fact]
    public void IsManagedApiTellsAnExtensionOfTheAdminModule()
    {
        var dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
        var admin = Compile(dir, "Galtarix.Capture.AdminModule", "public class AdminApplication {}");
        // The extension uses the admin assembly's type in a public field and passes that assembly
        // as its reference. Plain references nothing extra.
        var extension = Compile(dir, "Extension", "public class Setup { public AdminApplication App = new AdminApplication(); }", admin);
        var plain = Compile(dir, "Plain", "public class Setup {}");

        var wrapper = new ACRegAsmWrapper();
        Assert.True(wrapper.IsManagedApi(extension));
        Assert.False(wrapper.IsManagedApi(plain));
        // A path to a file that does not exist gives false rather than an exception.
        Assert.False(wrapper.IsManagedApi(Path.Combine(dir, "missing.dll")));
    }

    [Fact]
    public void RegisterWritesProgIdAndClsidAndUnregisterRemovesThem()
    {
        var path = typeof(ACRegAsmWrapper).Assembly.Location;
        var wrapper = new ACRegAsmWrapper();
        wrapper.RegisterAssembly(path);
        using (var progId = Registry.ClassesRoot.OpenSubKey(@"ACRegAsm.ACRegAsmWrapper\CLSID"))
            Assert.Equal("{3261344B-90FB-4A5D-8309-1385E8712522}", progId.GetValue(""));
        using (var server = Registry.ClassesRoot.OpenSubKey(@"CLSID\{3261344B-90FB-4A5D-8309-1385E8712522}\InprocServer32"))
        {
            Assert.Equal("Galtarix.RENLETEC.ACRegAsm.ACRegAsmWrapper", server.GetValue("Class"));
            Assert.Equal(typeof(ACRegAsmWrapper).Assembly.CodeBase, server.GetValue("CodeBase"));
        }

        // Unregistering removes both the ProgID key and the whole CLSID key that registration
        // wrote.
        wrapper.UnRegisterAssembly(path);
        Assert.Null(Registry.ClassesRoot.OpenSubKey("ACRegAsm.ACRegAsmWrapper"));
        Assert.Null(Registry.ClassesRoot.OpenSubKey(@"CLSID\{3261344B-90FB-4A5D-8309-1385E8712522}"));
    }
}
