Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports Galtarix.OcrFullText
Imports Galtarix.UnattendedModules
Imports Xunit

''' <summary>
''' The tests run the built OCR program as a separate process against a site made by
''' TestSite.Create, then check what it printed and the State of each batch in Batches.xml.
''' </summary>
Public Class OcrFullTextTests
    ''' <summary>Runs bin/Galtarix.OcrFullText.exe as run.sh does and returns what it printed; a run still going after nSeconds is ended.</summary>
    Private Shared Function Run(ByVal strArguments As String, Optional ByVal strPath As String = Nothing, Optional ByVal nSeconds As Integer = 0) As String
        ' The exe path is quoted, so a repo root with spaces still works; standard output is
        ' redirected, which requires UseShellExecute to be False.
        Dim oStart As New ProcessStartInfo("/usr/bin/mono", """" & Path.Combine(TestSite.RepoRoot, "bin", "Galtarix.OcrFullText.exe") & """ " & strArguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        ' Replacing PATH affects only the child process; the tests use it to make the OCR engine
        ' impossible to find.
        If strPath IsNot Nothing Then oStart.EnvironmentVariables("PATH") = strPath
        Using oProcess As Process = Process.Start(oStart)
            ' For runs that do not end by themselves, such as /gui polling, the process is killed
            ' after nSeconds; 0 means wait with no limit.
            If nSeconds > 0 AndAlso Not oProcess.WaitForExit(nSeconds * 1000) Then oProcess.Kill()
            ' Output is read to the end before the final wait, so a full output pipe cannot block
            ' the child while the test waits for it.
            Dim strOutput As String = oProcess.StandardOutput.ReadToEnd()
            Assert.True(oProcess.WaitForExit(120000))
            Return strOutput
        End Using
    End Function

    ''' <summary>
    ''' The State attributes of the Batch elements are joined in document order, for example
    ''' "Ready,Complete".
    ''' </summary>
    Private Shared Function States(ByVal strSite As String) As String
        Return String.Join(",", XDocument.Load(Path.Combine(strSite, "Ascent", "Batches.xml")).Root.Elements("Batch").Select(Function(b) b.@State))
    End Function

    <Fact>
    Public Sub AGivenBatchThenTheWaitingOnesGetTheirFullText()
        Dim strSite As String = TestSite.Create()
        ' /batch:2 processes only that batch, so only the second entry of Batches.xml changes to
        ' Complete.
        Dim strOutput As String = Run("/batch:2")
        Assert.Contains("Batch opened, name ""Notes 0513"", class ""Letters""", strOutput)
        Assert.Matches("Document converted \( (9\d|100)% confidence  \)", strOutput)
        Assert.Equal("Ready,Complete", States(strSite))

        ' With no arguments the waiting batch is processed, and the batch already Complete is not
        ' opened again.
        strOutput = Run("")
        Assert.Contains("Document opened #2, class ""Invoices"", form type ""Invoice""", strOutput)
        Assert.DoesNotContain("Notes 0513", strOutput)
        Assert.Contains("Invoice number 4711", File.ReadAllText(Path.Combine(strSite, "Ascent", "Images", "1", "00000003.txt")))
        Assert.Equal("Complete,Complete", States(strSite))

        ' Batch 2 is now Complete, so naming it again gives an error instead of a run.
        Assert.Contains("Error: Batch 2 does not wait for OCR full text.", Run("/batch:2"))
    End Sub

    <Fact>
    Public Sub AFinalErrorIsShownAndStopsTheRunWithTheBatchBackInItsQueue()
        Dim strSite As String = TestSite.Create()
        ' PATH "/nonexistent" hides the engine; the error ends the run before any batch finishes,
        ' and both batches stay Ready.
        Dim strOutput As String = Run("", "/nonexistent")
        Assert.Contains("The OCR engine tesseract could not start", strOutput)
        Assert.DoesNotContain("Notes 0513", strOutput)
        Assert.Equal("Ready,Ready", States(strSite))

        ' With /gui the final error stops polling too: the batch is not opened again.
        strOutput = Run("/gui /poll:1", "/nonexistent", 8)
        Assert.Contains("The OCR engine tesseract could not start", strOutput)
        ' Only one "Batch opened" within the 8 seconds before the kill shows that polling did not
        ' reopen the batch.
        Assert.Equal(1, Regex.Matches(strOutput, "Batch opened").Count)
    End Sub

    <Fact>
    Public Sub CancelSuspendsTheBatchAfterTheCountsOfItsFirstPage()
        Dim strSite As String = TestSite.Create()
        ' ApplicationState.Instance is the shared state object whose PropertyChanged events report
        ' progress while ProcessBatches runs.
        Dim oForm As New frmAscent()
        Dim oState As ApplicationState = ApplicationState.Instance
        Dim strCounts As String = Nothing
        Dim oHandler As PropertyChangedEventHandler =
            Sub(sender, e)
                ' The counts are taken once, the first time PageCount becomes 1; the Nothing check
                ' keeps later events from overwriting them or cancelling again.
                If e.PropertyName = "PageCount" AndAlso oState.PageCount = 1 AndAlso strCounts Is Nothing Then
                    strCounts = String.Join(",", oState.DocumentCount, oState.DocumentTotal, oState.PageTotal, oState.FormType)
                    oForm.RequestCancel()
                End If
            End Sub
        ' The handler is removed in Finally, because Instance outlives this form and the handler
        ' would otherwise stay attached even if processing throws.
        AddHandler oState.PropertyChanged, oHandler
        Try
            oForm.Connect()
            oForm.ProcessBatches()
        Finally
            RemoveHandler oState.PropertyChanged, oHandler
            oForm.Close()
            oForm.Dispose()
        End Try
        ' At the first page: document 1 of 2, 3 pages in all, form type Letter.
        Assert.Equal("1,2,3,Letter", strCounts)
        Assert.True(File.Exists(Path.Combine(strSite, "Ascent", "Images", "1", "00000001.txt")))
        Assert.Equal("Ready,Ready", States(strSite))
        ' The first page's text file is written, yet both batches are back to Ready and PageTotal
        ' is reset to 0.
        Assert.Equal(0, oState.PageTotal)
    End Sub
End Class
