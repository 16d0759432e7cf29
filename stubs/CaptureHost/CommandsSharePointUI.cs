// Host side of parts 023 (SharePoint tree dialog, multi-value box) and 046 (SharePoint field
// validation plug-in). The administration module loads 046's IFieldFactory from the assembly named
// by HKLM\Software\Galtarix Image Products\Validation Plugins\SharePoint\Assembly (set by run.sh).
// Where a dialog waits for a user, the command plays the user's clicks on it.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Galtarix.SharePoint.Connector;
using Galtarix.SharePoint.Connector.UI;
using Galtarix.SharePoint.ConnectorInterface;
using Galtarix.SharePoint.ConnectorInterface.Validation;
using Microsoft.Win32;

namespace CaptureHost
{
    public static partial class Program
    {
        /// <summary>
        /// Mono: a synchronous web-service call on a thread with the Windows Forms synchronization context can
        /// wait for a reply posted to that same (blocked) thread. The host keeps the context off.
        /// </summary>
        static void NoFormsContext()
        {
            WindowsFormsSynchronizationContext.AutoInstall = false;
            System.Threading.SynchronizationContext.SetSynchronizationContext(null);
        }

        /// <summary>Value of "--name value" in args (removed from args), or the default.</summary>
        static string Option(ref string[] args, string name, string otherwise = null)
        {
            int i = Array.IndexOf(args, name);
            if (i < 0) return otherwise;
            var value = args[i + 1];
            args = args.Take(i).Concat(args.Skip(i + 2)).ToArray();
            return value;
        }

        static bool Flag(ref string[] args, string name)
        {
            bool present = args.Contains(name);
            args = args.Where(a => a != name).ToArray();
            return present;
        }

        /// <summary>Selects each container node below node as a user clicking it would (its children load then).</summary>
        public static void ExpandAll(TreeView tree, TreeNode node)
        {
            tree.SelectedNode = node;
            foreach (TreeNode child in node.Nodes.Cast<TreeNode>().ToList())
                if (child is ContainerTreeNode) ExpandAll(tree, child);
        }

        static void PrintTree(TreeNode node, string indent)
        {
            var kind = node is ContainerTreeNode c ? c.Container.ContainerType.ToString() : "Column " + ((FieldTreeNode)node).Field.Type;
            Console.WriteLine(indent + kind + " " + node.Text);
            foreach (TreeNode child in node.Nodes) PrintTree(child, indent + "  ");
        }

        public static string Describe(SharePointLocation l) =>
            l + (string.IsNullOrEmpty(l.ColumnId) ? "" : " > column " + l.ColumnDisplayName + " (" + l.ColumnId + ")");

