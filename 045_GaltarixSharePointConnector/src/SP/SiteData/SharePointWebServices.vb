Imports System.CodeDom.Compiler
Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports Galtarix.SharePoint.Connector.SP.SiteData
Imports Galtarix.SharePoint.Connector.SP.Versions
Imports Galtarix.SharePoint.Connector.SP.Webs


Namespace SP.SiteData
    ''' <summary>
    ''' Serialized by member name, so renaming a member changes what goes over the wire, while the
    ''' numbers only matter inside this code. The Name and Namespace must match the service schema.
    ''' </summary>
    <DataContractAttribute(Name:="ObjectType", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/"), _
     GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
    Public Enum ObjectType
        ''' <summary>
        ''' VirtualServer holds 0, the value every unassigned ObjectType variable or field starts
        ''' with, so an instance never set explicitly is sent as VirtualServer rather than as an
        ''' empty value.
        ''' </summary>
        <EnumMemberAttribute()> _
        VirtualServer = 0
        <EnumMemberAttribute()> _
        ContentDatabase = 1
        ''' <summary>
        ''' A name arriving from the server with no matching member in this list makes
        ''' deserialization of the message that carries it fail, so a new server value needs a
        ''' member added here.
        ''' </summary>
        <EnumMemberAttribute()> _
        SiteCollection = 2
        <EnumMemberAttribute()> _
        Site = 3
        <EnumMemberAttribute()> _
        List = 4
        ''' <summary>
        ''' The order of members does not affect the wire format, because only the names are
        ''' exchanged, but each name must match the service spelling and case exactly.
        ''' </summary>
        <EnumMemberAttribute()> _
        Folder = 5
        <EnumMemberAttribute()> _
        ListItem = 6
        ''' <summary>
        ''' ListItemAttachments is the highest value, 7. A number outside 0 to 7 cast into
        ''' ObjectType has no member name to write, so serializing it throws rather than sending the
        ''' number.
        ''' </summary>
        <EnumMemberAttribute()> _
        ListItemAttachments = 7
    End Enum

    ''' <summary>
    ''' ConfigurationName is the contract name that a client endpoint in the configuration file must
    ''' reference.
    ''' </summary>
    <ServiceContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", ConfigurationName:="SP.SiteData.SiteDataSoap"), _
     GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    Public Interface SiteDataSoap

        ''' <summary>
        ''' ReplyAction "*" lets the client accept a reply whatever its SOAP action header says. The
        ''' Action string alone selects the server method, so it must match the service exactly.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetSiteAndWeb", ReplyAction:="*")> _
        Function GetSiteAndWeb(ByVal request As GetSiteAndWebRequest) As GetSiteAndWebResponse

        ''' <summary>
        ''' Action strings are compared as whole strings, so sharing a prefix with GetSiteAndWeb
        ''' does not let either operation match the other.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetSite", ReplyAction:="*")> _
        Function GetSite(ByVal request As GetSiteRequest) As GetSiteResponse

        ''' <summary>
        ''' WebsSoap also has a GetWeb. Inside this namespace block the unqualified request and
        ''' response types resolve to the SiteData ones before the imported Webs ones.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetWeb", ReplyAction:="*")> _
        Function GetWeb(ByVal request As GetWebRequest) As GetWebResponse

        ''' <summary>
        ''' GetList and GetListCollection below have separate Actions and separate request and
        ''' response types. Switching from one to the other means changing the objects built and
        ''' read, not just the method called.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetList", ReplyAction:="*")> _
        Function GetList(ByVal request As GetListRequest) As GetListResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetListItems", ReplyAction:="*")> _
        Function GetListItems(ByVal request As GetListItemsRequest) As GetListItemsResponse

        ''' <summary>
        ''' No Begin/End or Task variants are declared on this interface, so every call here is
        ''' synchronous. The caller blocks on the channel until the reply or a fault arrives.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/EnumerateFolder", ReplyAction:="*")> _
        Function EnumerateFolder(ByVal request As EnumerateFolderRequest) As EnumerateFolderResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetAttachments", ReplyAction:="*")> _
        Function GetAttachments(ByVal request As GetAttachmentsRequest) As GetAttachmentsResponse

        ''' <summary>
        ''' The capital URL here and the Url in GetSiteUrl are part of their Action strings. Each
        ''' must stay exactly as written, because the Action alone selects the server method.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetURLSegments", ReplyAction:="*")> _
        Function GetURLSegments(ByVal request As GetURLSegmentsRequest) As GetURLSegmentsResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetListCollection", ReplyAction:="*")> _
        Function GetListCollection(ByVal request As GetListCollectionRequest) As GetListCollectionResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetContent", ReplyAction:="*")> _
        Function GetContent(ByVal request As GetContentRequest) As GetContentResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetSiteUrl", ReplyAction:="*")> _
        Function GetSiteUrl(ByVal request As GetSiteUrlRequest) As GetSiteUrlResponse

        ''' <summary>
        ''' GetChanges and GetChangesEx are separate operations with their own Actions and their own
        ''' request and response types. Nothing in this contract links one call to the other, so
        ''' each travels as an independent request/reply.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetChanges", ReplyAction:="*")> _
        Function GetChanges(ByVal request As GetChangesRequest) As GetChangesResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetChangesEx", ReplyAction:="*")> _
        Function GetChangesEx(ByVal request As GetChangesExRequest) As GetChangesExResponse

    End Interface

End Namespace

Namespace SP.Versions
    ''' <summary>
    ''' Endpoints in configuration must reference this ConfigurationName to be bound to the
    ''' contract.
    ''' </summary>
    <ServiceContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", ConfigurationName:="SP.Versions.VersionsSoap"), _
     GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    Public Interface VersionsSoap

        ''' <summary>
        ''' VersionsSoap is a separate contract with its own ConfigurationName, so a caller needs a
        ''' client endpoint configured for it, apart from the SiteDataSoap one.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetVersions", ReplyAction:="*")> _
        Function GetVersions(ByVal request As GetVersionsRequest) As GetVersionsResponse

        ''' <summary>
        ''' RestoreVersion changes server state. If the call times out on the client, the reply is
        ''' lost, but the server may already have applied the restore, so a timeout alone does not
        ''' show that nothing happened.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/RestoreVersion", ReplyAction:="*")> _
        Function RestoreVersion(ByVal request As RestoreVersionRequest) As RestoreVersionResponse

        ''' <summary>
        ''' These actions remove versions on the server. Each call is a plain request/reply with no
        ''' confirmation step here.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/DeleteVersion", ReplyAction:="*")> _
        Function DeleteVersion(ByVal request As DeleteVersionRequest) As DeleteVersionResponse

        ''' <summary>
        ''' DeleteVersion and DeleteAllVersions differ only by "All" in the method name and in the
        ''' Action. Picking the wrong one still compiles only if the matching request type is built,
        ''' because each takes its own request class.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/DeleteAllVersions", ReplyAction:="*")> _
        Function DeleteAllVersions(ByVal request As DeleteAllVersionsRequest) As DeleteAllVersionsResponse

    End Interface

End Namespace

Namespace SP.Webs
    ''' <summary>
    ''' Serialized by member name, like ObjectType. The numeric values are local only.
    ''' </summary>
    <DataContractAttribute(Name:="CustomizedPageStatus", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/"), _
     GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
    Public Enum CustomizedPageStatus
        ''' <summary>
        ''' None is 0, the starting value of any CustomizedPageStatus variable, so an instance never
        ''' assigned is serialized as None.
        ''' </summary>
        <EnumMemberAttribute()> _
        None = 0
        <EnumMemberAttribute()> _
        Uncustomized = 1
        ''' <summary>
        ''' Customized is the highest value, 2. Like ObjectType, a number above it cast into this
        ''' enum has no member name and cannot be serialized.
        ''' </summary>
        <EnumMemberAttribute()> _
        Customized = 2
    End Enum

    ''' <summary>
    ''' WebsSoap shares the SOAP namespace with SiteDataSoap. Operations are told apart only by
    ''' their Action strings, so identical names such as GetWeb stay distinct.
    ''' </summary>
    <ServiceContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", ConfigurationName:="SP.Webs.WebsSoap"), _
     GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    Public Interface WebsSoap

        ''' <summary>
        ''' GetWebCollection and GetAllSubWebCollection below are distinct operations with separate
        ''' types, each matched on its full Action string.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetWebCollection", ReplyAction:="*")> _
        Function GetWebCollection(ByVal request As GetWebCollectionRequest) As GetWebCollectionResponse

        ''' <summary>
        ''' This Action string is identical to the one on SiteDataSoap.GetWeb, so the endpoint
        ''' address the channel targets decides which service handles the call. Inside this
        ''' namespace block, GetWebRequest and GetWebResponse resolve to the SP.Webs types.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetWeb", ReplyAction:="*")> _
        Function GetWeb(ByVal request As GetWebRequest) As GetWebResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetListTemplates", ReplyAction:="*")> _
        Function GetListTemplates(ByVal request As GetListTemplatesRequest) As GetListTemplatesResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetAllSubWebCollection", ReplyAction:="*")> _
        Function GetAllSubWebCollection(ByVal request As GetAllSubWebCollectionRequest) As GetAllSubWebCollectionResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/WebUrlFromPageUrl", ReplyAction:="*")> _
        Function WebUrlFromPageUrl(ByVal request As WebUrlFromPageUrlRequest) As WebUrlFromPageUrlResponse

        ''' <summary>
        ''' GetContentTypes and GetContentType differ by one letter in both name and Action. Each
        ''' takes its own request type, so passing the wrong request object is caught by the
        ''' compiler rather than sent under the wrong Action.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetContentTypes", ReplyAction:="*")> _
        Function GetContentTypes(ByVal request As GetContentTypesRequest) As GetContentTypesResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetContentType", ReplyAction:="*")> _
        Function GetContentType(ByVal request As GetContentTypeRequest) As GetContentTypeResponse

        ''' <summary>
        ''' Create, Update and Delete content type each write to the server as an independent
        ''' request/reply. No transaction attribute on this contract groups them, so a failure
        ''' partway through a sequence of calls leaves the earlier calls applied.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/CreateContentType", ReplyAction:="*")> _
        Function CreateContentType(ByVal request As CreateContentTypeRequest) As CreateContentTypeResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/UpdateContentType", ReplyAction:="*")> _
        Function UpdateContentType(ByVal request As UpdateContentTypeRequest) As UpdateContentTypeResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/DeleteContentType", ReplyAction:="*")> _
        Function DeleteContentType(ByVal request As DeleteContentTypeRequest) As DeleteContentTypeResponse

        ''' <summary>
        ''' UpdateContentTypeXmlDocument and RemoveContentTypeXmlDocument also write to the server,
        ''' and a fault from either reaches the caller as an exception from this method.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/UpdateContentTypeXmlDocument", ReplyAction:="*")> _
        Function UpdateContentTypeXmlDocument(ByVal request As UpdateContentTypeXmlDocumentRequest) As UpdateContentTypeXmlDocumentResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/RemoveContentTypeXmlDocument", ReplyAction:="*")> _
        Function RemoveContentTypeXmlDocument(ByVal request As RemoveContentTypeXmlDocumentRequest) As RemoveContentTypeXmlDocumentResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetColumns", ReplyAction:="*")> _
        Function GetColumns(ByVal request As GetColumnsRequest) As GetColumnsResponse

        ''' <summary>
        ''' UpdateColumns is a write operation, like the content type calls above. GetColumns is its
        ''' read counterpart with separate types, so the data read by one is not the request object
        ''' of the other.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/UpdateColumns", ReplyAction:="*")> _
        Function UpdateColumns(ByVal request As UpdateColumnsRequest) As UpdateColumnsResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetCustomizedPageStatus", ReplyAction:="*")> _
        Function GetCustomizedPageStatus(ByVal request As GetCustomizedPageStatusRequest) As GetCustomizedPageStatusResponse

        ''' <summary>
        ''' Unlike RevertAllFileContentStreams below, this operation carries a request message, so
        ''' its Action and request type must both match what the service expects.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/RevertFileContentStream", ReplyAction:="*")> _
        Function RevertFileContentStream(ByVal request As RevertFileContentStreamRequest) As RevertFileContentStreamResponse

        ''' <summary>
        ''' Without a request or response type this is still request/reply, since IsOneWay is not
        ''' set. The caller waits for the server, and a fault still surfaces as an exception.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/RevertAllFileContentStreams", ReplyAction:="*")> _
        Sub RevertAllFileContentStreams()

        ''' <summary>
        ''' CustomizeCss and RevertCss are separate operations with their own Actions. Nothing in
        ''' this contract ties a revert to an earlier customize call.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/CustomizeCss", ReplyAction:="*")> _
        Function CustomizeCss(ByVal request As CustomizeCssRequest) As CustomizeCssResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/RevertCss", ReplyAction:="*")> _
        Function RevertCss(ByVal request As RevertCssRequest) As RevertCssResponse

        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetActivatedFeatures", ReplyAction:="*")> _
        Function GetActivatedFeatures(ByVal request As GetActivatedFeaturesRequest) As GetActivatedFeaturesResponse

        ''' <summary>
        ''' A new operation added to any of these contracts needs its Action copied exactly from the
        ''' service. An unknown Action is rejected by the server at run time rather than by the
        ''' compiler.
        ''' </summary>
        <OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetObjectIdFromUrl", ReplyAction:="*")> _
        Function GetObjectIdFromUrl(ByVal request As GetObjectIdFromUrlRequest) As GetObjectIdFromUrlResponse

    End Interface

End Namespace
