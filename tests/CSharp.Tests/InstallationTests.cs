using Galtarix.Installation;
using Xunit;

public class InstallationTests
{
    [Fact]
    public void AppLauncherReturnsTheExitCodeWithAndWithoutTheProgressDialog()
    {
        using (var launcher = new AppLauncher())
            Assert.Equal(0, launcher.Execute("/bin/true", "", true, false));
        using (var launcher = new AppLauncher())
            Assert.Equal(3, launcher.Execute("/bin/sh", "-c \"exit 3\"", true, true));
    }

    // 010a through the host's launch: an argument holding spaces reaches the program whole.
    [Fact]
    public void LaunchPassesAnArgumentWithSpacesWhole()
    {
        Assert.Contains("exit code: 3", AscentCaptureTests.Run("launch", "/bin/sh", "-c", "exit 3"));
    }
}
