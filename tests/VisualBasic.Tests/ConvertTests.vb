Imports System.IO
Imports Galtarix.IKdoLib
Imports Xunit

Public Class ConvertTests
    ''' <summary>A site as the previous version left it (031_Convert/previous_site.py).</summary>
    Private Shared Function PreviousSite() As String
        ' Builds a fresh site and lets the Python script fill it. A non-zero exit fails the test
        ' here rather than later inside the conversion.
        Dim strSite As String = TestSite.Create()
        Using oProcess As Process = Process.Start(New ProcessStartInfo("python3", """" & Path.Combine(TestSite.RepoRoot, "031_Convert", "previous_site.py") & """ """ & strSite & """") With {.UseShellExecute = False})
            Assert.True(oProcess.WaitForExit(60000))
            Assert.Equal(0, oProcess.ExitCode)
        End Using
        Return strSite
    End Function

    ''' <summary>Runs bin/Convert.exe as run.sh does; returns its log.</summary>
    Private Shared Function Run(ByVal strSite As String, ByVal strArguments As String) As String
        ' Waits up to two minutes. The log is read only after exit, and an absent log comes back
        ' as an empty string, which the KTM upgrade test relies on.
        Using oProcess As Process = Process.Start(New ProcessStartInfo("/usr/bin/mono", """" & Path.Combine(TestSite.RepoRoot, "bin", "Convert.exe") & """ " & strArguments) With {.UseShellExecute = False})
            Assert.True(oProcess.WaitForExit(120000))
        End Using
        Dim strLog As String = Path.Combine(strSite, "Logs", "Convert.log")
        Return If(File.Exists(strLog), File.ReadAllText(strLog), "")
    End Function

    Private Shared Function Rows(ByVal oDatabase As KdoDatabase, ByVal strSQL As String) As String
        Dim oRows As New List(Of String)
        Dim oRecordset As KdoRecordset = oDatabase.OpenRecordset(strSQL)
        While Not oRecordset.EOF
            ' Field values of a row are joined by "|" and rows by ",". Two rows (26, 0) and (27,
            ' 1) read "26|0,27|1", and an empty recordset gives "".
            oRows.Add(String.Join("|", Enumerable.Range(0, oRecordset.FieldCount).Select(Function(i) Global.System.Convert.ToString(oRecordset.FieldValue(i)))))
            oRecordset.MoveNext()
        End While
        Return String.Join(",", oRows)
    End Function

    <Fact>
    Public Sub SilentConversionTakesOverBatchesCatalogClassesAndFilters()
        Dim strSite As String = PreviousSite()
        ' /s runs the whole conversion silently, so its outcome is read only from Convert.log.
        Dim strLog As String = Run(strSite, "/s")
        Assert.Contains("The batch March invoices of batch class Invoices was converted.", strLog)
        Assert.Contains("The batch April invoices of batch class Invoices was converted.", strLog)
        Assert.Contains("Warning: The page licensing of the batch could not be updated.", strLog)
        ' The summary totals the warnings and errors of the whole run.
        Assert.Contains("Conversion completed: successful with 2 warning(s) and 0 error(s).", strLog)
        Assert.True(File.Exists(Path.Combine(strSite, "Capture9", "BatchDB", "0000001A.MDB")))
        Assert.Contains("ExternalBatchID=""27""", File.ReadAllText(Path.Combine(strSite, "BatchDB", "Catalog", "BatchCat.xml")))
        Assert.Contains("Name=""Invoices""", File.ReadAllText(Path.Combine(strSite, "PubTypes", "00000001.pub", "00000001.xml")))

        ' Opens the converted database of batch 26 to check that its Batch row and both BatchPage
        ' rows carry BatchID 26.
        Dim oBatch As KdoDatabase = New KdoDatabaseClass()
        oBatch.OpenOldBatchMdb(KdoDatabaseClass.BatchFile(26), 0)
        Assert.Equal("26|7|March invoices", Rows(oBatch, "SELECT BatchID, PublishedBatchDefID, BatchName FROM Batch"))
        Assert.Equal("1|26,2|26", Rows(oBatch, "SELECT PageID, BatchID FROM BatchPage"))
        oBatch.Close()
        Dim oSystem As KdoDatabase = New KdoDatabaseClass()
        ' Open with no arguments opens the system database, whose schema version the full
        ' conversion leaves at 1100.
        oSystem.Open()
        Assert.Equal("1100", Rows(oSystem, "SELECT SchemaVersion FROM DatabaseVars"))
        ' Each of the two users keeps one batch filter, and anna's filter lists both batch
        ' classes.
        Assert.Equal("anna|2|default,ben|3|default", Rows(oSystem, "SELECT UserID, ProcessID, FilterID FROM BatchFilter ORDER BY UserID"))
        Assert.Contains("<Value>Invoices</Value><Value>Letters</Value>", Rows(oSystem, "SELECT BatchFilter FROM BatchFilter WHERE UserID = 'anna'"))
        Assert.Equal("26|0,27|1", Rows(oSystem, "SELECT ExternalBatchID, FilterFlags FROM BatchCatalog"))
        oSystem.Close()
    End Sub

    <Fact>
    Public Sub AClassPublishedByTheMigrationUtilityIsExported()
        Dim strSite As String = PreviousSite()
        ' Publishes Letters with the migration utility first. Its stdin is closed at once so it
        ' cannot wait for input, and its output is read before waiting for exit.
        Using oProcess As Process = Process.Start(New ProcessStartInfo("/usr/bin/mono", """" & Path.Combine(TestSite.RepoRoot, "bin", "Galtarix.MigrationUtil.exe") & """ -publish:Letters") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
            oProcess.StandardInput.Close()
            Assert.Contains("Publishing successful: Letters", oProcess.StandardOutput.ReadToEnd())
            Assert.True(oProcess.WaitForExit(60000))
        End Using
        Dim strLog As String = Run(strSite, "/s")
        ' The log names the export file of the class the utility published.
        Assert.Contains("00000002.pub/00000002.xml.", strLog)
        Assert.Contains("Conversion completed: successful", strLog)
    End Sub

    <Fact>
    Public Sub ABatchThatCannotBeOpenedFailsTheRunAndRemovesTheBatchesConvertedBeforeIt()
        Dim strSite As String = PreviousSite()
        ' Removing this batch database leaves one batch that cannot be opened, while the March
        ' batch before it still converts.
        File.Delete(Path.Combine(strSite, "BatchDB", "0000001B.MDB"))
        Dim strLog As String = Run(strSite, "/s")
        Assert.Contains("The batch March invoices of batch class Invoices was converted.", strLog)
        Assert.Contains("Error 53 - No database file", strLog)
        Assert.Contains("Conversion completed: failed with 1 warning(s) and 1 error(s).", strLog)
        ' A failed run removes the batch it had already converted, so the file of batch 26 is
        ' gone.
        Assert.False(File.Exists(KdoDatabaseClass.BatchFile(26)))
    End Sub

    <Fact>
    Public Sub KtmUpgradeOnlyUpgradesTheFilterFlagsAndWritesTheStatus()
        Dim strSite As String = PreviousSite()
        Dim strStatus As String = Path.Combine(strSite, "status.txt")
        ' With /KTMUpgrade no Convert.log is written, so Run returns an empty string. The status
        ' goes to the file named by /logfile, whose quotes are escaped for the argument parser.
        Assert.Equal("", Run(strSite, "/KTMUpgrade /logStatus /logfile:\""" & strStatus & "\"""))
        ' CR characters are stripped so the comparison holds with either line ending.
        Assert.Equal("Status = 0" & vbLf & "Message = SUCCESS" & vbLf, File.ReadAllText(strStatus).Replace(vbCr, ""))
        Dim oSystem As KdoDatabase = New KdoDatabaseClass()
        oSystem.Open()
        ' The filter flags come out as after a full conversion, but the schema version stays at
        ' 900, so only the flags changed.
        Assert.Equal("26|0,27|1", Rows(oSystem, "SELECT ExternalBatchID, FilterFlags FROM BatchCatalog"))
        Assert.Equal("900", Rows(oSystem, "SELECT SchemaVersion FROM DatabaseVars"))
        oSystem.Close()
    End Sub
    <Fact>
    Public Sub ASecondConversionWaitsWhileTheAdminLockIsHeldElsewhere()
        Dim strSite As String = PreviousSite()
        ' Opened for writing with byte 0 locked, so the admin lock counts as held by another
        ' process.
        Dim oLock As New FileStream(Path.Combine(strSite, "AdminDB", "AdminLK.sem"), FileMode.OpenOrCreate, FileAccess.Write, FileShare.Read)
        oLock.Lock(0, 1)
        Using oProcess As Process = Process.Start(New ProcessStartInfo("/usr/bin/mono", """" & Path.Combine(TestSite.RepoRoot, "bin", "Convert.exe") & """ /s") With {.UseShellExecute = False})
            Try
                ' While the lock is held, the conversion neither ends within 4 seconds nor creates
                ' its log.
                Assert.False(oProcess.WaitForExit(4000))
                Assert.False(File.Exists(Path.Combine(strSite, "Logs", "Convert.log")))
                ' Releasing the lock lets the waiting run go on to completion.
                oLock.Dispose()
                Assert.True(oProcess.WaitForExit(60000))
            Finally
                ' Kills a run still hanging after a failed assert, so it does not outlive the
                ' test.
                If Not oProcess.HasExited Then oProcess.Kill()
            End Try
        End Using
        Assert.Contains("Conversion completed: successful", File.ReadAllText(Path.Combine(strSite, "Logs", "Convert.log")))
    End Sub
End Class
