Imports System.Net
Imports System.Text.RegularExpressions
Imports Galtarix.SharePoint.ConnectorInterface
Imports System.ServiceModel
Imports System.Xml
Imports System.Xml.Linq
Imports System.Globalization
Imports Galtarix.SharePoint.Connector.SP.Lists
Imports Galtarix.TAPCommon.TAPLib

Imports Microsoft.SharePoint.Client
Imports Galtarix.SharePoint.Connector.SP
Imports Microsoft.SharePoint.Client.Taxonomy
''' <summary>
''' Container related methods of the Connector class.
''' </summary>
''' <remarks></remarks>
Partial Friend Class Containers

    ''' <summary>
    ''' This is message text, not a numeric code. It is matched by substring against the fault
    ''' detail.
    ''' </summary>
    Private Const VALUE_OUT_OF_RANGE_CODE As String = "Value does not fall within the expected range."
    Private ReadOnly _connector As Connector
    Private ReadOnly _fieldFactory As FieldFactory
    Private Shared _itemPathIdMap As New Hashtable()

    Sub New(connector As Connector)
        _connector = connector
        ' The factory shares this connector, so fields are built with the same service
        ' settings.
        _fieldFactory = New FieldFactory(_connector)
    End Sub

    ''' <summary>
    '''  Gets the site (root or sub site) information of the specified URL. If a URL that is not a site is specified 
    '''  the site that would be the parent of the folder/library is returned.
    ''' </summary>
    ''' <param name="url">The URL for which site information is obtained.  It be only the site to the site collection. If the URL is not a site then the container
    ''' will be returned.</param>
    ''' <returns>A <see cref="BackendContainer">BackendContainer</see> object representing the site. Alternatively, if
    ''' a URL is specified that is not a site, null returned.</returns>
    Friend Function GetSite(url As Uri) As BackendContainer
        'Workaround Allow fake UI portal to indicate root web by passing site URL.
        'This path is NOT relative - it comes from the spUrl variable in the portal definition.
        'At present (August 2008) there is no way to submit an empty-path URL to the Galtarix portal server.

        Dim root As Boolean = (url = _connector.SiteURL)

        ' Failures either become ConnectionTargetException or, when the web does not exist, an
        ' empty BackendContainer. Callers must tell the empty container apart from a real
        ' site.
        Try
            Dim webs As SP.Webs.WebsSoapClient = _connector.GetWebsService(url)
            ' "." asks the service for the web at the service's own URL, which is the URL
            ' passed in.
            Dim web As XmlNode = webs.GetWeb(".").ToXmlElement
            If web Is Nothing Then
                Throw New ConnectionTargetException(My.Resources.AccessWebServiceFailed, url)
            End If

            Return New BackendContainer(False, web.Attributes("Url").Value, _
                web.Attributes("Title").Value, New Uri(web.Attributes("Url").Value), IBackendContainer.TypeEnum.Site)
        Catch ex As EndpointNotFoundException

            'A relative site URL or invalid is trying to be passed.  So instead of constructing the full Uri we now 
            'return a connection exception. 
            Throw New ConnectionTargetException(ex.Message, ex, url, Nothing)

        Catch ex As FaultException

            ' This detail code is treated as a missing web and answered with an empty
            ' container, not an error.
            If ex.SoapExceptionDetail.Contains("0x82000001") Then
                'A webUrl is specified but does not exist, WSS 3.0 and MOSS 2007
                Return New BackendContainer
            Else
                Throw New ConnectionTargetException(My.Resources.AccessWebServiceFailed, ex, url)
            End If

        Catch ex As WebException

            'MOSS 2010.  If the specified site is present, the webs service works
            'even if some sites in the site collection are missing certain features.
            'In this case, attempting to use the webs service generates an exception that
            'corresponds to a 404 web exception.

            If ex.Status = WebExceptionStatus.ProtocolError AndAlso CType(ex.Response, HttpWebResponse).StatusCode = System.Net.HttpStatusCode.NotFound Then

                'The specified URL maps to a site that does not exist.
                Return New BackendContainer
            End If

            Throw New ConnectionTargetException(My.Resources.AccessWebServiceFailed, ex, url)

        'webs.GetWeb returns null if the URL is an existing web of a missing feature in 
        'Galtarix.SharePoint.Connector.SP.2007.
        Catch ex As InvalidOperationException

            'Galtarix.SharePoint.Connector.SP.2010 throws an InvalidOperationException if the URL is a web with missing features 
            Throw New ConnectionTargetException(My.Resources.AccessWebServiceFailed, ex, url)

        Catch ex As UriFormatException

            ' Malformed URL errors are reported against the connector's SiteURL, not the URL
            ' requested.
            Throw New ConnectionTargetException(My.Resources.InvalidURL, ex, _connector.SiteURL)
        Catch ex As ProtocolException

            Throw New ConnectionTargetException(My.Resources.InvalidURL, ex, _connector.SiteURL)
        End Try
    End Function

    ''' <summary>
    '''  Gets a list of the sites in a site collection (root or sub site) information of the specified URL.
    ''' </summary>
    ''' <param name="url">The URL for which site information is obtained.</param>
    ''' <returns>A <see cref="List(Of IBackendContainer)">List of BackendContainer</see> object representing the site(s) for the given URL. 
    ''' Returns NULL in case of any exception.</returns>
    Public Function GetSiteCollection(url As Uri) As List(Of IBackendContainer)
        Dim websDs As XmlElement = Nothing
        ' Any failure returns Nothing instead of throwing, so callers must check for Nothing.
        Try
            websDs = _connector.GetWebsService(url).GetWebCollection.ToXmlElement
        Catch
            Return Nothing
        End Try
        'Create links in ws to all sites returned.
        Dim ws As New List(Of IBackendContainer)
        Dim site As BackendContainer = Nothing
        For Each webNode As XmlNode In websDs.ChildNodes
            site = New BackendContainer(False, webNode.Attributes("Url").Value, webNode.Attributes("Title").Value, 
                                                                     New Uri(webNode.Attributes("Url").Value), IBackendContainer.TypeEnum.Site)
            ws.Add(site)
        Next
        Return ws
    End Function
    ''' <summary>
    '''  Gets a list of the Libraries in a site collection specified by URL.
    ''' </summary>
    ''' <param name="url">The address of the site collection from which to retrieve the document library information </param>
    ''' <returns>A list of <see cref="IBackendLibrary">IBackendLibrary</see> objects that represent the information about the 
    ''' Libraries present in the specified site collection.</returns>
    ''' <remarks>Returns null in case of any exception.
    ''' </remarks>
    Public Function GetLibraryCollection(url As Uri) As List(Of IBackendLibrary)
        Dim listsDS As XmlElement
        ' Same rule as GetSiteCollection: every exception yields Nothing.
        Try
            listsDS = _connector.GetListsService(url).GetListCollection.ToXmlElement
        Catch
            'Suppress all exceptions from the WebService if it is from 2010, Ignore the failure
            Return Nothing
        End Try
        Return (From l As XmlNode In listsDS.ChildNodes).Select(Function(i) LibraryFromNode(url, i)).ToList
    End Function

    ''' <summary>
    ''' Gets information about the document library represented by the provided URL.  If the URL is not for a document library an empty library object is returned.
    ''' </summary>
    ''' <param name="url">The library's URL for which to obtain information.</param>
    ''' <returns>An <see cref="IBackendLibrary">IBackendLibrary</see> object representing information about the library.  If the URL does not represent a library
    ''' an empty library object is returned.</returns>
    Friend Function GetLibrary(url As Uri) As IBackendLibrary
        Try
            ' url.Parent addresses the site's Lists service, and the last segment names the
            ' list.
            Dim libraryNode As XmlNode = _connector.GetListsService(url.Parent).GetList(url.LastSegment()).ToXmlElement
            Return LibraryFromNode(url.Parent, libraryNode)
        Catch ex As System.ServiceModel.Security.MessageSecurityException
            'This exception is potentially caused by disabling NTLM V1 on the Galtarix Capture Server.
            Throw New ConnectionTargetException(ex.Message, _connector.SiteURL)
        Catch ex As EndpointNotFoundException
            'Calling a webservice with a web url with illegal path chars, results in
            'A System.ServiceModel.EndpointNotFound exception, which has no ErrorCode to act on
            'and no Response object from which to decide to throw a ConnectionTargetException
            Return New BackendLibrary()
        Catch ex As FaultException
            Throw New ConnectionTargetException(My.Resources.AccessListServiceFailed & url.OriginalString, ex, _connector.SiteURL)
        Catch ex As WebException
            If ex.Status = WebExceptionStatus.ProtocolError Then
                ' Both 404 and 400 mean the URL is not a library, so an empty library is
                ' returned.
                If CType(ex.Response, HttpWebResponse).StatusCode = System.Net.HttpStatusCode.NotFound Or CType(ex.Response, HttpWebResponse).StatusCode = System.Net.HttpStatusCode.BadRequest Then
                    'If URL inputted is bogus URL, this method can run into HttpStatusCode.BadRequest
                    Return New BackendLibrary()
                Else
                    Throw New ConnectionTargetException(My.Resources.AccessListServiceFailed & url.OriginalString, ex, _connector.SiteURL)
                End If
            ElseIf ex.Status = WebExceptionStatus.KeepAliveFailure Then
                Throw New ConnectionTargetException(My.Resources.ConnectionLost, ex, _connector.SiteURL)
            Else
                Throw New ConnectionTargetException(My.Resources.AccessListServiceFailed & url.OriginalString, ex, _connector.SiteURL)
            End If
        Catch ex As InvalidOperationException
            ' Only InvalidOperationExceptions raised by the web service stack are wrapped.
            ' Others are rethrown unchanged, keeping their stack trace.
            If ex.Source = "System.Web.Services" Then
                'SP2010
                Throw New ConnectionTargetException(My.Resources.AccessListServiceFailed & url.OriginalString, ex, _connector.SiteURL)
            Else
                Throw
            End If
        Catch ex As UriFormatException
            Throw New ConnectionTargetException(My.Resources.InvalidURL, ex, _connector.SiteURL)
        Catch ex As ProtocolException
            Throw New ConnectionTargetException(My.Resources.InvalidURL, ex, _connector.SiteURL)
        End Try
    End Function

    Private Function LibraryFromNode(siteUrl As Uri, listnode As XmlNode) As IBackendLibrary
        Dim id As String = listnode.Attributes("ID").Value
        ' The library path is built from the list ID, not its title. The node must carry ID,
        ' Title, RequireCheckout, BaseType and Hidden, or a NullReferenceException follows.
        Dim library As New BackendLibrary(True, id, listnode.Attributes("Title").Value,
                                                 siteUrl.Append(id), IBackendContainer.TypeEnum.Library)
        library.RequireCheckout = listnode.Attributes("RequireCheckout").Value.Equals("True", StringComparison.OrdinalIgnoreCase)
        Dim bt As Integer
        ' A BaseType that is not numeric or not defined in the enum leaves library.BaseType at
        ' its default.
        If [Integer].TryParse(listnode.Attributes("BaseType").Value, bt) AndAlso [Enum].IsDefined(GetType(BaseType), bt) Then
            Select Case bt
                Case BaseType.GenericList
                    library.BaseType = BackendLibrary.LibraryBaseType.GenericList

                Case BaseType.DocumentLibrary
                    library.BaseType = BackendLibrary.LibraryBaseType.DocumentLibrary

                Case BaseType.DiscussionBoard
                    library.BaseType = BackendLibrary.LibraryBaseType.DiscussionBoard

                Case BaseType.Survey
                    library.BaseType = BackendLibrary.LibraryBaseType.Survey

                Case BaseType.Issue
                    library.BaseType = BackendLibrary.LibraryBaseType.Issue
            End Select
        End If
        ' This comparison is case-sensitive, unlike the RequireCheckout test above.
        library.Hidden = listnode.Attributes("Hidden").Value = "True"
        ' Fields are parsed only when the node has children. GetListCollection nodes may have
        ' none.
        If listnode.ChildNodes.Count > 0 Then
            library.Fields.AddRange(FieldsFromXml(XElement.Parse(listnode.OuterXml), siteUrl))
        End If
        Return library
    End Function


    ''' <summary>
    '''     Returns a collection of document set content types allowed by the specified document set.
    ''' </summary>
    ''' <param name="libraryUrl">The url of the library containing the document set.</param>
    ''' <param name="idFilter">The id of the document set content type.</param>
    ''' <returns>A collection of allowed document set content types.</returns>
    Friend Function GetContentTypes(libraryUrl As Uri, idFilter As String) As List(Of BackendContentType)
        Try
            Dim listNode As XElement = XElement.Parse(_connector.GetListsService(libraryUrl.Parent).GetListContentTypes(libraryUrl.LastSegment(), Nothing).ToXmlElement.OuterXml)
            Return GetContentTypes(listNode, idFilter)
        Catch ex As FaultException
            If ex.ListNotFound Then
                Throw New ContainerNotFoundException(String.Format(My.Resources.LibrayNotFound, libraryUrl.Parent.ToString()), libraryUrl.Parent.ToString())
            Else
                Throw New ConnectionTargetException(My.Resources.AccessGetListContentTypesFailed, ex, libraryUrl)
            End If
        Catch ex As System.ServiceModel.Security.MessageSecurityException
            Throw New UnauthorizedException(My.Resources.UnauthorizedGetListContentTypes, ex, _connector.UserName)
        End Try
    End Function

    ''' <summary>
    '''     Returns a collection of document set content types allowed by the specified document set.
    ''' </summary>
    ''' <param name="siteUrl">The url of the site containing the library containing the document set.</param>
    ''' <param name="idFilter">The id of the document set content type.</param>
    ''' <returns>A collection of allowed document set content types.</returns>
    Friend Function GetSiteContentTypes(siteUrl As Uri, idFilter As String) As List(Of BackendContentType)
        Try
            Dim listNode As XElement = XElement.Parse(_connector.GetWebsService(siteUrl).GetContentTypes().ToXmlElement.OuterXml)
            Return GetContentTypes(listNode, idFilter)
        Catch ex As FaultException
            If ex.ListNotFound Then
                Throw New ContainerNotFoundException(My.Resources.SiteNotFound & siteUrl.ToString() & ".", siteUrl.ToString())
            Else
                Throw New ConnectionTargetException(My.Resources.AccessWebServiceGetContentTypesFailed, ex, siteUrl)
            End If
        Catch ex As System.ServiceModel.Security.MessageSecurityException
            Throw New UnauthorizedException(My.Resources.UnauthorizedGetListContentTypes, ex, _connector.UserName)
        End Try
    End Function

    ''' <summary>
    '''     Processes the xml node to produce the collection of content types allowed by the content type that owns the node.
    ''' </summary>
    ''' <param name="listNode">The node to parse for content types.</param>
    ''' <param name="idFilter">The id of the document set content type.</param>
    ''' <returns>A collection of document set content types.</returns>
    Private Function GetContentTypes(listNode As XElement, idFilter As String) As List(Of BackendContentType)
        ' Content type ids of derived types start with their parent's id, so a prefix match
        ' returns idFilter itself together with every type derived from it.
        Dim listCTs = From ct As XElement In listNode.Elements() Let id = ct.Attribute("ID").Value Where id.StartsWith(idFilter)
                      Select New BackendContentType(ct.Attribute("Name").Value, id)
        Return listCTs.ToList
    End Function

    ''' <summary>
    ''' Completes information about a content type.
    ''' </summary>
    ''' <param name="libraryUrl">The library containing the content type.</param>
    ''' <param name="contentType">The content type for which to retrieve the fields.</param>
    ''' <remarks>Only fields of the content type which are also in the base columns collection of the library are retrieved.</remarks>
    Friend Sub GetContentTypeFields(libraryUrl As Uri, ByRef contentType As BackendContentType)
        Dim notFoundExceptionMessage = "Library not found in " + libraryUrl.Parent.ToString() + "."
        Try
            Dim contentTypeNode As XmlElement = _connector.GetListsService(libraryUrl.Parent).GetListContentType(libraryUrl.LastSegment(), contentType.Id).ToXmlElement
            GetContentTypeFields(libraryUrl.Parent, contentTypeNode, contentType)
        Catch ex As FaultException
            Dim soapExceptionDetail As String = ex.SoapExceptionDetail
            ' List-not-found is tested before the message text, so a missing library is never
            ' reported as an invalid content type id.
            If ex.ListNotFound Then
                Throw New ContainerNotFoundException(notFoundExceptionMessage, libraryUrl)
            ElseIf soapExceptionDetail.Contains(VALUE_OUT_OF_RANGE_CODE) Then 'This soap fault code is returned when Invalid contentType id is given. But not Invalid library
                'This is new for SP2013. In SP2010 a blank contentTypeNode was returned
                Throw New InvalidContentTypeException(My.Resources.ContentTypeIDNotFound, contentType.Name,
                        contentType.Id) 'Using contentType's Id for the message supplement.
            Else
                Throw New ConnectionTargetException(My.Resources.AccessGetListContentTypesFailed, ex, libraryUrl)
            End If
        Catch ex As System.ServiceModel.Security.MessageSecurityException
            Throw New UnauthorizedException(My.Resources.UnauthorizedGetListContentTypes, ex, _connector.UserName)
        Catch ex As WebException
            ' A 404 means the site or library path is missing, which is reported as
            ' ContainerNotFoundException.
            If ex.Status = WebExceptionStatus.ProtocolError AndAlso CType(ex.Response, HttpWebResponse).StatusCode = System.Net.HttpStatusCode.NotFound Then
                Throw New ContainerNotFoundException(notFoundExceptionMessage, libraryUrl)
            Else
                Throw New ConnectionTargetException(My.Resources.AccessGetListContentTypesFailed, ex, libraryUrl)
            End If
        Catch ex As InvalidOperationException
            'Galtarix.SharePoint.Connector.SP.2010 throws InvalidOperationException exception for Document libraries with odd names.
            If ex.Source = "System.Web.Services" Then
                Throw New ConnectionTargetException(My.Resources.AccessGetListContentTypesFailed, ex, libraryUrl)
            Else
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds the columns of a library document or folder content type to BackendContentType.
    ''' </summary>
    ''' <param name="site">The site containing the content type information in the XmlElement.</param>
    ''' <param name="listNode">The node are parsed for column information.</param>
    ''' <param name="contentType">The ContentType object to which column information should be added.</param>
    ''' <remarks></remarks>
    Private Sub GetContentTypeFields(site As Uri, listNode As XmlElement, ByRef contentType As BackendContentType)
        Dim element As XElement = XElement.Parse(listNode.OuterXml)
        ' Hidden and Digital Asset content types return early without touching
        ' contentType.Fields, so any fields it already holds stay in place.
        If element.Attribute("Group").Value = "_Hidden" Then
            'In this library, this content type is flagged as hidden so it is not available to create a folder.
            'It cannot be supported by batch class setup and therefore should not be added to the collection of
            'available content types.
            Return
        ElseIf element.Attribute("Group").Value = "Digital Asset Content Types" Then
            Return
        End If
        Dim fields As IEnumerable(Of IBackendField) = FieldsFromXml(element, site)
        ' Fields are replaced rather than merged. LoadNameId runs after them because it works
        ' from the new field set.
        contentType.Fields.Clear()
        For Each f As IBackendField In fields
            contentType.Fields.Add(f)
        Next
        contentType.LoadNameId()
    End Sub

    ''' <summary>
    ''' Builds a list of field objects from an xml view supplied by a SharePoint web service.
    ''' </summary>
    ''' <param name="element">The xml element that contains Field nodes that should be converted to Fields.</param>
    ''' <param name="site">The site that would help us determine if field is to be added </param>
    ''' <returns>An list of IBackendFields.</returns>
    Private Function FieldsFromXml(element As XElement, site As Uri) As IEnumerable(Of IBackendField)
        ' Accepts either a Fields element itself, as GetColumns returns, or a parent such as
        ' List or ContentType that contains one.
        Dim fieldNodes = If(element.Name.LocalName = "Fields", element, element.Element(Connector.SpNs + "Fields"))
        ' Fields without a StaticName are skipped. The query is lazy, so the factory runs only
        ' when the result is enumerated.
        Return From f As XElement In fieldNodes.Elements(Connector.SpNs + "Field") Where
               f.Attribute("StaticName") IsNot Nothing Select _fieldFactory.FieldFromElement(f, site)
    End Function

    ''' <summary>
    '''     Completes information about a document set content type.
    ''' </summary>
    ''' <param name="siteUrl">The site containing the content type to retrieve.</param>
    ''' <param name="contentType">The content type for which to retrieve the fields.</param>
    ''' <remarks>Only fields of the content type which are also in the base columns collection of the site are retrieved.</remarks>
    Friend Sub GetSiteContentTypeFields(siteUrl As Uri, ByRef contentType As BackendContentType)
        Dim notFoundExceptionMessage = "Site not found " + siteUrl.ToString() + "."
        Try
            Dim contentTypeNode As XmlElement = _connector.GetWebsService(siteUrl).GetContentType(contentType.Id).ToXmlElement
            GetContentTypeFields(siteUrl, contentTypeNode, contentType)
        Catch ex As FaultException
            Dim soapExceptionDetail As String = ex.SoapExceptionDetail
            If ex.ListNotFound Then
                Throw New ContainerNotFoundException(notFoundExceptionMessage, siteUrl)
            ElseIf soapExceptionDetail.Contains(VALUE_OUT_OF_RANGE_CODE) Then 'This soap fault code is returned when Invalid contentType id is given. But not Invalid library
                'This is new for SP2013. In SP2010 a blank contentTypeNode was returned
                Throw New InvalidContentTypeException(My.Resources.ContentTypeIDNotFound, contentType.Name, contentType.Id) 'Using contentType's Id for the message supplement.
            Else
                Throw New ConnectionTargetException(My.Resources.AccessGetListContentTypesFailed, ex, siteUrl)
            End If
        Catch ex As System.ServiceModel.Security.MessageSecurityException
            ' Credentials may be valid in the sense that the username, password pair is accepted but not for the specific site.
            Throw New UnauthorizedException(My.Resources.UnauthorizedWebService, ex, _connector.UserName)
        Catch ex As WebException
            If ex.Status = WebExceptionStatus.ProtocolError AndAlso CType(ex.Response, HttpWebResponse).StatusCode = System.Net.HttpStatusCode.NotFound Then
                Throw New ContainerNotFoundException(notFoundExceptionMessage, siteUrl)
            Else
                Throw New ConnectionTargetException(My.Resources.AccessWebServiceGetContentTypesFailed, ex, siteUrl)
            End If
        Catch ex As InvalidOperationException
            'Galtarix.SharePoint.Connector.SP.2010 throws InvalidOperationException exception for web with missing features 
            If ex.Source = "System.Web.Services" Then
                Throw New ConnectionTargetException(My.Resources.AccessWebServiceGetContentTypesFailed, ex, siteUrl)
            Else
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Tests if a node has an attribute with a specific value.  The tests are done in a case insensitive manner.
    ''' </summary>
    ''' <param name="node">The node to test for the existence of the given attribute name/value pair.</param>
    ''' <param name="attributeName">The name of the attribute to test.</param>
    ''' <param name="value">The attribute's value to test.</param>
    ''' <returns>True if the node has the attribute name and value, else false.</returns>
    Friend Function AttributeHasValueIgnoreCase(node As XmlNode, attributeName As String, value As String) As Boolean
        ' A missing attribute counts as false rather than throwing.
        If node.Attributes(attributeName) IsNot Nothing AndAlso node.Attributes(attributeName).Value.Equals(value, StringComparison.InvariantCultureIgnoreCase) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Get information about the subfolder specified url, containing information about parent folder, its path into libraryPath
    ''' </summary>
    ''' <param name="siteUrl">Url to the site that contains the Library.</param>
    ''' <param name="libraryName">Name of the library to look for the folder.</param>
    ''' <param name="folder">Path of the subfolder(s) to query for.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '''<exception cref="ContainerNotFoundException">The folder is not found or its path is invalid.</exception>
    Friend Function GetFolder(siteUrl As Uri, libraryName As String, folder As String) As IBackendContainer
        Dim trimChars As Char() = {"/"c, "\"c}
        folder = folder.Trim(trimChars)
        ' Example: "A/B/C" gives group 1 "A/B/", so folderPath is "A/B" and folderName is "C".
        ' "C" alone gives folderPath "" and folderName "C".
        Dim pathMatch As Match = Regex.Match(folder, "^(.*[/\\])?([^/\\]*)$")
        Dim folderPath As String = pathMatch.Groups(1).Value.Trim(trimChars)
        Dim folderName As String = pathMatch.Groups(2).Value
        'Make a CAML query to return 1 folder with the given Name. This will filter folders matching the
        'whole path, but will include folders with the same name if all path segments were not passed.
        Dim caml As New XElement("Query", New XElement("Where", New XElement("And",
                  New XElement("Eq", New XElement("FieldRef", New XAttribute("Name", "FileLeafRef")),
                               New XElement("Value", New XAttribute("Type", "Text"), folderName)),
                  New XElement("Eq", New XElement("FieldRef", New XAttribute("Name", "FSObjType")),
                               New XElement("Value", New XAttribute("Type", "Lookup"), "1")))))
        Dim lists As ListsSoapClient = _connector.GetListsService(siteUrl)
        'Get the URL segment of the library root folder.
        Dim libNode As XElement = XElement.Parse(lists.GetList(libraryName).ToXmlElement.OuterXml)
        ' Keeps only the last segment of RootFolder. For example "/sites/x/Docs" gives "Docs",
        ' which becomes the prefix of the Folder query option.
        Dim libUrl As String = Regex.Match(libNode.Attribute("RootFolder").Value, "[^/]+$").Value
        Dim queryOptions As New XElement("QueryOptions")
        If Not String.IsNullOrEmpty(folderPath) Then
            queryOptions.Add(New XElement("Folder", String.Concat(libUrl, "/", folderPath)))
        End If
        Try
            Dim listsDs As XmlNode = lists.GetListItems(libraryName, String.Empty, caml, Nothing, Nothing, queryOptions, Nothing).ToXmlElement
            Dim ns As XNamespace = "#RowsetSchema"
            Dim foundFolders = From l As XElement In XElement.Parse(listsDs.InnerXml).Elements(ns + "row") Select New BackendFolder(_connector.SiteURL, l)
            ' Single requires exactly one row. Zero rows or several same-named folders raise
            ' an InvalidOperationException.
            Return foundFolders.Single
        Catch ex As FaultException
            'When the library does not exist an "Invalid view. The view for the list does not exist" exception
            'when CAML containing FSObjType is passed... This differs from Pre-2007 web services which typically return an empty result set.
            If ex.ListNotFound Then
                Throw New ContainerNotFoundException(String.Format(My.Resources.LibrayNotFound, siteUrl.ToString()), libraryName)
            End If
            Throw New ConnectionTargetException(My.Resources.AccessGetListItemsFailed, ex, _connector.SiteURL)
        Catch ex As System.ServiceModel.Security.MessageSecurityException
            Throw New UnauthorizedException(My.Resources.UnauthorizedGetListItems, ex, _connector.SiteURL.ToString())
        Catch ex As InvalidOperationException
            'Single throws an InvalidOperationException if the folder path is bogus specified 
            Throw New ContainerNotFoundException(My.Resources.FolderNotFound, folder)
        Catch ex As UriFormatException
            Throw New ConnectionTargetException(My.Resources.InvalidURL, ex, _connector.SiteURL)
        End Try
    End Function

    ''' <summary>
    '''  Gets a list of the folders in a library specified by URL. 
    ''' </summary>
    ''' <param name="url">The URL of the library from which to retrieve the folder collection(its immediate sub-folders and then the library root). </param>
    ''' <returns>A List of <see cref="IBackendContainer">IBackendContainer Objects</see>. Returns
    ''' Nothing if the url passed is invalid.</returns>
    Public Function GetFolderCollection(url As Uri, listName As String, libPath As String, rowLimit As String) As List(Of IBackendContainer)
        Dim queryOptions As XElement = Nothing
        If libPath IsNot Nothing Then
            queryOptions = New XElement("QueryOptions", New XElement("Folder", libPath))
        End If

        'CAML query to return the items in a document library which do not contain a value in the Document Icon field (this is what happens in case of folders).
        Dim camlforFolder As XElement = New XElement("Query", New XElement("Where", New XElement("And",
                                                             New XElement("IsNull", New XElement("FieldRef", New XAttribute("Name", "DocIcon"))),
                                                                  New XElement("Eq", New XElement("FieldRef", New XAttribute("Name", "FSObjType")),
                                                                  New XElement("Value", New XAttribute("Type", "Lookup"), "1")))))
        Dim viewFields As XElement = New XElement("ViewFields", New XElement("FieldRef", New XAttribute("Name", "LinkFilename")),
                                                New XElement("FieldRef", New XAttribute("Name", "DocIcon")),
                                                New XElement("FieldRef", New XAttribute("Name", "UniqueId")),
                                                New XElement("FieldRef", New XAttribute("Name", "FileLeafRef")),
                                                New XElement("FieldRef", New XAttribute("Name", "FileRef")),
                                                New XElement("FieldRef", New XAttribute("Name", "ID")),
                                                New XElement("FieldRef", New XAttribute("Name", "HTML File Type")))

        ' There is no Try here; service failures reach the caller unwrapped.
        Dim listsDs As XmlElement = _connector.GetListsService(url).GetListItems(listName, Nothing, camlforFolder, viewFields, rowLimit, queryOptions, String.Empty).ToXmlElement
        Dim ns As XNamespace = "#RowsetSchema"
        'Retrieve Folder elements from the doc shared by appending relative folder path to sitecollection path to get the exact folder.Path 
        Dim referenceUriToGetFolderPath As Uri
        If url.AbsolutePath = "/" Then
            referenceUriToGetFolderPath = _connector.SiteURL
        Else
            referenceUriToGetFolderPath = New Uri(url.ToString.Replace(url.AbsolutePath, ""))
        End If
        Dim folders = (From l As XElement In XElement.Parse(listsDs.InnerXml).Elements(ns + "row") Select New BackendFolder(referenceUriToGetFolderPath, l))
        Dim folderCollection As New List(Of IBackendContainer)
        For Each folder As BackendFolder In folders
            ' Only rows that BackendFolder classifies as Folder are returned.
            If folder.ContainerType = IBackendContainer.TypeEnum.Folder Then
                folderCollection.Add(folder)
            End If
        Next
        Return folderCollection
    End Function

    ''' <summary>
    ''' Extracts the folder path portion of the site url.
    ''' </summary>
    ''' <param name="siteUrlDest">Site URL</param>
    ''' <param name="folderUrlDest">Folder URL</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFolderSegment(ByRef siteUrlDest As Uri, ByRef folderUrlDest As Uri) As String
        Dim siteUrlDestWithSlash As Uri = Nothing
        Dim folderDest As String
        Dim segIndex As Integer
        Dim folderSegment As String

        ' MakeRelativeUri needs the trailing slash, or the site's last segment would be
        ' counted as part of the relative path.
        If Not siteUrlDest.AbsoluteUri.EndsWith("/") Then
            siteUrlDestWithSlash = New Uri(siteUrlDest.AbsoluteUri + "/")
        Else
            siteUrlDestWithSlash = siteUrlDest
        End If

        folderDest = siteUrlDestWithSlash.MakeRelativeUri(folderUrlDest).ToString()
        segIndex = folderDest.IndexOf("/")
        folderSegment = folderDest.Substring(segIndex, folderDest.Length - segIndex)

        Return folderSegment
    End Function

    ''' <summary>
    ''' Create the specified folder within the parent container.
    ''' </summary>
    ''' <param name="libraryIdUrl">The URL of the library to contain the new folder.</param>
    ''' <param name="folderPath">The URL of the parent folder to contain this new folder.</param>
    ''' <param name="newFolderName">Name of the new folder.</param>
    ''' <param name="contentType">The content type of the folder to create.</param>
    ''' <param name="folderAttributes">The properties of the folder to be created.</param>
    ''' <remarks></remarks>
    Friend Sub CreateFolder(libraryIdUrl As Uri, libraryUrl As Uri, folderPath As String, newFolderName As String, contentType As String, folderAttributes As List(Of KeyValuePair(Of String, String)))
        Dim newFolderPath As String
        Dim batch As XElement
        Dim listItemUpdateResults As XmlNode

        ' The name is validated before any service call, so an invalid name fails without a
        ' round trip. The check trims only its own copy; the untrimmed name is what gets sent.
        CheckFolderName(IBackendContainer.TypeEnum.Folder, newFolderName)

        If String.IsNullOrEmpty(folderPath) Then
            newFolderPath = newFolderName
        Else
            newFolderPath = String.Concat(folderPath, "/", newFolderName)
        End If

        ' BaseName carries the full relative path, for example "A/B/New", so the folder is
        ' created under A/B rather than at the library root.
        batch = New XElement("Batch", New XAttribute("OnError", "Return"),
                             New XAttribute("RootFolder", ""),
                             New XAttribute("DateInUtc", "True"),
                             New XElement("Method", New XAttribute("ID", "1"), New XAttribute("Cmd", "New"),
                                          New XElement("Field", New XAttribute("Name", "ID"), "New"),
                                          New XElement("Field", New XAttribute("Name", "FSObjType"), "1"),
                                          New XElement("Field", New XAttribute("Name", "ContentType"), contentType),
                                          New XElement("Field", New XAttribute("Name", "BaseName"), newFolderPath)))
        ' folderAttributes must not be Nothing here, because the query enumerates it.
        ' UpdateFolderAttributes checks for Nothing, but this method does not.
        batch.Element("Method").Add(
            From att In folderAttributes
            Select New XElement("Field", New XAttribute("Name", att.Key), att.Value))
        Try
            listItemUpdateResults = _connector.GetListsService(libraryIdUrl.Parent).UpdateListItems(libraryIdUrl.LastSegment, batch).ToXmlElement
            CheckCreateFolderResults(IBackendContainer.TypeEnum.Folder, listItemUpdateResults, libraryIdUrl, folderPath, newFolderName)
        Catch ex As System.ServiceModel.Security.MessageSecurityException
            Throw New UnauthorizedException(My.Resources.UnauthorizedGetListItems, ex, _connector.SiteURL.ToString())
        Catch ex As FaultException
            If ex.ListNotFound Then
                Throw New ContainerNotFoundException(String.Format(My.Resources.LibrayNotFound, libraryUrl.AbsoluteUri), libraryUrl.AbsoluteUri, Nothing)
            End If
            Throw New ConnectionTargetException(My.Resources.AccessGetListItemsFailed & ex.SoapExceptionDetail, ex, libraryUrl.ToString())
        Catch ex As InvalidOperationException

            If ex.Source = "System.Web.Services" Then
                Throw New ConnectionTargetException(My.Resources.DomainServerDown, ex, _connector.SiteURL)
            Else
                Throw
            End If
        Catch ex As UriFormatException
            Throw New ConnectionTargetException(My.Resources.InvalidURL, ex, _connector.SiteURL)
        Catch ex As FolderAlreadyExistsException
            Dim LibraryBaseName As String = libraryUrl.LastSegment()
            UpdateBlankFields(libraryIdUrl.Parent, LibraryBaseName, newFolderName, folderPath, folderAttributes)
        End Try
    End Sub

    ''' <summary>
    ''' Checks that a new Folder or DocSet name is valid or returns an exception with a reason why not.
    ''' </summary>
    ''' <param name="objectType"></param>
    ''' <param name="newObjectName"></param>
    ''' <remarks></remarks>
    Private Sub CheckFolderName(objectType As IBackendContainer.TypeEnum, newObjectName As String)
        Dim name As String = "Folder"
        If objectType = IBackendContainer.TypeEnum.DocumentSet Then
            name = "Document set"
        End If

        newObjectName = newObjectName.Trim()
        If Regex.Match(newObjectName, "[~""#%&*:<>?/\\{|}]").Success _
            Or newObjectName = String.Empty Then
            Throw New InvalidFolderNameException(String.Format(My.Resources.InvalidCharacter, name), newObjectName)
        End If
        If newObjectName.Contains("..") Then
            Throw New InvalidFolderNameException(String.Format(My.Resources.NameContainConsecutiveDots, name), newObjectName)
        End If
        If newObjectName.StartsWith(".") Then
            Throw New InvalidFolderNameException(String.Format(My.Resources.NameStartWithADot, name), newObjectName)
        End If
        If newObjectName.EndsWith(".") Then
            Throw New InvalidFolderNameException(String.Format(My.Resources.NameEndWithADot, name), newObjectName)
        End If
    End Sub

    Private Sub CheckCreateFolderResults(objectType As IBackendContainer.TypeEnum, resultsNode As XmlNode, libraryIdUrl As Uri, folderPath As String, newObjectName As String)
        Dim listItemAlreadyExists As Long = Long.Parse("8107090D", NumberStyles.HexNumber)
        Dim invalidFileName As Long = Long.Parse("81020073", NumberStyles.HexNumber)
        Dim accessDenied As Long = Long.Parse("80070005", NumberStyles.HexNumber)
        Dim itemNotFound As Long = Long.Parse("80070003", NumberStyles.HexNumber)
        Dim accessControl As Long = Long.Parse("8107026F", NumberStyles.HexNumber)
        Dim pathTooLong As Long = Long.Parse("800700CE", NumberStyles.HexNumber)
        Dim errorCode As String = resultsNode("Result")("ErrorCode").InnerText
        ' ErrorCode must carry a two-character prefix, which is cut before the hex parse. For
        ' example "0x81020073" is parsed from "81020073". Eight hex digits always fit in a
        ' positive Long.
        Dim errorCodeValue As Long = Long.Parse(errorCode.Substring(2), NumberStyles.HexNumber)

        ' Zero means success. The already-exists code is kept apart from the other errors so
        ' that callers can catch FolderAlreadyExistsException and decide whether to continue.
        If errorCodeValue <> 0 AndAlso errorCodeValue <> listItemAlreadyExists Then
            Dim name As String = "Folder"
            If objectType = IBackendContainer.TypeEnum.DocumentSet Then
                name = "Document set"
            End If
            Select Case errorCodeValue
                Case invalidFileName
                    Throw New InvalidFolderNameException(String.Format(My.Resources.InvalidCharacter, name), folderPath)
                Case accessDenied
                    Throw New AccessDeniedException(String.Format(My.Resources.UserLackAuthorization, name.ToLower), folderPath)
                Case itemNotFound, accessControl
                    ' This call never returns normally. It always throws either a more
                    ' specific exception or CreateFolderException.
                    CreateFolder_HandleParentFolderNotThereError(libraryIdUrl, folderPath, newObjectName, resultsNode)
                Case pathTooLong
                    Throw New FolderNameOrPathTooLongException(String.Format(My.Resources.NameTooLong, name.ToLower), folderPath)
                Case Else
                    Dim errorText As String = resultsNode("Result")("ErrorText").InnerText
                    Throw New CreateFolderException(errorText, folderPath, "", resultsNode)
            End Select
        ElseIf errorCodeValue = listItemAlreadyExists Then
            Throw New FolderAlreadyExistsException(My.Resources.FolderExist)
        End If
    End Sub

    ''' <summary>
    ''' Every path through this method throws. It only picks the most specific exception it can.
    ''' </summary>
    Private Sub CreateFolder_HandleParentFolderNotThereError(libraryUrl As Uri, folderPath As String, folderName As String, resultsNode As XmlNode)
        'Unfortunately this difference folder not found error (304 or 2068) can also occur if folderPath has already been
        'appended with the library root. To return a more reasonable error we see if it is caused by a bad folderPath
        Dim library As IBackendLibrary
        Dim parentFolder As IBackendContainer
        Try
            library = GetLibrary(libraryUrl)
        Catch
            Throw New CreateFolderException(My.Resources.CreateFolderFailed, folderPath, "", resultsNode)
        End Try
        ' GetLibrary returns an empty library, with Id "", for a 404 or 400 response. In that
        ' case no folder lookup is attempted. GetFolder itself throws
        ' ContainerNotFoundException when no single folder matches.
        If library.Id <> "" Then
            parentFolder = GetFolder(libraryUrl.Parent, libraryUrl.LocalPath.Trim("/"c), folderPath)
            If parentFolder.Id = "" Then
                Throw New ContainerNotFoundException(My.Resources.ParentFolderNotFound, library.Path.ToString() + folderPath)
            End If
            'Note that folder names beginning with a period will encounter the same error.
        End If
        Throw New CreateFolderException(My.Resources.CreateFolderFailed, folderPath, "", resultsNode)
    End Sub

    ''' <summary>
    '''  Gets a list of the site columns available in the provided site . 
    ''' </summary>
    ''' <param name="url">The address of the site from which to retrieve the site column information </param>
    ''' <returns>A list of <see cref="IBackendField">IBackendField</see> objects that represent the site columns present in the
    ''' specified site </returns>
    ''' <remarks>Does not return a newly created site column until the Windows Service restarts.
    ''' </remarks>
    Public Function GetSiteColumnCollection(url As Uri) As List(Of IBackendField)
        Dim siteDS As XElement = Nothing
        siteDS = _connector.GetWebsService(url).GetColumns
        Return FieldsFromXml(siteDS, url).ToList
    End Function

    ''' <summary>
    '''  Gets a list of the library columns present in the specified library, in the provided site.
    ''' </summary>
    ''' <param name="url">The address of the site from which to retrieve the library column information </param>
    ''' <param name="listName">The internal name of the library from which to retrieve the columns </param>
    ''' <returns>A list of <see cref="IBackendField">IBackendField</see> objects that represent the library columns present in the
    ''' specified library</returns>
    ''' <remarks>Does not return a newly created column until the Windows Service restarts.
    ''' </remarks>
    Public Function GetLibraryColumnCollection(url As Uri, listName As String) As List(Of IBackendField)
        Dim ListDS As XElement = Nothing
        ListDS = _connector.GetListsService(url).GetList(listName)
        Return FieldsFromXml(ListDS, url).ToList

    End Function

    ''' <summary>
    '''     Returns a list of document set content types allowed by the specified document set.
    ''' </summary>
    ''' <param name="libraryUrl">The Url of the library owning the document set.</param>
    ''' <param name="docSetContentType">Id of the document set content type.</param>
    ''' <returns>List of allowed document set content types.</returns>
    ''' <remarks>
    '''     The client object model is used to retrieve the list of acceptable document set content types.
    ''' </remarks>
    Public Function GetAllowedContentTypes(libraryUrl As Uri, docSetContentType As BackendContentType) As List(Of BackendContentType)
        Dim backendContentTypes As List(Of BackendContentType)
        Using clientContext As ClientContext = _connector.GetNewClientContext(libraryUrl.Parent)
            Dim list = clientContext.Web.Lists.GetByTitle(libraryUrl.LastSegment)
            ' Title, SchemaXml and Id are loaded before the list object is passed on to the
            ' content type lookups.
            clientContext.Load(list, Function(l) l.Title, Function(l) l.SchemaXml, Function(l) l.Id)
            clientContext.ExecuteQuery()
            backendContentTypes = New List(Of BackendContentType)

            For Each csomContentType As ContentType In GetAllowedCsomContentTypes(clientContext, list, docSetContentType.Id)
                backendContentTypes.Add(New BackendContentType(csomContentType.Name, csomContentType.Id.ToString))
            Next
        End Using
        Return backendContentTypes
    End Function

    Private Function GetAllowedContentTypeIds(clientContext As ClientContext, list As List, contentTypeId As String) As List(Of ContentTypeId)
        Dim ids As New List(Of ContentTypeId)
        For Each allowedContentType In GetAllowedCsomContentTypes(clientContext, list, contentTypeId)
            ids.Add(allowedContentType.Id)
        Next
        Return ids
    End Function

    Private Function GetAllowedCsomContentTypes(clientContext As ClientContext, list As List, contentTypeId As String) As List(Of ContentType)
        Dim contentTypes As List(Of ContentType) = Nothing
        contentTypes = New List(Of ContentType)
        ' A VB Static local in an instance method lives as long as this Containers instance.
        ' Results are cached by list and content type id. The cached List object itself is
        ' returned, not a copy.
        Static _contentTypesDict As Dictionary(Of String, List(Of ContentType))
        If _contentTypesDict Is Nothing Then
            _contentTypesDict = New Dictionary(Of String, List(Of ContentType))
        End If

        Dim key As String = list.Id.ToString() & contentTypeId
        If _contentTypesDict.ContainsKey(key) Then
            contentTypes = _contentTypesDict(key)
            Return contentTypes
        End If

        Dim parentContentType As ContentType = GetContentTypeById(clientContext, list, contentTypeId)
        Dim ns As XNamespace = "http://schemas.microsoft.com/office/documentsets/allowedcontenttypes"
        Dim xDoc As XDocument = XDocument.Parse(parentContentType.SchemaXml)
        ' The allowed ids are read from the document set schema XML, in the
        ' allowedcontenttypes namespace, under XmlDocuments/XmlDocument.
        Dim allowedContentTypeIds = From element As XAttribute In xDoc.Descendants().Elements("XmlDocuments").Elements("XmlDocument").Elements(ns + "AllowedContentTypes").Elements("AllowedContentType").Attributes("id") Select element.Value

        If allowedContentTypeIds IsNot Nothing AndAlso allowedContentTypeIds.Count > 0 Then
            ' Each allowed id is loaded separately. An id that fails to load is skipped
            ' silently, so the result can be shorter than the schema's list.
            For Each id As String In allowedContentTypeIds.ToList
                Try

                    Dim allowedContentType As ContentType = GetContentTypeById(clientContext, list, id)
                    contentTypes.Add(allowedContentType)
                Catch ex As Exception
                    ' Can not load some test content types. Ignore.
                End Try
            Next
        End If
        _contentTypesDict.Add(key, contentTypes)
        Return contentTypes
    End Function

    ''' <summary>
    '''    Updates the blank fields returned from SharePoint during docset creation to the more accurate default value after the creation is completed.
    ''' </summary>
    ''' <param name="siteUrl">Site URL</param>
    ''' <param name="listName">The name of the library containing the document set folder.</param>
    ''' <param name="folderName">Name of the folder.</param>
    ''' <param name="relativePath">Relative path of the folder.</param>
    ''' <param name="docSetAttributes">Collection of the fields to update.</param>
    ''' <remarks></remarks>
    Private Sub UpdateBlankFields(siteUrl As Uri, listName As String, folderName As String, relativePath As String, docSetAttributes As List(Of KeyValuePair(Of String, String)))
        Dim batchForFolderMetaUpdate As XElement
        Dim folderURLPath As XElement
        Dim siteRelativeUrl As String
        Dim serverRelativePath As String
        Dim valueFound As Boolean = False
        Dim listService As ListsSoapClient
        Dim listItem As XmlNode
        Dim folderID As String

        listService = _connector.GetListsService(siteUrl)
        listItem = Nothing

        ' Example: AbsolutePath "/sites/a", listName "Docs" and relativePath "" give
        ' "/sites/a/Docs//", which the next line reduces to "/sites/a/Docs/".
        serverRelativePath = siteUrl.AbsolutePath + "/" + listName + "/" + relativePath + "/"
        serverRelativePath = serverRelativePath.Replace("//", "/")
        siteRelativeUrl = serverRelativePath + folderName

        'Request the ID and every field that has a value; fields without a value are dropped.
        Dim caml As New XElement("ViewFields", New XElement("FieldRef", New XAttribute("Name", "ID")))
        ' The loop runs backwards so that Remove does not shift the entries still to be
        ' visited. It also changes the caller's list: attributes with an empty value are
        ' dropped for good. CShort limits the count to 32767 entries; more raises an
        ' OverflowException.
        For i As Integer = CShort(docSetAttributes.Count - 1) To 0 Step -1
            Dim attr As KeyValuePair(Of String, String) = docSetAttributes(i)
            If Not String.IsNullOrEmpty(attr.Value) Then
                Dim fieldRef As New XElement("FieldRef")
                fieldRef.SetAttributeValue("Name", attr.Key)
                caml.Add(fieldRef)
                valueFound = True
            Else
                docSetAttributes.Remove(attr)
            End If
        Next
        If Not valueFound Then
            Return
        End If

        'First get the folderID for constructing the updateBatch
        Dim camlUpdate As XElement = New XElement("Query",
                      New XElement("Where", New XElement("Eq",
                    New XElement("FieldRef", New XAttribute("Name", "FileLeafRef")),
                     New XElement("Value", New XAttribute("Type", "Text"), folderName))))

        folderURLPath = New XElement("QueryOptions", New XElement("Folder", relativePath))

        listItem = listService.GetListItems(listName, Nothing, camlUpdate, caml, "20", folderURLPath, String.Empty).ToXmlElement

        ' The folder must exist in relativePath. With no matching row, Item(0) is Nothing and
        ' this line throws.
        folderID = listItem.SelectNodes("//@ows_ID").Item(0).Value
        batchForFolderMetaUpdate = New XElement("Batch", New XAttribute("OnError", "Return"),
                                                    New XAttribute("RootFolder", ""),
                                                    New XAttribute("DateInUtc", "True"),
                                                    New XElement("Method",
                                                                 New XAttribute("ID", "1"), New XAttribute("Cmd", "Update"),
                                                                 New XElement("Field",
                                                                              New XAttribute("Name", "ID"), folderID)))

        ' Any attribute that already comes back with an ows_ value on the row is removed, so
        ' the update only fills fields the server left blank and never overwrites a value that
        ' is already set. The XPath searches the whole result, not one row.
        For i As Integer = CShort(docSetAttributes.Count - 1) To 0 Step -1
            If Not listItem.SelectNodes("//@ows_" & docSetAttributes(i).Key).Item(0) Is Nothing Then
                docSetAttributes.Remove(docSetAttributes(i))
            End If
        Next
        batchForFolderMetaUpdate.Element("Method").Add(
            From att In docSetAttributes
            Select New XElement("Field", New XAttribute("Name", att.Key), att.Value))

        ' The first child of Method is always the ID field. A following node means at least
        ' one blank field is left to send; otherwise the update call is skipped.
        Dim childFound As XNode = batchForFolderMetaUpdate.Element("Method").FirstNode.NextNode

        If childFound IsNot Nothing Then
            listService.UpdateListItems(listName, batchForFolderMetaUpdate)
        End If
    End Sub

    ''' <summary>
    ''' Get the list item in RootFolder/Library which corresponds to the specified folder within the library.
    ''' </summary>
    ''' <param name="folderServerRelativeUrl">The folder's relative path, starting with the library root.</param>
    ''' <param name="list">The list to contain the list Item.</param>
    ''' <param name="clientContext">The client connection.</param>
    ''' <param name="folderName">Name of the folder</param>
    ''' <remarks></remarks>
    Private Function GetFolderItem(ByVal folderServerRelativeUrl As String, ByVal list As List, ByVal clientContext As ClientContext, ByVal folderName As String) As ListItem

        Dim qry As New CamlQuery
        qry.FolderServerRelativeUrl = folderServerRelativeUrl

        ' Escape XML-encodes the name, so names containing & or < do not break the ViewXml.
        qry.ViewXml = "<View><Query><Where><Eq><FieldRef Name='FileLeafRef'/><Value Type='Text'>" & System.Security.SecurityElement.Escape(folderName) & "</Value></Eq></Where></Query></View>"
        Dim items As ListItemCollection = list.GetItems(qry)
        clientContext.Load(items)
        clientContext.ExecuteQuery()
        ' The folder must exist; with no match, items(0) throws.
        Return items(0)
    End Function

    ''' <summary>
    '''     Set the Last Updated date of the document set to trigger the document set information. The property docset_LastRefresh will be
    '''     updated.
    ''' </summary>
    ''' <param name="siteUrl">The site URL of the library containing the document set.</param>
    ''' <param name="listName">The name of the library or list containing the document set.</param>
    ''' <param name="id">The id of the document set.</param>
    Public Sub UpdateDocumentSet(siteUrl As String, listName As String, id As String)
        Dim batch As XElement
        Dim updateResults As XElement
        Dim dt As String

        batch = New XElement("Batch", New XAttribute("OnError", "Continue"),
                             New XAttribute("DateInUtc", "True"),
                             " _" & vbLf & "                            ",
                             New XElement("Method", New XAttribute("ID", "1"), New XAttribute("Cmd", "Update"),
                                          New XElement("Field", New XAttribute("Name", "ID"), id),
                                          " _" & vbLf & vbLf & "                            "))

        ' UTC time in the fixed pattern yyyy-MM-dd HH:mm:ss, which is independent of the
        ' server culture.
        dt = DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss")
        batch.Element("Method").Add(New XElement("Field", New XAttribute("Name", "MetaInfo"), New XAttribute("Property", "docset_LastRefresh"), dt))

        ' Failures are only logged, never thrown, so a refresh failure never fails the caller.
        Try
            updateResults = _connector.GetListsService(New Uri(siteUrl)).UpdateListItems(listName, batch)
        Catch ex As Exception
            Logger.Log("UpdateDocumentSet failed: " & ex.Message, Logger.LogLevel.Normal, False, Logger.TraceLevel.Failure)
        End Try
    End Sub

    ''' <summary>
    '''     Creates a document set in the specified folder within the parent container.
    ''' </summary>
    ''' <param name="libraryIdUrl">The URL of the library to contain the new document set.</param>
    ''' <param name="folderPath">The URL of the parent folder to contain this new document set.</param>
    ''' <param name="docSetName">Name of the new document set folder.</param>
    ''' <param name="docSetContentTypeId">Id of the document set content type of the new document set.</param>
    ''' <param name="docSetAttributes">The properties of the document set to be created.</param>
    ''' <remarks>This methods use the client object model to create the document set because the list web service does not work properly in this regard.</remarks>
    Friend Sub CreateDocumentSet(libraryIdUrl As Uri, libraryUrl As Uri, folderPath As String, docSetName As String, docSetContentTypeId As String, docSetAttributes As List(Of KeyValuePair(Of String, String)))
        CheckFolderName(IBackendContainer.TypeEnum.DocumentSet, docSetName)

        Dim docSetRelativeName As String
        If String.IsNullOrEmpty(folderPath) Then
            docSetRelativeName = docSetName
        Else
            ' Example: folderPath "/A/B/" and docSetName "Doc" give "A/B/Doc". This relative
            ' name is passed on as the leaf name and as the path for the default documents.
            docSetRelativeName = String.Format("{0}/{1}", folderPath.Trim("/"c), docSetName)
        End If

        Using clientContext As ClientContext = _connector.GetNewClientContext(libraryIdUrl.Parent)
            Dim oWeb As Web = clientContext.Web
            Dim libraryBaseName As String = libraryUrl.LastSegment()
            Dim list As List = clientContext.Web.Lists.GetByTitle(libraryBaseName)
            ' RootFolder.ServerRelativeUrl is loaded here because SetDefaultDocuments reads it
            ' after creation.
            clientContext.Load(list, Function(l) l.RootFolder.ServerRelativeUrl, Function(l) l.RootFolder.ContentTypeOrder, Function(l) l.Title, Function(l) l.SchemaXml, Function(l) l.Id)

            clientContext.ExecuteQuery()
            Dim docSetContentType As ContentType = GetContentTypeById(clientContext, list, docSetContentTypeId)
            Dim newDocSet As ListItem
            ' An existing document set with the same name is not an error. Only its blank
            ' fields are filled, and allowed content types and default documents are not set
            ' again.
            Try
                newDocSet = CreateNewDocumentSet(clientContext, list, docSetContentTypeId, docSetRelativeName, docSetName)
            Catch ex As ServerException
                If ex.AlreadyExists Then
                    UpdateBlankFields(libraryIdUrl.Parent, libraryBaseName, docSetName, folderPath, docSetAttributes)
                    Return
                End If
                Throw
            End Try
            ' Steps after creation run in this order: FileRef is loaded to find the folder,
            ' the allowed content types are set, the default documents are copied, then the
            ' metadata is written. Any failure deletes the new document set and rethrows. That
            ' includes an already-exists result from UpdateFolderAttributes, which is caught
            ' here as well. If the delete itself fails, its exception replaces the original
            ' one.
            Try
                clientContext.Load(newDocSet.FieldValuesAsText, Function(f) f("FileRef"))
                clientContext.ExecuteQuery()
                Dim docSetFolder As Folder = oWeb.GetFolderByServerRelativeUrl(newDocSet.FieldValuesAsText("FileRef"))
                SetAllowedContentTypes(clientContext, list, docSetContentTypeId, docSetFolder)
                SetDefaultDocuments(clientContext, docSetContentType, docSetRelativeName, list.RootFolder.ServerRelativeUrl, oWeb)
                UpdateFolderAttributes(libraryIdUrl, IBackendContainer.TypeEnum.DocumentSet, newDocSet.Id, folderPath, docSetName, docSetAttributes)
            Catch ex As Exception
                ' Something is wrong with the document set. Delete it.
                newDocSet.DeleteObject()
                clientContext.ExecuteQuery()
                Throw
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Updates the Metadata associated with the Folder or DocSet.
    ''' </summary>
    ''' <param name="libraryIdUrl"></param>
    ''' <param name="containerType"></param>
    ''' <param name="folderIdInList"></param>
    ''' <param name="folderPath"></param>
    ''' <param name="folderName"></param>
    ''' <param name="folderAttributes"></param>
    ''' <remarks></remarks>
    Private Sub UpdateFolderAttributes(libraryIdUrl As Uri, containerType As IBackendContainer.TypeEnum, folderIdInList As Integer, folderPath As String,
                                       folderName As String, folderAttributes As List(Of KeyValuePair(Of String, String)))
        Dim batch As XElement
        Dim updateResults As XElement
        batch = New XElement("Batch", New XAttribute("OnError", "Continue"),
                             New XAttribute("DateInUtc", "True"),
                             " _" & vbLf & "                            ",
                             New XElement("Method", New XAttribute("ID", "1"), New XAttribute("Cmd", "Update"),
                                          New XElement("Field", New XAttribute("Name", "ID"), folderIdInList),
                                          " _" & vbLf & "                            "))

        If containerType = IBackendContainer.TypeEnum.DocumentSet Then
            ' DateTime.ToString() without a format follows the current culture.
            ' UpdateDocumentSet uses a fixed "yyyy-MM-dd HH:mm:ss" pattern for the same
            ' property.
            batch.Element("Method").Add(New XElement("Field", New XAttribute("Name", "MetaInfo"), New XAttribute("Property", "docset_LastRefresh"), DateTime.UtcNow.ToString()))
        End If

        If folderAttributes IsNot Nothing Then
            batch.Element("Method").Add(
                From att In folderAttributes
                Select New XElement("Field", New XAttribute("Name", att.Key), att.Value))
        End If

        updateResults = _connector.GetListsService(libraryIdUrl.Parent).UpdateListItems(libraryIdUrl.LastSegment(), batch)
        ' The results are checked as a DocumentSet, so error messages name a document set even
        ' though the batch only updates metadata.
        CheckCreateFolderResults(IBackendContainer.TypeEnum.DocumentSet, updateResults.ToXmlElement, libraryIdUrl, folderPath, folderName)

    End Sub

    ''' <summary>
    ''' Create new document set and set metadata values.
    ''' </summary>
    ''' <param name="clientContext">The client connection.</param>
    ''' <param name="list">The destination list for document set.</param>
    ''' <param name="docSetContentTypeId">The document set content type id.</param>
    ''' <param name="docSetRelativeName">The relative path of the document set.</param>
    ''' <param name="docSetName">The document set name.</param>
    ''' <remarks></remarks>
    Private Function CreateNewDocumentSet(clientContext As ClientContext, list As List, docSetContentTypeId As String, docSetRelativeName As String, docSetName As String) As ListItem
        Dim lic As New ListItemCreationInformation With {
            .UnderlyingObjectType = FileSystemObjectType.Folder,
            .LeafName = docSetRelativeName
        }
        Dim newDocSet As ListItem = list.AddItem(lic)
        newDocSet("ContentTypeId") = docSetContentTypeId
        newDocSet("Title") = docSetName
        newDocSet.Update()
        clientContext.Load(list)
        ' The item is committed here. A duplicate name surfaces as a ServerException at this
        ' point, and CreateDocumentSet handles that case.
        clientContext.ExecuteQuery()
        ' This optional refresh only logs its own failures, so it never stops the creation.
        If _connector.Config.UpdateDocumentSet Then
            UpdateDocumentSet(clientContext.Url, list.Title, newDocSet.Id.ToString())
        End If
        Return newDocSet
    End Function

    ''' <summary>
    ''' Sets UniqueContentTypeOrder property.
    ''' </summary>
    ''' <param name="clientContext">The clientContext on which to perform the operation.</param>
    ''' <param name="list">The list containing the folder.</param>
    ''' <param name="docSetContentTypeId">The content type id of the new document set.</param>
    ''' <param name="docSetFolder">The new document set folder.</param>
    Private Sub SetAllowedContentTypes(clientContext As ClientContext, list As List, docSetContentTypeId As String, docSetFolder As Folder)
        clientContext.Load(docSetFolder, Function(f) f.UniqueContentTypeOrder)
        Dim contentTypeIds As List(Of ContentTypeId) = GetAllowedContentTypeIds(clientContext, list, docSetContentTypeId)
        ' GetAllowedContentTypeIds always returns a list, possibly empty, and that list
        ' becomes the folder's UniqueContentTypeOrder.
        If contentTypeIds IsNot Nothing Then
            docSetFolder.UniqueContentTypeOrder = contentTypeIds
            clientContext.Load(docSetFolder)
            docSetFolder.Update()
        End If
        ' A single ExecuteQuery sends the load and the folder update together.
        clientContext.ExecuteQuery()
    End Sub

    ''' <summary>
    ''' Sets the default document properties.
    ''' </summary>
    ''' <param name="clientContext">The clientContext on which to perform the operation.</param>
    ''' <param name="docSetContentType">The document set content type object.</param>
    ''' <param name="docSetName">The document set name.</param>
    ''' <param name="serverRelativeUrl">The relative path of the list containing the document set.</param>
    ''' <param name="web">The web containing the list and document set.</param>
    ''' <remarks></remarks>
    Private Sub SetDefaultDocuments(clientContext As ClientContext, docSetContentType As ContentType, docSetName As String, serverRelativeUrl As String, web As Web)
        Dim templatePath As String = serverRelativeUrl + "/forms/" + docSetContentType.Name()
        ' Find default documents.
        Dim ns As XNamespace = "http://schemas.microsoft.com/office/documentsets/defaultdocuments"
        Dim xDoc As XDocument = XDocument.Parse(docSetContentType.SchemaXml)
        Dim defaultDocumentsList = From element As XElement In xDoc.Descendants().Elements("XmlDocuments").Elements("XmlDocument").Elements(ns + "DefaultDocuments").Elements("DefaultDocument") Select element
        ' Create each default document and set its content type.
        For Each defaultDocument As XElement In defaultDocumentsList
            Dim defaultDocumentName As String = defaultDocument.Attribute("name").Value
            Dim defaultDocumentNewLocation As String = serverRelativeUrl + "/" + docSetName + "/" + defaultDocumentName

            Dim fileInfo As FileInformation = Microsoft.SharePoint.Client.File.OpenBinaryDirect(clientContext, templatePath + "/" + defaultDocumentName)
            Using fileInfo
                ' The copy overwrites an existing file of the same name. The Using block
                ' disposes the template stream once it has been saved.
                Microsoft.SharePoint.Client.File.SaveBinaryDirect(clientContext, defaultDocumentNewLocation, fileInfo.Stream, True)
            End Using

            Dim file As File = Nothing
            file = web.GetFileByServerRelativeUrl(defaultDocumentNewLocation)
            clientContext.Load(file)
            Dim listItem As ListItem = file.ListItemAllFields
            clientContext.Load(listItem)
            ' Each copied file gets the content type named in the schema. The query runs once
            ' per document, so a failure leaves the earlier documents already typed.
            listItem("ContentTypeId") = defaultDocument.Attribute("idContentType").Value
            listItem.Update()
            clientContext.ExecuteQuery()
        Next
    End Sub

    ''' <summary>
    ''' Return an absolute path Uri from the passed string.
    ''' </summary>
    ''' <param name="URLString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function PrependSiteURL(URLString As String) As Uri
        ' Nothing maps to the connector's site. A string that does not start with the site
        ' URL, compared case-insensitively, is treated as relative to it.
        If URLString Is Nothing Then
            Return _connector.SiteURL
        ElseIf Not URLString.StartsWith(_connector.SiteURL.ToString(), StringComparison.CurrentCultureIgnoreCase) Then
            Return _connector.SiteURL.Append(URLString)
        Else
            Return New Uri(URLString)
        End If
    End Function

    ''' <summary>
    ''' Returns a list of container ids
    ''' </summary>
    ''' <param name="siteUrl">site url.</param>
    ''' <param name="docSetContentType">The document set content type.</param>
    ''' <returns>List of docset content type </returns>
    Public Function GetSiteAllowedContentTypes(siteUrl As Uri, docSetContentType As BackendContentType) As List(Of BackendContentType)
        Dim namespaceURI As String = "http://schemas.microsoft.com/office/documentsets/allowedcontenttypes"
        Dim nodes As IEnumerable(Of XElement)
        Dim idList As List(Of String)
        Dim contentTypes As List(Of BackendContentType)

        ' Allowed content types, which are represented as children of the document set
        ' content type in the schema, contain references, not the allowed content types
        ' per se. To get the allowed content types, a query must be performed against
        ' these references. This has to be done in two steps.
        ' A. Get the children of the document set content type that are in the namespace
        '    that identifies the allowed content types. Get their IDs.
        Dim websService As Galtarix.SharePoint.Connector.SP.Webs.WebsSoapClient = _connector.GetWebsService(siteUrl)
        Dim contentTypeNode As XElement = websService.GetContentType(docSetContentType.Id)
        ' Only XmlDocument elements in the allowedcontenttypes namespace are read. Each child
        ' of theirs carries one allowed id.
        nodes = From element As XElement In contentTypeNode.Elements(Connector.SpNs + "XmlDocuments").Elements(Connector.SpNs + "XmlDocument")
                Where element.Attribute("NamespaceURI").Value = namespaceURI Select element
        idList = New List(Of String)

        Dim names As IEnumerable(Of String)
        For Each element As XElement In nodes.Nodes()
            names = (From idxml As XElement In element.Elements()
                     Select idxml.Attribute("id").Value)
            idList.AddRange(names.ToList())
        Next

        ' B. Query the content type collection for the content types that have matching IDs.
        contentTypes = New List(Of BackendContentType)
        ' One web service call is made per id. GetSiteContentType throws
        ' InvalidContentTypeException for an id it cannot find, whereas the client object
        ' model path skips such ids.
        For Each contentTypeId As String In idList
            contentTypes.Add(GetSiteContentType(siteUrl, contentTypeId))
        Next
        Return contentTypes
    End Function

    ''' <summary>
    ''' Completes information about a site file content type of the Id passed
    ''' </summary>
    ''' <param name="siteUrl">The site containing the content type to retrieve.</param>
    ''' <param name="contentTypeId">The content type id for which to retrieve the fields.</param>       
    Public Function GetSiteContentType(siteUrl As Uri, contentTypeId As String) As BackendContentType
        Dim nodes As IEnumerable(Of BackendContentType)
        Dim contentTypes As List(Of BackendContentType)
        Dim websService As Galtarix.SharePoint.Connector.SP.Webs.WebsSoapClient = _connector.GetWebsService(siteUrl)

        Dim listNode As XElement = websService.GetContentTypes()
        ' Matching is by suffix, and the first match wins when several ids end with
        ' contentTypeId.
        nodes = From ct As XElement In listNode.Elements() Let id = ct.Attribute("ID").Value Where id.EndsWith(contentTypeId)
                Select New BackendContentType(ct.Attribute("Name").Value, id)
        contentTypes = nodes.ToList
        ' contentTypeId stands in for the name in the exception, because the name is unknown
        ' when nothing matched.
        If contentTypes.Count = 0 Then
            'contentTypeId is being passed here as the contentType name is not available
            Throw New InvalidContentTypeException(My.Resources.ContentTypeIDNotFound, Nothing, contentTypeId)
        End If
        Return contentTypes(0)
    End Function
End Class
