' Generated service contract types of the SharePoint Lists web service (request and response messages).
Option Strict On
Option Explicit On

Namespace SP.Lists

    ''' <summary>
    ''' Body of the GetList request. listName is written as a &lt;listName&gt; child in the
    ''' SharePoint SOAP namespace, and a Nothing value leaves the element out, because
    ''' EmitDefaultValue is False.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public listName As String
    End Class

    ''' <summary>
    ''' With IsWrapped False there is no extra wrapper element: the Body member itself is the SOAP
    ''' body's root element, read from a &lt;GetListResponse&gt; element in the SharePoint SOAP
    ''' namespace.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListResponseBody

        ''' <summary>
        ''' Leaves Body as Nothing; the field is filled when a reply is read or set by the caller.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Creates a response around an already built body, e.g. when a reply is composed in code.
        ''' </summary>
        Public Sub New(ByVal Body As GetListResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply body of GetList; the list's definition arrives as one XML element.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListResponseBody
        ''' <summary>
        ''' XElement is kept as raw XML, so the caller reads list attributes and fields from it
        ''' directly. A reply without this element leaves it Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public GetListResult As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Message contract for GetListAndView; the body is the &lt;GetListAndView&gt; element itself.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListAndViewRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListAndView", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListAndViewRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListAndViewRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' This body has no data members, so it is written as an empty &lt;GetListAndView&gt; element
    ''' with no parameters.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListAndViewRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for GetListAndView; its body element is &lt;GetListAndViewResponse&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListAndViewResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListAndViewResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListAndViewResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListAndViewResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No data members: the serializer skips whatever the reply element contains, so nothing of the
    ''' list or view is kept.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListAndViewResponseBody
    End Class

    ''' <summary>
    ''' Request contract for DeleteList; the body member becomes the &lt;DeleteList&gt; root
    ''' element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class DeleteListRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DeleteList", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As DeleteListRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As DeleteListRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty data contract, so the request carries no child elements such as a list name.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class DeleteListRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for DeleteList, read from &lt;DeleteListResponse&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class DeleteListResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DeleteListResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As DeleteListResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As DeleteListResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members to fill; the reply content is not kept.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class DeleteListResponseBody
    End Class

    ''' <summary>
    ''' Request contract for AddList, written as the &lt;AddList&gt; body element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AddListRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddList", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As AddListRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As AddListRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No data members, so no list name, description or template element is sent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class AddListRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for AddList, read from &lt;AddListResponse&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AddListResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddListResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As AddListResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As AddListResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty body: any content of the reply element is skipped during reading.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class AddListResponseBody
    End Class

    ''' <summary>
    ''' Request contract for AddListFromFeature; the body element is &lt;AddListFromFeature&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AddListFromFeatureRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddListFromFeature", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As AddListFromFeatureRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As AddListFromFeatureRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Carries no parameters; it serializes to an empty element.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class AddListFromFeatureRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for AddListFromFeature.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AddListFromFeatureResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddListFromFeatureResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As AddListFromFeatureResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As AddListFromFeatureResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members, so nothing from the reply is kept.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class AddListFromFeatureResponseBody
    End Class

    ''' <summary>
    ''' Request contract for UpdateList; the body member is the &lt;UpdateList&gt; element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UpdateListRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateList", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UpdateListRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UpdateListRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty data contract: the request sends no list properties or field changes.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateListRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for UpdateList, read from &lt;UpdateListResponse&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UpdateListResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateListResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UpdateListResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UpdateListResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No data members; the reply body is read but nothing is stored.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateListResponseBody
    End Class

    ''' <summary>
    ''' Request contract for GetListCollection; the service takes no parameters for it.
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

    ''' <summary>
    ''' Empty by design of the call: an empty &lt;GetListCollection&gt; element is all the request
    ''' needs to carry.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListCollectionRequestBody
    End Class

    ''' <summary>
    ''' Reply contract; its body member is read from &lt;GetListCollectionResponse&gt;.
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

    ''' <summary>
    ''' Reply body holding the collection of lists of the site the endpoint address points at.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListCollectionResponseBody
        ''' <summary>
        ''' One XML element that lists every list; the caller reads the entries as child elements.
        ''' Nothing if the reply omits it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public GetListCollectionResult As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Request contract for GetListItems; the body member is written as &lt;GetListItems&gt;
    ''' directly in the SOAP body.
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

    ''' <summary>
    ''' Parameters of GetListItems. The Order values fix the element sequence listName, viewName,
    ''' query, viewFields, rowLimit, queryOptions, webID. Any member left Nothing is left out of the
    ''' message, and the service then applies its own default for it.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListItemsRequestBody
        ''' <summary>
        ''' List to read, as written by the caller, e.g. a list's title or its ID in braces.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public listName As String
        ''' <summary>
        ''' Nothing omits the element, so the service falls back to its default view for it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public viewName As String
        ''' <summary>
        ''' CAML query as an XML element, e.g. a &lt;Query&gt; with a &lt;Where&gt; filter on one
        ''' field. Written as raw XML inside &lt;query&gt;.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)> _
        Public query As System.Xml.Linq.XElement
        ''' <summary>
        ''' Fields to return. Omitting it leaves the choice of fields to the view.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)> _
        Public viewFields As System.Xml.Linq.XElement
        ''' <summary>
        ''' Row limit as text, so a count of 5 is passed as "5". Nothing omits it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)> _
        Public rowLimit As String
        ''' <summary>
        ''' Extra options as XML, e.g. a &lt;QueryOptions&gt; element with paging or folder
        ''' settings.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)> _
        Public queryOptions As System.Xml.Linq.XElement
        ''' <summary>
        ''' Optional web ID; Nothing leaves the element out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)> _
        Public webID As String
    End Class

    ''' <summary>
    ''' Reply contract for GetListItems, read from &lt;GetListItemsResponse&gt;.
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

    ''' <summary>
    ''' Reply body of GetListItems; the matching rows come back as one XML element.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListItemsResponseBody
        ''' <summary>
        ''' Raw XML of the result set; the caller walks its row elements. Nothing when the reply
        ''' omits the element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public GetListItemsResult As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Request contract for GetListItemChanges, body element &lt;GetListItemChanges&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListItemChangesRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListItemChanges", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListItemChangesRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListItemChangesRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No data members, so the request sends no list name, fields or since date.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListItemChangesRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for GetListItemChanges.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListItemChangesResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListItemChangesResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListItemChangesResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListItemChangesResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty body: the changes in the reply are not mapped to any field.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListItemChangesResponseBody
    End Class

    ''' <summary>
    ''' Request contract for GetListItemChangesWithKnowledge.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListItemChangesWithKnowledgeRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListItemChangesWithKnowledge", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListItemChangesWithKnowledgeRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListItemChangesWithKnowledgeRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Carries no parameters; an empty element is sent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListItemChangesWithKnowledgeRequestBody
    End Class

    ''' <summary>
    ''' Reply contract; body element &lt;GetListItemChangesWithKnowledgeResponse&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListItemChangesWithKnowledgeResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListItemChangesWithKnowledgeResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListItemChangesWithKnowledgeResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListItemChangesWithKnowledgeResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members, so the returned changes are skipped when read.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListItemChangesWithKnowledgeResponseBody
    End Class

    ''' <summary>
    ''' Request contract for GetListItemChangesSinceToken.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListItemChangesSinceTokenRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListItemChangesSinceToken", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListItemChangesSinceTokenRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListItemChangesSinceTokenRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty data contract: no list name, query or change token is sent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListItemChangesSinceTokenRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for GetListItemChangesSinceToken.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListItemChangesSinceTokenResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListItemChangesSinceTokenResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListItemChangesSinceTokenResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListItemChangesSinceTokenResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No data members; nothing from the reply is kept.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListItemChangesSinceTokenResponseBody
    End Class

    ''' <summary>
    ''' Request contract for UpdateListItems; the body member is the &lt;UpdateListItems&gt;
    ''' element.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UpdateListItemsRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateListItems", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UpdateListItemsRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UpdateListItemsRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Parameters of UpdateListItems, in the order listName then updates. A Nothing member is left
    ''' out.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateListItemsRequestBody
        ''' <summary>
        ''' Target list, as text; Nothing leaves the element out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public listName As String
        ''' <summary>
        ''' The batch of changes as raw XML, e.g. a &lt;Batch&gt; of &lt;Method&gt; elements, each
        ''' setting field values of one item. It is written unchanged inside &lt;updates&gt;.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public updates As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Reply contract for UpdateListItems, read from &lt;UpdateListItemsResponse&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UpdateListItemsResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateListItemsResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UpdateListItemsResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UpdateListItemsResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply body of UpdateListItems; the per-change results come back as one XML element.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateListItemsResponseBody
        ''' <summary>
        ''' Raw XML of the results, one entry per method in the batch, for the caller to check.
        ''' Nothing if the reply omits it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public UpdateListItemsResult As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Request contract for UpdateListItemsWithKnowledge.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UpdateListItemsWithKnowledgeRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateListItemsWithKnowledge", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UpdateListItemsWithKnowledgeRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UpdateListItemsWithKnowledgeRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No data members, so the element is sent empty.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateListItemsWithKnowledgeRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for UpdateListItemsWithKnowledge.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UpdateListItemsWithKnowledgeResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateListItemsWithKnowledgeResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UpdateListItemsWithKnowledgeResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UpdateListItemsWithKnowledgeResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty body; reply content is not stored.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateListItemsWithKnowledgeResponseBody
    End Class

    ''' <summary>
    ''' Request contract for AddDiscussionBoardItem, body element &lt;AddDiscussionBoardItem&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AddDiscussionBoardItemRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddDiscussionBoardItem", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As AddDiscussionBoardItemRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As AddDiscussionBoardItemRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Carries no list name or message; the element is empty.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class AddDiscussionBoardItemRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for AddDiscussionBoardItem.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AddDiscussionBoardItemResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddDiscussionBoardItemResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As AddDiscussionBoardItemResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As AddDiscussionBoardItemResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members to fill from the reply.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class AddDiscussionBoardItemResponseBody
    End Class

    ''' <summary>
    ''' Request contract for AddWikiPage.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AddWikiPageRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddWikiPage", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As AddWikiPageRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As AddWikiPageRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty data contract: no page content is sent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class AddWikiPageRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for AddWikiPage, read from &lt;AddWikiPageResponse&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AddWikiPageResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddWikiPageResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As AddWikiPageResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As AddWikiPageResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members; the reply is read but nothing is kept.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class AddWikiPageResponseBody
    End Class

    ''' <summary>
    ''' Request contract for GetVersionCollection.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetVersionCollectionRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetVersionCollection", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetVersionCollectionRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetVersionCollectionRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No parameters are sent for this call.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetVersionCollectionRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for GetVersionCollection.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetVersionCollectionResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetVersionCollectionResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetVersionCollectionResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetVersionCollectionResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty body; versions in the reply are skipped.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetVersionCollectionResponseBody
    End Class

    ''' <summary>
    ''' Request contract for AddAttachment, body element &lt;AddAttachment&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AddAttachmentRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddAttachment", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As AddAttachmentRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As AddAttachmentRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No data members, so no item, file name or content is sent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class AddAttachmentRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for AddAttachment.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class AddAttachmentResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="AddAttachmentResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As AddAttachmentResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As AddAttachmentResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty body; the reply content is not kept.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class AddAttachmentResponseBody
    End Class

    ''' <summary>
    ''' Request contract for GetAttachmentCollection.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetAttachmentCollectionRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetAttachmentCollection", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetAttachmentCollectionRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetAttachmentCollectionRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Carries no list name or item ID; the element is empty.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetAttachmentCollectionRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for GetAttachmentCollection.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetAttachmentCollectionResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetAttachmentCollectionResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetAttachmentCollectionResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetAttachmentCollectionResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members, so no attachment entries are read.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetAttachmentCollectionResponseBody
    End Class

    ''' <summary>
    ''' Request contract for DeleteAttachment.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class DeleteAttachmentRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DeleteAttachment", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As DeleteAttachmentRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As DeleteAttachmentRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty data contract: nothing identifies an attachment in the request.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class DeleteAttachmentRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for DeleteAttachment.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class DeleteAttachmentResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DeleteAttachmentResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As DeleteAttachmentResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As DeleteAttachmentResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members; reply content is skipped.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class DeleteAttachmentResponseBody
    End Class

    ''' <summary>
    ''' Request contract for CheckOutFile, body element &lt;CheckOutFile&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class CheckOutFileRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CheckOutFile", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As CheckOutFileRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As CheckOutFileRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No data members, so the request names no file.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class CheckOutFileRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for CheckOutFile.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class CheckOutFileResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CheckOutFileResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As CheckOutFileResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As CheckOutFileResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty body; any result in the reply is not kept.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class CheckOutFileResponseBody
    End Class

    ''' <summary>
    ''' Request contract for UndoCheckOut.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UndoCheckOutRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UndoCheckOut", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UndoCheckOutRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UndoCheckOutRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Carries no parameters; an empty element is sent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UndoCheckOutRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for UndoCheckOut.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UndoCheckOutResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UndoCheckOutResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UndoCheckOutResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UndoCheckOutResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members to fill.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UndoCheckOutResponseBody
    End Class

    ''' <summary>
    ''' Request contract for CheckInFile.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class CheckInFileRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CheckInFile", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As CheckInFileRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As CheckInFileRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty data contract: no file or check-in comment is sent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class CheckInFileRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for CheckInFile.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class CheckInFileResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CheckInFileResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As CheckInFileResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As CheckInFileResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members; nothing from the reply is stored.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class CheckInFileResponseBody
    End Class

    ''' <summary>
    ''' Request contract for GetListContentTypes; the body member is &lt;GetListContentTypes&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListContentTypesRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListContentTypes", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListContentTypesRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListContentTypesRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Parameters in the order listName, contentTypeId; either is left out when Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListContentTypesRequestBody
        ''' <summary>
        ''' List whose content types are read.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public listName As String
        ''' <summary>
        ''' Content type ID sent as text; Nothing leaves the element out of the request.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public contentTypeId As String
    End Class

    ''' <summary>
    ''' Reply contract for GetListContentTypes.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListContentTypesResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListContentTypesResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListContentTypesResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListContentTypesResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply body holding the list's content types.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListContentTypesResponseBody
        ''' <summary>
        ''' Raw XML with the content types as child elements. Nothing if the reply omits it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public GetListContentTypesResult As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Request contract for GetListContentTypesAndProperties.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListContentTypesAndPropertiesRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListContentTypesAndProperties", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListContentTypesAndPropertiesRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListContentTypesAndPropertiesRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No data members, so no list or property names are sent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListContentTypesAndPropertiesRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for GetListContentTypesAndProperties.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListContentTypesAndPropertiesResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListContentTypesAndPropertiesResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListContentTypesAndPropertiesResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListContentTypesAndPropertiesResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty body; returned content types are skipped.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListContentTypesAndPropertiesResponseBody
    End Class

    ''' <summary>
    ''' Request contract for GetListContentType, which asks for one content type of a list.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListContentTypeRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListContentType", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListContentTypeRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListContentTypeRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Same member layout as the GetListContentTypes body (listName, then contentTypeId), written
    ''' under the &lt;GetListContentType&gt; element.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListContentTypeRequestBody
        ''' <summary>
        ''' List that holds the content type.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public listName As String
        ''' <summary>
        ''' ID of the content type to read, as text.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public contentTypeId As String
    End Class

    ''' <summary>
    ''' Reply contract for GetListContentType.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetListContentTypeResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListContentTypeResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetListContentTypeResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetListContentTypeResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply body with the one content type's definition.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListContentTypeResponseBody
        ''' <summary>
        ''' Raw XML of the content type, including its fields. Nothing when the reply omits it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public GetListContentTypeResult As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Request contract for CreateContentType, body element &lt;CreateContentType&gt;.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class CreateContentTypeRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CreateContentType", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As CreateContentTypeRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As CreateContentTypeRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Parameters in the order displayName, parentType, newFields, contentTypeProperties. Note that
    ''' newFields comes before the properties here, while UpdateContentType sends properties first.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class CreateContentTypeRequestBody
        ''' <summary>
        ''' Name of the new content type as text.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public displayName As String
        ''' <summary>
        ''' The parent content type, given as text.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public parentType As String
        ''' <summary>
        ''' Fields to add, as raw XML. Nothing omits the element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)> _
        Public newFields As System.Xml.Linq.XElement
        ''' <summary>
        ''' Properties of the new type as raw XML; omitted when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)> _
        Public contentTypeProperties As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Reply contract for CreateContentType.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class CreateContentTypeResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CreateContentTypeResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As CreateContentTypeResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As CreateContentTypeResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Unlike the other reply bodies, this one carries a string rather than an XML element.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class CreateContentTypeResponseBody
        ''' <summary>
        ''' Text result of the create call; Nothing if the reply lacks the element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public CreateContentTypeResult As String
    End Class

    ''' <summary>
    ''' Request contract for UpdateContentType.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UpdateContentTypeRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateContentType", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UpdateContentTypeRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UpdateContentTypeRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Element order: contentTypeId, contentTypeProperties, newFields, updateFields, deleteFields.
    ''' Any group left Nothing is not sent, so e.g. only deleteFields can be passed to remove
    ''' fields.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateContentTypeRequestBody
        ''' <summary>
        ''' Content type to change, by ID as text.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public contentTypeId As String
        ''' <summary>
        ''' Property changes as raw XML.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public contentTypeProperties As System.Xml.Linq.XElement
        ''' <summary>
        ''' Fields to add to the type, as raw XML.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)> _
        Public newFields As System.Xml.Linq.XElement
        ''' <summary>
        ''' Fields to change, as raw XML.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)> _
        Public updateFields As System.Xml.Linq.XElement
        ''' <summary>
        ''' Fields to remove, as raw XML.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)> _
        Public deleteFields As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Reply contract for UpdateContentType.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UpdateContentTypeResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateContentTypeResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UpdateContentTypeResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UpdateContentTypeResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply body of UpdateContentType as one XML element.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateContentTypeResponseBody
        ''' <summary>
        ''' Raw XML of the outcome for the caller to inspect; Nothing if absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public UpdateContentTypeResult As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Request contract for DeleteContentType.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class DeleteContentTypeRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DeleteContentType", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As DeleteContentTypeRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As DeleteContentTypeRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Only the content type ID is sent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class DeleteContentTypeRequestBody
        ''' <summary>
        ''' Content type to delete; Nothing leaves the element out of the request.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public contentTypeId As String
    End Class

    ''' <summary>
    ''' Reply contract for DeleteContentType.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class DeleteContentTypeResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DeleteContentTypeResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As DeleteContentTypeResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As DeleteContentTypeResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply body of DeleteContentType.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class DeleteContentTypeResponseBody
        ''' <summary>
        ''' Raw XML result of the delete; Nothing if the reply omits it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public DeleteContentTypeResult As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Request contract for UpdateContentTypeXmlDocument.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UpdateContentTypeXmlDocumentRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateContentTypeXmlDocument", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UpdateContentTypeXmlDocumentRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UpdateContentTypeXmlDocumentRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Parameters in the order contentTypeId, then newDocument.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateContentTypeXmlDocumentRequestBody
        ''' <summary>
        ''' Content type whose XML document is set.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public contentTypeId As String
        ''' <summary>
        ''' The XML document to store, written as raw XML inside &lt;newDocument&gt;.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public newDocument As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Reply contract for UpdateContentTypeXmlDocument.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UpdateContentTypeXmlDocumentResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateContentTypeXmlDocumentResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UpdateContentTypeXmlDocumentResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UpdateContentTypeXmlDocumentResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Reply body holding the call's XML result.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateContentTypeXmlDocumentResponseBody
        ''' <summary>
        ''' Raw XML result; Nothing if the reply omits it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public UpdateContentTypeXmlDocumentResult As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Request contract for UpdateContentTypesXmlDocument (plural), separate from the single-type
    ''' call above.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UpdateContentTypesXmlDocumentRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateContentTypesXmlDocument", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UpdateContentTypesXmlDocumentRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UpdateContentTypesXmlDocumentRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No data members, so the element is sent empty.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateContentTypesXmlDocumentRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for UpdateContentTypesXmlDocument.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class UpdateContentTypesXmlDocumentResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateContentTypesXmlDocumentResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As UpdateContentTypesXmlDocumentResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As UpdateContentTypesXmlDocumentResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty body; the reply content is skipped.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateContentTypesXmlDocumentResponseBody
    End Class

    ''' <summary>
    ''' Request contract for DeleteContentTypeXmlDocument.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class DeleteContentTypeXmlDocumentRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DeleteContentTypeXmlDocument", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As DeleteContentTypeXmlDocumentRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As DeleteContentTypeXmlDocumentRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Carries no content type ID or document URI.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class DeleteContentTypeXmlDocumentRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for DeleteContentTypeXmlDocument.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class DeleteContentTypeXmlDocumentResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DeleteContentTypeXmlDocumentResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As DeleteContentTypeXmlDocumentResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As DeleteContentTypeXmlDocumentResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members; nothing is kept from the reply.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class DeleteContentTypeXmlDocumentResponseBody
    End Class

    ''' <summary>
    ''' Request contract for ApplyContentTypeToList.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class ApplyContentTypeToListRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ApplyContentTypeToList", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As ApplyContentTypeToListRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As ApplyContentTypeToListRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty data contract: no web URL, content type or list name is sent.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class ApplyContentTypeToListRequestBody
    End Class

    ''' <summary>
    ''' Reply contract for ApplyContentTypeToList.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class ApplyContentTypeToListResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ApplyContentTypeToListResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As ApplyContentTypeToListResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As ApplyContentTypeToListResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members; the reply is read but not stored.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class ApplyContentTypeToListResponseBody
    End Class

    ''' <summary>Client of the ListsSoap contract; the connector sets binding and address in code.</summary>
    Public Class ListsSoapClient
        Inherits System.ServiceModel.ClientBase(Of ListsSoap)
        Implements ListsSoap

        ''' <summary>
        ''' The binding and address come from the caller rather than from a configuration endpoint,
        ''' so any custom binding elements in that binding, and their channel behaviour, apply to
        ''' every call below.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Implements the contract's GetList under another name, so the simple GetList(String)
        ''' overload below can use that name. It sends the prepared request through the channel that
        ''' ClientBase creates on first use.
        ''' </summary>
        Public Function SP_ListsSoap_GetList(ByVal request As GetListRequest) As GetListResponse Implements ListsSoap.GetList
            Return MyBase.Channel.GetList(request)
        End Function

        ''' <summary>
        ''' Wraps listName in a request and body, sends it and returns only the XML result.
        ''' Exceptions from the channel, such as faults, reach the caller unchanged.
        ''' </summary>
        Public Function GetList(ByVal listName As String) As System.Xml.Linq.XElement
            Dim inValue As New GetListRequest()
            inValue.Body = New GetListRequestBody()
            inValue.Body.listName = listName
            ' The call goes through the ListsSoap interface because no public member of this class
            ' named GetList takes a GetListRequest; the interface resolves to
            ' SP_ListsSoap_GetList.
            Dim retVal As GetListResponse = CType(Me, ListsSoap).GetList(inValue)
            Return retVal.Body.GetListResult
        End Function

        ''' <summary>
        ''' Pass-through: the caller builds the request message and gets the raw reply message back.
        ''' </summary>
        Public Function GetListAndView(ByVal request As GetListAndViewRequest) As GetListAndViewResponse Implements ListsSoap.GetListAndView
            Return MyBase.Channel.GetListAndView(request)
        End Function

        Public Function DeleteList(ByVal request As DeleteListRequest) As DeleteListResponse Implements ListsSoap.DeleteList
            Return MyBase.Channel.DeleteList(request)
        End Function

        Public Function AddList(ByVal request As AddListRequest) As AddListResponse Implements ListsSoap.AddList
            Return MyBase.Channel.AddList(request)
        End Function

        Public Function AddListFromFeature(ByVal request As AddListFromFeatureRequest) As AddListFromFeatureResponse Implements ListsSoap.AddListFromFeature
            Return MyBase.Channel.AddListFromFeature(request)
        End Function

        Public Function UpdateList(ByVal request As UpdateListRequest) As UpdateListResponse Implements ListsSoap.UpdateList
            Return MyBase.Channel.UpdateList(request)
        End Function

        ''' <summary>
        ''' Implements GetListCollection under another name so the parameterless overload below can
        ''' be called GetListCollection.
        ''' </summary>
        Public Function SP_ListsSoap_GetListCollection(ByVal request As GetListCollectionRequest) As GetListCollectionResponse Implements ListsSoap.GetListCollection
            Return MyBase.Channel.GetListCollection(request)
        End Function

        ''' <summary>
        ''' Sends an empty-bodied request and returns the XML that lists the site's lists.
        ''' </summary>
        Public Function GetListCollection() As System.Xml.Linq.XElement
            Dim inValue As New GetListCollectionRequest()
            inValue.Body = New GetListCollectionRequestBody()
            ' Cast to the interface to reach the implementing method, as in GetList.
            Dim retVal As GetListCollectionResponse = CType(Me, ListsSoap).GetListCollection(inValue)
            Return retVal.Body.GetListCollectionResult
        End Function

        ''' <summary>
        ''' Interface implementation used by the GetListItems overload below.
        ''' </summary>
        Public Function SP_ListsSoap_GetListItems(ByVal request As GetListItemsRequest) As GetListItemsResponse Implements ListsSoap.GetListItems
            Return MyBase.Channel.GetListItems(request)
        End Function

        ''' <summary>
        ''' Maps each argument onto the request body. Arguments passed as Nothing are left out of
        ''' the message, so e.g. GetListItems("Tasks", Nothing, query, fields, "10", Nothing,
        ''' Nothing) sends five elements.
        ''' </summary>
        Public Function GetListItems(ByVal listName As String, ByVal viewName As String, ByVal query As System.Xml.Linq.XElement, ByVal viewFields As System.Xml.Linq.XElement, ByVal rowLimit As String, ByVal queryOptions As System.Xml.Linq.XElement, ByVal webID As String) As System.Xml.Linq.XElement
            Dim inValue As New GetListItemsRequest()
            inValue.Body = New GetListItemsRequestBody()
            inValue.Body.listName = listName
            inValue.Body.viewName = viewName
            inValue.Body.query = query
            inValue.Body.viewFields = viewFields
            inValue.Body.rowLimit = rowLimit
            inValue.Body.queryOptions = queryOptions
            inValue.Body.webID = webID
            ' Synchronous call through the interface; it blocks until the reply arrives or the
            ' channel throws.
            Dim retVal As GetListItemsResponse = CType(Me, ListsSoap).GetListItems(inValue)
            Return retVal.Body.GetListItemsResult
        End Function

        ''' <summary>
        ''' Pass-through with caller-built messages; the bodies of this request and its reply carry
        ''' no members.
        ''' </summary>
        Public Function GetListItemChanges(ByVal request As GetListItemChangesRequest) As GetListItemChangesResponse Implements ListsSoap.GetListItemChanges
            Return MyBase.Channel.GetListItemChanges(request)
        End Function

        Public Function GetListItemChangesWithKnowledge(ByVal request As GetListItemChangesWithKnowledgeRequest) As GetListItemChangesWithKnowledgeResponse Implements ListsSoap.GetListItemChangesWithKnowledge
            Return MyBase.Channel.GetListItemChangesWithKnowledge(request)
        End Function

        Public Function GetListItemChangesSinceToken(ByVal request As GetListItemChangesSinceTokenRequest) As GetListItemChangesSinceTokenResponse Implements ListsSoap.GetListItemChangesSinceToken
            Return MyBase.Channel.GetListItemChangesSinceToken(request)
        End Function

        ''' <summary>
        ''' Interface implementation behind the UpdateListItems overload below.
        ''' </summary>
        Public Function SP_ListsSoap_UpdateListItems(ByVal request As UpdateListItemsRequest) As UpdateListItemsResponse Implements ListsSoap.UpdateListItems
            Return MyBase.Channel.UpdateListItems(request)
        End Function

        ''' <summary>
        ''' Sends the batch XML for one list and returns the per-change results XML.
        ''' </summary>
        Public Function UpdateListItems(ByVal listName As String, ByVal updates As System.Xml.Linq.XElement) As System.Xml.Linq.XElement
            Dim inValue As New UpdateListItemsRequest()
            inValue.Body = New UpdateListItemsRequestBody()
            inValue.Body.listName = listName
            inValue.Body.updates = updates
            ' Interface cast, so the implementing method and channel are used.
            Dim retVal As UpdateListItemsResponse = CType(Me, ListsSoap).UpdateListItems(inValue)
            Return retVal.Body.UpdateListItemsResult
        End Function

        Public Function UpdateListItemsWithKnowledge(ByVal request As UpdateListItemsWithKnowledgeRequest) As UpdateListItemsWithKnowledgeResponse Implements ListsSoap.UpdateListItemsWithKnowledge
            Return MyBase.Channel.UpdateListItemsWithKnowledge(request)
        End Function

        ''' <summary>
        ''' Pass-through methods like this one send the message given and return the reply message.
        ''' Their bodies define no data members.
        ''' </summary>
        Public Function AddDiscussionBoardItem(ByVal request As AddDiscussionBoardItemRequest) As AddDiscussionBoardItemResponse Implements ListsSoap.AddDiscussionBoardItem
            Return MyBase.Channel.AddDiscussionBoardItem(request)
        End Function

        Public Function AddWikiPage(ByVal request As AddWikiPageRequest) As AddWikiPageResponse Implements ListsSoap.AddWikiPage
            Return MyBase.Channel.AddWikiPage(request)
        End Function

        Public Function GetVersionCollection(ByVal request As GetVersionCollectionRequest) As GetVersionCollectionResponse Implements ListsSoap.GetVersionCollection
            Return MyBase.Channel.GetVersionCollection(request)
        End Function

        Public Function AddAttachment(ByVal request As AddAttachmentRequest) As AddAttachmentResponse Implements ListsSoap.AddAttachment
            Return MyBase.Channel.AddAttachment(request)
        End Function

        Public Function GetAttachmentCollection(ByVal request As GetAttachmentCollectionRequest) As GetAttachmentCollectionResponse Implements ListsSoap.GetAttachmentCollection
            Return MyBase.Channel.GetAttachmentCollection(request)
        End Function

        Public Function DeleteAttachment(ByVal request As DeleteAttachmentRequest) As DeleteAttachmentResponse Implements ListsSoap.DeleteAttachment
            Return MyBase.Channel.DeleteAttachment(request)
        End Function

        Public Function CheckOutFile(ByVal request As CheckOutFileRequest) As CheckOutFileResponse Implements ListsSoap.CheckOutFile
            Return MyBase.Channel.CheckOutFile(request)
        End Function

        Public Function UndoCheckOut(ByVal request As UndoCheckOutRequest) As UndoCheckOutResponse Implements ListsSoap.UndoCheckOut
            Return MyBase.Channel.UndoCheckOut(request)
        End Function

        Public Function CheckInFile(ByVal request As CheckInFileRequest) As CheckInFileResponse Implements ListsSoap.CheckInFile
            Return MyBase.Channel.CheckInFile(request)
        End Function

        ''' <summary>
        ''' Interface implementation used by the GetListContentTypes overload below.
        ''' </summary>
        Public Function SP_ListsSoap_GetListContentTypes(ByVal request As GetListContentTypesRequest) As GetListContentTypesResponse Implements ListsSoap.GetListContentTypes
            Return MyBase.Channel.GetListContentTypes(request)
        End Function

        ''' <summary>
        ''' Wraps list name and content type ID, sends them and returns the XML of the list's
        ''' content types.
        ''' </summary>
        Public Function GetListContentTypes(ByVal listName As String, ByVal contentTypeId As String) As System.Xml.Linq.XElement
            Dim inValue As New GetListContentTypesRequest()
            inValue.Body = New GetListContentTypesRequestBody()
            inValue.Body.listName = listName
            inValue.Body.contentTypeId = contentTypeId
            Dim retVal As GetListContentTypesResponse = CType(Me, ListsSoap).GetListContentTypes(inValue)
            Return retVal.Body.GetListContentTypesResult
        End Function

        Public Function GetListContentTypesAndProperties(ByVal request As GetListContentTypesAndPropertiesRequest) As GetListContentTypesAndPropertiesResponse Implements ListsSoap.GetListContentTypesAndProperties
            Return MyBase.Channel.GetListContentTypesAndProperties(request)
        End Function

        ''' <summary>
        ''' Interface implementation behind the GetListContentType overload below.
        ''' </summary>
        Public Function SP_ListsSoap_GetListContentType(ByVal request As GetListContentTypeRequest) As GetListContentTypeResponse Implements ListsSoap.GetListContentType
            Return MyBase.Channel.GetListContentType(request)
        End Function

        ''' <summary>
        ''' Same flow as GetListContentTypes but returns one content type; a Nothing contentTypeId
        ''' is left out of the request.
        ''' </summary>
        Public Function GetListContentType(ByVal listName As String, ByVal contentTypeId As String) As System.Xml.Linq.XElement
            Dim inValue As New GetListContentTypeRequest()
            inValue.Body = New GetListContentTypeRequestBody()
            inValue.Body.listName = listName
            inValue.Body.contentTypeId = contentTypeId
            Dim retVal As GetListContentTypeResponse = CType(Me, ListsSoap).GetListContentType(inValue)
            Return retVal.Body.GetListContentTypeResult
        End Function

        ''' <summary>
        ''' Pass-through: the caller fills CreateContentTypeRequestBody and reads the string result
        ''' from the reply body.
        ''' </summary>
        Public Function CreateContentType(ByVal request As CreateContentTypeRequest) As CreateContentTypeResponse Implements ListsSoap.CreateContentType
            Return MyBase.Channel.CreateContentType(request)
        End Function

        ''' <summary>
        ''' Pass-through; the caller sets only the field groups to change, since Nothing members are
        ''' not sent.
        ''' </summary>
        Public Function UpdateContentType(ByVal request As UpdateContentTypeRequest) As UpdateContentTypeResponse Implements ListsSoap.UpdateContentType
            Return MyBase.Channel.UpdateContentType(request)
        End Function

        ''' <summary>
        ''' Pass-through; the request carries the content type ID and the reply body holds the XML
        ''' result.
        ''' </summary>
        Public Function DeleteContentType(ByVal request As DeleteContentTypeRequest) As DeleteContentTypeResponse Implements ListsSoap.DeleteContentType
            Return MyBase.Channel.DeleteContentType(request)
        End Function

        ''' <summary>
        ''' Pass-through for replacing one content type's XML document.
        ''' </summary>
        Public Function UpdateContentTypeXmlDocument(ByVal request As UpdateContentTypeXmlDocumentRequest) As UpdateContentTypeXmlDocumentResponse Implements ListsSoap.UpdateContentTypeXmlDocument
            Return MyBase.Channel.UpdateContentTypeXmlDocument(request)
        End Function

        Public Function UpdateContentTypesXmlDocument(ByVal request As UpdateContentTypesXmlDocumentRequest) As UpdateContentTypesXmlDocumentResponse Implements ListsSoap.UpdateContentTypesXmlDocument
            Return MyBase.Channel.UpdateContentTypesXmlDocument(request)
        End Function

        Public Function DeleteContentTypeXmlDocument(ByVal request As DeleteContentTypeXmlDocumentRequest) As DeleteContentTypeXmlDocumentResponse Implements ListsSoap.DeleteContentTypeXmlDocument
            Return MyBase.Channel.DeleteContentTypeXmlDocument(request)
        End Function

        ''' <summary>
        ''' Pass-through; both request and reply bodies here define no members.
        ''' </summary>
        Public Function ApplyContentTypeToList(ByVal request As ApplyContentTypeToListRequest) As ApplyContentTypeToListResponse Implements ListsSoap.ApplyContentTypeToList
            Return MyBase.Channel.ApplyContentTypeToList(request)
        End Function

    End Class

End Namespace
