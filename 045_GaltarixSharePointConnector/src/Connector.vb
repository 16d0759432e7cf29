Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.ServiceModel
Imports System.Xml
Imports Galtarix.SharePoint.ConnectorInterface
Imports Galtarix.SharePoint.ConnectorInterface.Galtarix.SharePoint.ConnectorInterface
Imports Galtarix.SharePoint.Connector.SP.Lists
Imports Galtarix.SharePoint.Connector.SP.Taxonomy
Imports Galtarix.SharePoint.Connector.SP.Webs
Imports Galtarix.SharePoint.Connector.Taxonomy
Imports Microsoft.SharePoint.Client

''' <summary>
''' The SharePoint connector: browses sites, libraries, folders, columns and content types over the
''' SharePoint web services (Webs, Lists, Taxonomy) and the client object model, creates folders and
''' document sets and turns index values into SharePoint metadata.
''' </summary>
Public Class Connector
    Implements IConnector

    ''' <summary>The namespace of the SharePoint web services' answers.</summary>
    Public Shared ReadOnly SpNs As XNamespace = "http://schemas.microsoft.com/sharepoint/soap/"

    ''' <summary>The connector's settings file, in the Config folder of the server path.</summary>
    Private Const ConfigFileName As String = "SharePointConnector.xml"

    ''' <summary>
    ''' The values are cast to StringMatchOption in QueryTerms; ExactMatch and Exact share 1, so
    ''' either name asks for an exact match and compares equal to the other.
    ''' </summary>
    Public Enum MatchType
        StartsWith = 0
        ExactMatch = 1
        Exact = 1
    End Enum

    ''' <summary>
    ''' The account fields start empty rather than Nothing, so the comparisons in Connect and the
    ''' check in Credentials work before the first sign-in.
    ''' </summary>
    Private _userName As String = String.Empty
    Private _password As String = String.Empty
    Private _domain As String = String.Empty
    ''' <summary>
    ''' Set by Connect; the taxonomy methods and GetDocumentCmisId build their requests from it, so
    ''' they need a prior Connect.
    ''' </summary>
    Private _siteUrl As Uri
    Private _windowsCredentials As Boolean
    ''' <summary>
    ''' Sign-in cookies from Connect, handed to the binding of every web service client and to each
    ''' client context; may be Nothing.
    ''' </summary>
    Private _cookies As CookieCollection
    ''' <summary>
    ''' True only after the site answered the check in Connect.
    ''' </summary>
    Private _isConnected As Boolean
    Private ReadOnly _containers As Containers
    Private ReadOnly _config As ConnectorConfig
    ''' <summary>
    ''' Caches of lookup tables, term query results and term set XML, each sized and timed by its
    ''' own entry in the settings.
    ''' </summary>
    Private ReadOnly _lookupCache As ResultCache(Of DataTable)
    Private ReadOnly _termsCache As ResultCache(Of QueryResult)
    Private ReadOnly _termsetCache As ResultCache(Of String)

    Public Sub New()
        ' The settings come first, because the caches below are built from them.
        _config = LoadConfig()
        _containers = New Containers(Me)
        _lookupCache = New ResultCache(Of DataTable)(_config.LookupCache)
        _termsCache = New ResultCache(Of QueryResult)(_config.TermsCache)
        _termsetCache = New ResultCache(Of String)(_config.TermsetCache)
    End Sub

    Private Shared Function LoadConfig() As ConnectorConfig
        ' Without a server path or a settings file the defaults of ConnectorConfig apply; a file
        ' that does not deserialise throws out of the constructor.
        Dim serverPath As String = KCUtils.GetServerPath()
        If Not String.IsNullOrEmpty(serverPath) Then
            Dim file As String = Path.Combine(serverPath, "Config", ConfigFileName)
            If IO.File.Exists(file) Then
                Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
                    Return CType(New Xml.Serialization.XmlSerializer(GetType(ConnectorConfig)).Deserialize(stream), ConnectorConfig)
                End Using
            End If
        End If
        Return New ConnectorConfig()
    End Function

#Region " Properties "

    Public ReadOnly Property UserName() As String Implements IConnector.UserName
        Get
            Return _userName
        End Get
    End Property

    Public ReadOnly Property Domain() As String Implements IConnector.Domain
        Get
            Return _domain
        End Get
    End Property

    Public ReadOnly Property SiteURL() As Uri Implements IConnector.SiteURL
        Get
            Return _siteUrl
        End Get
    End Property

    Public ReadOnly Property IsConnected() As Boolean Implements IConnector.IsConnected
        Get
            Return _isConnected
        End Get
    End Property

    Public ReadOnly Property Config() As ConnectorConfig
        Get
            Return _config
        End Get
    End Property

