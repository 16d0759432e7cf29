/*
 * Tests MacroInfo's built-in macro catalogue and how it translates macro names in text between the
 * universal form and the local display form; each test builds its own instance.
 */
using System.Linq;
using Galtarix.IDorvolinVariables;
using Xunit;

public class MacroInfoTests
{
    [Fact]
    public void CatalogueHoldsTheBuiltInMacros()
    {
        IMacroInfo info = new Galtarix.MacroInfo.MacroInfo();
        info.Reset();
        Assert.Equal(38, info.EntryCollection.Count);
        var batchId = info.EntryCollection["Batch ID"];
        Assert.Equal(2100, batchId.Id);
        Assert.Equal("{BATCH ID}", batchId.DisplayName);
        Assert.Equal(MacroEntrySqlTypes.ASB_VARIABLES_SQL_TIME, info.EntryCollection["current time"].SqlType);
        Assert.True(info.IsUniversalLanguage);
    }

    [Fact]
    public void TranslatesMacroNamesBetweenUniversalAndLocal()
    {
        IMacroInfo info = new Galtarix.MacroInfo.MacroInfo();
        // The padded, lower-case "{ batch id }" must come out as "{Batch ID}", while "{$Total}"
        // stays as it is.
        var text = "a{ batch id }b{$Total}c";
        Assert.True(info.TranslateToUniversal(ref text));
        Assert.Equal("a{Batch ID}b{$Total}c", text);
        Assert.True(info.TranslateToLocal(ref text));
        Assert.Equal("a{BATCH ID}b{$Total}c", text);
        var plain = "no macros";
        // Text with no macros comes back unchanged, and the call returns false.
        Assert.False(info.TranslateToLocal(ref plain));
        Assert.Equal("no macros", plain);
    }
}
