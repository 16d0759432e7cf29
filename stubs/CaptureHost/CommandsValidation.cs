// Host side of part 028 (validation plug-in manager) with part 016 (database lookup plug-in) as
// the plug-in: the administration module's setup events and the validation module's runtime events
// and script calls. The controllers are created by ProgId; the plug-in association is a row of the
// site database (db/028_validation_plugins.sql). Where a dialog waits for a user, the command plays
// the user's clicks on it.
using System;
using System.Linq;
using System.Windows.Forms;
using Galtarix.AbsDB;
using Galtarix.ValPMgr;
using Microsoft.VisualBasic;

namespace CaptureHost
{
    public static partial class Program
    {
        [Command("valpm-setup", "<document class> <association> <dsn or site url> <table or list> <match column> <index field> [column=index field ...] " +
                                "[--sharepoint] [--trigger 0-4] [--nomatch 1|2] [--multiple 1-3]: 028a/016a properties dialog filled in as a user would, then OK")]
        static int ValidationSetup(string[] args)
        {
            string trigger = Option(ref args, "--trigger"), noMatch = Option(ref args, "--nomatch"), multiple = Option(ref args, "--multiple");
            bool sharePoint = Flag(ref args, "--sharepoint");
            if (sharePoint) NoFormsContext();
            var session = new AbsAdminSessionClass();
            var controller = (ValPluginSetupController)Interaction.CreateObject("ValPMgr.ValPluginSetupController");
            controller.Session = session;
            controller.Association = session.GetValidationPlugInAssoc(args[0], args[1]);
            // Replacing a stored setup of another database type asks first: the user answers Yes.
            WhenShown("MessageBoxForm", box => box.DialogResult = DialogResult.Yes);
            WhenShown("DbvProp", form =>
            {
                Find<ComboBox>(form, "cboDatabaseTypes").SelectedIndex = sharePoint ? 2 : 1;
                if (sharePoint)
                    Find<TextBox>(form, "txtConnection").Text = args[2];
                else
                {
                    // The data source is picked in the ODBC picker that Browse opens.
                    WhenShown("ODBC", picker =>
                    {
                        Find<ListBox>(picker, "lstDataSources").SelectedItem = args[2];
                        picker.DialogResult = DialogResult.OK;
                    });
                    Find<Button>(form, "cmdConnectionBrowse").PerformClick();
                }
                Find<TabControl>(form, "tabDatabase").SelectedIndex = 1;
                Find<ComboBox>(form, "cboIndexFields").Text = args[5];
                Find<ComboBox>(form, "cboTables").SelectedItem = args[3];
                Find<ComboBox>(form, "cboColumns").SelectedItem = args[4];
                var grid = Find<DataGridView>(form, "databaseColumnDataGridView");
                foreach (var map in args.Skip(6).Select(a => a.Split('=')))
                    grid.Rows.Cast<DataGridViewRow>().First(r => (string)r.Cells[0].Value == map[0]).Cells[1].Value = map[1];
                Find<TabControl>(form, "tabDatabase").SelectedIndex = 2;
                string[] triggers = { "optScriptDriven", "optDocumentPreprocess", "optFieldPreprocess", "optFieldPostprocess", "optDocumentPostprocess" };
                if (trigger != null) Find<RadioButton>(form, triggers[int.Parse(trigger)]).Checked = true;
                if (noMatch != null) Find<RadioButton>(form, noMatch == "1" ? "optNoMatchRemain" : "optNoMatchContinue").Checked = true;
                if (multiple != null) Find<RadioButton>(form, new[] { "", "optMultipleRemain", "optMultipleContinue", "optMultipleChoose" }[int.Parse(multiple)]).Checked = true;
                Find<Button>(form, "cmdOK").PerformClick();
            });
            foreach (string message in controller.SetupEvent(DorvolinValPluginSetupEvent.DorvolinValPlugSetupEventProperties))
                Console.WriteLine("message: " + message);
            var stored = new AbsAdminSessionClass().GetValidationPlugInAssoc(args[0], args[1]);
            Console.WriteLine("RuntimeEventsCaught: " + stored.RuntimeEventsCaught);
            Console.WriteLine("CustomStorageString: " + stored.CustomStorageString);
            return 0;
        }

