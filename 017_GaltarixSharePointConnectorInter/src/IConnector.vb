Imports Galtarix.SharePoint.ConnectorInterface.Galtarix.SharePoint.ConnectorInterface
Imports System.Net


''' <summary>
''' Contract each backend connector implements. The documented lookups expect Connect to have been
''' called first. GetContentTypeFields and GetSiteContentTypeFields take the content type ByRef and
''' fill in its fields. Call BackendContentType.LoadNameId only after that, because it needs the
''' FileLeafRef field.
''' </summary>
Public Interface IConnector

#Region " Properties "

    ReadOnly Property UserName() As String

    ReadOnly Property Domain() As String

    ReadOnly Property SiteURL() As Uri

    ''' <summary>
    ''' Check this before calling the lookup, upload or create members, which are documented to need
    ''' a connected backend.
    ''' </summary>
    ReadOnly Property IsConnected() As Boolean

#End Region

#Region "Get Object"

    ''' <summary>
    ''' Gets the site from the given url
    ''' </summary>
    ''' <param name="url">Url to search for site</param>
    ''' <returns>Return site object if found, otherwise null</returns>
    ''' <remarks>Backend must be connected first</remarks>
    Function GetSite(ByVal url As Uri) As IBackendContainer

    ''' <summary>
    ''' Gets all sites below the given url
    ''' </summary>
    ''' <param name="url">Url to search for sites</param>
    ''' <returns>Return site objects found, otherwise an empty list</returns>
    ''' <remarks>Backend must be connected first</remarks>
    Function GetSiteCollection(ByVal url As Uri) As List(Of IBackendContainer)

    ''' <summary>
    ''' Gets the library from the given url
    ''' </summary>
    ''' <param name="url">Url to search for library</param>
    ''' <returns>Return library object if found, otherwise null</returns>
    ''' <remarks>Backend must be connected first</remarks>
    Function GetLibrary(ByVal url As Uri) As IBackendLibrary

    ''' <summary>
    ''' Gets all libraries below the given url
    ''' </summary>
    ''' <param name="url">Url to search for libraries</param>
    ''' <returns>Return library objects found, otherwise an empty list</returns>
    ''' <remarks>Backend must be connected first</remarks>
    Function GetLibraryCollection(ByVal url As Uri) As List(Of IBackendLibrary)

    ''' <summary>
    ''' Gets the folder url from the given url
    ''' </summary>
    ''' <param name="siteUrl">Url of the parent site</param>
    ''' <param name="libraryName">Name of the library</param>
    ''' <param name="folder">Server relative url of the folder</param>
    ''' <returns>Folder object or nothing if not found</returns>
    ''' <remarks>Backend must be connected first</remarks>
    Function GetFolder(ByVal siteUrl As Uri, ByVal libraryName As String, ByVal folder As String) As IBackendContainer


    ''' <summary>
    ''' Gets all folders below the given url
    ''' </summary>
    ''' <param name="url">Url to search for folders</param>
    ''' <param name="listName">List/Library containing the folders</param>
    ''' <param name="libPath">Path in the library</param>
    ''' <returns>Return folder objects found, otherwise an empty list</returns>
    ''' <remarks>Backend must be connected first</remarks>
    Function GetFolderCollection(ByVal url As Uri, ByVal listName As String, ByVal libPath As String, ByVal rowLimit As String) As List(Of IBackendContainer)

    ''' <summary>
    ''' Gets all columns from the given url. Returns only fields of siteassets lib
    ''' </summary>
    ''' <param name="url">Url to search for the fields</param>
    ''' <returns>Returns all site columns.</returns>
    ''' <remarks>Backend must be connected first</remarks>
    Function GetSiteColumnCollection(ByVal url As Uri) As List(Of IBackendField)

    ''' <summary>
    ''' Gets all fields from the given url
    ''' </summary>
    ''' <param name="url">Url to search for the fields</param>
    ''' <returns>Returns all fields of the given library.</returns>
    ''' <remarks>Backend must be connected first</remarks>
    Function GetLibraryColumnCollection(ByVal url As Uri, Optional ByVal listName As String = "") As List(Of IBackendField)

