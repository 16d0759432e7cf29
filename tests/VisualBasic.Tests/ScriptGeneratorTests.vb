Imports System.IO
Imports ScriptGenerator
Imports Xunit

Public Class ScriptGeneratorTests
    ' The builders take backslash paths; MONO_IOMAP maps them.
    Private Shared Function MakeTemplates() As String
        ' Each call makes its own randomly named temp folder, so tests never read or overwrite one
        ' another's templates or outputs.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        ' The file name is the "tmpl" prefix the builders are given plus "Inte"; its ||NAME||,
        ' ||FLDNAME||, ||DIM_RESULT||, ||DIM_LOCALS|| and ||RESULT|| markers are what the expected
        ' outputs below show replaced.
        File.WriteAllText(Path.Combine(dir, "tmplInte.sbl"), "Sub ||NAME||(||FLDNAME|| As String)||DIM_RESULT||||DIM_LOCALS||" & vbLf & "  x = ||RESULT||" & vbLf & "End Sub")
        File.WriteAllText(Path.Combine(dir, "tmplINIT.sbl"), "' Script ||NAME||")
        ' Handed back with backslashes because the builders take backslash paths; the assertions
        ' turn them back into slashes before reading a generated file.
        Return dir.Replace("/", "\")
    End Function

    <Fact>
    Public Sub MacroBuilderFillsTheTypeTemplate()
        Dim dir As String = MakeTemplates()
        Dim builder As IMacroBuilder = New MacroBuilder()
        builder.TemplatePrefix = "tmpl"
        ' With type 4 the output follows tmplInte.sbl: ||NAME|| becomes CheckAmount, "Total
        ' Amount" becomes _DORVOLIN_Total_Amount with its space turned into an underscore, the DIM
        ' markers vanish, and ||RESULT|| becomes EnteredValue.
        builder.AddEntry(dir & "\Amount.sbl", "Total Amount", 4, "", "CheckAmount")
        Assert.Equal(0, builder.GenerateMacro(False))
        Assert.Equal("Sub CheckAmount(_DORVOLIN_Total_Amount As String)" & vbLf & "  x = EnteredValue" & vbLf & "End Sub", File.ReadAllText(dir.Replace("\", "/") & "/Amount.sbl"))
        ' A second GenerateMacro with no new entry is expected to give 2, not 0.
        Assert.Equal(2, builder.GenerateMacro(False))

        builder.AddEntry(dir & "\Date.sbl", "Day", 9, "", "CheckDay")
        ' An entry of type 9, with True passed, is expected to give 1.
        Assert.Equal(1, builder.GenerateMacro(True))
    End Sub

    <Fact>
    Public Sub ScriptBuilderJoinsTheInitTemplateAndRenamedEntries()
        Dim dir As String = MakeTemplates()
        Dim builder As IScriptBuilder = New ScriptBuilder()
        builder.ScriptDirectory = dir & "\Script.sbl"
        builder.TemplatePrefix = "tmpl"
        Dim external As New MacroBuilder()
        ' The alias "Net Amount" stands in for the field name, with its space turned into an
        ' underscore. "MyScript" fills only the init template's ||NAME||, so the type template's
        ' Sub comes out with no name.
        Assert.True(builder.AddEntry("", "Total Amount", 4, "Net Amount", "MyScript"))
        Assert.Equal(0, builder.GenerateScript(False))
        Assert.Equal("' Script MyScript" & vbCrLf & "Sub (Net_Amount As String)" & vbLf & "  x = EnteredValue" & vbLf & "End Sub", File.ReadAllText(dir.Replace("\", "/") & "/Script.sbl"))
        ' Removing the file gives 0, and a second removal of the now absent file gives 3.
        Assert.Equal(0, builder.RemoveScriptFile(dir & "\Script.sbl"))
        Assert.Equal(3, builder.RemoveScriptFile(dir & "\Script.sbl"))
    End Sub

    ' 025a-b through the host's macro and script with plain paths: the macro from the template folder given.
    <Fact>
    Public Sub HostCommandsTakePlainPaths()
        Dim dir As String = MakeTemplates().Replace("\", "/")
        Dim output As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        ' The host takes forward-slash paths. For "macro" the arguments are the template folder,
        ' the output file, the field name, the type and the macro name.
        Assert.Equal(0, CaptureHost.Program.Main({"macro", dir, output & "/Amount.sbl", "Total", "4", "CheckTotal"}))
        Assert.StartsWith("Sub CheckTotal(_DORVOLIN_Total As String)", File.ReadAllText(output & "/Amount.sbl"))
        ' The script goes into Script.sbl inside the template folder itself.
        Assert.Equal(0, CaptureHost.Program.Main({"script", dir & "/Script.sbl", "MyScript", "Total", "4", "Net"}))
        Assert.StartsWith("' Script MyScript", File.ReadAllText(dir & "/Script.sbl"))
    End Sub
End Class
