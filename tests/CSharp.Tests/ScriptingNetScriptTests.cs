/*
 * Checks that C# field-script generation copies a template folder into a per-field folder with its
 * placeholders filled in. The generated source must also compile to exactly one field-script type
 * that can be constructed.
 */
using System.IO;
using System.Linq;
using Xunit;
using Program = CaptureHost.Program;

public class ScriptingNetScriptTests
{
    [Fact]
    public void GeneratesFieldScriptProjectFromTemplateThatCompilesAgainstTheScriptApi()
    {
        var site = TestSite.Create();
        var template = Path.Combine(site, "AdminDB", "Scripts", "CSharpTemplate");
        Directory.CreateDirectory(Path.Combine(template, "Properties"));
        // The project template carries three placeholders and AssemblyInfo one more; the asserts
        // below check that none of them survives generation.
        File.WriteAllText(Path.Combine(template, "Template.csproj"), "<Name>%SCRIPT_NAME%</Name><Guid>%PROJECT_GUID%</Guid><Start>%START_PROGRAM%</Start>");
        File.WriteAllText(Path.Combine(template, "Properties", "AssemblyInfo.cs"), "[assembly: Guid(\"%ASSEMBLY_GUID%\")]");

        // Worked example: field ID 255 gives the eight-digit lower-case hex folder 000000ff, and
        // "Invoice No." gives Invoice_No_, with the space and the full stop each turned into an
        // underscore; that name is reused for the .csproj and .cs files.
        var folder = Program.GenerateFieldScript("Invoice No.", 255, "C_SHARP");
        Assert.Equal(Path.Combine(site, "AdminDB", "Scripts", "000000ff", "Invoice_No_"), folder);
        var project = File.ReadAllText(Path.Combine(folder, "Invoice_No_.csproj"));
        // The generated project may start with a byte-order mark, so it is trimmed before the
        // prefix check.
        Assert.StartsWith("<Name>Invoice_No_</Name><Guid>{", project.TrimStart('\uFEFF'));
        Assert.EndsWith("Index.exe</Start>", project);
        Assert.DoesNotContain("%", File.ReadAllText(Path.Combine(folder, "Properties", "AssemblyInfo.cs")));

        var type = Program.LoadScriptAssembly(Path.Combine(folder, "Invoice_No_.cs")).GetTypes().Single();
        var script = (Galtarix.AscentCapture.NetScripting.FieldScript)System.Activator.CreateInstance(type, false, "user", "en-US");
        Assert.Equal(Galtarix.AscentCapture.NetScripting.ApplicationEnum.Verification, script.Application);
        Assert.Equal("user", script.UserID);
    }
}