#End Region

#Region " Get Content Types "

    ''' <summary>
    ''' Gets the content types of the given library. Returns content type objects without fields attached.
    ''' </summary>
    ''' <param name="libraryUrl">Url of library that know contains the content types</param>
    ''' <remarks>Backend must be connected first</remarks>
    Function GetDocumentContentTypes(ByVal libraryUrl As Uri) As List(Of BackendContentType)

    ''' <summary>
    ''' Gets the content types of the site assets library of the given site
    ''' </summary>
    Function GetSiteDocumentContentTypes(ByVal siteUrl As Uri) As List(Of BackendContentType)

    ''' <summary>
    ''' Gets the content types that can be used as docint documents started from the document set with the specified
    ''' content type id. Returns content type objects without fields attached. The library's folder option must be enabled 
    ''' </summary>
    ''' <param name="libraryUrl">Url of library that know contains the content types</param>
    Function GetAllowedDocumentContentTypes(ByVal libraryUrl As Uri, ByVal docSetContentType As BackendContentType) As List(Of BackendContentType)

    ''' <summary>
    ''' Returns the allowed  content types that can be used as docint documents started from a document set, in the site assets of the given site
    ''' </summary>
    Function GetSiteAllowedDocumentContentTypes(ByVal siteUrl As Uri, ByVal docSetContentType As BackendContentType) As List(Of BackendContentType)

    ''' <summary>
    ''' Gets folder content types of the given library
    ''' </summary>
    ''' <param name="libraryUrl">Url of library that knows the content types</param>
    Function GetFolderContentTypes(ByVal libraryUrl As Uri) As List(Of BackendContentType)


    ''' <summary>
    ''' Site-level counterpart of GetFolderContentTypes; it takes a site URL instead of a library
    ''' URL, like the other Site* content type members.
    ''' </summary>
    Function GetSiteFolderContentTypes(ByVal siteUrl As Uri) As List(Of BackendContentType)

    ''' <summary>
    ''' Gets the fields of the given content type
    ''' </summary>
    ''' <param name="libraryUrl">The document library where a content type is defined for</param>
    ''' <param name="contentType">The content type for filling in the missing info</param>
    Sub GetContentTypeFields(ByVal libraryUrl As Uri, ByRef contentType As BackendContentType)

    ''' <summary>
    ''' Gets the fields of the given site wide content type
    ''' </summary>
    ''' <param name="siteUrl">The site url where the site wide content type is defined for</param>
    ''' <param name="contentType">The content type for filling in the missing info</param>
    Sub GetSiteContentTypeFields(ByVal siteUrl As Uri, ByRef contentType As BackendContentType)

    ''' <summary>
    ''' Gets the content type that has a content type with the given id as its parent
    ''' </summary>
    ''' <param name="libraryUrl">The library to search for the content type</param>
    ''' <param name="parentContentTypeId">Id of the parent content type</param>
    Function GetContentTypeByParent(ByVal libraryUrl As Uri, ByVal parentContentTypeId As String) As BackendContentType

#End Region

#Region "Upload / Create / Get"

    ''' <summary>
    ''' Uploades the document into the given the library.
    ''' </summary>
    ''' <param name="document">Document for upload</param>
    ''' <returns>XML string with information of the uploaded file.</returns>
    ''' <remarks>Backend must be connected first</remarks>
    Function UploadDocument(ByVal document As IBackendDocument) As String

    ''' <summary>
    ''' Connects to backend.
    ''' </summary>
    ''' <param name="username">Username for login.</param>
    ''' <param name="password">Password for login</param>
    ''' <param name="siteUrl">Into Sharepoint environment</param>
    ''' <param name="domain">Domain</param>
    ''' <param name="windowsCredentials">Windows Credentials always used when true, Windows Credentials are used, otherwise the install configured credentials. Default is True.</param>
    ''' <param name="useO365Claims">Set to a non null value, and all Office 365 SharePoint connectivity is attempted using the credentials and policy in this value.</param>
    ''' <param name="forceReconnect">Indicates to force close and reconnect to backend. Default is False.</param>
    Sub Connect(ByVal username As String, ByVal password As String, ByVal siteUrl As Uri,
                ByVal domain As String, ByVal windowsCredentials As Boolean, ByVal useO365Claims As String, ByVal cookieCollection As CookieCollection, Optional ByVal forceReconnect As Boolean = False)

    ''' <summary>
    ''' Creates a folder within the given Library if it is not already existing.
    ''' </summary>
    ''' <param name="libraryIdUrl">The Library Url containing the Folder</param>
    ''' <param name="libraryUrl">The Library server relative Url containing the Folder</param>
    ''' <param name="folderPath">The parent folder to create Folder within</param>
    ''' <param name="folderName">The Folder name that will be created and returned</param>
    ''' <param name="contentType">The content type to use for the new folder,Use Nothing to use default content type</param>
    ''' <param name="folderAttributes">The folder fields</param>
    Sub CreateFolder(ByVal libraryIdUrl As Uri, ByVal libraryUrl As Uri, ByVal folderPath As String, ByVal folderName As String, ByVal contentType As String, ByVal folderAttributes As List(Of IBackendField))

    ''' <summary>
    ''' Creates a new document set in the given library
    ''' </summary>
    ''' <param name="libraryIdUrl">The Library Url containing the document set</param>
    ''' <param name="libraryUrl">The Library server relative Url containing the document set</param>
    ''' <param name="folderPath">The parent folder to create the document set within</param>
    ''' <param name="docSetName">The new document set name that will be created</param>
    ''' <param name="docSetContentTypeId">The content type id to use for the new document set</param>
    ''' <param name="docSetAttributes">The document set fields to set. id, value pairs.</param>
    Sub CreateDocumentSet(ByVal libraryIdUrl As Uri, ByVal libraryUrl As Uri, ByVal folderPath As String, ByVal docSetName As String, ByVal docSetContentTypeId As String, ByVal docSetAttributes As List(Of IBackendField))

    ''' <summary>
    ''' Returns the CMIS document ID for a file given a relative path
    ''' </summary>
    ''' <param name="libraryId">Library Id</param>
    ''' <param name="relativePath">Relative Path</param>
    ''' <returns>Returns the CMIS ID for the file</returns>
    Function GetDocumentCmisId(ByVal libraryId As String, ByVal relativePath As String) As String

    ''' <summary>
    ''' Returns true if the CMIS interface is available, otherwise false
    ''' </summary>
    Function IsCmisAvailable() As Boolean

#End Region

    ''' <summary>
    ''' matchValues is an array, so one call can match several values of matchField. selectFields
    ''' lists the columns wanted and rowLimit is an Integer here, unlike the String rowLimit of
    ''' GetFolderCollection. folderName defaults to an empty string and cacheResults to True.
    ''' </summary>
    Function GetListItems(ByVal siteUrl As Uri, ByVal list As String, ByVal matchField As IBackendField, ByVal matchValues() As String, selectFields As List(Of IBackendField), ByVal rowLimit As Integer, Optional ByVal folderName As String = "", Optional ByVal cacheResults As Boolean = True) As System.Data.DataSet

    ''' <summary>
    ''' The item id comes back as a String, not a number.
    ''' </summary>
    Function GetItemIDByPath(ByVal url As Uri, ByVal itemUrl As String) As String

    ''' <summary>
    ''' throwEx defaults to True. Callers passing False must handle a failed lookup themselves
    ''' instead of catching an exception.
    ''' </summary>
    Function GetSPUserGroupInfo(ByVal siteUrl As Uri, userGroupName As String, Optional throwEx As Boolean = True) As SPUserGroup

End Interface
