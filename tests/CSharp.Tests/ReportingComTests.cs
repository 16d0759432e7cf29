/*
 * Tests the reporting sessions that write events to the journal, which Journal.Read returns as XML
 * checked by element order and attribute. It covers how SessionInfo follows the site's reporting
 * switch and how a runtime batch session records edits and the batch close. It also covers an
 * unattended session holding edits until close, and an admin session recording events until it is
 * closed. Info builds session info for a module run by "operator" and can force the interactive
 * flag. CreateBatch opens batch B1 of class Invoices in a runtime session.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Galtarix.Capture.ReportingCom;
using Galtarix.Capture.ReportingCom.Interfaces;
using Xunit;
using Journal = Galtarix.Reporting.Integration.Journal;

public class ReportingComTests
{
    static Galtarix.Capture.ReportingCom.SessionInfo Info(string module, bool? interactive = null)
    {
        var info = new Galtarix.Capture.ReportingCom.SessionInfo { ModuleId = module, UserId = "operator" };
        if (interactive.HasValue) info.IsInteractive = interactive.Value;
        return info;
    }

    static IBatchSession CreateBatch(RuntimeSession session, string id)
    {
        var batchInfo = new Galtarix.Capture.ReportingCom.BatchInfo { Id = id, Name = "B1", ClassName = "Invoices" };
        return session.CreateBatch(batchInfo);
    }

    [Fact] // 033a
    public void SessionInfo_FollowsTheReportingSwitch()
    {
        var site = TestSite.Create();
        var info = Info("index.exe");
        info.SiteName = "Main";
        Assert.True(info.ReportingEnabled);
        Assert.True(info.IsInteractive); // a session with a display (Xvfb) is interactive
        Assert.Equal("Main", info.SiteName);

        // Writing the site config with Reporting Enable="0" switches reporting off for session
        // info created afterwards.
        File.WriteAllText(Path.Combine(site, "Config", "ACConfig.xml"), "<ACConfig><Reporting Enable=\"0\"/></ACConfig>");
        info = Info("index.exe");
        Assert.False(info.ReportingEnabled);
        // With reporting off, no site is resolved and SiteId stays -1.
        Assert.Equal(-1, info.SiteId);
        var session = new RuntimeSession();
        session.OpenSession(info);
        CreateBatch(session, Guid.NewGuid().ToString()).GetEditSession().CreateDocument(Guid.NewGuid().ToString());
        session.CloseSession();
        // The journal stays empty even though a session opened, a batch was created, a document
        // was added and the session closed.
        Assert.Empty(Journal.Read().Elements());
    }

    [Fact] // 033b
    public void BatchSession_ReportsEditsAndCloseUnderOneIdPerObject()
    {
        TestSite.Create();
        string batchId = Guid.NewGuid().ToString(), doc = Guid.NewGuid().ToString(), page = Guid.NewGuid().ToString();
        // The journal writes each id in upper case inside braces, for example "ab12-..." becomes
        // "{AB12-...}".
        string Braced(string id) => "{" + id.ToUpperInvariant() + "}";
        var session = new RuntimeSession();
        session.OpenSession(Info("index.exe"));
        var batch = CreateBatch(session, batchId);
        var edit = batch.GetEditSession();
        // The same page and document ids are used in the scan, the delete and the close. Each
        // element must report the object under one braced id.
        edit.ScanPage(page, doc);
        var pages = new PageCollection();
        pages.AddPage(page);
        edit.DeleteDocument(doc, pages);
        var documents = new DocumentCollection();
        documents.AddDocument(doc).AddPage(page);
        batch.Close(BatchState.Completed, null, pages, documents);
        session.CloseSession();

        var journal = Journal.Read();
        // An interactive index.exe session is reported as a validation session.
        Assert.Equal("true", journal.Element("BatchCreate").Element("SessionType").Attribute("IsValidation").Value);
        Assert.Equal(Braced(batchId), journal.Element("BatchCreate").Element("BatchInfo").Attribute("Id").Value);
        Assert.Equal(Braced(page), journal.Element("ScanPage").Attribute("PageId").Value);
        Assert.Equal(Braced(page), journal.Element("DeleteDocument").Element("Page").Attribute("Id").Value);
        var close = journal.Element("BatchClose");
        Assert.Equal("Completed", close.Attribute("State").Value);
        Assert.Equal(Braced(page), close.Element("Page").Attribute("Id").Value);
        Assert.Equal(Braced(doc), close.Element("Document").Attribute("Id").Value);
        Assert.Equal(Braced(page), close.Element("Document").Element("Page").Attribute("Id").Value);
        // The Close element comes from CloseSession.
        Assert.NotNull(journal.Element("Close"));
    }

    [Fact]
    public void UnattendedBatchSession_SendsEditsOnlyAtClose()
    {
        TestSite.Create();
        var session = new RuntimeSession();
        // FP.EXE run non-interactively is reported as a recognition session, as checked below.
        session.OpenSession(Info("FP.EXE", interactive: false));
        var batch = CreateBatch(session, Guid.NewGuid().ToString());
        // Without instant transfer, edits are held back. The MovePageOut is not in the journal
        // right after the call.
        Assert.False(batch.GetEditSession().IsInstantTransfer);
        batch.GetEditSession().MovePageOut(Guid.NewGuid().ToString());
        Assert.Null(Journal.Read().Element("MovePageOut"));
        // A state of 0 is rejected with ArgumentException. The close with BatchState.Error after
        // it still succeeds.
        Assert.Throws<ArgumentException>(() => batch.Close(0, null, null, null));
        batch.Close(BatchState.Error, null, null, null);

        var journal = Journal.Read();
        Assert.Equal("true", journal.Element("BatchCreate").Element("SessionType").Attribute("IsRecognition").Value);
        // The first two journal elements are skipped. The held MovePageOut is written just before
        // BatchClose, and no Close follows because the session is never closed.
        Assert.Equal(new[] { "MovePageOut", "BatchClose" }, journal.Elements().Skip(2).Select(e => e.Name.LocalName));
    }

    [Fact] // 033c
    public void AdminSession_ReportsEventsUntilClosed()
    {
        TestSite.Create();
        var admin = new AdminSession();
        admin.Open(Info("admin.exe"));
        // Passing false records SuccessfulLogon as "False".
        admin.Logon("bob", "Bob", false);
        admin.BatchClassRename("Old", "New");
        admin.CustomModuleAdd("{7}", "Sorter", "2.0");
        admin.Close();
        // The Logoff after Close is not written; the expected sequence ends at Close.
        admin.Logoff();

        var journal = Journal.Read();
        Assert.Equal(new[] { "AdminSessionOpen", "Logon", "BatchClassRename", "CustomModuleAdd", "Close" },
                     journal.Elements().Select(e => e.Name.LocalName));
        Assert.Equal("False", journal.Element("Logon").Attribute("SuccessfulLogon").Value);
        Assert.Equal("New", journal.Element("BatchClassRename").Attribute("NewName").Value);
        Assert.Equal("Sorter", journal.Element("CustomModuleAdd").Attribute("Name").Value);
    }
}
