Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The tests drive the PanelReg form through its named controls and check the keys it writes under
''' TestSite.ProductKey in HKEY_LOCAL_MACHINE.
''' </summary>
Public Class PanelRegTests
    ''' <summary>
    ''' Each panel is a subkey of this key, named after its panel name.
    ''' </summary>
    Private Const ScanPanels As String = TestSite.ProductKey & "\Ascent Capture - Scan\User Panels"

    ' The form reports each result in a message box: a timer closes every other open form.
    Private Shared Sub Click(form As Form, button As String)
        ' The timer runs only while PerformClick runs, closing every open form except the one
        ' under test every 200 ms, so the click can return.
        Dim closer As New System.Windows.Forms.Timer() With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each other As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        If other IsNot form Then other.Close()
                                    Next
                                End Sub
        ' Stop is called after PerformClick returns, so later form actions are not closed by this
        ' timer.
        closer.Start()
        CType(Control(form, button), Button).PerformClick()
        closer.Stop()
    End Sub

    Private Shared Function Control(form As Form, name As String) As Control
        ' The search covers nested controls and takes the first match; a missing name throws
        ' instead of returning Nothing.
        Return form.Controls.Find(name, True)(0)
    End Function

    Private Shared Function NewPanelReg() As Form
        ' The form type is loaded by assembly-qualified name, and True lets a non-public
        ' constructor be used.
        Dim form As Form = CType(Activator.CreateInstance(Type.GetType("Galtarix.Samples.PanelReg.PanelReg, PanelReg"), True), Form)
        form.Show()
        Return form
    End Function

    ' The form on a new site with Scan checked, the required fields and one MenuBar menu filled.
    Private Shared Function NewScanPanel() As Form
        TestSite.Create()
        ' False means no error if the key is missing, so every test starts with no Scan panels at
        ' all.
        Registry.LocalMachine.DeleteSubKeyTree(TestSite.ProductKey & "\Ascent Capture - Scan", False)
        Dim form As Form = NewPanelReg()
        CType(Control(form, "chkScan"), CheckBox).Checked = True
        Control(form, "txtPanelName").Text = "Totals"
        Control(form, "txtDisplayName").Text = "Batch Totals"
        Control(form, "txtProgID").Text = "Totals.Panel"
        Control(form, "txtMenuBarMenu").Text = "&Totals"
        Control(form, "txtMenuText1").Text = "Show totals"
        Control(form, "txtEventText1").Text = "OnShow"
        Return form
    End Function

    <Fact>
    Public Sub SaveWritesThePanelAndRemoveDeletesIt()
        Dim form As Form = NewScanPanel()
        Try
            ' MinSizeX is filled and InitSizeX is left empty: the first is written as a number,
            ' the second is not written at all.
            Control(form, "txtMinSizeX").Text = "120"
            Control(form, "txtMenuText2").Text = "Split here"
            Control(form, "txtEventText2").Text = "OnSplit"
            Click(form, "cmdSave")

            Using panel As RegistryKey = Registry.LocalMachine.OpenSubKey(ScanPanels & "\Totals")
                Assert.Equal("Batch Totals", panel.GetValue("DisplayName"))
                Assert.Equal("Totals.Panel", panel.GetValue("ProgID"))
                ' The value is compared with an Integer, so a string "120" would fail.
                Assert.Equal(120, panel.GetValue("MinSizeX"))
                Assert.Null(panel.GetValue("InitSizeX"))
                Assert.Equal("&Totals", panel.OpenSubKey("Menus\MenuBar").GetValue("Text"))
                Assert.Equal("Show totals", panel.OpenSubKey("Menus\MenuBar\OnShow").GetValue("Text"))
                Assert.Equal("Split here", panel.OpenSubKey("Menus\Batch\OnSplit").GetValue("Text"))
            End Using
            ' Only Scan is checked, so no Validation key may appear.
            Assert.Null(Registry.LocalMachine.OpenSubKey(TestSite.ProductKey & "\Ascent Capture - Validation"))

            ' Remove deletes this panel only: the module's other panels stay.
            Registry.LocalMachine.CreateSubKey(ScanPanels & "\Notes").Close()
            ' Notes is created as a sibling panel before Remove, to show that only Totals is
            ' deleted.
            Click(form, "cmdRemove")
            Assert.Null(Registry.LocalMachine.OpenSubKey(ScanPanels & "\Totals"))
            Assert.NotNull(Registry.LocalMachine.OpenSubKey(ScanPanels & "\Notes"))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ANegativeSizeStopsTheSave()
        Dim form As Form = NewScanPanel()
        Try
            Control(form, "txtMinSizeY").Text = "-1"
            Click(form, "cmdSave")
            ' With MinSizeY at -1, no Menus subkey appears under Totals.
            Assert.Null(Registry.LocalMachine.OpenSubKey(ScanPanels & "\Totals\Menus"))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheUILanguageComesFromTheRegistryWhenItsFolderExists()
        ' CIName is set in HKEY_CURRENT_USER, and a matching folder is created under the
        ' registered ExePath.
        Dim site As String = TestSite.Create()
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Dim exePath As String = CStr(Registry.LocalMachine.OpenSubKey(TestSite.ProductKey).GetValue("ExePath"))
        Try
            Registry.CurrentUser.CreateSubKey("Software\Galtarix Image Products\Ascent Capture").SetValue("CIName", "fr")
            Directory.CreateDirectory(Path.Combine(exePath, "fr"))
            NewPanelReg().Close()
            Assert.Equal("fr", Thread.CurrentThread.CurrentUICulture.Name)

            ' Without the fr folder, a new form must not switch to fr, even with CIName still set;
            ' the culture is reset first so a leftover fr cannot pass the check.
            Directory.Delete(Path.Combine(exePath, "fr"))
            Thread.CurrentThread.CurrentUICulture = CultureInfo.InvariantCulture
            NewPanelReg().Close()
            Assert.NotEqual("fr", Thread.CurrentThread.CurrentUICulture.Name)
        Finally
            ' The key is removed and the thread culture restored, because both outlive this test
            ' on the same machine and thread.
            Registry.CurrentUser.DeleteSubKeyTree("Software\Galtarix Image Products\Ascent Capture", False)
            Thread.CurrentThread.CurrentUICulture = saved
        End Try
    End Sub
End Class
