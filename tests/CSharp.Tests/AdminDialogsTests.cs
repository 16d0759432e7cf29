/*
 * Drives the credential management dialog against the test site's database. The tests read the
 * grid rows it lists and edit and apply credentials through its buttons. They then check the
 * stored values by decoding them the way the dialog does. User steps run inside ShowDialog's modal
 * loop, from a timer set up by WhenShown once the form is visible. RowsAfterwards opens a fresh
 * dialog to show what was saved, and Stored undoes the encodings applied to a release setup's user
 * name and password.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Galtarix.AbsDB;
using Galtarix.ACConfiguration;
using Galtarix.AdminDialogs;
using Galtarix.IKdoLib;
using Galtarix.TAPCommon.TAPEncryption;
using Xunit;

// The site's database: batch class 1 (Invoices) with setups 1 "Text Export" (scan/secret1) and 2
// "Database Export" (dbuser/dbpass, encrypted by its connector); batch class 2 (Letters) with setup 3
// "Text Export" (scan/secret1, encrypted with its Object_ID).
public class AdminDialogsTests
{
    /// <summary>
    /// The same key string is passed to ACUtil both when history rows are written and when setup
    /// values are read back.
    /// </summary>
    const string Init = "SECRET_INIT_PLACEHOLDER";
    /// <summary>
    /// This key is passed to Crypto.DecryptString for the values of setup 3.
    /// </summary>
    const string ObjectId = "{3F2A9C41-7B6D-4E8A-9C1F-2D5E6A7B8C90}";

    /// <summary>
    /// Turns the dialog's grid into "connector|user" strings taken from its first two columns.
    /// </summary>
    static string[] Rows(Form form) =>
        ((DataGridView)form.Controls.Find("dataGridViewReleaseSetup", true)[0]).Rows.Cast<DataGridViewRow>()
            .Select(r => r.Cells[0].Value + "|" + r.Cells[1].Value).ToArray();

    /// <summary>
    /// Initializes a new dialog over batch classes 1 and 2 without showing it, so the rows come
    /// only from what was saved.
    /// </summary>
    static string[] RowsAfterwards()
    {
        using (var form = new CredentialManagementForm())
        {
            form.InitDialog(new AbsAdminSessionClass(), new[] { 1, 2 }, 2, false);
            return Rows(form);
        }
    }

    /// <summary>A stored user name or password of a release setup, decoded as the dialog does.</summary>
    static string Stored(IKdoDatabase db, string column, int relSetupId, string objectId = null)
    {
        // First undoes the ACUtil encoding of the column. When an objectId is given, the result is
        // then also decrypted with Crypto.
        var text = new ACConfigUtil().ACUtil(0, Init, AdminDataSubstitutionTests.Value(db, "SELECT " + column + " FROM ReleaseSetup WHERE RelSetupID = @id", relSetupId));
        return objectId == null ? text : new Crypto().DecryptString(text, objectId);
    }

    // 009a: one row per user name and connector type; an edited row is re-encrypted for each of its
    // setups (plain, by Object_ID) and the history of every listed setup is written.
    [Fact]
    public void DialogListsUsersAndApplyStoresEditedCredentials()
    {
        TestSite.Create();
        string[] rows = null;
        DialogResult result;
        using (var form = new CredentialManagementForm())
        {
            // InitDialog has to succeed before ShowDialog. The steps queued next run from inside
            // the dialog's modal loop.
            Assert.True(form.InitDialog(new AbsAdminSessionClass(), new[] { 1, 2 }, 2, false));
            AdminDataSubstitutionTests.WhenShown<CredentialManagementForm>(f =>
            {
                rows = Rows(f);
                var row = ((DataGridView)f.Controls.Find("dataGridViewReleaseSetup", true)[0]).Rows[0];
                // Rows[0] is the Text Export row for user scan, which covers both setup 1 and
                // setup 3.
                row.Cells[1].Value = "scanner";
                // The password and its confirmation get the same value, so Apply accepts the row.
                row.Cells[2].Value = row.Cells[3].Value = "newpw";
                ((Button)f.Controls.Find("btnApply", true)[0]).PerformClick();
            });
            // ShowDialog blocks until the steps click Apply, which closes the dialog with OK.
            result = form.ShowDialog();
        }

        Assert.Equal(DialogResult.OK, result);
        // Setups 1 and 3 share one row because both are Text Export for user scan.
        Assert.Equal(new[] { "Text Export|scan", "Database Export|dbuser" }, rows);
        Assert.Equal(new[] { "Text Export|scanner", "Database Export|dbuser" }, RowsAfterwards());
        var db = AdminDataSubstitutionTests.OpenSiteDatabase();
        Assert.Equal("scanner/newpw", Stored(db, "UserName", 1) + "/" + Stored(db, "Password", 1));
        // Setup 3 shares the edited row, so it gets the same credentials, encrypted with its
        // Object_ID.
        Assert.Equal("scanner/newpw", Stored(db, "UserName", 3, ObjectId) + "/" + Stored(db, "Password", 3, ObjectId));
        // History is written for every listed setup, including the unedited Database Export one.
        // That gives two Invoices entries (setups 1 and 2) and one Letters entry (setup 3).
        Assert.Equal("Invoices,Invoices,Letters", AdminDataSubstitutionTests.Value(db,
            "SELECT group_concat(BatchClass) FROM (SELECT BatchClass FROM ExportCredentials ORDER BY BatchClass)"));
        db.Close();
    }

    // A password that differs from its confirmation is refused with a message; nothing is stored.
    [Fact]
    public void ApplyRefusesUnconfirmedPassword()
    {
        TestSite.Create();
        var messages = new List<string>();
        // Closes each stock message box as it appears and records its text through a private
        // field. Without this, the box would block the dialog's modal loop.
        var answer = new Timer { Interval = 50 };
        answer.Tick += (s, e) =>
        {
            foreach (var box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
            {
                messages.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(box));
                box.Close();
            }
        };
        answer.Start();
        using (var form = new CredentialManagementForm())
        {
            form.InitDialog(new AbsAdminSessionClass(), new[] { 1 }, 1, false);
            AdminDataSubstitutionTests.WhenShown<CredentialManagementForm>(f =>
            {
                var row = ((DataGridView)f.Controls.Find("dataGridViewReleaseSetup", true)[0]).Rows[0];
                row.Cells[1].Value = "scanner";
                // Only the password is typed, so it differs from its confirmation.
                row.Cells[2].Value = "newpw";
                ((Button)f.Controls.Find("btnApply", true)[0]).PerformClick();
                ((Button)f.Controls.Find("btnCancel", true)[0]).PerformClick();
            });
            // Cancel closes the dialog after Apply was refused.
            Assert.Equal(DialogResult.Cancel, form.ShowDialog());
        }
        answer.Dispose();
        Assert.Equal(new[] { "The password and its confirmation do not match." }, messages);
        // Nothing was stored, so a fresh dialog still shows the original users.
        Assert.Equal(new[] { "Text Export|scan", "Database Export|dbuser" }, RowsAfterwards());
    }

    // 009b: after two batch classes were renamed, the credentials stored under their old names go to
    // the matching setups of both classes, each encrypted as its connector decrypts it.
    [Fact]
    public void DoExportCredentialsCarriesHistoryOfEveryBatchClass()
    {
        TestSite.Create();
        var util = new ACConfigUtil();
        var db = AdminDataSubstitutionTests.OpenSiteDatabase();
        // Seeds history rows encoded the way the dialog stores them. Each row is keyed by
        // connector type and by the batch class name from before the rename.
        foreach (var h in new[] { "Text Export|hist|Invoices", "Database Export|histdb|Invoices", "Text Export|hist|Letters" })
        {
            var p = h.Split('|');
            var rs = db.OpenTableForInsert("ExportCredentials");
            rs.AddNew();
            rs.set_FieldValue("ConnectorType", p[0]);
            rs.set_FieldValue("ConnectorName", p[0]);
            rs.set_FieldValue("UserName", util.ACUtil(1, Init, p[1]));
            rs.set_FieldValue("Password", util.ACUtil(1, Init, p[1] + "pw"));
            rs.set_FieldValue("BatchClass", p[2]);
            rs.Update();
        }
        foreach (var id in new[] { 1, 2 })
        {
            // Appending " 2" to both class names means the current names no longer match the
            // history. Only the old names passed below link the history to these classes.
            KdoCommand rename = db.GetNewCommand("UPDATE BatchDef SET Name = Name || ' 2' WHERE BatchDefID = @id", CommandType.kdoCmdSQLText);
            rename.AddParameter("id", id, 0);
            rename.Execute(false);
        }

        // The old class names are passed in the same order as the class IDs 1 and 2.
        using (var form = new CredentialManagementForm())
            form.DoExportCredentials(new AbsAdminSessionClass(), new[] { 1, 2 }, new[] { "Invoices", "Letters" }, 2);

        Assert.Equal(new[] { "Text Export|hist", "Database Export|histdb" }, RowsAfterwards());
        Assert.Equal("hist/histpw", Stored(db, "UserName", 1) + "/" + Stored(db, "Password", 1));
        Assert.Equal("hist/histpw", Stored(db, "UserName", 3, ObjectId) + "/" + Stored(db, "Password", 3, ObjectId));
        // After the ACUtil layer is removed, setup 2's user name is decoded by its connector's own
        // Decrypt.
        Assert.Equal("histdb", new Galtarix.ReleaseLib.ReleaseSetupControllerClass().Decrypt(Stored(db, "UserName", 2), "Galtarix.DBRelease.Setup"));
        db.Close();
    }
}
