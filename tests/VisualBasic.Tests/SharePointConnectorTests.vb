Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Linq
Imports Galtarix.SharePoint.Connector
Imports Galtarix.SharePoint.Connector.Taxonomy
Imports Galtarix.SharePoint.ConnectorInterface
Imports SharePointServer
Imports Xunit

' Parts 017 and 045 against the SharePoint server stand-in, started for each test with the site model it ships.
Public Class SharePointConnectorTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test loads its own model, and edits such
    ''' as the claims flag or removed File elements stay within that test.
    ''' </summary>
    Private ReadOnly _model As SiteModel = SiteModel.Load(IO.Path.Combine(TestSite.RepoRoot, "stubs", "SharePointServer", "SharePointSiteModel.xml"))
    Private ReadOnly _server As Server
    Private ReadOnly _connector As New Connector()

    Public Sub New()
        ' Port 0 lets the system choose a free loopback port. The listener is stopped at once so
        ' the server can bind that same port.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        _server = New Server(_model, port)
        ' Every test shares this connected connector; GetSite and the other browse calls below are
        ' given its SiteURL.
        _connector.Connect(Nothing, Nothing, New Uri(_server.Url & "/"), Nothing, True, Nothing, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the server after each test releases the port chosen in the constructor.
        _server.Dispose()
    End Sub

    Private ReadOnly Property Documents As Uri
        Get
            ' The library URL is the site root plus the library's display name, the form
            ' GetLibrary and the create calls are given.
            Return New Uri(_server.Url & "/Documents")
        End Get
    End Property

    ''' <summary>The library's fields named by "column=value" with their values set, as the host hands them over.</summary>
    Private Function Values(ParamArray pairs() As String) As List(Of IBackendField)
        ' Each pair is split at its first "=": the text before it picks a library field by display
        ' name (First throws if none matches), and everything after it, semicolons included,
        ' becomes ValueString. For example, "Region=North;West" sets Region to "North;West".
        Dim fields As List(Of IBackendField) = _connector.GetLibrary(Documents).Fields
        Return pairs.Select(Function(p)
                                Dim field = fields.First(Function(f) f.DisplayName = p.Split("="c)(0))
                                field.ValueString = p.Substring(p.IndexOf("="c) + 1)
                                Return field
                            End Function).ToList()
    End Function

    Private Function Item(path As String) As XElement
        Dim list As XElement = Nothing
        ' FindItem's list output is ignored. Its Nothing result for a path with no item is what
        ' the rollback tests check with Assert.Null.
        Return _model.FindItem(path, list)
    End Function

    Private Function Attr(path As String, name As String) As String
        ' CStr of a missing attribute gives Nothing, but a path with no item makes the Attribute
        ' call throw.
        Return CStr(Item(path).Attribute(name))
    End Function

    <Fact>
    Public Sub BrowseShowsSiteSubSitesLibrariesFoldersAndColumns()
        Assert.Equal("Capture Site", _connector.GetSite(_connector.SiteURL).Name)
        Assert.Equal({"Human Resources"}, _connector.GetSiteCollection(_connector.SiteURL).Select(Function(s) s.Name))
        Dim libraries = _connector.GetLibraryCollection(_connector.SiteURL)
        ' The library found by name is cast so its BaseType can be read and compared.
        Assert.Equal(BackendLibrary.LibraryBaseType.DocumentLibrary, CType(libraries.First(Function(l) l.Name = "Documents"), BackendLibrary).BaseType)
        Assert.True(libraries.First(Function(l) l.Name = "TaxonomyHiddenList").Hidden)
        ' A document set is no folder; sub-folders are listed from their parent's path.
        Assert.Equal({"Invoices"}, _connector.GetFolderCollection(_connector.SiteURL, "Documents", Nothing, "100").Select(Function(f) f.Name))
        Assert.Equal({"2024"}, _connector.GetFolderCollection(_connector.SiteURL, "Documents", "Shared Documents/Invoices", "100").Select(Function(f) f.Name))
        Dim columns = _connector.GetLibraryColumnCollection(_connector.SiteURL, "Documents")
        ' Choices come back in the order the column defines them.
        Assert.Equal({"Sales", "Finance", "Legal"}, CType(columns.First(Function(c) c.Name = "Department"), ChoiceBackendField).Choices)
        Assert.Equal(IBackendField.TypeEnum.Lookup, columns.First(Function(c) c.Name = "Customer").Type)
        Assert.Equal("0e4e6000-7b69-51f3-8e81-a49ba521cd68", CType(columns.First(Function(c) c.Name = "Colour"), TaxonomyBackendField).TaxSource.TermSetId)
        ' The site's columns match the library's column names one for one and in the same order.
        Assert.Equal(columns.Select(Function(c) c.Name), _connector.GetSiteColumnCollection(_connector.SiteURL).Select(Function(c) c.Name))
    End Sub

    <Fact>
    Public Sub ConnectingToAMissingSiteFails()
        Dim other As New Connector()
        ' A site path for which the server has no web makes Connect throw
        ' ConnectionTargetException.
        Assert.Throws(Of ConnectionTargetException)(Sub() other.Connect(Nothing, Nothing, New Uri(_server.Url & "/nowhere/"), Nothing, True, Nothing, Nothing))
    End Sub

    <Fact>
    Public Sub AClaimsSiteAnswersOnlyRequestsWithTheSignInsCookies()
        ' Marking the root web as a claims site makes the server refuse requests that lack the
        ' sign-in's cookies.
        _model.RootWeb.SetAttributeValue("Claims", "true")
        Dim site As New Uri(_server.Url & "/")
        Dim signedIn As New Connector()
        ' Connecting without cookies is refused with UnauthorizedException.
        Assert.Throws(Of UnauthorizedException)(Sub() signedIn.Connect(Nothing, Nothing, site, Nothing, True, Nothing, Nothing, True))
        ' As 046 and 016 sign in: the web sign-in's cookies handed to Connect.
        signedIn.Connect(Nothing, Nothing, site, Nothing, False, "Claim", New Galtarix.SharePoint.Connector.UI.Login().ClaimsBasedWebLogin(site), True)
        Dim invoiceSet = signedIn.GetFolderContentTypes(Documents).First(Function(c) c.Name = "Invoice Set")
        ' A document set created after the cookie sign-in shows that the cookies carry over to
        ' later calls on the same connector.
        signedIn.CreateDocumentSet(Documents, Documents, "", "Set D", invoiceSet.Id, New List(Of IBackendField))
        Assert.Equal(IBackendContainer.TypeEnum.DocumentSet, signedIn.GetFolder(site, "Documents", "Set D").ContainerType)
    End Sub

    <Fact>
    Public Sub ServerFaultsReachTheConnectorsHandlers()
        Dim nowhere As New Uri(_server.Url & "/Nowhere")
        Assert.Throws(Of ContainerNotFoundException)(Sub() _connector.CreateFolder(nowhere, nowhere, "", "X", Nothing, New List(Of IBackendField)))
        Assert.Throws(Of ContainerNotFoundException)(Sub() _connector.GetFolderContentTypes(nowhere))
        ' A content type id the library doesn't have gives InvalidContentTypeException, not a
        ' not-found error.
        Assert.Throws(Of InvalidContentTypeException)(Sub() _connector.GetContentTypeFields(Documents, New BackendContentType("Bogus", "0x0101FF")))
    End Sub

    <Fact>
    Public Sub ContentTypesCarryTheirFieldsAndDocumentSetsTheirAllowedTypes()
        Dim invoiceSet = _connector.GetFolderContentTypes(Documents).First(Function(c) c.Name = "Invoice Set")
        ' The result is discarded: the call fills Fields and NameId on invoiceSet itself, so it
        ' must come before the assertions that read them.
        _connector.GetContentTypeFields(Documents, invoiceSet)
        Assert.True(invoiceSet.IsDocumentSet())
        Assert.Contains("Department", invoiceSet.Fields.Select(Function(f) f.Name))
        ' NameId is the id of the set's FileLeafRef field.
        Assert.Equal(invoiceSet.Fields.Single(Function(f) f.Name = "FileLeafRef").Id, invoiceSet.NameId)
        Assert.Equal({"Invoice", "Document"}, _connector.GetAllowedDocumentContentTypes(Documents, invoiceSet).Select(Function(c) c.Name))
        Dim siteSet = _connector.GetSiteFolderContentTypes(_connector.SiteURL).First(Function(c) c.Name = "Invoice Set")
        Assert.Equal({"Invoice", "Document"}, _connector.GetSiteAllowedDocumentContentTypes(_connector.SiteURL, siteSet).Select(Function(c) c.Name))
        ' A hidden content type keeps no fields.
        Dim hidden = _connector.GetFolderContentTypes(Documents).First(Function(c) c.Name = "Hidden Folder")
        _connector.GetContentTypeFields(Documents, hidden)
        Assert.Empty(hidden.Fields)
    End Sub

    <Fact>
    Public Sub CreateFolderChecksTheNameAndFillsOnlyBlankFieldsOfAnExistingFolder()
        ' The first call creates "New" under "Invoices" with Department set to Legal.
        _connector.CreateFolder(Documents, Documents, "Invoices", "New", Nothing, Values("Department=Legal"))
        Assert.Equal(IBackendContainer.TypeEnum.Folder, _connector.GetFolder(_connector.SiteURL, "Documents", "Invoices/New").ContainerType)
        Assert.Equal("Legal", Attr("Shared Documents/Invoices/New", "Department"))
        ' Calling again on the now existing folder leaves Department at Legal, because it already
        ' has a value, and writes only the blank Region, as the multi-choice value ";#North;#".
        _connector.CreateFolder(Documents, Documents, "Invoices", "New", Nothing, Values("Department=Sales", "Region=North"))
        Assert.Equal("Legal", Attr("Shared Documents/Invoices/New", "Department"))
        Assert.Equal(";#North;#", Attr("Shared Documents/Invoices/New", "Region"))
        Assert.Throws(Of InvalidFolderNameException)(Sub() _connector.CreateFolder(Documents, Documents, "", "Bad:Name", Nothing, Values()))
        Assert.Throws(Of InvalidFolderNameException)(Sub() _connector.CreateFolder(Documents, Documents, "", "a..b", Nothing, Values()))
        Assert.Throws(Of ContainerNotFoundException)(Sub() _connector.CreateFolder(Documents, Documents, "Missing", "X", Nothing, Values()))
    End Sub

    <Fact>
    Public Sub CreateDocumentSetCopiesDefaultDocumentsAndSetsMetadata()
        Dim invoiceSet = _connector.GetFolderContentTypes(Documents).First(Function(c) c.Name = "Invoice Set")
        _connector.CreateDocumentSet(Documents, Documents, "", "Set B", invoiceSet.Id, Values("Department=Legal", "Customer=Globex"))
        Assert.Equal(IBackendContainer.TypeEnum.DocumentSet, _connector.GetFolder(_connector.SiteURL, "Documents", "Set B").ContainerType)
        Assert.Equal("Legal", Attr("Shared Documents/Set B", "Department"))
        ' The lookup is stored as "item id;#title"; here Globex is item 2 of the looked-up list.
        Assert.Equal("2;#Globex", Attr("Shared Documents/Set B", "Customer"))
        Dim invoice = _connector.GetDocumentContentTypes(Documents).First(Function(c) c.Name = "Invoice").Id
        ' UniqueContentTypeOrder begins with the Invoice content type id, and the default document
        ' Cover.txt copied into the set carries that same id.
        Assert.StartsWith(invoice, Attr("Shared Documents/Set B", "UniqueContentTypeOrder"))
        Assert.Equal(invoice, Attr("Shared Documents/Set B/Cover.txt", "ContentTypeId"))
    End Sub

    <Fact>
    Public Sub ADocumentSetIsDeletedWhenAStepAfterItsCreationFails()
        ' Removing every File element from the model makes a step after the set's creation fail.
        ' Assert.Null then shows the connector deleted the half-made set instead of leaving it
        ' behind.
        _model.Root.Descendants(SiteModel.Sp + "File").Remove()
        Dim invoiceSet = _connector.GetFolderContentTypes(Documents).First(Function(c) c.Name = "Invoice Set")
        Assert.ThrowsAny(Of Exception)(Sub() _connector.CreateDocumentSet(Documents, Documents, "", "Set C", invoiceSet.Id, Values()))
        Assert.Null(Item("Shared Documents/Set C"))
    End Sub

    <Fact>
    Public Sub ADocumentSetUnderAMissingFolderIsRefused()
        Dim invoiceSet = _connector.GetFolderContentTypes(Documents).First(Function(c) c.Name = "Invoice Set")
        ' Unlike CreateFolder, a missing parent folder here surfaces as the client library's
        ' ServerException, and no item is left under that path.
        Assert.Throws(Of Microsoft.SharePoint.Client.ServerException)(Sub() _connector.CreateDocumentSet(Documents, Documents, "Ghost", "Bundle Five", invoiceSet.Id, Values()))
        Assert.Null(Item("Shared Documents/Ghost/Bundle Five"))
    End Sub

    <Fact>
    Public Sub ValuesBecomeSharePointMetadata()
        ' Each field becomes pairs keyed by internal name. A taxonomy field adds a second pair,
        ' the hidden note ColourTaxHTField0 holding "label|term id", and Enterprise Keywords is
        ' keyed TaxKeyword. ToDictionary would throw on a repeated key.
        Dim attributes = _connector.ToAttributes(Values("Department=finance", "Region=North;West", "Customer=Acme", "Colour=Blue", "Enterprise Keywords=Urgent")).ToDictionary(Function(a) a.Key, Function(a) a.Value)
        Assert.Equal("finance", attributes("Department"))
        ' A multi-choice value is joined as ";#North;#West;#", with ";#" before, between and after
        ' the items.
        Assert.Equal(";#North;#West;#", attributes("Region"))
        Assert.Equal("1;#Acme", attributes("Customer"))
        ' The 1 in "1;#Blue" is the Blue term's entry in the hidden taxonomy list, and the 2 in
        ' "2;#Urgent" is the same for the keyword.
        Assert.Equal("1;#Blue", attributes("Colour"))
        Assert.Equal("Blue|fa850f25-7930-5085-957a-d35afb808b54", attributes("ColourTaxHTField0"))
        Assert.Equal("2;#Urgent", attributes("TaxKeyword"))
        ' A term without an entry in the hidden taxonomy list is written with its id.
        Assert.StartsWith("-1;#Red|", _connector.ToAttributes(Values("Colour=Red"))(0).Value)
    End Sub

    <Theory>
    <InlineData("Department=Marketing", "Exception")>
    <InlineData("Customer=Umbrella", "Exception")>
    <InlineData("Customer=Nobody", "Exception")>
    <InlineData("Colour=Teal", "AmbiguousMatchException")>
    <InlineData("Colour=Pink", "TermNotFoundException")>
    <InlineData("Colour=Red;Blue", "Exception")>
    Public Sub ValuesOutsideTheirColumnAreRefused(pair As String, exceptionName As String)
        ' The exception's type name is compared exactly, so a subclass doesn't pass for
        ' "Exception". If nothing were thrown, Record.Exception would give Nothing and GetType
        ' would fail the case. The cases cover a choice not in the list, lookups with no single
        ' match, an ambiguous term, a missing term, and two terms in a single-value column.
        Assert.Equal(exceptionName, Record.Exception(Sub() _connector.ToAttributes(Values(pair))).GetType().Name)
    End Sub
End Class
