using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Galtarix.AscentCapture.AdminDataSubstitution;
using Galtarix.AscentCapture.AdminDataSubstitutionCom;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.Error;
using Galtarix.SharePoint.ConnectorInterface.Validation;
using Microsoft.Win32;
using Xunit;

// The site's database holds batch classes 1 (Invoices) and 2 (Letters); its ACConfig the rules
// \\OLDSRV\Images\Invoices -> \\NEWSRV\Images\Invoices, regex ^\\\\OLDSRV\\(.*)$ -> \\NEWSRV\$1, DSN=OldDb -> DSN=NewDb.
public class AdminDataSubstitutionTests
{
    internal static IKdoDatabase OpenSiteDatabase()
    {
        IKdoDatabase db = new KdoDatabaseClass();
        db.Open();
        return db;
    }

    internal static string Value(IKdoDatabase db, string sql, object id = null)
    {
        KdoCommand command = db.GetNewCommand(sql, CommandType.kdoCmdSQLText);
        if (id != null) command.AddParameter("id", id, 0);
        IKdoRecordset rs = command.OpenRecordset();
        return rs.EOF ? null : rs.get_FieldValueString(0);
    }

    /// <summary>Runs steps once a form of type T is shown (from the modal loop of whoever shows it).</summary>
    internal static void WhenShown<T>(Action<T> steps) where T : Form
    {
        var timer = new Timer { Interval = 100 };
        timer.Tick += (s, e) =>
        {
            var form = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible);
            if (form == null) return;
            timer.Dispose();
            steps(form);
        };
        timer.Start();
    }

    // 008a: image folder, release directories (also one built from default-storage links), connect
    // string, custom property and text-constant link are rewritten by exact and regex rules; a link
    // to a storage folder with no slot number is read too.
    [Fact]
    public void DoSubstitutionsRewritesTheBatchClassValues()
    {
        TestSite.Create();
        var db = OpenSiteDatabase();
        KdoCommand link = db.GetNewCommand("INSERT INTO ReleaseLink (RelSetupID, Source, SourceType, Destination) VALUES (2, 'Total', 0, @id)", CommandType.kdoCmdSQLText);
        link.AddParameter("id", "IMG Storage Folder", 0);
        link.Execute(false);
        var substitutions = new Galtarix.AscentCapture.AdminDataSubstitution.PathSubstitutions();
        substitutions.DoSubstitutions(db, 1);
        substitutions.DoSubstitutions(db, 2);

        Assert.Equal(@"\\NEWSRV\Images\Invoices", Value(db, "SELECT ImageDir FROM BatchDef WHERE BatchDefID = @id", 1));
        Assert.Equal(@"C:\Images\Letters", Value(db, "SELECT ImageDir FROM BatchDef WHERE BatchDefID = @id", 2));
        Assert.Equal(@"\\NEWSRV\Release", Value(db, "SELECT ReleaseDir FROM ReleaseSetup WHERE RelSetupID = @id", 1));
        Assert.Equal("DSN=NewDb", Value(db, "SELECT ConnectString FROM ReleaseSetup WHERE RelSetupID = @id", 2));
        Assert.Equal(@"\\NEWSRV\Index", Value(db, "SELECT Value FROM CustomProperty WHERE Name = @id", "Index Folder"));
        Assert.Equal(@"\\NEWSRV\Archive", Value(db, "SELECT Source FROM ReleaseLink WHERE Destination = @id", "Archive Path"));
        Assert.Equal(@"\\NEWSRV\Letters|Default Storage Folder#1#1", Value(db,
            "SELECT group_concat(Source || '|' || Destination) FROM ReleaseLink WHERE RelSetupID = @id", 3));
        db.Close();
    }

    // 008b: the review dialog lists each value with where it is used; a new value typed in becomes
    // a Replace rule of ACConfig and is applied with the configured ones.
    [Fact]
    public void ReviewDialogListsValuesAndSavesNewRules()
    {
        var site = TestSite.Create();
        string[] rows = null;
        string letters = null;
        WhenShown<DataSubstitutionForm>(form =>
        {
            var grid = (DataGridView)form.Controls.Find("dataGridViewListPaths", true)[0];
            rows = grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells[0].Value + " => " + r.Cells[1].Value).ToArray();
            WhenShown<SubstitutionDesForm>(des =>
            {
                var row = ((DataGridView)des.Controls.Find("dataGridViewDescriptions", true)[0]).Rows[0];
                letters = row.Cells[0].Value + " = " + row.Cells[1].Value;
                ((Button)des.Controls.Find("btnOK", true)[0]).PerformClick();
            });
            var connect = grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == "DSN=OldDb").Index;
            typeof(DataGridView).GetMethod("OnCellClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(grid, new object[] { new DataGridViewCellEventArgs(2, connect) });
            grid.Rows.Cast<DataGridViewRow>().Single(r => (string)r.Cells[0].Value == @"C:\Images\Letters").Cells[1].Value = @"D:\Images\Letters";
            ((Button)form.Controls.Find("btnSave", true)[0]).PerformClick();
        });
        var db = OpenSiteDatabase();
        new Galtarix.AscentCapture.AdminDataSubstitution.PathSubstitutions().DoSubstitutionsEx(db, new[] { 1, 2 }, 2, true);

        Assert.Contains(@"\\OLDSRV\Letters => \\NEWSRV\Letters", rows);
        Assert.Contains(@"C:\Images\Letters => ", rows);
        Assert.Equal("ConnectString = Type: Release Setup | Batch Class: Invoices | Document: Invoice | Connector Type: Database Export | Connector Name: Database Export", letters);
        Assert.Contains(@"<Replace Old=""C:\Images\Letters"" New=""D:\Images\Letters"" />", File.ReadAllText(Path.Combine(site, "Config", "ACConfig.xml")));
        Assert.Equal(@"D:\Images\Letters", Value(db, "SELECT ImageDir FROM BatchDef WHERE BatchDefID = @id", 2));
        Assert.Equal(@"\\NEWSRV\Images\Invoices", Value(db, "SELECT ImageDir FROM BatchDef WHERE BatchDefID = @id", 1));
        db.Close();
    }

    // 008c through 038: exact rules match in any case before regex rules; XML Connection and
    // Workgroup attributes equal to a rule's Old value are replaced, others kept.
    [Fact]
    public void ComFacePassesSubstitutionXmlSubstitutionAndHasSubstitution()
    {
        TestSite.Create();
        IPathSubstitutions substitutions = new Galtarix.AscentCapture.AdminDataSubstitutionCom.PathSubstitutions();
        Assert.True(substitutions.HasSubstitution());
        Assert.Equal(@"\\NEWSRV\Images\Invoices", substitutions.Substitution(@"\\oldsrv\images\INVOICES", "x"));
        Assert.Equal(@"\\NEWSRV\Scans", substitutions.Substitution(@"\\OLDSRV\Scans", "x"));
        Assert.Equal("x", substitutions.Substitution("unmatched", "x"));
        Assert.Equal(@"<Db Connection=""DSN=NewDb"" Workgroup=""w"" Name=""DSN=OldDb"" />",
            substitutions.XmlSubstitution(@"<Db Connection=""dsn=olddb"" Workgroup=""w"" Name=""DSN=OldDb""/>"));
    }

    // With no rules in ACConfig nothing is substituted and the database is left alone.
    [Fact]
    public void WithoutRulesNothingChanges()
    {
        var site = TestSite.Create();
        File.WriteAllText(Path.Combine(site, "Config", "ACConfig.xml"), "<ACConfig><AdminDataSubstitution><Replace Old=\"DSN=OldDb\" New=\"\"/></AdminDataSubstitution></ACConfig>");
        var substitutions = new Galtarix.AscentCapture.AdminDataSubstitution.PathSubstitutions();
        Assert.False(substitutions.HasSubstitution());
        Assert.Equal(@"<Db Connection=""DSN=OldDb"" />", substitutions.XmlSubstitution(@"<Db Connection=""DSN=OldDb""/>"));
        var db = OpenSiteDatabase();
        substitutions.DoSubstitutions(db, 1);
        Assert.Equal("DSN=OldDb", Value(db, "SELECT ConnectString FROM ReleaseSetup WHERE RelSetupID = @id", 2));
        db.Close();
    }

    // ValidatePath: a substituted folder that does not exist fails with message 100 and the whole
    // batch class is rolled back.
    [Fact]
    public void ValidatePathRefusesMissingFolderAndRollsBack()
    {
        TestSite.Create();
        var substitutions = new Galtarix.AscentCapture.AdminDataSubstitution.PathSubstitutions();
        substitutions.ValidatePath = true;
        var db = OpenSiteDatabase();
        var error = Assert.Throws<DorvolinException>(() => substitutions.DoSubstitutions(db, 1));
        Assert.Equal(100, error.Error);
        Assert.StartsWith("The substituted path is not valid: ", error.Message);
        Assert.Equal(@"\\OLDSRV\Images\Invoices", Value(db, "SELECT ImageDir FROM BatchDef WHERE BatchDefID = @id", 1));
        // The same failure when the administration module substitutes its batch classes.
        Assert.Throws<DorvolinException>(() => substitutions.DoSubstitutionsEx(db, new[] { 1 }, 1, false));
        db.Close();
    }

    // A batch class field stored by the registered field plug-in: the plug-in substitutes the values
    // it offers and the field's stored XML is updated.
    [Fact]
    public void ExternalFieldDataIsSubstitutedByThePlugIn()
    {
        TestSite.Create();
        string plugIn = typeof(UrlFieldFactory).Assembly.Location;
        using (var key = Registry.LocalMachine.CreateSubKey(@"Software\Galtarix Image Products\Validation Plugins\SharePoint"))
            key.SetValue("Assembly", plugIn);
        var db = OpenSiteDatabase();
        foreach (var row in new[] { "INSERT INTO FieldDef (FieldDefID, Name) VALUES (10, @id)|Url", "INSERT INTO UserFldDef (FieldDefID, BatchDefID) VALUES (10, @id)|1",
            @"INSERT INTO FieldDefCustomStringStorage VALUES (10, 'Galtarix.ExternalField.Data', @id)|<Field Url=""\\OLDSRV\Sites""/>",
            "INSERT INTO FieldDefCustomStringStorage VALUES (10, 'Galtarix.ExternalField.Assembly', @id)|" + plugIn })
        {
            KdoCommand command = db.GetNewCommand(row.Split('|')[0], CommandType.kdoCmdSQLText);
            command.AddParameter("id", row.Split('|')[1], 0);
            command.Execute(false);
        }
        new Galtarix.AscentCapture.AdminDataSubstitution.PathSubstitutions().DoSubstitutions(db, 1);
        Assert.Equal(@"<Field Url=""\\NEWSRV\Sites""/>", Value(db, "SELECT Value FROM FieldDefCustomStringStorage WHERE Name = @id", "Galtarix.ExternalField.Data"));
        db.Close();
    }
}

