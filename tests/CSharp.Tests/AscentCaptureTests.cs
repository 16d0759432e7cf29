/*
 * Tests field, document, folder and recognition scripting. Some tests run the CaptureHost program
 * in-process and read what it prints; others raise script events directly through Program.Raise.
 * Run captures console output and fixes the culture to en-US so that formatted numbers, times and
 * dates in the asserts come out the same every time. It restores both the output and the culture
 * even if Main throws.
 */
using System;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Threading;
using Galtarix.AscentCapture.NetScripting;
using Galtarix.Capture.CaptureModule.InteropServices;
using Xunit;
using Program = CaptureHost.Program;

public class AscentCaptureTests
{
    /// <summary>
    /// Script source file passed to the document and recognition commands.
    /// </summary>
    static readonly string Scripts = Path.Combine(TestSite.RepoRoot, "stubs", "CaptureHost", "Scripts", "ExampleScripts.cs");

    /// <summary>Runs a CaptureHost command under en-US and returns what it printed.</summary>
    internal static string Run(params string[] args)
    {
        var output = new StringWriter();
        var console = Console.Out;
        var culture = Thread.CurrentThread.CurrentCulture;
        Console.SetOut(output);
        Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
        try { Program.Main(args); }
        finally { Console.SetOut(console); Thread.CurrentThread.CurrentCulture = culture; }
        return output.ToString();
    }

    [Fact]
    public void DefaultFieldScriptStoresNormalizedValueAndShowsItFormatted()
    {
        // 1234.5 with precision 10 and scale 2 is stored as 1234.50 and shown grouped as 1,234.50.
        // The time 1:05 PM is stored in 24-hour form as 13:05:00.
        Assert.Contains("Field: stored 1234.50, shown 1,234.50", Run("script-field", "2", "1234.5", "10", "2"));
        Assert.Contains("Field: stored 13:05:00, shown 1:05:00 PM", Run("script-field", "10", "1:05 PM", "--batch"));
    }

    [Theory]
    [InlineData("12", "abcdefghijk", "0", "0", "10", "Invalid length, maximum 10")]
    [InlineData("2", "1234.5", "5", "2", "0", "Invalid number value")]
    [InlineData("9", "31/31/2024", "0", "0", "0", "Invalid date value")]
    public void DefaultValidationRefusesAndLeavesTheFieldAsEntered(string type, string value, string precision, string scale, string length, string message)
    {
        // The inline data give type, precision, scale and length in the same order as the
        // IndexField arguments.
        var field = new IndexField("Field", int.Parse(type), "", int.Parse(precision), int.Parse(scale), int.Parse(length));
        var script = Program.CreateFieldScript(typeof(FieldScript), field);
        var error = Assert.Throws<ValidationErrorException>(() => Program.Raise(script, typeof(FieldScript), "RaiseFieldPostProcessingEvent", field, value));
        Assert.Equal(message, error.Message);
        // A refused value stays in the field exactly as it was entered.
        Assert.Equal(value, field.Value);
    }

    [Fact]
    public void DocumentAndFolderEventsReachTheScriptAndItsExceptionsTheHost()
    {
        var accepted = Run("script-document", Scripts, "Vendor=acme", "Amount:2:10:2=12.5", "Customer:9=2024-03-01");
        Assert.Contains("InvoiceDocument: suppress field events on close True", accepted);
        Assert.Contains("script: loading Batch 1", accepted);
        Assert.Contains("Vendor: stored acme, shown ACME", accepted);
        Assert.Contains("Amount: stored 12.50, shown 12.50", accepted);
        Assert.Contains("Document: accepted", accepted);
        Assert.Contains("Customer: stored 3/1/2024, shown 3/1/2024", accepted);
        Assert.Contains("Folder: accepted", accepted);

        // A blank vendor and an unparsable date make the script refuse the field, reject the
        // document and fail the folder.
        var refused = Run("script-document", Scripts, "Vendor= ", "Customer:9=never");
        Assert.Contains("Vendor: refused: Vendor is required (active field set)", refused);
        Assert.Contains("Document: reject and skip: Invoice rejected", refused);
        Assert.Contains("Folder: fatal error: Folder refused", refused);

        // --processed skips the document before any field events, so no Vendor line is printed.
        var skipped = Run("script-document", Scripts, "--processed");
        Assert.Contains("Document: save and skip True", skipped);
        Assert.DoesNotContain("Vendor:", skipped);
    }

    [Fact]
    public void RecognitionEventsHandBackWhatTheScriptChanged()
    {
        // The brackets around 42 in the output show that the surrounding spaces of " 42 " were
        // removed.
        var output = Run("script-recognition", Scripts, "30", "", " 42 ");
        Assert.Contains("InvoiceRecognition: image file required False", output);
        Assert.Contains("pre: confidence 50, save and skip True", output);
        Assert.Contains("post: confidence 50, value [42]", output);
    }

    [Fact]
    public void WrapperFieldScriptValidatesLikeTheNetSet()
    {
        var field = new Galtarix.AscentCaptureModule.IndexField("Field", 2, "", 10, 2);
        var script = new Galtarix.AscentCapture.Scripting.FieldScript();
        var flags = BindingFlags.Instance | BindingFlags.NonPublic;
        // The wrapper script reads its field from a private member, which is set here by
        // reflection.
        typeof(Galtarix.AscentCapture.Scripting.FieldScript).GetField("m_oIndexField", flags).SetValue(script, field);
        // 7.5 with scale 2 is stored as 7.50.
        Program.Raise(script, script.GetType(), "RaiseFieldPostProcessingEvent", field, "7.5");
        Assert.Equal("7.50", field.Value);
        var error = Assert.Throws<Galtarix.AscentCapture.Scripting.ValidationErrorException>(
            () => Program.Raise(script, script.GetType(), "RaiseFieldPostProcessingEvent", field, "123456789"));
        Assert.Equal("Invalid number value", error.Message);
    }
}
