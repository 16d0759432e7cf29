using Galtarix.IObroVia;
using Xunit;

public class IObroViaTests
{
    [Fact]
    public void Placeholder() { }
}