/// <summary>A field plug-in whose fields hold one URL each (the test's stand-in for the SharePoint plug-in).</summary>
public class UrlFieldFactory : IFieldFactory
{
    class UrlField : IExternalField
    {
        public string Name => "Url";
        public bool MultiValue => false;
        public short Width => 255;
        public short SqlType => 12;
        public string TargetUrl { get; set; }
        public string ToXml() => "<Field Url=\"" + TargetUrl + "\"/>";
        public bool ShowProperties() => false;
        public object SupportsDropdown => false;
        public bool AllowsFillIn => true;
    }

    public IExternalField ShowCreateDialog() => null;
    public IExternalField Create(string siteUrl, string library, string columnName) => null;
    public IExternalField FromXml(string xml) => new UrlField { TargetUrl = System.Xml.Linq.XElement.Parse(xml).Attribute("Url").Value };

    public Hashtable SubstitutableValues(ref Dictionary<int, IExternalField> fields)
    {
        var values = new Hashtable();
        foreach (var field in fields) values["Url " + field.Key] = field.Value.TargetUrl;
        return values;
    }

    public bool DoSubstitution(ref Hashtable values, ref Dictionary<int, IExternalField> fields)
    {
        foreach (var field in fields.Values)
            if (values.ContainsKey(field.TargetUrl)) field.TargetUrl = (string)values[field.TargetUrl];
        return true;
    }
}
