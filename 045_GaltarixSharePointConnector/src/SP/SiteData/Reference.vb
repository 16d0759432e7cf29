' Generated service contract types of the SharePoint SiteData web service (request and response messages).
Option Strict On
Option Explicit On

Namespace SP.SiteData

    ''' <summary>
    ''' A SOAP message contract for one operation's request. With IsWrapped set to False, no extra
    ''' wrapper element is written. The SOAP body holds only the element produced from the Body
    ''' field, here GetSiteAndWeb in the SharePoint soap namespace, and that element is what
    ''' identifies the operation.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetSiteAndWebRequest
        ''' <summary>
        ''' The Name and Namespace strings decide the XML element on the wire, not the field or
        ''' class name. Renaming members changes nothing in the message, but editing these strings
        ''' changes the element the service receives. Order 0 places the single body member first.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSiteAndWeb", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetSiteAndWebRequestBody

        ''' <summary>
        ''' Leaves Body as Nothing, so whoever builds the message this way has to assign Body before
        ''' it is sent.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Stores the given reference as it is. The caller and the message share one body object,
        ''' so later changes to that object are still seen when the message is written.
        ''' </summary>
        Public Sub New(ByVal Body As GetSiteAndWebRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No data members are declared, so this body serializes as a GetSiteAndWeb element with no
    ''' child elements.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetSiteAndWebRequestBody
    End Class

    ''' <summary>
    ''' The response counterpart: the GetSiteAndWebResponse element under the SOAP body is read into
    ''' the Body field. If the reply uses a different element name or namespace, the field does not
    ''' bind.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetSiteAndWebResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSiteAndWebResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetSiteAndWebResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetSiteAndWebResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' With no members, nothing under the response element is mapped to a field, so an instance of
    ''' this type carries no readable result data.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetSiteAndWebResponseBody
    End Class

    ''' <summary>
    ''' Request for GetSite, built the same way as the GetSiteAndWeb pair above; only the element
    ''' name and the body type differ.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetSiteRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSite", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetSiteRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetSiteRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Like the other bodies without fields, this writes a GetSite element with no children.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetSiteRequestBody
    End Class

    ''' <summary>
    ''' Binds the GetSiteResponse element of the reply to Body.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetSiteResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSiteResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetSiteResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetSiteResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetSiteResponseBody
    End Class

    ''' <summary>
    ''' Request for GetWeb, whose body, unlike the earlier requests, carries a parameter.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetWebRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetWeb", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetWebRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetWebRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetWebRequestBody
        ''' <summary>
        ''' Because EmitDefaultValue is False, a webUrl of Nothing is left out of the message
        ''' entirely. A value such as "sites/a" is written as a webUrl element in the namespace of
        ''' the enclosing data contract.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public webUrl As String
    End Class

    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetWebResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetWebResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetWebResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetWebResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetWebResponseBody
        ''' <summary>
        ''' The result is taken as an XElement rather than a string, so callers get parsed XML they
        ''' can query with LINQ to XML. It is Nothing when the reply has no GetWebResult element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public GetWebResult As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Request message for GetList, with GetList as the body element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetList", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Declares no fields, so the GetList element is sent empty.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListRequestBody
    End Class

    ''' <summary>
    ''' Response message whose Body is read from the GetListResponse element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Content the service returns under GetListResponse has no field to land in and is not kept on
    ''' this object.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListResponseBody
    End Class

    ''' <summary>
    ''' Request message for GetListItems.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListItemsRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListItems", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListItemsRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListItemsRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListItemsRequestBody
    End Class

    ''' <summary>
    ''' Response message bound to the GetListItemsResponse element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListItemsResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListItemsResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListItemsResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListItemsResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListItemsResponseBody
    End Class

    ''' <summary>
    ''' Request message whose body element is EnumerateFolder.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class EnumerateFolderRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EnumerateFolder", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As EnumerateFolderRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As EnumerateFolderRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class EnumerateFolderRequestBody
    End Class

    ''' <summary>
    ''' Response message read from the EnumerateFolderResponse element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class EnumerateFolderResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EnumerateFolderResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As EnumerateFolderResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As EnumerateFolderResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members are declared, so a deserialized instance exposes nothing from the EnumerateFolder
    ''' reply.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class EnumerateFolderResponseBody
    End Class

    ''' <summary>
    ''' Request message for GetAttachments.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetAttachmentsRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetAttachments", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetAttachmentsRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetAttachmentsRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetAttachmentsRequestBody
    End Class

    ''' <summary>
    ''' Response message bound to the GetAttachmentsResponse element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetAttachmentsResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetAttachmentsResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetAttachmentsResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetAttachmentsResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetAttachmentsResponseBody
    End Class

    ''' <summary>
    ''' The element name spells URL in capitals. XML names are case sensitive, so GetURLSegments and
    ''' GetUrlSegments would be different elements.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetURLSegmentsRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetURLSegments", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetURLSegmentsRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetURLSegmentsRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetURLSegmentsRequestBody
    End Class

    ''' <summary>
    ''' The response element keeps the same capitalised URL spelling as the request,
    ''' GetURLSegmentsResponse.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetURLSegmentsResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetURLSegmentsResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetURLSegmentsResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetURLSegmentsResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetURLSegmentsResponseBody
    End Class

    ''' <summary>
    ''' Request message for GetListCollection.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListCollectionRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListCollection", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListCollectionRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListCollectionRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListCollectionRequestBody
    End Class

    ''' <summary>
    ''' Response message read from the GetListCollectionResponse element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListCollectionResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListCollectionResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListCollectionResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListCollectionResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListCollectionResponseBody
    End Class

    ''' <summary>
    ''' Request message for GetContent.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetContentRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetContent", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetContentRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetContentRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetContentRequestBody
    End Class

    ''' <summary>
    ''' Response message bound to the GetContentResponse element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetContentResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetContentResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetContentResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetContentResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetContentResponseBody
    End Class

    ''' <summary>
    ''' Here Url is written in mixed case, unlike GetURLSegments above. Each string is matched
    ''' case-sensitively, so neither can be normalised to look like the other.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetSiteUrlRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSiteUrl", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetSiteUrlRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetSiteUrlRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetSiteUrlRequestBody
    End Class

    ''' <summary>
    ''' Response message read from the GetSiteUrlResponse element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetSiteUrlResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSiteUrlResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetSiteUrlResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetSiteUrlResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetSiteUrlResponseBody
    End Class

    ''' <summary>
    ''' Request message for GetChanges.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetChangesRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetChanges", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetChangesRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetChangesRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetChangesRequestBody
    End Class

    ''' <summary>
    ''' Response message bound to the GetChangesResponse element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetChangesResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetChangesResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetChangesResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetChangesResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetChangesResponseBody
    End Class

    ''' <summary>
    ''' GetChangesEx is a separate operation with its own element names, GetChangesEx and
    ''' GetChangesExResponse. Its types cannot replace the GetChanges ones even though both bodies
    ''' are empty.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetChangesExRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetChangesEx", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetChangesExRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetChangesExRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetChangesExRequestBody
    End Class

    ''' <summary>
    ''' Response message read from the GetChangesExResponse element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetChangesExResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetChangesExResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetChangesExResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetChangesExResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members are declared, so like the other empty response bodies, nothing from the reply is
    ''' mapped to a field.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetChangesExResponseBody
    End Class

End Namespace
