// Host side of the administration extensions 021 (SampleWorkflowSetup.net) and 027 (SampleSetUp):
// the administration module creates the extension control by ProgId, hosts it, sets its
// .Application to the module's object model and raises its ActionEvent when a menu item the
// extension added is chosen. Where the extension opens a dialog, the command acts as the user.
using System;
using System.Linq;
using System.Windows.Forms;
using Galtarix.AscentCaptureAdminMod;
using Microsoft.VisualBasic;

namespace CaptureHost
{
    public static partial class Program
    {
        /// <summary>The module's object model with the named batch class active.</summary>
        static AdminApplication AdminApp(string batchClass)
        {
            var app = new AdminApplication();
            app.ActiveBatchClass = app.BatchClasses[batchClass] ?? throw new ArgumentException("No batch class " + batchClass);
            return app;
        }

        static string Stored(AdminApplication app, string name)
        {
            try { return app.ActiveBatchClass[name]; }
            catch (Exception e) { return "(" + e.Message + ")"; }
        }

        [Command("admin-workflow-setup", "[batchClass] [manual | skip PERCENT | help]: 021's menu item and threshold dialog (021a)")]
        static int AdminWorkflowSetup(string[] args)
        {
            var app = AdminApp(args.Length > 0 ? args[0] : "Invoices");
            dynamic ctrl = Interaction.CreateObject("SampleWorkflowSetup.net.SampleWorkflowCtrl");
            ctrl.Application = app;
            foreach (var m in app.Menus)
                Console.WriteLine("Menu: " + m.ID + " \"" + m.Text + "\" in " + m.Menu);

            // The user's part: once the dialog shows, print what it shows and answer it.
            var timer = new Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                var dlg = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == "WorkflowAgentSetup" && f.Visible);
                if (dlg == null) return;
                timer.Stop();
                T Find<T>(string name) where T : Control => (T)dlg.Controls.Find(name, true)[0];
                Console.WriteLine("Dialog: " + dlg.Text + ": manual=" + Find<RadioButton>("OptManuallyValidate").Checked +
                                  " skip=" + Find<RadioButton>("OptSkipManual").Checked + " slider=" + Find<TrackBar>("SliderConfidence").Value +
                                  " label=" + Find<Label>("lblConfidence").Text);
                var answer = args.Length > 1 ? args[1] : "";
                if (answer == "help") Find<Button>("cmdHelp").PerformClick();
                if (answer == "manual") Find<RadioButton>("OptManuallyValidate").Checked = true;
                if (answer == "skip")
                {
                    Find<RadioButton>("OptSkipManual").Checked = true;
                    Find<TrackBar>("SliderConfidence").Value = int.Parse(args[2]);
                }
                Find<Button>(answer == "manual" || answer == "skip" ? "cmdOK" : "cmdCancel").PerformClick();
            };
            timer.Start();
            object argument = app.Menus.First().ID;
            int cancel = -1;
            int result = ctrl.ActionEvent((int)ActionItems.EnterMenuItem, ref argument, ref cancel);
            timer.Dispose();
            Console.WriteLine("ActionEvent: " + result + " cancel=" + cancel);
            Console.WriteLine("Stored: " + Stored(app, "Galtarix.ACWFSample.NET.Confidence"));
            return 0;
        }

        [Command("admin-setup-lists", "[batchClass]: 027's refresh buttons list the administration objects (027a)")]
        static int AdminSetupLists(string[] args)
        {
            var app = AdminApp(args.Length > 0 ? args[0] : "Invoices");
            dynamic ctrl = Interaction.CreateObject("SmpSetUp_NET.SmpSetUp");
            ctrl.Application = app;
            Control control = (Control)ctrl;
            using (var form = new Form { Text = "Administration", ClientSize = control.Size })
            {
                form.Controls.Add(control);
                form.Show();
                foreach (var name in new[] { "BatchClasses", "DocumentClasses", "FieldTypes", "FolderClasses", "Users", "Groups", "RemoteSites" })
                {
                    ((Button)control.Controls["cmdRefresh" + name]).PerformClick();
                    Console.WriteLine(name + ": " + string.Join(" | ", control.Controls["txt" + name].Text.Split(new[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries)));
                }
            }
            return 0;
        }
    }
}
