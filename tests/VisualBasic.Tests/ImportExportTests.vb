Imports System.IO
Imports System.Windows.Forms
Imports Galtarix.AscentCapture.ImportExport
Imports Galtarix.IKdoLib
Imports Xunit

''' <summary>
''' Every test builds a fresh site through OpenSite, drives Work through some of export, Pack,
''' UnPack, PopFromSrc and Transfer, and then checks the outcome with SQL on the site's database, so
''' the assertions depend on the rows the created site starts with.
''' </summary>
Public Class ImportExportTests
    Private Shared Function NewFolder() As String
        ' A random name under the temp path gives every call its own empty folder, so exports,
        ' packages and unpack targets never share files; the folders are not removed afterwards.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>A new site with its database open.</summary>
    Private Shared Function OpenSite() As KdoDatabase
        ' The site is created before the database is opened, so the KdoDatabase points at the new
        ' site; the two-site tests close the first database before calling this again for the
        ' second site.
        TestSite.Create()
        Dim db As KdoDatabase = New KdoDatabase()
        db.Open()
        Return db
    End Function

    Private Shared Sub Execute(ByVal db As KdoDatabase, ByVal sql As String, ParamArray values() As Object)
        Dim cmd As KdoCommand = db.GetNewCommand(sql, CommandType.kdoCmdSQLText)
        For i As Integer = 0 To values.Length - 1
            cmd.AddParameter("p" & i, values(i), 0)
        Next
        cmd.Execute(False)
    End Sub

    Private Shared Function Scalar(ByVal db As KdoDatabase, ByVal sql As String) As String
        Dim rs As KdoRecordset = db.OpenRecordset(sql)
        ' Only the first column of the first row is read, as a string, so counts compare as "2"
        ' and not 2; no row gives Nothing, which then fails an equality assert rather than
        ' throwing here.
        Return If(rs.EOF, Nothing, rs.FieldValueString(0))
    End Function

    ''' <summary>Exports the batch classes of the site into a new folder (its AdminDB holds admin.xml) and returns it.</summary>
    Private Shared Function Export(ByVal db As KdoDatabase, ParamArray names() As String) As Work
        ' Only the batch class flag is set, and CreateDestinationDirectory runs before Transfer;
        ' the Work is returned so callers can read DestinationDirectory or set other flags and
        ' Transfer again into the same folder.
        Dim work As New Work()
        work.SetDatabase(db)
        work.SourceDirectory = work.ServerPath
        work.DestinationDirectory = NewFolder()
        work.CreateDestinationDirectory()
        work.ImportExportBatchClassData = True
        For Each name As String In names
            work.Add(name)
        Next
        work.Transfer()
        Return work
    End Function

    ' 024a-d: a package made on one site lists and imports its batch class (release setups, links, document
    ' class, script folder, default-group right and the rights it had), user and site profiles on another, where 008
    ' substitutes its paths; a site profile without batch classes is a warning.
    <Fact>
    Public Sub ExportThenImportRoundTripsABatchClassBetweenTwoSites()
        Dim siteA As KdoDatabase = OpenSite()
        ' The script folder on site A is named by the class ID as eight hex digits, and Invoices
        ' has ID 1 on a new site, so the script sits under 00000001.
        Dim scripts As String = Path.Combine(Galtarix.RENLETEC.Configuration.AscentInfo.ServerPath, "AdminDB", "Scripts")
        Directory.CreateDirectory(Path.Combine(scripts, "00000001"))
        File.WriteAllText(Path.Combine(scripts, "00000001", "Invoices.vb"), "' script")
        ' This right on Invoices is one of the two that the last assertion expects on site B,
        ' where they are checked by the names of the profiles that hold them.
        Execute(siteA, "INSERT INTO ProfileRight (ProfilePrimaryKey, TableType, RightID) VALUES (3, 3, 'Invoices')")
        ' The user and the site profile exist only so that the profile transfers further down have
        ' something to carry.
        Execute(siteA, "INSERT INTO Profile (IsGroup, UserID, Name) VALUES (0, 'jane', 'Jane Doe')")
        Execute(siteA, "INSERT INTO RSProfile (Name) VALUES ('Branch1')")
        ' The cab goes into a folder of its own, apart from the export folder that is packed.
        Dim cab As String = Path.Combine(NewFolder(), "p.cab")
        Dim exported As Work = Export(siteA, "Invoices")
        ' Class data off and profile data on, so this second Transfer adds the user and site
        ' profiles to the destination that Export already filled, before Pack writes the cab.
        exported.ImportExportBatchClassData = False
        exported.ImportExportUserProfile = True
        exported.ImportExportKCNSProfile = True
        exported.Transfer()
        exported.Pack(cab)
        ' Site A must be closed before OpenSite builds site B.
        siteA.Close()

        Dim siteB As KdoDatabase = OpenSite()
        ' With Invoices gone and no TransferMode set, the import adds the class as a new row, so
        ' its BatchDefID is whatever site B assigns, which is why the checks below look it up by
        ' name.
        Execute(siteB, "DELETE FROM BatchDef WHERE Name = 'Invoices'")
        Dim work As New Work()
        work.SetDatabase(siteB)
        work.SourceDirectory = NewFolder()
        work.UnPack(cab)
        ' If maps Nothing to "", so either value passes; for a package made by this code
        ' SourceFile names no file, unlike the admin.mdb package in the old-database test.
        Assert.Equal("", If(work.SourceFile, ""))
        ' PopFromSrc fills the item list from the unpacked folder; exactly one class, Invoices, is
        ' offered.
        work.PopFromSrc()
        Assert.Equal(1, work.Count)
        Assert.Equal("Invoices", work.Item(0))
        work.ImportExportBatchClassData = True
        work.ImportBatchClassAssignmentData = True
        work.ImportExportUserProfile = True
        work.ImportExportKCNSProfile = True
        Dim messages As New List(Of String)
        ' Message passes its text ByRef; every message is kept so that the profile warning can be
        ' found after Transfer.
        AddHandler work.Message, Sub(ByRef msg As String) messages.Add(msg)
        work.Transfer()
        Assert.Equal({"Jane Doe"}, work.TranferredUserProfileNames)
        Assert.Contains(messages, Function(m) m.StartsWith("Warning") AndAlso m.EndsWith("Checking profiles"))
        Assert.Equal({"Invoices"}, work.TranferredBatchClassNames)
        Dim id As String = Scalar(siteB, "SELECT BatchDefID FROM BatchDef WHERE Name = 'Invoices'")
        Assert.Equal("\\NEWSRV\Images\Invoices", Scalar(siteB, "SELECT ImageDir FROM BatchDef WHERE BatchDefID = " & id))
        ' group_concat over a subquery sorted by name gives one comma-joined string that does not
        ' depend on the order in which rows were inserted.
        Assert.Equal("Database Export,Text Export", Scalar(siteB, "SELECT group_concat(Name) FROM (SELECT Name FROM ReleaseSetup WHERE BatchDefID = " & id & " ORDER BY Name)"))
        Assert.Equal("2", Scalar(siteB, "SELECT COUNT(*) FROM ReleaseLink l JOIN ReleaseSetup s ON s.RelSetupID = l.RelSetupID WHERE s.BatchDefID = " & id))
        Assert.Equal("Invoice", Scalar(siteB, "SELECT d.Name FROM BatchDef_DocDef b JOIN DocumentDef d ON d.DocDefID = b.DocDefID WHERE b.BatchDefID = " & id))
        ' The script moves to the folder of the new ID: X8 formats it as eight uppercase hex
        ' digits, so ID 26 becomes 0000001A.
        Assert.True(File.Exists(Path.Combine(Galtarix.RENLETEC.Configuration.AscentInfo.ServerPath, "AdminDB", "Scripts", CInt(id).ToString("X8"), "Invoices.vb")))
        Assert.Equal("Branch1", Scalar(siteB, "SELECT group_concat(Name) FROM RSProfile"))
        ' Table type 3 rows naming Invoices are joined to their profiles and sorted, so both
        ' rights must arrive, attached to the profiles named Everyone and None.
        Assert.Equal("Everyone,None", Scalar(siteB, "SELECT group_concat(Name) FROM (SELECT p.Name FROM ProfileRight r JOIN Profile p ON p.ProfilePrimaryKey = r.ProfilePrimaryKey WHERE r.TableType = 3 AND r.RightID = 'Invoices' ORDER BY p.Name)"))
    End Sub

    ' 024d: a class the site holds is kept, added under a new name, or replaced keeping its ID.
    <Fact>
    Public Sub ImportFollowsTheTransferMode()
        Dim db As KdoDatabase = OpenSite()
        ' Only the package path is kept; the same exported folder of Letters is imported three
        ' times below.
        Dim package As String = Export(db, "Letters").DestinationDirectory
        ' Changing ImageDir after the export lets the UpdateIfExist step show that the package's
        ' value overwrote the site's.
        Execute(db, "UPDATE BatchDef SET ImageDir = 'changed' WHERE Name = 'Letters'")
        Dim messages As New List(Of String)
        ' Each call builds a new Work whose handler appends to the shared messages list, so
        ' warnings from every call accumulate; the lambda sets TransferType before PopFromSrc and
        ' TransferMode after it.
        Dim import = Function(mode As Work.TransferModes) As Work
                         Dim work As New Work()
                         AddHandler work.Message, Sub(ByRef msg As String) messages.Add(msg)
                         work.SetDatabase(db)
                         work.TransferType = Work.TransferDirection.ImportFromXml
                         work.SourceDirectory = package
                         work.PopFromSrc()
                         work.TransferMode = mode
                         work.ImportExportBatchClassData = True
                         work.Transfer()
                         Return work
                     End Function

        ' Letters already exists, so CreateNewIfNotExist transfers nothing and only warns, and the
        ' site still has its two classes, Invoices and Letters.
        Assert.Empty(import(Work.TransferModes.CreateNewIfNotExist).TranferredBatchClassNames)
        Assert.Contains(messages, Function(m) m.StartsWith("Warning") AndAlso m.Contains("Letters"))
        Assert.Equal("2", Scalar(db, "SELECT COUNT(*) FROM BatchDef"))

        ' DuplicateIfExist adds the class under a new name with the next ID: "Letters (2)" with
        ' BatchDefID 3.
        Dim duplicated As Work = import(Work.TransferModes.DuplicateIfExist)
        Assert.Equal({"Letters (2)"}, duplicated.TranferredBatchClassNames)
        ' GetNewBatchDefIDFromOldName maps the package's class name to the ID it got on this site.
        Assert.Equal(3, duplicated.GetNewBatchDefIDFromOldName("Letters"))

        ' UpdateIfExist rewrites Letters, ID 2, in place: ImageDir returns to the package's value,
        ' it keeps one release setup, and the class count stays at 3.
        import(Work.TransferModes.UpdateIfExist)
        Assert.Equal("C:\Images\Letters", Scalar(db, "SELECT ImageDir FROM BatchDef WHERE BatchDefID = 2"))
        Assert.Equal("1", Scalar(db, "SELECT COUNT(*) FROM ReleaseSetup WHERE BatchDefID = 2"))
        Assert.Equal("3", Scalar(db, "SELECT COUNT(*) FROM BatchDef"))
    End Sub

    ' 024a, d: a new document class arrives with its index fields, a stored SharePoint field with its stored strings.
    <Fact>
    Public Sub ImportBringsIndexFieldsAndStoredFieldStrings()
        Dim siteA As KdoDatabase = OpenSite()
        ' Document class 20 is added to Letters (BatchDefID 2), with index field 2001 on the
        ' document class and batch field 2002, which carries a stored string.
        Execute(siteA, "INSERT INTO DocumentDef (DocDefID, Name) VALUES (20, 'Order Form')")
        Execute(siteA, "INSERT INTO BatchDef_DocDef (BatchDefID, DocDefID) VALUES (2, 20)")
        Execute(siteA, "INSERT INTO FieldDef (FieldDefID, Name) VALUES (2001, 'OrderNo'), (2002, 'SPTitle')")
        Execute(siteA, "INSERT INTO IndexField (FieldDefID, DocDefID) VALUES (2001, 20)")
        Execute(siteA, "INSERT INTO UserFldDef (FieldDefID, BatchDefID) VALUES (2002, 2)")
        ' The XML value is passed as @p0 instead of being spliced into the SQL, so its quotes need
        ' no escaping.
        Execute(siteA, "INSERT INTO FieldDefCustomStringStorage VALUES (2002, 'Galtarix.ExternalField.Data', @p0)", "<Field List=""Docs"" />")
        Dim package As String = Export(siteA, "Letters").DestinationDirectory
        siteA.Close()

        Dim siteB As KdoDatabase = OpenSite()
        Dim work As New Work()
        work.SetDatabase(siteB)
        work.TransferType = Work.TransferDirection.ImportFromXml
        work.SourceDirectory = package
        work.PopFromSrc()
        ' Site B already holds Letters, and CreateNewIfNotExist skips a class that exists, so
        ' DuplicateIfExist is what lets the class and its new document class arrive.
        work.TransferMode = Work.TransferModes.DuplicateIfExist
        work.ImportExportBatchClassData = True
        work.Transfer()
        ' Both checks join on names, so they hold whatever IDs site B gave the document class and
        ' fields.
        Assert.Equal("OrderNo", Scalar(siteB, "SELECT f.Name FROM IndexField i JOIN FieldDef f ON f.FieldDefID = i.FieldDefID JOIN DocumentDef d ON d.DocDefID = i.DocDefID WHERE d.Name = 'Order Form'"))
        Assert.Equal("<Field List=""Docs"" />", Scalar(siteB, "SELECT s.Value FROM FieldDefCustomStringStorage s JOIN FieldDef f ON f.FieldDefID = s.FieldDefID WHERE f.Name = 'SPTitle' AND s.Name = 'Galtarix.ExternalField.Data'"))
    End Sub

    ' 024e: a package holding an old admin.mdb offers its classes above release 2 and imports them.
    <Fact>
    Public Sub OldAdminDatabaseOffersAndImportsItsNewerClasses()
        Dim db As KdoDatabase = OpenSite()
        Dim folder As String = NewFolder()
        Dim old As New KdoDatabaseClass()
        ' The old admin database is opened at a path in the new folder and is then edited through
        ' the same Execute helper.
        old.OpenOldAdmin(Path.Combine(folder, "admin.mdb"), 0)
        ' With Letters lowered to release 2, only the classes above release 2 should be offered,
        ' which leaves the renamed Invoices alone.
        Execute(old, "UPDATE BatchDef SET RelVersion = 2 WHERE Name = 'Letters'")
        ' The rename keeps the imported class from meeting the site's own Invoices.
        Execute(old, "UPDATE BatchDef SET Name = 'Old Invoices' WHERE Name = 'Invoices'")
        old.Close()
        Dim cab As String = Path.Combine(NewFolder(), "old.cab")
        Dim compress As New CabLib.Compress()
        ' The folder that holds admin.mdb is compressed into a cab, which stands as an old package
        ' for UnPack.
        compress.CompressFolder(folder, cab, "*.*", True, True, 0)

        Dim work As New Work()
        work.SetDatabase(db)
        work.SourceDirectory = NewFolder()
        work.DestinationDirectory = work.ServerPath
        work.UnPack(cab)
        ' Here SourceFile names the unpacked admin.mdb, unlike the packages that Export builds.
        Assert.EndsWith("admin.mdb", work.SourceFile)
        work.PopFromSrc()
        Assert.Equal(1, work.Count)
        Assert.Equal("Old Invoices", work.Item(0))
        work.ImportExportBatchClassData = True
        work.Transfer()
        ' The class arrives with two release setups, counted through its name.
        Assert.Equal("2", Scalar(db, "SELECT COUNT(*) FROM ReleaseSetup s JOIN BatchDef b ON b.BatchDefID = s.BatchDefID WHERE b.Name = 'Old Invoices'"))
    End Sub

    ' 024f: the class a batch was published from goes to a read-only XML file.
    <Fact>
    Public Sub ExportsThePublishedClassOfABatch()
        Dim db As KdoDatabase = OpenSite()
        ' Published class 7 refers to BatchDefID 1, the Invoices class of the new site.
        Execute(db, "INSERT INTO PublishedBatchDef (PubBatchDefID, BatchDefID, Name) VALUES (7, 1, 'Invoices')")
        Dim work As New Work()
        work.SetDatabase(db)
        work.SourceDirectory = work.ServerPath
        ' The pub subfolder is not created here, so the file read below shows that
        ' XmlExportBatchClass wrote into it anyway.
        work.DestinationDirectory = Path.Combine(NewFolder(), "pub")
        work.DestFile = Path.Combine(work.DestinationDirectory, "7.xml")
        ' The second argument is the PubBatchDefID inserted above.
        work.XmlExportBatchClass(12, 7)
        Dim xml As String = File.ReadAllText(work.DestFile)
        Assert.Contains("<BatchDef BatchDefID=""1"" Name=""Invoices""", xml)
        Assert.Contains("<ReleaseSetup RelSetupID=""2""", xml)
        ' ReadOnly is one bit of the attribute flags, so masking it and comparing with zero checks
        ' that bit alone.
        Assert.True((File.GetAttributes(work.DestFile) And FileAttributes.ReadOnly) <> 0)
    End Sub

    ' 024g: the progress window shows the messages; a cancel stops the transfer (error 122, not shown) before any class is written.
    <Fact>
    Public Sub ProgressWindowCancelStopsTheTransfer()
        Dim db As KdoDatabase = OpenSite()
        ' The package holds Letters, and deleting Letters means that a completed import would add
        ' it back.
        Dim package As String = Export(db, "Letters").DestinationDirectory
        Execute(db, "DELETE FROM BatchDef WHERE Name = 'Letters'")
        Dim work As New Work()
        work.SetDatabase(db)
        work.TransferType = Work.TransferDirection.ImportFromXml
        work.SourceDirectory = package
        work.PopFromSrc()
        work.ImportExportBatchClassData = True
        ' DoCancel is set when the first message starting with "Batch Class" arrives, which is
        ' before any class is written.
        AddHandler work.Message, Sub(ByRef msg As String) If msg.StartsWith("Batch Class") Then work.DoCancel = True
        Dim dialog As New frmMain(work)
        Dim shown As String = Nothing
        ' Every 300 ms the timer checks for the visible dialog whose button reads "&Ok"; it then
        ' stops, keeps the message text and clicks the button, so shown holds what the window
        ' displayed at the end.
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   If dialog.Visible AndAlso dialog.btnCancel.Text = "&Ok" Then
                                       timer.Stop()
                                       shown = dialog.txtMsg.Text
                                       dialog.btnCancel.PerformClick()
                                   End If
                               End Sub
        timer.Start()
        dialog.Transfer(Nothing)
        ' ErrNum is read from the dialog after Transfer returns; 122 is the cancel error.
        Assert.Equal(122, dialog.ErrNum)
        Assert.Contains("Transfer started", shown)
        Assert.DoesNotContain("Completed", shown)
        ' Only Invoices remains, which shows that Letters was not written back.
        Assert.Equal("Invoices", Scalar(db, "SELECT group_concat(Name) FROM BatchDef"))
    End Sub
End Class
