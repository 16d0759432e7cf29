// Stand-in for the capture modules and the administration module as hosts of part 033
// (Galtarix.Capture.ReportingCom): they create its classes by ProgId, fill in the session info and
// report what the user does; the reporting stand-in journals it under the site's Logs.
using System;
using System.Linq;
using Galtarix.Capture.ReportingCom.Interfaces;
using Microsoft.VisualBasic;
using ReportingJournal = Galtarix.Reporting.Integration.Journal;

namespace CaptureHost
{
    public static partial class Program
    {
        static T ReportingObject<T>(string name) => (T)Interaction.CreateObject("Galtarix.Capture.ReportingCom." + name);

        static ISessionInfo ReportingSessionInfo(string moduleId, string userId)
        {
            var info = ReportingObject<ISessionInfo>("SessionInfo");
            info.SiteId = 1;
            info.SiteName = "Site";
            info.Station = Environment.MachineName;
            info.ModuleId = moduleId;
            info.ModuleName = moduleId;
            info.UserId = userId;
            info.UserName = userId;
            return info;
        }

        /// <summary>Prints the journal entries written since the given count.</summary>
        static void PrintReported(int since)
        {
            Console.WriteLine("journal: " + ReportingJournal.Path);
            foreach (var e in ReportingJournal.Read().Elements().Skip(since))
                Console.WriteLine(e);
        }

        [Command("reporting-session", "[moduleId]: reporting switch and session info (033a)")]
        static int ReportingSession(string[] args)
        {
            var info = ReportingSessionInfo(args.Length > 0 ? args[0] : "index.exe", "admin");
            Console.WriteLine("ReportingEnabled=" + info.ReportingEnabled + " IsInteractive=" + info.IsInteractive);
            Console.WriteLine("SiteId=" + info.SiteId + " SiteName=" + info.SiteName + " Station=" + info.Station +
                              " ModuleId=" + info.ModuleId + " UserId=" + info.UserId);
            return 0;
        }

        [Command("reporting-batch", "[moduleId] [state] [unattended]: a batch session with edits, closed with a state (033b)")]
        static int ReportingBatch(string[] args)
        {
            var state = (BatchState)Enum.Parse(typeof(BatchState), args.Length > 1 ? args[1] : "Ready");
            var since = ReportingJournal.Read().Elements().Count();
            var info = ReportingSessionInfo(args.Length > 0 ? args[0] : "index.exe", "operator");
            if (args.Length > 2 && args[2] == "unattended") info.IsInteractive = false;
            var session = ReportingObject<IRuntimeSession>("RuntimeSession");
            session.OpenSession(info);

            var batchInfo = ReportingObject<IBatchInfo>("BatchInfo");
            batchInfo.Id = Guid.NewGuid().ToString();
            batchInfo.Name = "Batch 1";
            batchInfo.ClassName = "Invoices";
            batchInfo.Priority = 5;
            var batch = session.CreateBatch(batchInfo);
            var edit = batch.GetEditSession();
            Console.WriteLine("IsInteractive=" + edit.IsInteractive + " IsInstantTransfer=" + edit.IsInstantTransfer);

            string doc1 = Guid.NewGuid().ToString(), doc2 = Guid.NewGuid().ToString();
            string page1 = Guid.NewGuid().ToString(), page2 = Guid.NewGuid().ToString(), loose = Guid.NewGuid().ToString();
            edit.CreateDocument(doc1);
            edit.ScanPage(page1, doc1);
            edit.ScanPage(page2, doc1);
            edit.ScanPage(loose, "");
            var moved = ReportingObject<IPageCollection>("PageCollection");
            moved.AddPage(page2);
            edit.SplitDocument(doc1, doc2, moved);
            edit.MovePage(page2, doc1);
            edit.MergeDocument(doc2, doc1, moved);
            edit.RejectPage(page1, "blurred", doc1);

            var fields = ReportingObject<IBatchFieldCollection>("BatchFieldCollection");
            fields.AddBatchField("Customer", "ACME");
            var loosePages = ReportingObject<IPageCollection>("PageCollection");
            loosePages.AddPage(loose);
            var documents = ReportingObject<IDocumentCollection>("DocumentCollection");
            var document = documents.AddDocument(doc1);
            document.DocumentClassName = "Invoice";
            document.IsCompleted = true;
            document.AddField("Amount", "12.50").KeyStrokes = 5;
            document.AddPage(page1);
            document.AddPage(page2);
            batch.Close(state, fields, loosePages, documents);
            session.CloseSession();
            PrintReported(since);
            return 0;
        }

        [Command("reporting-admin", "[userId]: an admin session with logon, changes and logoff (033c)")]
        static int ReportingAdmin(string[] args)
        {
            var user = args.Length > 0 ? args[0] : "admin";
            var since = ReportingJournal.Read().Elements().Count();
            var admin = ReportingObject<IAdminSession>("AdminSession");
            admin.Open(ReportingSessionInfo("admin.exe", user));
            admin.Logon(user, user, true);
            admin.BatchClassCreate("Invoices");
            admin.BatchClassInsertDocClass("Invoices", "Invoice");
            admin.BatchClassPublish("Invoices");
            admin.UserCreate("clerk");
            admin.UserAddAssignedClass("clerk", "Invoices");
            admin.ExportConnectorAdd("{1}", "Text export", "1.0");
            admin.Logoff();
            admin.Close();
            PrintReported(since);
            return 0;
        }
    }
}