        [Command("valpm-publish", "<document class> <association>: 016b publish checks (warnings, then errors) through 028")]
        static int ValidationPublish(string[] args)
        {
            var session = new AbsAdminSessionClass();
            var controller = (ValPluginSetupController)Interaction.CreateObject("ValPMgr.ValPluginSetupController");
            controller.Session = session;
            controller.Association = session.GetValidationPlugInAssoc(args[0], args[1]);
            foreach (var e in new[] { DorvolinValPluginSetupEvent.DorvolinValPlugSetupEventPublishWarnings, DorvolinValPluginSetupEvent.DorvolinValPlugSetupEventPublishErrors })
                foreach (string message in controller.SetupEvent(e))
                    Console.WriteLine(e + ": " + message);
            return 0;
        }

        /// <summary>The runtime controller with the document class prepared and its index fields set from "field=value" args.</summary>
        static ValPluginRuntimeController PrepareRuntime(string documentClass, string[] values)
        {
            var controller = (ValPluginRuntimeController)Interaction.CreateObject("ValPMgr.ValPluginRuntimeController");
            var session = new AbsOpsSessionClass();
            controller.Session = session;
            controller.PrepareDocumentClass(session.GetDocumentDef(documentClass));
            controller.Caller = DorvolinValPluginRuntimeCaller.DorvolinValPlugRuntimeCallerValidation;
            controller.SupportsUI = true;
            foreach (var pair in values.Select(v => v.Split(new[] { '=' }, 2)))
                controller.set_IndexFieldValue(pair[0], pair[1]);
            // An error box waits for the operator: the host's operator cancels it.
            WhenShown("DbvError", form => form.DialogResult = DialogResult.Cancel);
            return controller;
        }

        static DorvolinValPluginRuntimeResult SendEvent(ValPluginRuntimeController controller, DorvolinValPluginRuntimeEvent e)
        {
            var result = controller.CatchesRuntimeEvent(e) ? controller.RuntimeEvent(e) : DorvolinValPluginRuntimeResult.DorvolinValPlugRuntimeResultSuccess;
            Console.WriteLine(e + ": " + result + (controller.ErrorMessage.Length > 0 ? " (" + controller.ErrorMessage + ")" : ""));
            return result;
        }

        [Command("valpm-runtime", "<document class> <index field> [field=value ...] [--event PreField|PostField|DocPreProcess|DocPostProcess] [--choose N]: " +
                                  "028b/016c load, the event on the field, unload; prints the index fields")]
        static int ValidationRuntime(string[] args)
        {
            string e = Option(ref args, "--event", "PostField"), choose = Option(ref args, "--choose");
            var controller = PrepareRuntime(args[0], args.Skip(2).ToArray());
            if (choose != null)
                WhenShown("DbvMulti", form =>
                {
                    var grid = form.Controls.OfType<DataGridView>().First();
                    grid.CurrentCell = grid.Rows[int.Parse(choose)].Cells.Cast<DataGridViewCell>().First(c => c.Visible);
                    form.DialogResult = DialogResult.OK;
                });
            SendEvent(controller, DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventLoadValidation);
            controller.IndexField = args[1];
            SendEvent(controller, (DorvolinValPluginRuntimeEvent)Enum.Parse(typeof(DorvolinValPluginRuntimeEvent), "DorvolinValPlugRuntimeEvent" + e));
            Console.WriteLine("IndexesChanged: " + controller.IndexesChanged);
            SendEvent(controller, DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventUnloadValidation);
            foreach (var name in new[] { "CustomerNo", "CustomerName", "City" })
                Console.WriteLine(name + " = " + controller.get_IndexFieldValue(name));
            return 0;
        }

        [Command("valpm-script", "<document class> <association> [field=value ...] [--param xml]: 028c/016d load, then the script call; prints the lookup XML")]
        static int ValidationScript(string[] args)
        {
            string param = Option(ref args, "--param", "");
            var controller = PrepareRuntime(args[0], args.Skip(2).ToArray());
            SendEvent(controller, DorvolinValPluginRuntimeEvent.DorvolinValPlugRuntimeEventLoadValidation);
            Console.WriteLine(controller.RuntimeScriptEvent(args[1], param));
            return 0;
        }
    }
}