        /// <summary>Runs act on the open form whose class is named typeName (part of it) once a modal loop shows it.</summary>
        public static void WhenShown(string typeName, Action<Form> act)
        {
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                var form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name.Contains(typeName));
                if (form == null || !form.Visible) return;
                timer.Stop();
                act(form);
            };
            timer.Start();
        }

        public static T Find<T>(Control parent, string name) where T : Control => (T)parent.Controls.Find(name, true)[0];

        [Command("sp-tree", "<site url> [--containers N] [--library-types N] [--fields Type,...] [--hidden] [--readonly] [--limit N] " +
                            "[--library L] [--folders A/B] [--column ID]: 023a tree dialog, every node expanded, then Selected walked back")]
        static int SharePointTree(string[] args)
        {
            NoFormsContext();
            return SharePointRun(() =>
            {
                string containers = Option(ref args, "--containers"), baseTypes = Option(ref args, "--library-types"),
                    fields = Option(ref args, "--fields"), limit = Option(ref args, "--limit"), library = Option(ref args, "--library"),
                    folders = Option(ref args, "--folders"), column = Option(ref args, "--column");
                bool hidden = Flag(ref args, "--hidden"), readOnly = Flag(ref args, "--readonly");
                var connector = SharePointConnect(ref args);
                using (var form = new SharePointTreeForm())
                {
                    var tree = form.sharePointTreeView;
                    if (containers != null) tree.ContainerTypes = (IBackendContainer.TypeEnum)int.Parse(containers);
                    if (baseTypes != null) tree.LibraryBaseTypes = (BackendLibrary.LibraryBaseType)int.Parse(baseTypes);
                    if (fields != null) tree.FieldTypes.AddRange(fields.Split(',').Select(f => (IBackendField.TypeEnum)Enum.Parse(typeof(IBackendField.TypeEnum), f)));
                    if (limit != null) tree.ItemLimit = int.Parse(limit);
                    tree.IncludeHidden = hidden;
                    tree.IncludeReadOnly = readOnly;
                    tree.Connector = connector;
                    form.Show();
                    ExpandAll(tree, tree.Nodes[0]);
                    PrintTree(tree.Nodes[0], "");
                    Console.WriteLine("selected: " + Describe(tree.Selected));
                    if (library != null || folders != null || column != null)
                    {
                        tree.Selected = new SharePointLocation { TargetUrl = connector.SiteURL, LibraryDisplayName = library ?? "", FolderNames = folders ?? "", ColumnId = column ?? "" };
                        Console.WriteLine("walked back to: " + Describe(tree.Selected) + " (node " + tree.SelectedNode.Text + ")");
                    }
                }
                return 0;
            });
        }

        /// <summary>A multi-value box that takes typed text as the user's keys would.</summary>
        public class TypingMultiValueTextBox : MultiValueTextBox
        {
            public void Type(string text)
            {
                SelectionStart = TextLength;
                SelectedText = text;
                OnKeyUp(new KeyEventArgs(Keys.None));
            }
            public void Key(Keys key) => OnKeyDown(new KeyEventArgs(key));
            public ListBox List => (ListBox)typeof(MultiValueTextBox).GetProperty("_listBox", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(this);
        }

        [Command("sp-multivalue", "<text> <choice>...: 023b multi-value box holding text, suggestions of the choices for the value typed last, " +
                                  "values that are no choice shown invalid")]
        static int SharePointMultiValue(string[] args)
        {
            var choices = args.Skip(1).ToList();
            using (var form = new Form())
            {
                var box = new TypingMultiValueTextBox { Width = 300, InvalidColor = System.Drawing.Color.Red };
                form.Controls.Add(box);
                box.Suggestions += e => e.Suggestions = choices.Where(c => c.StartsWith(e.Prefix, StringComparison.OrdinalIgnoreCase))
                    .Select(c => new MultiValueTextBox.Item { Value = c, AssociatedObject = c }).ToList();
                form.Show();
                box.Focus();
                box.Type(args[0]);
                Console.WriteLine("suggestions: " + string.Join(", ", box.List.Items.Cast<object>()));
                foreach (var item in box.Items)
                    item.Status = choices.Contains(item.Value) ? MultiValueTextBox.ItemStatus.Valid : MultiValueTextBox.ItemStatus.NotFound;
                box.UpdateText();
                foreach (var item in box.Items)
                {
                    box.Select(box.Text.IndexOf(item.Value), item.Value.Length);
                    Console.WriteLine("item " + item.Value + " " + item.Status + " " + box.SelectionColor.Name);
                }
            }
            return 0;
        }

        /// <summary>The validation plug-in's field factory, loaded as the administration module loads it.</summary>
        public static IFieldFactory SharePointFieldFactory()
        {
            using (var key = Registry.LocalMachine.OpenSubKey(@"Software\Galtarix Image Products\Validation Plugins\SharePoint"))
            {
                var assembly = Assembly.LoadFrom((string)key.GetValue("Assembly"));
                return (IFieldFactory)Activator.CreateInstance(assembly.GetTypes().First(t => typeof(IFieldFactory).IsAssignableFrom(t)));
            }
        }

        static void PrintField(IExternalField field)
        {
            if (field == null) { Console.WriteLine("no field"); return; }
            Console.WriteLine("field " + field.Name + ": MultiValue " + field.MultiValue + ", Width " + field.Width + ", SqlType " + field.SqlType +
                ", SupportsDropdown " + field.SupportsDropdown + ", AllowsFillIn " + field.AllowsFillIn + ", TargetUrl " + field.TargetUrl);
        }

        /// <summary>Plays the user of 046's column dialog: URL, Login, the column picked in the tree, OK.</summary>
        public static void PickColumn(Form dialog, string siteUrl, string library, string column)
        {
            Find<TextBox>(dialog, "txtUrl").Text = siteUrl;
            Find<Button>(dialog, "btnLogin").PerformClick();
            var tree = Find<SharePointTreeView>(dialog, "spTreeView");
            TreeNode node = tree.Nodes[0];
            tree.SelectedNode = node;
            node = node.Nodes.Cast<TreeNode>().First(n => n.Text == library);
            tree.SelectedNode = node;
            tree.SelectedNode = node.Nodes.Cast<TreeNode>().First(n => n is FieldTreeNode && n.Text == column);
            Find<Button>(dialog, "btnOk").PerformClick();
        }

        [Command("sp-field-dialog", "<site url> <library> <column>: 046a create dialog, column picked in the tree; prints the field and its XML")]
        static int SharePointFieldDialog(string[] args)
        {
            NoFormsContext();
            return SharePointRun(() =>
            {
                var factory = SharePointFieldFactory();
                WhenShown("SelectColumn", dialog => PickColumn(dialog, args[0], args[1], args[2]));
                var field = factory.ShowCreateDialog();
                PrintField(field);
                if (field != null) Console.WriteLine(field.ToXml());
                return field == null ? 1 : 0;
            });
        }

        [Command("sp-field-create", "<site url> <library> <column> [--user U --password P --domain D]: 046b field created silently, with its XML")]
        static int SharePointFieldCreate(string[] args)
        {
            return SharePointRun(() =>
            {
                var factory = SharePointFieldFactory();
                dynamic settings = factory;
                settings.Username = Option(ref args, "--user");
                settings.Password = Option(ref args, "--password");
                settings.Domain = Option(ref args, "--domain");
                settings.Silent = true;
                var field = factory.Create(args[0], args[1], args[2]);
                PrintField(field);
                Console.WriteLine(field.ToXml());
                return 0;
            });
        }

        [Command("sp-field-xml", "<xml file>: 046c field read from its XML (as sp-field-create prints it) and written again")]
        static int SharePointFieldXml(string[] args)
        {
            return SharePointRun(() =>
            {
                var xml = System.IO.File.ReadAllText(args[0]).Trim();
                var field = SharePointFieldFactory().FromXml(xml);
                PrintField(field);
                Console.WriteLine("round trip " + (field.ToXml() == xml ? "equal" : "differs"));
                return 0;
            });
        }

        [Command("sp-field-substitute", "<new site url> <xml file>...: 046d substitutable values of the fields, then each field's URL substituted")]
        static int SharePointFieldSubstitute(string[] args)
        {
            return SharePointRun(() =>
            {
                var factory = SharePointFieldFactory();
                var fields = new Dictionary<int, IExternalField>();
                foreach (var file in args.Skip(1))
                    fields[fields.Count + 1] = factory.FromXml(System.IO.File.ReadAllText(file).Trim());
                var values = factory.SubstitutableValues(ref fields);
                var substitutions = new System.Collections.Hashtable();
                foreach (System.Collections.DictionaryEntry e in values)
                {
                    Console.WriteLine("substitutable " + e.Key + " = " + e.Value);
                    substitutions[e.Value] = args[0];
                }
                Console.WriteLine("DoSubstitution " + factory.DoSubstitution(ref substitutions, ref fields));
                foreach (var f in fields.Values) PrintField(f);
                return 0;
            });
        }

        [Command("sp-field-properties", "<xml file> <drop-down limit> <max suggestions> [--update]: 046e properties dialog set and OK'd")]
        static int SharePointFieldProperties(string[] args)
        {
            NoFormsContext();
            return SharePointRun(() =>
            {
                bool update = Flag(ref args, "--update");
                var field = SharePointFieldFactory().FromXml(System.IO.File.ReadAllText(args[0]).Trim());
                WhenShown("FieldProperties", dialog =>
                {
                    if (update)
                    {
                        WhenShown("MessageBox", message => { Console.WriteLine("message box: " + message.Text); message.Close(); });
                        Find<Button>(dialog, "btnUpdate").PerformClick();
                    }
                    var dropdown = Find<NumericUpDown>(dialog, "maxDropdown");
                    Console.WriteLine("drop-down limit " + dropdown.Value + (dropdown.Enabled ? "" : " (disabled)") + ", max suggestions " + Find<NumericUpDown>(dialog, "maxSuggestions").Value);
                    if (dropdown.Enabled) dropdown.Value = int.Parse(args[1]);
                    Find<NumericUpDown>(dialog, "maxSuggestions").Value = int.Parse(args[2]);
                    Find<Button>(dialog, "btnOk").PerformClick();
                });
                Console.WriteLine("ShowProperties " + field.ShowProperties());
                Console.WriteLine(field.ToXml());
                return 0;
            });
        }
        [Command("sp-field-store", "<batch class id> <field id> <field name> <xml file>: the administration module stores a SharePoint field " +
                                   "(as sp-field-create prints it) on a batch class; 'substitute' then runs it through the plug-in (046d)")]
        static int SharePointFieldStore(string[] args)
        {
            string assembly;
            using (var key = Registry.LocalMachine.OpenSubKey(@"Software\Galtarix Image Products\Validation Plugins\SharePoint"))
                assembly = (string)key.GetValue("Assembly");
            Galtarix.IKdoLib.IKdoDatabase db = new Galtarix.IKdoLib.KdoDatabaseClass();
            db.Open();
            try
            {
                foreach (var row in new[] {
                    new[] { "INSERT INTO FieldDef (FieldDefID, Name) VALUES (@f, @v)", args[2] },
                    new[] { "INSERT INTO UserFldDef (FieldDefID, BatchDefID) VALUES (@f, @v)", args[0] },
                    new[] { "INSERT INTO FieldDefCustomStringStorage VALUES (@f, 'Galtarix.ExternalField.Data', @v)", System.IO.File.ReadAllText(args[3]).Trim() },
                    new[] { "INSERT INTO FieldDefCustomStringStorage VALUES (@f, 'Galtarix.ExternalField.Assembly', @v)", assembly } })
                {
                    var command = db.GetNewCommand(row[0], Galtarix.IKdoLib.CommandType.kdoCmdSQLText);
                    command.AddParameter("f", int.Parse(args[1]), 0);
                    command.AddParameter("v", row[1], 0);
                    command.Execute(false);
                }
                Console.WriteLine("stored field " + args[1] + " " + args[2] + " on batch class " + args[0]);
                return 0;
            }
            finally
            {
                db.Close();
            }
        }
    }
}
