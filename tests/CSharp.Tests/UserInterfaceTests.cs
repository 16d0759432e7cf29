/*
 * Drives the dialogs modally on the test thread. Run hooks each form's Shown event so that
 * scripted steps execute inside the modal loop, and captures console output, where help requests
 * appear as "topic N". WaitFor pumps messages until a condition holds, and AnswerMessageBoxes uses
 * a timer to close message boxes and record their text. The station-version tests seed a versions
 * folder and the saved sort settings, then check the listed rows, the sorting, the clipboard
 * copies and the sort written back.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Windows.Forms;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.RENLETEC.Configuration;
using Xunit;

public class UserInterfaceTests
{
    static readonly ResourceManager Strings = new ResourceManager("Galtarix.AscentCapture.UserInterface.Properties.Resources", typeof(HelpForm).Assembly);

    static string VersionsFolder()
    {
        // Each call builds a new site, and deleting the files clears any logs copied in from the
        // repository's site folder, so only the files a test writes are listed.
        var dir = Path.Combine(TestSite.Create(), "Customization Deployment", "Logs", "Versions");
        Directory.CreateDirectory(dir);
        foreach (var f in Directory.GetFiles(dir)) File.Delete(f);
        return dir;
    }

    static void WaitFor(Func<bool> done)
    {
        var until = DateTime.Now.AddSeconds(10);
        // The steps run on the UI thread, so DoEvents is what lets the dialog process its pending
        // messages while waiting. A ten-second timeout returns silently and leaves the failure to
        // the assertions.
        while (!done() && DateTime.Now < until) { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
    }

    /// <summary>Shows the dialog modally, runs the steps once it is shown, and returns what it printed.</summary>
    static string Run(Form dlg, Func<DialogResult> show, Action steps, out DialogResult result)
    {
        var output = new StringWriter();
        var console = Console.Out;
        Console.SetOut(output);
        try
        {
            // The handler is attached before showing, so the steps run once the form is visible; a
            // step that closes the dialog is what makes show() return.
            dlg.Shown += (s, e) => steps();
            result = show();
        }
        finally { Console.SetOut(console); }
        return output.ToString();
    }

    /// <summary>Answers the message boxes that open while the dialog runs and keeps their texts.</summary>
    static List<string> AnswerMessageBoxes(out Timer timer)
    {
        var texts = new List<string>();
        timer = new Timer { Interval = 50 };
        timer.Tick += (s, e) =>
        {
            // The matching forms are snapshotted with ToList because closing them changes
            // OpenForms during the loop.
            foreach (var box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
            {
                // The text is read from the non-public msgbox_text field of the runtime's
                // MessageBoxForm type.
                texts.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(box));
                box.Close();
            }
        };
        timer.Start();
        return texts;
    }

    static void ClickColumn(ListView list, int column)
    {
        // Calls the protected OnColumnClick so ColumnClick is raised as it would be for a header
        // click.
        typeof(ListView).GetMethod("OnColumnClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(list, new object[] { new ColumnClickEventArgs(column) });
    }

    static string[] Column(ListView list, int column) => list.Items.Cast<ListViewItem>().Select(i => i.SubItems[column].Text).ToArray();

    [Fact]
    public void StationVersions_ListsFirstLines_SortsByClickedColumn_SavesTheSort_CopiesAndHelps()
    {
        var dir = VersionsFolder();
        // Only the first line of each file is listed, and "Jan 5, 2026" keeps its comma, so
        // everything after the third comma stays one date field.
        File.WriteAllText(Path.Combine(dir, "PC-B.txt"), "Site1,PC-B,10.1,Jan 5, 2026\r\nSite9,PC-Z,9.0,2020-01-01\r\n");
        File.WriteAllText(Path.Combine(dir, "PC-A.txt"), "Site2,PC-A,10.2,2026-02-01\r\n");
        // short.txt has two fields and empty.txt none; neither is listed, which is why the wait
        // below is for exactly two rows.
        File.WriteAllText(Path.Combine(dir, "short.txt"), "Site3,PC-C\r\n");
        File.WriteAllText(Path.Combine(dir, "empty.txt"), "");
        // Sorting by column 0 in direction 0 makes the first read Site1, Site2.
        AscentInfo.SetSubKeyValue("Station Versions", "SortKey", 0, true);
        AscentInfo.SetSubKeyValue("Station Versions", "SortDirection", 0, true);

        string[] sites = null, machines = null, dates = null;
        string tsv = null, csv = null;
        DialogResult result;
        using (var dlg = new StationVersionDlg())
        {
            var list = (ListView)dlg.Controls["lstViewVersions"];
            var menu = list.ContextMenuStrip.Items;
            var help = Run(dlg, () => (DialogResult)dlg.ShowStationVersions(), () =>
            {
                WaitFor(() => list.Items.Count == 2);
                sites = Column(list, 0);
                // Clicking column 1 gives PC-A, PC-B, and the dates follow their rows: 2026-02-01,
                // then Jan 5, 2026.
                ClickColumn(list, 1);
                machines = Column(list, 1);
                dates = Column(list, 3);
                menu["selectAllToolStripMenuItem"].PerformClick();
                menu["copyToolStripMenuItem"].PerformClick();
                tsv = Clipboard.GetText();
                // After the sort, row 0 is PC-A, so deselecting it leaves only the PC-B row for
                // the CSV copy.
                list.Items[0].Selected = false;
                menu["copyTextInCSVFormatToolStripMenuItem"].PerformClick();
                csv = Clipboard.GetText();
                ((Button)dlg.Controls["cmdHelp"]).PerformClick();
                ((Button)dlg.Controls["cmdClose"]).PerformClick();
            }, out result);
            Assert.Contains("topic 135316", help);
        }

        Assert.Equal(DialogResult.OK, result);
        Assert.Equal(new[] { "Site1", "Site2" }, sites);
        Assert.Equal(new[] { "PC-A", "PC-B" }, machines);
        Assert.Equal(new[] { "2026-02-01", "Jan 5, 2026" }, dates);
        Assert.Equal("Site Name\tMachine Name\tVersion\tDate\r\nSite2\tPC-A\t10.2\t2026-02-01\r\nSite1\tPC-B\t10.1\tJan 5, 2026\r\n", tsv);
        Assert.Equal("Site Name,Machine Name,Version,Date\r\nSite1,PC-B,10.1,Jan 5, 2026\r\n", csv);
        // Clicking a new column saved key 1 with direction 0.
        Assert.Equal(1, Convert.ToInt32(AscentInfo.GetSubKeyValue("Station Versions", "SortKey", true)));
        Assert.Equal(0, Convert.ToInt32(AscentInfo.GetSubKeyValue("Station Versions", "SortDirection", true)));

        // The next dialog opens sorted by the saved column; clicking it again turns the order.
        using (var dlg = new StationVersionDlg())
        {
            var list = (ListView)dlg.Controls["lstViewVersions"];
            Run(dlg, () => (DialogResult)dlg.ShowStationVersions(), () =>
            {
                WaitFor(() => list.Items.Count == 2);
                machines = Column(list, 1);
                // The dialog reopened already sorted by the saved column; clicking that same
                // column again flips SortDirection to 1.
                ClickColumn(list, 1);
                dlg.Close();
            }, out result);
        }
        Assert.Equal(new[] { "PC-A", "PC-B" }, machines);
        Assert.Equal(1, Convert.ToInt32(AscentInfo.GetSubKeyValue("Station Versions", "SortDirection", true)));
    }

    [Fact]
    public void StationVersions_PrintingWithoutPrinter_EndsInNoPrinterMessage()
    {
        File.WriteAllText(Path.Combine(VersionsFolder(), "PC-A.txt"), "Site1,PC-A,10.2,2026-02-01\r\n");
        List<string> messages = null;
        Timer answer = null;
        DialogResult result;
        using (var dlg = new StationVersionDlg())
        {
            var menu = ((ListView)dlg.Controls["lstViewVersions"]).ContextMenuStrip.Items;
            Run(dlg, () => (DialogResult)dlg.ShowStationVersions(), () =>
            {
                // The timer is started inside the steps, so its ticks fire within the message
                // boxes' own modal loops.
                messages = AnswerMessageBoxes(out answer);
                menu["pageSetupToolStripMenuItem"].PerformClick();
                menu["printPreviewToolStripMenuItem"].PerformClick();
                menu["printToolStripMenuItem"].PerformClick();
                dlg.Close();
            }, out result);
        }
        answer.Dispose();
        var noPrinter = Strings.GetString("strNoPrinterWereFound");
        // The expected text comes from the assembly's resources, so the check holds under any UI
        // culture; each of the three print items ends in this message.
        Assert.Equal(new[] { noPrinter, noPrinter, noPrinter }, messages);
    }

    [Fact]
    public void AboutBox_ShowsHelpAndCloses_SplashClosesByItself()
    {
        DialogResult result;
        string help;
        using (var about = new AboutBoxForm(156803))
        {
            help = Run(about, () => about.ShowDialog(), () =>
            {
                ((Button)about.Controls["cmdHelp"]).PerformClick();
                ((Button)about.Controls["cmdOK"]).PerformClick();
            }, out result);
        }
        Assert.Equal(DialogResult.OK, result);
        Assert.Contains("topic 156803", help);

        var splash = new SplashForm();
        ISplashForm control = splash;
        // The splash disposes itself after the 100 ms delay; WaitFor pumps messages so its timer
        // can fire.
        control.AutoCloseDelay = 100;
        control.EnableAutoClose = true;
        control.Show();
        WaitFor(() => splash.IsDisposed);
        Assert.True(splash.IsDisposed);
    }
}
