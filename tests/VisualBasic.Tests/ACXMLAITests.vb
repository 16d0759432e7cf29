Imports System.IO
Imports System.ServiceProcess
Imports ServiceControlManager
Imports ServiceController = ServiceControlManager.ServiceController
Imports Xunit

''' <summary>
''' Runs the built executable under mono against a fresh test site, then checks its console output,
''' the site's Capture logs and the service registry.
''' </summary>
Public Class ACXMLAITests
    Private Const ServiceName As String = "Ascent Capture Import Connector - XML"

    ''' <summary>Runs bin/ACXMLAI.exe as run.sh does and returns what it printed.</summary>
    Private Shared Function Run(ByVal strArguments As String) As String
        Dim oStart As New ProcessStartInfo("mono", """" & Path.Combine(TestSite.RepoRoot, "bin", "ACXMLAI.exe") & """ " & strArguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Using oProcess As Process = Process.Start(oStart)
            ' Stdout is read to the end before waiting, so a full pipe cannot block the child
            ' while the test waits. The run must end within 60 seconds.
            Dim strOutput As String = oProcess.StandardOutput.ReadToEnd()
            Assert.True(oProcess.WaitForExit(60000))
            Return strOutput
        End Using
    End Function

    Private Shared Function CaptureLog(ByVal strSite As String) As String
        ' Joins the text of every file in the site's Logs folder, so the entry is found whichever
        ' log file received it.
        Return String.Join("", Directory.GetFiles(Path.Combine(strSite, "Logs")).Select(AddressOf File.ReadAllText))
    End Function

    <Theory>
    <InlineData("")>
    <InlineData("/gui /poll:5")>
    Public Sub OneShotAndGuiRunsEndAtTheLicenceRefusal(ByVal strArguments As String)
        Dim strSite As String = TestSite.Create()
        ' Both a plain one-shot run and a GUI run polling at 5 stop at the licence refusal; each
        ' prints it and logs it under the Connect step.
        Assert.Contains("The licence server holds no licence for " & ServiceName, Run(strArguments))
        Assert.Contains(", Connect, 0, 0, 0, 0, 0, The licence server holds no licence", CaptureLog(strSite))
    End Sub

    <Fact>
    Public Sub InstallUninstallAndAllInstancesGoThroughTheServiceManager()
        TestSite.Create()
        ' Clears instances left behind by an earlier run, so the two installs below start from
        ' none.
        Run("/uninstall /all")
        Run("/install")
        Run("/install")
        ' The second /install adds a further instance, registered as ServiceName:2 with automatic
        ' start and an image path that passes -instance:2.
        Using oService As New ServiceController(ServiceName & ":2")
            Assert.Equal(ServiceStartMode.Automatic, oService.StartType)
            Assert.EndsWith("ACXMLAI.exe"" /SERVICE -instance:2", oService.ImagePath)
        End Using
        Run("/stop /all")
        ' Without /all only the base instance is removed; instance 2 stays until /uninstall /all.
        Run("/uninstall")
        Assert.False(ServiceRegistry.IsInstalled(ServiceName))
        Assert.True(ServiceRegistry.IsInstalled(ServiceName & ":2"))
        Run("/uninstall /all")
        Assert.False(ServiceRegistry.IsInstalled(ServiceName & ":2"))
    End Sub

    <Fact>
    Public Sub TheServiceStartsUnderMonoServiceAndStopsAtTheLicenceRefusal()
        Dim strSite As String = TestSite.Create()
        Run("/uninstall /all")
        Run("/install")
        Using oService As New ServiceController(ServiceName)
            oService.Start()
            ' The service stops on its own once its licence check fails; the log shows the check
            ' made for the service.
            oService.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(60))
        End Using
        Assert.Contains("CheckLicenseRequiredForService, 0, 0, 0, 0, 0, The licence server holds no licence for feature 15.", CaptureLog(strSite))
        Run("/uninstall")
    End Sub
End Class