#End Region

#Region " Services "

    Private Function Credentials() As NetworkCredential
        ' Windows sign-in, or no user name, uses the process's default network credentials;
        ' otherwise the stored user, password and domain.
        If _windowsCredentials OrElse String.IsNullOrEmpty(_userName) Then
            Return CredentialCache.DefaultNetworkCredentials
        End If
        Return New NetworkCredential(_userName, _password, _domain)
    End Function

    ''' <summary>
    ''' The binding of the web services, set in code since a plug-in has no configuration file of its own; its
    ''' request channel sends the sign-in's cookies and raises SharePoint's faults (RequestBindingElement).
    ''' </summary>
    Private Function GetBinding(ByVal url As Uri) As Channels.Binding
        ' Over HTTPS transport security carries the credentials; over HTTP,
        ' TransportCredentialOnly still authenticates without encrypting.
        Dim binding As New BasicHttpBinding(If(url.Scheme = Uri.UriSchemeHttps, BasicHttpSecurityMode.Transport, BasicHttpSecurityMode.TransportCredentialOnly))
        ' Without an account (no logged-on user name to hand over) there is nothing to authenticate with.
        If String.IsNullOrEmpty(Credentials().UserName) Then
            ' With no user name, plain HTTP switches to no security at all while HTTPS keeps
            ' transport security.
            binding.Security.Mode = If(url.Scheme = Uri.UriSchemeHttps, BasicHttpSecurityMode.Transport, BasicHttpSecurityMode.None)
        Else
            ' With an account the credential type is NTLM, matching the Windows credential that
            ' Configure sets.
            binding.Security.Transport.ClientCredentialType = HttpClientCredentialType.Ntlm
        End If
        ' Message size and reader quotas at their maxima so large list and term set answers are
        ' not refused by the binding's smaller defaults.
        binding.MaxReceivedMessageSize = Integer.MaxValue
        binding.MaxBufferSize = Integer.MaxValue
        binding.ReaderQuotas = Xml.XmlDictionaryReaderQuotas.Max
        ' The same timeout, from the settings, bounds sending and receiving.
        Dim timeout As TimeSpan = TimeSpan.FromSeconds(_config.RequestTimeoutSeconds)
        binding.SendTimeout = timeout
        binding.ReceiveTimeout = timeout
        Dim custom As New Channels.CustomBinding(binding)
        ' At index 0 the request element is the top of the channel stack, above the encoder and
        ' transport of the basic binding.
        custom.Elements.Insert(0, New RequestBindingElement(_cookies))
        Return custom
    End Function

    Private Function Configure(Of T As Class)(ByVal client As ClientBase(Of T)) As ClientBase(Of T)
        ' Both the Windows and the user name credentials are filled from one NetworkCredential, so
        ' either kind of HTTP channel finds the account.
        Dim credential As NetworkCredential = Credentials()
        client.ClientCredentials.Windows.ClientCredential = credential
        ' Mono's HTTP channel takes the NTLM account from the user name credentials.
        client.ClientCredentials.UserName.UserName = If(String.IsNullOrEmpty(credential.Domain), credential.UserName, credential.Domain & "\" & credential.UserName)
        client.ClientCredentials.UserName.Password = credential.Password
        ' Impersonation lets the server act as this account while it handles the request.
        client.ClientCredentials.Windows.AllowedImpersonationLevel = System.Security.Principal.TokenImpersonationLevel.Impersonation
        Return client
    End Function

    Public Function GetWebsService(ByVal url As Uri) As WebsSoapClient
        ' Each call builds a new client with a fresh binding; the endpoint is the service path
        ' under the given site URL.
        Return CType(Configure(New WebsSoapClient(GetBinding(url), New EndpointAddress(url.Append("_vti_bin/Webs.asmx")))), WebsSoapClient)
    End Function

    Public Function GetListsService(ByVal url As Uri) As ListsSoapClient
        Return CType(Configure(New ListsSoapClient(GetBinding(url), New EndpointAddress(url.Append("_vti_bin/Lists.asmx")))), ListsSoapClient)
    End Function

    Public Function GetTaxonomyService(ByVal url As Uri) As TaxonomywebserviceSoapClient
        Return CType(Configure(New TaxonomywebserviceSoapClient(GetBinding(url), New EndpointAddress(url.Append("_vti_bin/TaxonomyClientService.asmx")))), TaxonomywebserviceSoapClient)
    End Function

    ''' <summary>
    ''' A new context per call; UploadDocument disposes its context with Using.
    ''' </summary>
    Public Function GetNewClientContext(ByVal url As Uri) As ClientContext
        Dim context As New ClientContext(url)
        context.Credentials = Credentials()
        ' Seconds to milliseconds, capped at Integer.MaxValue: 120 seconds becomes 120000.
        context.RequestTimeout = CInt(Math.Min(Integer.MaxValue, _config.RequestTimeoutSeconds * 1000))
        If _cookies IsNot Nothing Then
            ' Every request of this context gets a fresh cookie container holding the sign-in
            ' cookies.
            AddHandler context.ExecutingWebRequest, Sub(sender, e)
                                                        e.WebRequestExecutor.WebRequest.CookieContainer = New CookieContainer()
                                                        e.WebRequestExecutor.WebRequest.CookieContainer.Add(_cookies)
                                                    End Sub
        End If
        Return context
    End Function

#End Region

#Region " Connect "

    Public Sub Connect(ByVal username As String, ByVal password As String, ByVal siteUrl As Uri, ByVal domain As String, ByVal windowsCredentials As Boolean,
                       ByVal useO365Claims As String, ByVal cookieCollection As CookieCollection, Optional ByVal forceReconnect As Boolean = False) Implements IConnector.Connect
        ' Only site, user name and domain are compared; a changed password or Windows sign-in with
        ' those three unchanged needs forceReconnect.
        If _isConnected AndAlso Not forceReconnect AndAlso siteUrl = _siteUrl AndAlso username = _userName AndAlso domain = _domain Then
            Return
        End If
        ' The flag drops first, so a failing check leaves IsConnected False with the new account
        ' and site already stored.
        _isConnected = False
        _userName = If(username, String.Empty)
        _password = If(password, String.Empty)
        _domain = If(domain, String.Empty)
        _windowsCredentials = windowsCredentials
        _cookies = cookieCollection
        _siteUrl = siteUrl
        ' The specific exceptions are caught before CommunicationException, from which the
        ' security, endpoint and fault exceptions all derive; a later place would leave them
        ' unreachable.
        Try
            ' The site's own web answers when the address and the credentials are right.
            GetWebsService(siteUrl).GetWeb(".")
        Catch ex As System.ServiceModel.Security.MessageSecurityException
            ' A message security failure becomes UnauthorizedException carrying the user name; the
            ' other failures become ConnectionTargetException with the site URL.
            Throw New UnauthorizedException(My.Resources.UnauthorizedWebService, ex, _userName, String.Empty)
        Catch ex As EndpointNotFoundException
            Throw New ConnectionTargetException(ex.Message, ex, siteUrl, Nothing)
        Catch ex As FaultException
            Throw New ConnectionTargetException(My.Resources.AccessWebServiceFailed, ex, siteUrl, Nothing)
        Catch ex As CommunicationException
            Throw New ConnectionTargetException(My.Resources.AccessWebServiceFailed, ex, siteUrl, Nothing)
        End Try
        _isConnected = True
    End Sub

#End Region

#Region " Get Object "

    Public Function GetSite(ByVal url As Uri) As IBackendContainer Implements IConnector.GetSite
        ' The object methods below hand their arguments to Containers, which was built with this
        ' connector.
        Return _containers.GetSite(url)
    End Function

    Public Function GetSiteCollection(ByVal url As Uri) As List(Of IBackendContainer) Implements IConnector.GetSiteCollection
        Return _containers.GetSiteCollection(url)
    End Function

    Public Function GetLibrary(ByVal url As Uri) As IBackendLibrary Implements IConnector.GetLibrary
        Return _containers.GetLibrary(url)
    End Function

    Public Function GetLibraryCollection(ByVal url As Uri) As List(Of IBackendLibrary) Implements IConnector.GetLibraryCollection
        Return _containers.GetLibraryCollection(url)
    End Function

    Public Function GetFolder(ByVal siteUrl As Uri, ByVal libraryName As String, ByVal folder As String) As IBackendContainer Implements IConnector.GetFolder
        Return _containers.GetFolder(siteUrl, libraryName, folder)
    End Function

    Public Function GetFolderCollection(ByVal url As Uri, ByVal listName As String, ByVal libPath As String, ByVal rowLimit As String) As List(Of IBackendContainer) Implements IConnector.GetFolderCollection
        Return _containers.GetFolderCollection(url, listName, libPath, rowLimit)
    End Function

    Public Function GetSiteColumnCollection(ByVal url As Uri) As List(Of IBackendField) Implements IConnector.GetSiteColumnCollection
        Return _containers.GetSiteColumnCollection(url)
    End Function

    Public Function GetLibraryColumnCollection(ByVal url As Uri, Optional ByVal listName As String = "") As List(Of IBackendField) Implements IConnector.GetLibraryColumnCollection
        If String.IsNullOrEmpty(listName) Then
            ' Without a list name the URL names the library: its parent is taken as the site and
            ' its last segment as the list.
            Return _containers.GetLibraryColumnCollection(url.Parent, url.LastSegment())
        End If
        Return _containers.GetLibraryColumnCollection(url, listName)
    End Function

#End Region

#Region " Content types "

    ''' <summary>Content type ids of documents start with this id.</summary>
    Private Const DocumentContentTypeId As String = "0x0101"
    ''' <summary>Content type ids of folders (and so of document sets) start with this id.</summary>
    Private Const FolderContentTypeId As String = "0x0120"

    Public Function GetDocumentContentTypes(ByVal libraryUrl As Uri) As List(Of BackendContentType) Implements IConnector.GetDocumentContentTypes
        ' Document content types are asked for with the document id; the folder methods below pass
        ' the folder id instead.
        Return _containers.GetContentTypes(libraryUrl, DocumentContentTypeId)
    End Function

    Public Function GetSiteDocumentContentTypes(ByVal siteUrl As Uri) As List(Of BackendContentType) Implements IConnector.GetSiteDocumentContentTypes
        Return _containers.GetSiteContentTypes(siteUrl, DocumentContentTypeId)
    End Function

    Public Function GetAllowedDocumentContentTypes(ByVal libraryUrl As Uri, ByVal docSetContentType As BackendContentType) As List(Of BackendContentType) Implements IConnector.GetAllowedDocumentContentTypes
        Return _containers.GetAllowedContentTypes(libraryUrl, docSetContentType)
    End Function

    Public Function GetSiteAllowedDocumentContentTypes(ByVal siteUrl As Uri, ByVal docSetContentType As BackendContentType) As List(Of BackendContentType) Implements IConnector.GetSiteAllowedDocumentContentTypes
        Return _containers.GetSiteAllowedContentTypes(siteUrl, docSetContentType)
    End Function

    Public Function GetFolderContentTypes(ByVal libraryUrl As Uri) As List(Of BackendContentType) Implements IConnector.GetFolderContentTypes
        Return _containers.GetContentTypes(libraryUrl, FolderContentTypeId)
    End Function

    Public Function GetSiteFolderContentTypes(ByVal siteUrl As Uri) As List(Of BackendContentType) Implements IConnector.GetSiteFolderContentTypes
        Return _containers.GetSiteContentTypes(siteUrl, FolderContentTypeId)
    End Function

    Public Sub GetContentTypeFields(ByVal libraryUrl As Uri, ByRef contentType As BackendContentType) Implements IConnector.GetContentTypeFields
        _containers.GetContentTypeFields(libraryUrl, contentType)
    End Sub

    Public Sub GetSiteContentTypeFields(ByVal siteUrl As Uri, ByRef contentType As BackendContentType) Implements IConnector.GetSiteContentTypeFields
        _containers.GetSiteContentTypeFields(siteUrl, contentType)
    End Sub

    Public Function GetContentTypeByParent(ByVal libraryUrl As Uri, ByVal parentContentTypeId As String) As BackendContentType Implements IConnector.GetContentTypeByParent
        ' The first content type GetContentTypes gives for the parent id; Nothing when it gives
        ' none.
        Return _containers.GetContentTypes(libraryUrl, parentContentTypeId).FirstOrDefault()
    End Function

#End Region

#Region " Upload / Create "

    ''' <summary>
    ''' Turns the fields' values into SharePoint's form (each field's ProcessValues) and pairs them with
    ''' the fields' names; related fields (a taxonomy column's note field) come along.
    ''' </summary>
    Public Function ToAttributes(ByVal fields As List(Of IBackendField)) As List(Of KeyValuePair(Of String, String))
        Dim attributes As New List(Of KeyValuePair(Of String, String))
        ' No fields give an empty list.
        If fields Is Nothing Then Return attributes
        ' The current UI culture's LCID goes to each ProcessValues call.
        Dim lcid As Integer = Threading.Thread.CurrentThread.CurrentUICulture.LCID
        For Each field As IBackendField In fields
            Dim backendField As BackendField = TryCast(field, BackendField)
            ' Only a BackendField with a value is processed; its related fields are emptied first
            ' so they hold only what this processing sets.
            If backendField IsNot Nothing AndAlso Not String.IsNullOrEmpty(backendField.ValueString) Then
                For Each related As IBackendField In backendField.RelatedFields
                    related.ValueString = String.Empty
                Next
                backendField.ProcessValues(Me, lcid)
            End If
            ' Every field is listed, also an empty one or one that is not a BackendField, and its
            ' related fields follow it: a taxonomy column and its note field give two pairs.
            attributes.Add(New KeyValuePair(Of String, String)(field.Name, field.ValueString))
            If backendField IsNot Nothing Then
                For Each related As IBackendField In backendField.RelatedFields
                    attributes.Add(New KeyValuePair(Of String, String)(related.Name, related.ValueString))
                Next
            End If
        Next
        Return attributes
    End Function

    Public Sub CreateFolder(ByVal libraryIdUrl As Uri, ByVal libraryUrl As Uri, ByVal folderPath As String, ByVal folderName As String, ByVal contentType As String, ByVal folderAttributes As List(Of IBackendField)) Implements IConnector.CreateFolder
        ' No content type means the plain "Folder" content type.
        _containers.CreateFolder(libraryIdUrl, libraryUrl, folderPath, folderName, If(contentType, "Folder"), ToAttributes(folderAttributes))
    End Sub

    Public Sub CreateDocumentSet(ByVal libraryIdUrl As Uri, ByVal libraryUrl As Uri, ByVal folderPath As String, ByVal docSetName As String, ByVal docSetContentTypeId As String, ByVal docSetAttributes As List(Of IBackendField)) Implements IConnector.CreateDocumentSet
        _containers.CreateDocumentSet(libraryIdUrl, libraryUrl, folderPath, docSetName, docSetContentTypeId, ToAttributes(docSetAttributes))
    End Sub

    ''' <summary>
    ''' Uploads each part into the document's library folder, then sets the content type and metadata
    ''' on the uploaded file. Returns the uploaded files as XML.
    ''' </summary>
    Public Function UploadDocument(ByVal document As IBackendDocument) As String Implements IConnector.UploadDocument
        ' The location must be a SharePointLocation; any other type fails the cast.
        Dim location As SharePointLocation = CType(document.DocumentLocation, SharePointLocation)
        Dim attributes As List(Of KeyValuePair(Of String, String)) = ToAttributes(document.MetaData)
        Dim result As New XElement("Upload")
        Using context As ClientContext = GetNewClientContext(location.TargetUrl)
            ' The library is looked up by title, using the name GetLibrary gives for its id URL.
            Dim list As List = context.Web.Lists.GetByTitle(GetLibrary(location.LibraryIdUrl).Name)
            ' One round trip loads only the root folder's server relative URL, the base of every
            ' file path.
            context.Load(list, Function(l) l.RootFolder.ServerRelativeUrl)
            context.ExecuteQuery()
            Dim folder As String = list.RootFolder.ServerRelativeUrl
            If Not String.IsNullOrEmpty(location.FolderNames) Then
                ' Folder names are split at the separator and joined with slashes: with separator
                ' "|" and "A|B", the path becomes the root folder followed by "/A/B".
                folder = folder & "/" & String.Join("/", location.FolderNames.Split(location.FolderSeparator))
            End If
            For Each part As IBackendDocumentPart In document.DocumentParts
                Dim fileUrl As String = folder & "/" & part.Name
                Using stream As New FileStream(part.SourcePath, FileMode.Open, FileAccess.Read)
                    ' True overwrites a file at the same URL.
                    Microsoft.SharePoint.Client.File.SaveBinaryDirect(context, fileUrl, stream, True)
                End Using
                Dim item As ListItem = context.Web.GetFileByServerRelativeUrl(fileUrl).ListItemAllFields
                ' The content type, when given, is set in the same update as the metadata.
                If document.BackendContentType IsNot Nothing Then item("ContentTypeId") = document.BackendContentType.Id
                For Each attribute In attributes
                    ' Each part gets the same metadata.
                    item(attribute.Key) = attribute.Value
                Next
                item.Update()
                context.Load(item)
                ' One round trip per part saves the fields and loads the item, so its Id is known
                ' for the result.
                context.ExecuteQuery()
                result.Add(New XElement("File", New XAttribute("Url", fileUrl), New XAttribute("Id", item.Id)))
            Next
        End Using
        ' One File element per part, with its server relative URL and item id.
        Return result.ToString()
    End Function

    Public Function GetDocumentCmisId(ByVal libraryId As String, ByVal relativePath As String) As String Implements IConnector.GetDocumentCmisId
        ' No CMIS service in this build: the item's own id stands for the document.
        Return GetItemIDByPath(_siteUrl.Append(libraryId), relativePath)
    End Function

    Public Function IsCmisAvailable() As Boolean Implements IConnector.IsCmisAvailable
        ' The literal False here makes callers use the item ids GetDocumentCmisId returns.
        Return False
    End Function

#End Region

#Region " Items "

    ''' <summary>The id of the item (file or folder) at the server relative URL, searched through the whole library.</summary>
    Public Function GetItemIDByPath(ByVal url As Uri, ByVal itemUrl As String) As String Implements IConnector.GetItemIDByPath
        ' The CAML query compares FileRef with the path without its leading slash; RecursiveAll
        ' also searches every subfolder.
        Dim query As New XElement("Query", New XElement("Where", New XElement("Eq", New XElement("FieldRef", New XAttribute("Name", "FileRef")),
                                                                               New XElement("Value", New XAttribute("Type", "Text"), itemUrl.TrimStart("/"c)))))
        Dim options As New XElement("QueryOptions", New XElement("ViewAttributes", New XAttribute("Scope", "RecursiveAll")))
        ' The URL names the library: its parent is the site for the Lists service and its last
        ' segment the list; the row limit is 1.
        Dim found = Rows(GetListsService(url.Parent).GetListItems(url.LastSegment(), Nothing, query, Nothing, "1", options, Nothing))
        Dim row As XElement = found.FirstOrDefault()
        ' Nothing when no item has that path.
        Return If(row Is Nothing, Nothing, row.AttributeOrDefault("ows_ID", Nothing))
    End Function

    ''' <summary>
    ''' The rows of a GetListItems answer are in this namespace.
    ''' </summary>
    Private Shared ReadOnly RowNs As XNamespace = "#RowsetSchema"

    Private Shared Function Rows(ByVal listItems As XElement) As IEnumerable(Of XElement)
        Return listItems.Descendants(RowNs + "row")
    End Function

    ''' <summary>
    ''' Id and login of the user or group of the name (login or display name), from the site's user information list.
    ''' </summary>
    Public Function GetSPUserGroupInfo(ByVal siteUrl As Uri, ByVal userGroupName As String, Optional ByVal throwEx As Boolean = True) As SPUserGroup Implements IConnector.GetSPUserGroupInfo
        Try
            ' The name matches either the login (Name) or the display name (Title).
            Dim query As New XElement("Query", New XElement("Where", New XElement("Or",
                New XElement("Eq", New XElement("FieldRef", New XAttribute("Name", "Name")), New XElement("Value", New XAttribute("Type", "Text"), userGroupName)),
                New XElement("Eq", New XElement("FieldRef", New XAttribute("Name", "Title")), New XElement("Value", New XAttribute("Type", "Text"), userGroupName)))))
            Dim row As XElement = Rows(GetListsService(siteUrl).GetListItems("User Information List", Nothing, query, Nothing, "1", Nothing, Nothing)).FirstOrDefault()
            ' A missing user is raised as an exception so the Catch below handles it like a
            ' service failure.
            If row Is Nothing Then Throw New Exception(userGroupName)
            ' A row without ows_ID gives Id 0; without ows_Name the given name stands as the
            ' login.
            Return New SPUserGroup With {.Id = Integer.Parse(row.AttributeOrDefault("ows_ID", "0")), .LoginName = row.AttributeOrDefault("ows_Name", userGroupName)}
        Catch ex As Exception
            ' With throwEx False every failure, a missing user included, gives Nothing.
            If throwEx Then Throw New Exception("Can not receive information of user or group " & userGroupName, ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The items of the list whose matchField equals each value: one table per value, named by it, with
    ''' the selectFields' columns.
    ''' </summary>
    Public Function GetListItems(ByVal siteUrl As Uri, ByVal list As String, ByVal matchField As IBackendField, ByVal matchValues() As String, selectFields As List(Of IBackendField), ByVal rowLimit As Integer, Optional ByVal folderName As String = "", Optional ByVal cacheResults As Boolean = True) As System.Data.DataSet Implements IConnector.GetListItems
        Dim result As New DataSet()
        ' Duplicate values are queried once; each table is named by its value, and a DataSet takes
        ' no two tables of the same name.
        For Each value As String In matchValues.Distinct()
            ' The key holds everything that shapes the query, for example
            ' "site|Orders|Code|A17||100|Code,Title", where the empty part is an empty folder
            ' name.
            Dim key As String = String.Join("|", siteUrl, list, matchField.Name, value, folderName, rowLimit, String.Join(",", selectFields.Select(Function(f) f.Name)))
            Dim table As DataTable = Nothing
            ' Without cacheResults the cache is neither read nor filled.
            If Not (cacheResults AndAlso _lookupCache.TryGet(key, table)) Then
                table = QueryItems(siteUrl, list, New XElement("Eq", New XElement("FieldRef", New XAttribute("Name", matchField.Name)),
                                                                   New XElement("Value", New XAttribute("Type", "Text"), value)), selectFields, rowLimit, folderName)
                If cacheResults Then _lookupCache.Add(key, table)
            End If
            ' A copy is renamed and added, since a table can belong to only one DataSet and the
            ' cached one must keep its state.
            table = table.Copy()
            table.TableName = value
            result.Tables.Add(table)
        Next
        Return result
    End Function

    ''' <summary>The items whose matchField begins with the value (all items for an empty value).</summary>
    Public Function GetListItemsAutocomplete(ByVal siteUrl As Uri, ByVal list As String, ByVal matchField As IBackendField, ByVal value As String, ByVal selectFields As List(Of IBackendField), ByVal maxResults As Integer) As DataTable
        Dim condition As XElement = Nothing
        ' An empty value leaves out the Where clause, so the first maxResults items of the list
        ' come back.
        If Not String.IsNullOrEmpty(value) Then
            condition = New XElement("BeginsWith", New XElement("FieldRef", New XAttribute("Name", matchField.Name)),
                                     New XElement("Value", New XAttribute("Type", "Text"), value))
        End If
        Return QueryItems(siteUrl, list, condition, selectFields, maxResults, "")
    End Function

    ''' <summary>
    ''' GetListItems and GetListItemsAutocomplete both build their tables here; the columns come
    ''' from selectFields, not from the answer.
    ''' </summary>
    Private Function QueryItems(ByVal siteUrl As Uri, ByVal list As String, ByVal condition As XElement, ByVal selectFields As List(Of IBackendField), ByVal rowLimit As Integer, ByVal folderName As String) As DataTable
        Dim query As New XElement("Query")
        If condition IsNot Nothing Then query.Add(New XElement("Where", condition))
        Dim viewFields As New XElement("ViewFields", selectFields.Select(Function(f) New XElement("FieldRef", New XAttribute("Name", f.Name))))
        Dim options As New XElement("QueryOptions")
        ' A folder limits the query to that folder of the list.
        If Not String.IsNullOrEmpty(folderName) Then options.Add(New XElement("Folder", folderName))
        Dim table As New DataTable()
        For Each field As IBackendField In selectFields
            ' A column is added once per field name, even when a name is listed twice.
            If Not table.Columns.Contains(field.Name) Then table.Columns.Add(field.Name)
        Next
        ' The row limit is written with the invariant culture.
        For Each row As XElement In Rows(GetListsService(siteUrl).GetListItems(list, Nothing, query, viewFields, rowLimit.ToString(CultureInfo.InvariantCulture), options, Nothing))
            Dim dataRow As DataRow = table.NewRow()
            For Each column As DataColumn In table.Columns
                ' The Lists service prefixes each column with "ows_": the column Title is read
                ' from ows_Title, a missing attribute giving an empty string.
                dataRow(column) = row.AttributeOrDefault("ows_" & column.ColumnName, String.Empty)
            Next
            table.Rows.Add(dataRow)
        Next
        Return table
    End Function

#End Region

#Region " Taxonomy "

    ''' <summary>
    ''' Terms of the taxonomy field's term set whose labels match each name.
    ''' </summary>
    Public Function GetTermIdsMetadata(ByVal names() As String, ByVal source As TaxonomySource, ByVal match As MatchType, ByVal lcid As Integer, ByVal cacheResults As Boolean) As QueryResult
        ' Matches are kept only when their TM's a24 equals the term set id; the result size is
        ' unlimited and a missing term is never added.
        Return QueryTerms(names, Integer.MaxValue, lcid, match, False, Function(tm) String.Equals(tm.AttributeOrDefault("a24", ""), source.TermSetId, StringComparison.OrdinalIgnoreCase), cacheResults, source.TermSetId)
    End Function

    ''' <summary>
    ''' Terms of the keywords term set whose labels match each name; in an open set a missing keyword is added.
    ''' </summary>
    Public Function GetTermIdsKeywords(ByVal names() As String, ByVal resultSize As Integer, ByVal lcid As Integer, ByVal match As MatchType, ByVal open As Boolean) As QueryResult
        ' A missing keyword can be added only for an exact match in an open set; these results are
        ' never cached.
        Return QueryTerms(names, resultSize, lcid, match, open AndAlso match = MatchType.ExactMatch, Function(tm) tm.AttributeOrDefault("a69", "") = "true", False, "keywords")
    End Function

    Private Function QueryTerms(ByVal names() As String, ByVal resultSize As Integer, ByVal lcid As Integer, ByVal match As MatchType, ByVal addIfNotFound As Boolean,
                                ByVal inSet As Func(Of XElement, Boolean), ByVal cacheResults As Boolean, ByVal setKey As String) As QueryResult
        ' The key joins the set key, LCID and match with the names joined by semicolons.
        Dim key As String = String.Join("|", setKey, lcid, match, String.Join(";", names))
        Dim result As QueryResult = Nothing
        ' A cached result is the same object every later caller receives.
        If cacheResults AndAlso _termsCache.TryGet(key, result) Then Return result
        result = New QueryResult()
        Dim service As TaxonomywebserviceSoapClient = GetTaxonomyService(_siteUrl)
        For Each name As String In names
            ' One service call per name; the MatchType value is passed as the StringMatchOption of
            ' the same number.
            Dim answer As String = service.GetTermsByLabel(name, lcid, CType(match, StringMatchOption), resultSize, Nothing, addIfNotFound)
            ' A term is kept once for each TM that passes inSet, each copy with that TM's path.
            Dim terms = From t As XElement In XElement.Parse(answer).Elements("T")
                        From tm As XElement In t.Descendants("TM") Where inSet(tm)
                        Select New Term With {.Id = t.AttributeOrDefault("a9", ""), .Name = t.Descendants("TL").First().AttributeOrDefault("a32", ""), .Path = tm.AttributeOrDefault("a40", "")}
            ' Results are grouped by the name that found them.
            result.AddRange(name, terms.ToList())
        Next
        If cacheResults Then _termsCache.Add(key, result)
        Return result
    End Function

    ''' <summary>The term set of the taxonomy source as the taxonomy service returns it (XML).</summary>
    Public Function GetTermSet(ByVal source As TaxonomySource, ByVal lcid As Integer, ByVal cacheResults As Boolean) As String
        ' Keyed by SspId, term set id and LCID.
        Dim key As String = String.Join("|", source.SspId, source.TermSetId, lcid)
        Dim termSet As String = Nothing
        If cacheResults AndAlso _termsetCache.TryGet(key, termSet) Then Return termSet
        ' Each argument is a one-element XML list for this single term set, serialised without
        ' formatting.
        termSet = GetTaxonomyService(_siteUrl).GetTermSets(
            New XElement("sspIds", New XElement("sspId", source.SspId)).ToString(SaveOptions.DisableFormatting),
            New XElement("termSetIds", New XElement("termSetId", source.TermSetId)).ToString(SaveOptions.DisableFormatting),
            lcid,
            New XElement("timeStamps", New XElement("timeStamp", DateTime.MinValue.Ticks)).ToString(SaveOptions.DisableFormatting),
            New XElement("versions", New XElement("version", 1)).ToString(SaveOptions.DisableFormatting))
        If cacheResults Then _termsetCache.Add(key, termSet)
        Return termSet
    End Function

    ''' <summary>Every term of the taxonomy source's term set.</summary>
    Public Function GetAllTermsInSet(ByVal source As TaxonomySource, ByVal lcid As Integer, ByVal cacheResults As Boolean) As ReadOnlyCollection(Of Term)
        ' Shares GetTermSet's cache; each term's path is that of its first TM, or Nothing when it
        ' has none.
        Dim termSet As XElement = XElement.Parse(GetTermSet(source, lcid, cacheResults))
        Return (From t As XElement In termSet.Descendants("T")
                Select New Term With {.Id = t.AttributeOrDefault("a9", ""), .Name = t.Descendants("TL").First().AttributeOrDefault("a32", ""),
                                      .Path = t.Descendants("TM").Select(Function(tm) tm.AttributeOrDefault("a40", "")).FirstOrDefault()}).ToList().AsReadOnly()
    End Function

#End Region

End Class
