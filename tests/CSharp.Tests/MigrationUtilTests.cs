/*
 * Runs the MigrationUtil tool as a separate mono process against a fresh test site, then checks
 * its console output and the rows it leaves in the site database. Each test opens the site
 * database in this process, shapes its data with Sql, lets the tool work, and afterwards reads the
 * results through Scalar. The tests cover batch class export and import, publishing, assignment of
 * users and remote-site profiles, login checks, masked password entry and conflicting arguments.
 */
using System;
using System.Diagnostics;
using System.IO;
using Galtarix.IKdoLib;
using Xunit;

public class MigrationUtilTests
{
    /// <summary>Runs the tool as its own process (no input: the closing "press any key" reads end of input).</summary>
    static string Run(params string[] args)
    {
        // Arguments are joined with single spaces, so none of them may contain a space; only the
        // executable path is quoted.
        var info = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Galtarix.MigrationUtil.exe") + "\" " + string.Join(" ", args))
        {
            UseShellExecute = false,
            RedirectStandardInput = true,
            RedirectStandardOutput = true
        };
        using (Process process = Process.Start(info))
        {
            process.StandardInput.Close();
            // Reading all output before WaitForExit keeps a full pipe buffer from stalling the
            // tool.
            string output = process.StandardOutput.ReadToEnd();
            process.WaitForExit();
            return output;
        }
    }

    static KdoDatabase NewSite()
    {
        TestSite.Create();
        KdoDatabase db = new KdoDatabaseClass();
        db.Open();
        return db;
    }

    static void Sql(KdoDatabase db, string sql)
    {
        db.GetNewCommand(sql, CommandType.kdoCmdSQLText).Execute(false);
    }

    static string Scalar(KdoDatabase db, string sql)
    {
        KdoRecordset rs = db.OpenRecordset(sql);
        // Returns the first field of the first row as text, or null when the query returns no
        // rows.
        return rs.EOF ? null : rs.get_FieldValueString(0);
    }

    /// <summary>
    /// Each call gets its own new empty folder, so no cab from an earlier run can exist there; the
    /// first test relies on this to show that a failed export writes no file.
    /// </summary>
    static string NewCab()
    {
        string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(folder);
        return Path.Combine(folder, "bc.cab");
    }

    // 048a, b: an export of the named classes imports back under Rename as a copy; unknown names and modes stop it.
    [Fact]
    public void ExportThenImportRenamesTheCopy()
    {
        KdoDatabase db = NewSite();
        string cab = NewCab();
        // An unknown name in the class list stops the export before any cab is written.
        Assert.Contains("The batch class Nope is not in the system", Run("-u:admin", "-p:x", "-e", "-path:" + cab, "-class:Invoices,Nope"));
        Assert.False(File.Exists(cab));
        Assert.Contains("Export BatchClass completely", Run("-u:admin", "-p:x", "-e", "-path:" + cab, "-class:Invoices"));
        // Merge is refused as a transfer mode; Rename then imports the exported Invoices again as
        // Invoices (2), next to the site's Letters.
        Assert.Contains("Parameter -transfermode: Invalid parameter value.", Run("-u:admin", "-p:x", "-i", "-path:" + cab, "-transfermode:Merge"));
        Assert.Contains("Import batch class completely", Run("-u:admin", "-p:x", "-i", "-path:" + cab, "-transfermode:Rename"));
        Assert.Equal("Invoices,Invoices (2),Letters", Scalar(db, "SELECT group_concat(Name) FROM (SELECT Name FROM BatchDef ORDER BY Name)"));
        db.Close();
    }

    // 048c: publishing reports the checks; a class with an error is not published.
    [Fact]
    public void PublishReportsWarningsAndErrors()
    {
        KdoDatabase db = NewSite();
        // Letters is given an empty image folder and the document-class links of batch class 2 are
        // removed, and the output for Letters is expected to report both errors.
        Sql(db, "UPDATE BatchDef SET ImageDir = '' WHERE Name = 'Letters'");
        Sql(db, "DELETE FROM BatchDef_DocDef WHERE BatchDefID = 2");
        // The lower-case invoices still publishes, and afterwards the published table holds
        // Invoices, so class names are matched without regard to case.
        string output = Run("-u:admin", "-p:x", "-publish:invoices");
        Assert.Contains("Warning Message: 0", output);
        Assert.Contains("Publishing successful: invoices", output);
        output = Run("-u:admin", "-p:x", "-publish:Letters");
        Assert.Contains(" - The batch class has no document classes.", output);
        Assert.Contains(" - The batch class has no image folder.", output);
        Assert.Contains("Publishing aborted: Letters", output);
        Assert.Equal("Invoices", Scalar(db, "SELECT group_concat(Name) FROM PublishedBatchDef"));
        db.Close();
    }

    // 048d: users and remote-site profiles are assigned to the listed classes and taken off again.
    [Fact]
    public void AssignsAndUnassignsUsersAndRemoteSiteProfiles()
    {
        KdoDatabase db = NewSite();
        Sql(db, "INSERT INTO Profile (IsGroup, UserID, Name) VALUES (0, 'jane', 'jane')");
        Sql(db, "INSERT INTO RSProfile (Name) VALUES ('Branch1')");
        Assert.Contains("Assign Users to batch class completely", Run("-u:admin", "-p:x", "-a:user", "-class:Invoices,Letters", "-values:jane"));
        Assert.Contains("Assign Remote Site Profile to batch class completely", Run("-u:admin", "-p:x", "-a:RemoteProfile", "-class:Letters", "-values:Branch1"));
        // ProfileRight rows with TableType 3 name the assigned class in RightID, and jane is
        // expected on both Invoices and Letters.
        Assert.Equal("Invoices,Letters", Scalar(db, "SELECT group_concat(RightID) FROM (SELECT RightID FROM ProfileRight WHERE TableType = 3 ORDER BY RightID)"));
        Assert.Equal("1", Scalar(db, "SELECT COUNT(*) FROM BatchDef_RSProfile"));
        Assert.Contains("Unassign Users to batch class completely", Run("-u:admin", "-p:x", "-ua:user", "-class:letters", "-values:jane"));
        Assert.Equal("Invoices", Scalar(db, "SELECT group_concat(RightID) FROM ProfileRight WHERE TableType = 3"));
        Assert.Contains("Not found any of batch classes name: Unknown", Run("-u:admin", "-p:x", "-a:group", "-class:Unknown", "-values:Everyone"));
        db.Close();
    }

    // 048a, b: into a new site, -userprofile brings a group with its members; -kcns:Replace keeps a site profile's batch class links.
    [Fact]
    public void ImportKeepsGroupMembersAndTheLinksOfAReplacedSiteProfile()
    {
        // The first site exports Letters together with its user profiles and remote-site profiles:
        // the group Reviewers with its member jane, and Branch1 with the description exported.
        KdoDatabase db = NewSite();
        Sql(db, "INSERT INTO Profile (ProfilePrimaryKey, IsGroup, UserID, Name) VALUES (10, 0, 'jane', 'jane'), (11, 1, 'Reviewers', 'Reviewers')");
        Sql(db, "INSERT INTO ProfileMember (GroupKey, UserKey) VALUES (11, 10)");
        Sql(db, "INSERT INTO RSProfile (Name, Description) VALUES ('Branch1', 'exported')");
        string cab = NewCab();
        Assert.Contains("Export BatchClass completely", Run("-u:admin", "-p:x", "-e", "-path:" + cab, "-class:Letters", "-userprofile", "-kcns"));
        db.Close();

        // A second fresh site already has a Branch1 profile with ID 5 linked to batch class 1;
        // with Replace, that link to Invoices remains while the description comes from the
        // package.
        db = NewSite();
        Sql(db, "INSERT INTO RSProfile (RSProfileID, Name) VALUES (5, 'Branch1')");
        Sql(db, "INSERT INTO BatchDef_RSProfile (BatchDefID, RSProfileID) VALUES (1, 5)");
        Assert.Contains("Import batch class completely", Run("-u:admin", "-p:x", "-i", "-path:" + cab, "-userprofile", "-kcns:Replace"));
        Assert.Equal("Reviewers|jane", Scalar(db, "SELECT g.Name || '|' || u.Name FROM ProfileMember m JOIN Profile g ON g.ProfilePrimaryKey = m.GroupKey JOIN Profile u ON u.ProfilePrimaryKey = m.UserKey"));
        Assert.Equal("Invoices|Branch1|exported", Scalar(db, "SELECT b.Name || '|' || p.Name || '|' || p.Description FROM BatchDef_RSProfile r JOIN BatchDef b ON b.BatchDefID = r.BatchDefID JOIN RSProfile p ON p.RSProfileID = r.RSProfileID"));
        db.Close();
    }

    // 048e: with user profiles on, a wrong user or password is refused before any command.
    [Fact]
    public void WrongLoginIsRefusedWhenProfilesAreOn()
    {
        KdoDatabase db = NewSite();
        // Turning on EnableUserProfiles makes the tool check the login; the refused run publishes
        // nothing, while Admin with an empty password succeeds.
        Sql(db, "UPDATE ProfileSetting SET Value = '1' WHERE Name = 'EnableUserProfiles'");
        Assert.Contains("Login error: The user ID or password is not valid.", Run("-u:nosuchuser", "-p:wrongpw", "-publish:Letters"));
        Assert.Equal("0", Scalar(db, "SELECT COUNT(*) FROM PublishedBatchDef"));
        Assert.Contains("Publishing successful: Letters", Run("-u:Admin", "-p:", "-publish:Letters"));
        db.Close();
    }

    // 048e: without -p the password is asked for in the terminal and shown masked.
    [Fact]
    public void AsksForThePasswordMasked()
    {
        KdoDatabase db = NewSite();
        // script runs the tool under a pseudo-terminal so the password prompt reads from a
        // terminal; -q hides script's own messages, -e passes on the child's exit code, -c gives
        // the command, and its typescript goes to /dev/null.
        string command = "mono '" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Galtarix.MigrationUtil.exe") + "' -u:admin -publish:Letters";
        var info = new ProcessStartInfo("script", "-qec \"" + command + "\" /dev/null")
        {
            UseShellExecute = false,
            RedirectStandardInput = true,
            RedirectStandardOutput = true
        };
        var output = new System.Text.StringBuilder();
        using (Process process = Process.Start(info))
        {
            // Output is read one character at a time on its own thread, because the prompt ends
            // without a newline and a line read would block.
            var reader = new System.Threading.Thread(() => { int c; while ((c = process.StandardOutput.Read()) >= 0) lock (output) output.Append((char)c); });
            reader.Start();
            // Polls the collected output up to 200 times, 50 ms apart (about ten seconds), for the
            // given text.
            Func<string, bool> seen = text => { for (int i = 0; i < 200; i++) { lock (output) if (output.ToString().Contains(text)) return true; System.Threading.Thread.Sleep(50); } return false; };
            Assert.True(seen("Please input password:"));
            System.Threading.Thread.Sleep(500);
            process.StandardInput.Write("pw\r");
            process.StandardInput.Flush();
            Assert.True(seen("Press any key"));
            process.StandardInput.Write("x");
            process.StandardInput.Close();
            process.WaitForExit();
            reader.Join();
        }
        string text = output.ToString();
        Assert.Contains("**", text);
        Assert.DoesNotContain("pw", text);
        Assert.Contains("Publishing successful: Letters", text);
        db.Close();
    }

    // 048e: -? shows the help; two commands at once are a conflict.
    [Fact]
    public void HelpAndConflictingCommands()
    {
        TestSite.Create();
        Assert.StartsWith("Galtarix.MigrationUtil: exports, imports", Run("-?"));
        string output = Run("-e", "-publish:Invoices");
        // Export and publish given together are rejected before the tool logs in.
        Assert.StartsWith("There are conflict paramters", output);
        Assert.DoesNotContain("Logging-in", output);
    }
}
