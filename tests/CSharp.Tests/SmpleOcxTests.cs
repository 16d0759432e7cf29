/*
 * Checks that the bar-code and patch-code factories name single codes and keep them as ItemData.
 * ALL_BAR_TYPES and KIPATCHNONE give null, yet KIPATCHALL gets a name.
 */
using Galtarix.Samples.SmpleOcx;
using Xunit;

public class SmpleOcxTests
{
    [Fact]
    public void CodesGetTheirNamesAndMasksAreRefused()
    {
        Assert.Equal("QR-Code", BarCode.CreateBarCode(BarCode.KIBARTYPEQR).ToString());
        Assert.Equal(BarCode.KIBARTYPEQR, BarCode.CreateBarCode(BarCode.KIBARTYPEQR).ItemData);
        Assert.Null(BarCode.CreateBarCode(BarCode.ALL_BAR_TYPES));
        Assert.Equal("All Patch Codes", PatchCode.CreatePatchCode(PatchCode.KIPATCHALL).ToString());
        Assert.Null(PatchCode.CreatePatchCode(PatchCode.KIPATCHNONE));
    }
}
