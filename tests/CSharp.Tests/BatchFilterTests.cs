/*
 * Drives the batch filter control through a BatchFilterHost window and acts as a user would. The
 * tests reach the control's private fields and event handlers by reflection to add criteria from
 * the Add menu and click buttons. They answer modal dialogs from a timer. The host prints each
 * callback it receives to the console, and Run captures that output so the tests can check which
 * host calls the control made. Filter criteria travel as XML, both when the host initializes the
 * control and when the tests read the result back.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CaptureHost;
using Galtarix.BatchFilter;
using Xunit;

public class BatchFilterTests
{
    /// <summary>
    /// Holds two criteria, a batch class equal to Invoices and a batch field Region containing No,
    /// with filtering enabled. The last test renames Region to a field the host does not offer.
    /// </summary>
    const string Xml = "<FilterCriteriaList><FilterCriteria><Type>BatchClass</Type><Operator>EqualTo</Operator><Value>Invoices</Value></FilterCriteria>"
        + "<FilterCriteria><Type>BatchField</Type><Operator>Contains</Operator><Value>No</Value><BatchField>Region</BatchField></FilterCriteria>"
        + "<FilteringEnabled>true</FilteringEnabled></FilterCriteriaList>";

    /// <summary>
    /// Reads a private instance field by name. A wrong name makes GetField return null, and the
    /// call then throws.
    /// </summary>
    static T Field<T>(object o, string name) =>
        (T)o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(o);

    /// <summary>
    /// Invokes a private instance method by name. As with Field, the name has to match the
    /// control's member exactly.
    /// </summary>
    static object Call(object o, string name, params object[] args) =>
        o.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(o, args);

    /// <summary>
    /// The criteria rows are kept in the control's private list, in display order.
    /// </summary>
    static List<FilterCriteriaRowControl> Rows(BatchFilterHost host) => Field<List<FilterCriteriaRowControl>>(host.Control, "m_oCriteriaRowList");

    /// <summary>Picks a type from the control's Add menu as the user does.</summary>
    static void Add(BatchFilterHost host, string menuText)
    {
        var menu = Field<ContextMenuStrip>(host.Control, "primaryCriteriaContextMenuStrip");
        var item = menu.Items.Cast<ToolStripItem>().First(i => i.Text == menuText);
        // Calls the menu's private click handler directly with the chosen item, so the menu never
        // has to be shown.
        Call(host.Control, "primaryCriteriaContextMenuStrip_ItemClicked", menu, new ToolStripItemClickedEventArgs(item));
    }

    static Button Button(object o, string name) => Field<Button>(o, name);

    /// <summary>
    /// Redirects console output while the host is built and the steps run, and disposes the host
    /// window even if a step fails. Returns everything the host printed.
    /// </summary>
    static string Run(Func<BatchFilterHost> make, Action<BatchFilterHost> steps)
    {
        var output = new StringWriter();
        var console = Console.Out;
        Console.SetOut(output);
        try
        {
            var host = make();
            try { steps(host); } finally { host.Window.Dispose(); }
        }
        finally { Console.SetOut(console); }
        return output.ToString();
    }

    /// <summary>Closes the next modal dialog of type T after the given steps.</summary>
    static void OnDialog<T>(Action<T> steps) where T : Form
    {
        // Polls every 50 ms for an open form of type T. The timer disposes itself before running
        // the steps, so they run only once.
        var timer = new Timer { Interval = 50 };
        timer.Tick += (s, e) =>
        {
            var dlg = Application.OpenForms.OfType<T>().FirstOrDefault();
            if (dlg == null) return;
            timer.Dispose();
            steps(dlg);
        };
        timer.Start();
    }

    [Fact]
    public void EditCriteria_RowsFilteringAndButtons() // 011a
    {
        string xml = null;
        var output = Run(() => new BatchFilterHost(Xml, new[] { "Invoices", "Orders" }, new[] { "Region=North|South" }, null, null), host =>
        {
            // The XML loads one row per criterion, and the second row makes the filter use batch
            // fields.
            Assert.Equal(2, Rows(host).Count);
            Assert.True(host.Face.GetFilteringOnBatchFields());

            // The batch field row asks the host for the field's values when its list opens.
            var values = (ComboBox)Rows(host)[1].Controls["valueControl"];
            // Opening the value list raises the host's GetBatchFieldValues callback, which answers
            // from the Region=North|South entry.
            Call(Rows(host)[1], "BatchFieldValues_DropDown", values, EventArgs.Empty);
            Assert.Equal(new object[] { "North", "South" }, values.Items.Cast<object>());

            Add(host, "Priority");
            Add(host, "Has Error");
            // Removing row 1, the batch field row, leaves no batch field criterion, so filtering
            // on batch fields becomes false.
            Button(Rows(host)[1], "btnRemove").PerformClick();
            Assert.False(host.Face.GetFilteringOnBatchFields());
            Field<CheckBox>(host.Control, "enableFiltering").Checked = false;
            // The XML is read before the buttons are clicked, so it reflects the edited rows and
            // the cleared checkbox.
            xml = host.Face.GetFilterCriteriaXML();

            Button(host.Control, "btnApply").PerformClick();
            Button(host.Control, "buttonHelp").PerformClick();
            Button(host.Control, "buttonOK").PerformClick();
        });
        // New rows start with default values: EqualTo 1 for Priority and EqualTo True for Has
        // Error.
        Assert.Contains("<Type>Priority</Type><Operator>EqualTo</Operator><Value>1</Value>", xml);
        Assert.Contains("<Type>HasError</Type><Operator>EqualTo</Operator><Value>True</Value>", xml);
        Assert.DoesNotContain("BatchField", xml);
        Assert.Contains("<FilteringEnabled>false</FilteringEnabled>", xml);
        Assert.Contains("GetBatchFieldValues Region", output);
        Assert.Contains("FilterChanged", output);
        Assert.Contains("ApplyButtonClicked", output);
        Assert.Contains("HelpButtonClicked 1", output);
        Assert.Contains("OKButtonClicked", output);
    }

    [Fact]
    public void StoredProfiles_SaveSelectDelete() // 011b
    {
        var store = Path.GetTempFileName();
        // GetTempFileName creates the file, so it is deleted here and the host starts with no
        // stored profiles.
        File.Delete(store);
        var output = Run(() => new BatchFilterHost("", new[] { "Invoices" }, new string[0], store, "Admin/joe"), host =>
        {
            Add(host, "Batch Name");
            // The name dialog is queued before btnSave is clicked, because the click opens it
            // modally and blocks until it closes.
            OnDialog<SaveBatchFilterProfileForm>(dlg =>
            {
                Field<TextBox>(dlg, "txtbInputFilterProfileName").Text = "Mine";
                Button(dlg, "btnOK").PerformClick();
            });
            Button(host.Control, "btnSave").PerformClick();
            Assert.Contains("BatchName", File.ReadAllText(store));
            Assert.Equal("Mine", host.CurrentProfile);

            // Choosing the profile again reloads its criteria from the host.
            Call(host.Control, "RemoveAllCriteria");
            // Clearing the selection and raising the drop-down refills the list, so selecting
            // index 0 is a real change and loads the Mine profile.
            var profiles = Field<ComboBox>(host.Control, "cmbFilteringProfiles");
            profiles.SelectedIndex = -1;
            Call(host.Control, "cmbFilteringProfiles_DropDown", profiles, EventArgs.Empty);
            profiles.SelectedIndex = 0;
            Assert.Single(Rows(host));

            // The delete dialog is queued before btnDelete opens it. The steps delete the profile
            // and then close the dialog.
            OnDialog<DeleteBatchFilterProfileForm>(dlg =>
            {
                Button(dlg, "btnDelete").PerformClick();
                Button(dlg, "btnClose").PerformClick();
            });
            Button(host.Control, "btnDelete").PerformClick();
            Assert.DoesNotContain("Mine", File.ReadAllText(store));
            // Once the current profile is deleted, no profile is current and the Delete button is
            // disabled.
            Assert.Equal("", host.CurrentProfile);
            Assert.False(Button(host.Control, "btnDelete").Enabled);
        });
        Assert.Contains("SaveFilterProfile Mine", output);
        Assert.Contains("GetFilterProfile Mine", output);
        Assert.Contains("DeleteFilterProfile Mine", output);
    }

    [Fact]
    public void Upgrade_OldClassFiltersLoadIntoTheControl() // 011c
    {
        // Rows of the same user are merged. Joe's two classes become one row with process 1, and
        // ann's class becomes one row with process 3, in order of first appearance.
        var rows = new BatchFilterUpgrade().GetBatchFilters(new List<BatchClassFilterRow>
        {
            new BatchClassFilterRow("joe", "Invoices", 1), new BatchClassFilterRow("ann", "Orders", 3), new BatchClassFilterRow("joe", "Orders", 1)
        });
        Assert.Equal(new[] { "joe 1", "ann 3" }, rows.Select(r => r.UserID + " " + r.ProcessID));
        // An empty class list gives an empty XML string.
        Assert.Equal("", new BatchFilterUpgrade().GetBatchFilterXmlString(new string[0], true));

        Run(() => new BatchFilterHost(rows[0].FilterXmlString, new[] { "Orders" }, new string[0], null, null), host =>
        {
            Assert.False(host.Face.GetErrorLoadingCriteria());
            Assert.True(host.Face.GetFilteringEnabled());
            var classes = (CheckedListBox)Rows(host)[0].Controls["valueControl"];
            // The upgraded filter checks both classes in the list, with the host's Orders ahead of
            // Invoices.
            Assert.Equal(new object[] { "Orders", "Invoices" }, classes.CheckedItems.Cast<object>());
            // Reading the filter back gives exactly the XML that was loaded.
            Assert.Equal(rows[0].FilterXmlString, host.Face.GetFilterCriteriaXML());
        });
    }

    [Fact]
    public void Criteria_OneRowPerTypeAndOnlyAllowedOnes()
    {
        Run(() => new BatchFilterHost("", new string[0], new[] { "Region" }, null, null), host =>
        {
            // The Add menu's texts name the types, also with an accelerator in either form.
            Assert.Equal(FilterCriteriaType.BatchName, new FilterCriteria("Batch &Name").Type);
            Assert.Equal(FilterCriteriaType.ScanUser, new FilterCriteria("Scan User(&U)").Type);

            Add(host, "Queue");
            Add(host, "Queue");
            // Choosing a type that is already present does not add a second row.
            Assert.Single(Rows(host));
            Call(host.Control, "UpdateContextMenu");
            var menu = Field<ContextMenuStrip>(host.Control, "primaryCriteriaContextMenuStrip");
            // After the menu is updated, the item for a type already in use is hidden.
            Assert.False(menu.Items.Cast<ToolStripItem>().First(i => i.Text == "Queue").Available);
            // Ten criterion types are offered in all.
            Assert.Equal(10, CriteriaMgr.Instance.AvailableTypeNames.Length);

            // A criterion that is not allowed, or names a batch field that is gone, fails to load.
            Call(host.Control, "RemoveAllCriteria");
            // Gone is not among the host's batch fields, so that row fails and only the batch
            // class row loads.
            host.Face.Initialize(Xml.Replace("Region", "Gone"), true, false);
            Assert.True(host.Face.GetErrorLoadingCriteria());
            Assert.Single(Rows(host));
            Call(host.Control, "RemoveAllCriteria");
            // This single Queue criterion fails to load under these Initialize arguments, leaving
            // no rows.
            host.Face.Initialize("<FilterCriteriaList><FilterCriteria><Type>Queue</Type><Operator>EqualTo</Operator><Value>2</Value></FilterCriteria></FilterCriteriaList>", true, false);
            Assert.True(host.Face.GetErrorLoadingCriteria());
            Assert.Empty(Rows(host));
        });
    }
}
