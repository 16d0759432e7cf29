/*
 * Checks that DorvolinParameter's typed setters store values of their own type, and that ToString
 * shows the name, value, direction and type.
 */
using Galtarix.IObroVia;
using Xunit;

public class IObroViaTests
{
    [Fact]
    public void TypedSettersStoreTheirTypeAndToStringShowsTheParameter()
    {
        var parameter = new DorvolinParameter("Name", null, ObroViaDataTypeEnum.VarChar, 50, DorvolinParameterDirection.Output);
        parameter.SetStringValue("abc");
        Assert.Equal("Name=abc [Output VarChar(50)]", parameter.ToString());

        // Built with 0 as its type and no direction, it shows as Input NoError.
        var id = new DorvolinParameter("ID", null, 0);
        id.SetInt32Value(5);
        Assert.IsType<int>(id.Value);
        Assert.Equal("ID=5 [Input NoError]", id.ToString());
    }
}
