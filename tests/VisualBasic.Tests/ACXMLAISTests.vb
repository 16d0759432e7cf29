Imports System.IO
Imports System.Xml
Imports ACXMLAIS
Imports Galtarix.Capture.CaptureModule.InteropServices
Imports Xunit

Public Class ACXMLAISTests
    Private ReadOnly m_strRoot As String = Path.Combine(Path.GetTempPath(), "acxmlai-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(m_strRoot, "Poll", "img"))
        For Each strImage As String In {"a.tif", "b.tif", "c.tif"}
            File.WriteAllText(Path.Combine(m_strRoot, "Poll", "img", strImage), "image")
        Next
        CaptureSite.Batches.Clear()
        CaptureSite.BatchClasses.Clear()
        ' The only batch class the descriptions can use: Invoices, with batch field Vendor and
        ' form type Invoice carrying index field Number. Any other form type or index field makes
        ' a batch fail.
        CaptureSite.BatchClasses.Add(New BatchClass("Invoices", {"Vendor"}, New Dictionary(Of String, String()) From {{"Invoice", {"Number"}}}))
        ' The log goes under the temp root so the first test can read back what the processor
        ' wrote.
        LogTraceListener.LogFileName = Path.Combine(m_strRoot, "ACXMLAI.log")
    End Sub

    Private Function NewProcessor() As clsXMLFileProcessor
        ' Poll, Control, Success and Errors all sit under this test's own root. Of these, only
        ' Poll and its img folder are created beforehand; the processor writes to the other three.
        Return New clsXMLFileProcessor With {.PollDirectory = Path.Combine(m_strRoot, "Poll"), .ControlDirectory = Path.Combine(m_strRoot, "Control"),
            .SuccessDirectory = Path.Combine(m_strRoot, "Success"), .ErrorDirectory = Path.Combine(m_strRoot, "Errors")}
    End Function

    Private Sub Describe(ByVal strFile As String, ByVal strBatches As String, Optional ByVal strRootAttributes As String = "")
        ' Wraps the given Batch elements in an ImportSession root. strRootAttributes lets a test
        ' add a session option such as DeleteBatchOnError.
        File.WriteAllText(Path.Combine(m_strRoot, "Poll", strFile), "<ImportSession UserID=""admin"" " & strRootAttributes & "><Batches>" & strBatches & "</Batches></ImportSession>")
    End Sub

    ''' <summary>Writes a TIFF of two 1x1 pages byte by byte (libgdiplus saves no multi-page TIFF).</summary>
    Private Shared Sub WriteTwoPageTiff(ByVal strFile As String)
        ' The layout is an 8-byte header whose second value points to the first directory at
        ' offset 8. Each directory is a 2-byte entry count, 7 entries of 12 bytes and a 4-byte
        ' next-directory offset, so 2 + 84 + 4 = 90 bytes, followed by one pixel byte.
        Using oWriter As New BinaryWriter(File.Create(strFile))
            oWriter.Write(&H2A4949) : oWriter.Write(8)
            For Each nIfd As Integer In {8, 99}
                oWriter.Write(CShort(7))
                ' These are the standard TIFF tags for width and length (both 1), compression,
                ' photometric interpretation, strip offset, rows per strip and strip byte count,
                ' each stored as one 4-byte value. The strip offset nIfd + 90 is the byte right
                ' after its directory: 98 for the first and 189 for the second.
                For Each nEntry As Integer() In {({256, 1}), ({257, 1}), ({259, 1}), ({262, 0}), ({273, nIfd + 90}), ({278, 1}), ({279, 1})}
                    oWriter.Write(CShort(nEntry(0))) : oWriter.Write(CShort(4)) : oWriter.Write(1) : oWriter.Write(nEntry(1))
                Next
                ' The first directory links to the second at 99 (98 plus its pixel byte), and 0
                ' ends the chain. Each page's single pixel byte follows.
                oWriter.Write(If(nIfd = 8, 99, 0)) : oWriter.Write(CByte(0))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Reads a description back from the folder the processor moved it to, so its added attributes
    ''' can be checked.
    ''' </summary>
    Private Function Saved(ByVal strFolder As String, ByVal strFile As String) As XmlDocument
        Dim oXml As New XmlDocument
        oXml.Load(Path.Combine(m_strRoot, strFolder, strFile))
        Return oXml
    End Function

    ''' <summary>
    ''' One batch holding a document of two pages plus one loose page. RelativeImageFilePath makes
    ''' the bare ImportFileName values resolve under Poll/img.
    ''' </summary>
    Private Const DocumentAndLoosePage As String =
        "<Batch Name=""B1"" BatchClassName=""Invoices"" Priority=""3"" RelativeImageFilePath=""img"">" &
        "<BatchFields><BatchField Name=""Vendor"" Value=""ACME""/></BatchFields>" &
        "<Documents><Document FormTypeName=""Invoice""><IndexFields><IndexField Name=""Number"" Value=""42""/></IndexFields>" &
        "<Pages><Page ImportFileName=""a.tif"" OriginalFileName=""scan-a.tif""/><Page ImportFileName=""b.tif""/></Pages></Document></Documents>" &
        "<Pages><Page ImportFileName=""c.tif""/></Pages></Batch>"

    <Fact>
    Public Sub ImportsDocumentsAndLoosePagesIntoABatchAndMovesTheDescriptionToSuccess()
        ' Overwrites c.tif with the two-page image, so the loose page must become one page per
        ' frame, as checked below.
        WriteTwoPageTiff(Path.Combine(m_strRoot, "Poll", "img", "c.tif"))
        Describe("one.xml", DocumentAndLoosePage)
        Using oProcessor As clsXMLFileProcessor = NewProcessor()
            ' The first call handles one.xml and returns True. With Poll then empty, the second
            ' call returns False.
            Assert.True(oProcessor.DoProcessFiles())
            Assert.False(oProcessor.DoProcessFiles())
        End Using

        Dim oBatch As Batch = CaptureSite.Batches.Single()
        Assert.Equal({"B1", "Invoices", "Ready", "ACME"}, {oBatch.Name, oBatch.BatchClassName, oBatch.State, oBatch.BatchFields("Vendor")})
        Assert.Equal(3, oBatch.Priority)
        Assert.Equal(1, oBatch.DocumentCount)
        Dim oDocument As Document = CType(oBatch.Documents(1), Document)
        Assert.Equal("42", oDocument.IndexFields("Number"))
        Assert.Equal({"a.tif", "b.tif"}, oDocument.Pages.Cast(Of IPage).Select(Function(p) Path.GetFileName(p.ImportFileName)))
        Assert.Equal("scan-a.tif", oDocument.Pages(1).OriginalFileName)
        ' Both loose pages come from c.tif, one for each of its two TIFF pages.
        Assert.Equal({"c.tif", "c.tif"}, oBatch.LoosePages.Cast(Of IPage).Select(Function(p) Path.GetFileName(p.ImportFileName)))
        Assert.Equal("1", Saved("Success", "one.xml").SelectSingleNode("//Batch/@Processed").Value)
        Assert.Empty(Directory.GetFiles(Path.Combine(m_strRoot, "Poll")))
        Assert.Contains("2015  one.xml moved to", File.ReadAllText(LogTraceListener.LogFileName))
    End Sub

    <Fact>
    Public Sub AFailedBatchIsDeletedAndMarkedWithItsErrorAndTheDescriptionGoesToErrors()
        ' Five batches in one description, each with a different defect. B1 is the good batch with
        ' only its loose page pointed at a file that does not exist.
        Describe("two.xml", DocumentAndLoosePage.Replace("c.tif", "missing.tif") &
            "<Batch Name=""B2"" BatchClassName=""Invoices""><Documents><Document FormTypeName=""Memo""><Pages><Page ImportFileName=""img\a.tif""/></Pages></Document></Documents></Batch>" &
            "<Batch Name=""B3"" BatchClassName=""Invoices"" Priority=""11""><Pages><Page ImportFileName=""img\a.tif""/></Pages></Batch>" &
            "<Batch Name=""B4"" BatchClassName=""Invoices""><Documents><Document FormTypeName=""Invoice""><IndexFields><IndexField Name=""Total"" Value=""1""/></IndexFields><Pages><Page ImportFileName=""img\a.tif""/></Pages></Document></Documents></Batch>" &
            "<Batch Name=""B5"" BatchClassName=""Invoices""><Documents><Document FormTypeName=""Invoice""/></Documents></Batch>")
        Using oProcessor As clsXMLFileProcessor = NewProcessor()
            Assert.True(oProcessor.DoProcessFiles())
        End Using

        ' The root sets no DeleteBatchOnError, so each failing batch is removed and none is left
        ' in the site.
        Assert.Empty(CaptureSite.Batches)
        Dim oXml As XmlDocument = Saved("Errors", "two.xml")
        ' Missing image, unknown form type, priority outside 1 to 10, unknown index field, document without pages.
        Assert.Equal({"9019", "9018", "9010", "9001", "9017"}, oXml.SelectNodes("//Batch/@ErrorCode").Cast(Of XmlNode).Select(Function(a) a.Value))
        ' The root carries the code of the last batch that failed, here B5.
        Assert.Equal("9017", oXml.DocumentElement.GetAttribute("LastErrorCode"))
    End Sub

    <Fact>
    Public Sub KeepsAFailedBatchWhenAskedAndCancelPutsTheDescriptionBack()
        ' DeleteBatchOnError="0" keeps the failing B1, and it still ends in Ready state.
        Describe("three.xml", DocumentAndLoosePage.Replace("c.tif", "missing.tif"), "DeleteBatchOnError=""0""")
        Using oProcessor As clsXMLFileProcessor = NewProcessor()
            Assert.True(oProcessor.DoProcessFiles())
        End Using
        Assert.Equal("Ready", CaptureSite.Batches.Single().State)

        Describe("four.xml", DocumentAndLoosePage.Replace("B1", "B4"))
        Using oProcessor As clsXMLFileProcessor = NewProcessor()
            ' The handler cancels on the first file, so DoProcessFiles reports no work, B4 is
            ' never added and four.xml stays in Poll.
            AddHandler oProcessor.ProcessingFile, Sub(lCurrent As Integer, lMax As Integer, ByRef bCancel As Boolean) bCancel = True
            Assert.False(oProcessor.DoProcessFiles())
        End Using
        Assert.Equal(1, CaptureSite.Batches.Count)
        Assert.True(File.Exists(Path.Combine(m_strRoot, "Poll", "four.xml")))
    End Sub
End Class
