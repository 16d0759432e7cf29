' Generated service contract types of the SharePoint Webs web service (request and response messages).
Option Strict On
Option Explicit On

Namespace SP.Webs

    ''' <summary>
    ''' A body with no data members serializes to an empty element in the SharePoint soap namespace,
    ''' which is all this call sends.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetWebCollectionRequestBody
    End Class

    ''' <summary>
    ''' Unwrapped, so the Body member is read straight from the SOAP body. The element name and
    ''' namespace on Body must match what the service returns, or Body stays Nothing.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetWebCollectionResponse
        ''' <summary>
        ''' The Name and Namespace here, not the class name, decide which response element is
        ''' matched. Renaming the class is harmless, but changing these strings stops the response
        ''' from binding.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetWebCollectionResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetWebCollectionResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetWebCollectionResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The result is kept as a raw XML fragment (XElement), so callers parse the template data
    ''' themselves.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetListTemplatesResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public GetListTemplatesResult As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Has no members, so the request carries an empty element.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetAllSubWebCollectionRequestBody
    End Class

    ''' <summary>
    ''' Body is filled only when the incoming element is WebUrlFromPageUrlResponse in the SharePoint
    ''' soap namespace.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class WebUrlFromPageUrlResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="WebUrlFromPageUrlResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As WebUrlFromPageUrlResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As WebUrlFromPageUrlResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Pairs the empty GetContentTypesRequestBody with the GetContentTypes element name, so the
    ''' request sends that element with nothing inside.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetContentTypesRequest
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetContentTypes", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetContentTypesRequestBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetContentTypesRequestBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No data members, so the serialized body has no child elements.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetContentTypesRequestBody
    End Class

    ''' <summary>
    ''' Use the one-argument constructor to send a filled body; with the parameterless one, Body is
    ''' Nothing until assigned.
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
    ''' Unwrapped response whose Body is read from the CreateContentTypeResponse element.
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

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class CreateContentTypeResponseBody
        ''' <summary>
        ''' The result is plain text, not XML, unlike most other results here. When it is Nothing,
        ''' it is left out of serialized output.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public CreateContentTypeResult As String
    End Class

    ''' <summary>
    ''' The Order values 0 to 4 fix the element sequence. The serializer writes the members in
    ''' ascending Order and reads them in the same sequence, so renumbering them changes the message
    ''' the service sees.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateContentTypeRequestBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public contentTypeId As String
        ''' <summary>
        ''' Each XElement member is sent as a raw XML fragment inside its element. With
        ''' EmitDefaultValue False, a member left as Nothing is omitted entirely.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public contentTypeProperties As System.Xml.Linq.XElement
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)> _
        Public newFields As System.Xml.Linq.XElement
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)> _
        Public updateFields As System.Xml.Linq.XElement
        ''' <summary>
        ''' For example, if only updateFields is set, the body has contentTypeId (if set) and
        ''' updateFields, and the three other elements are absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)> _
        Public deleteFields As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Body comes from the UpdateContentTypeResponse element; a missing or differently named
    ''' element leaves it Nothing.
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
    ''' The result stays an XML fragment for the caller to inspect.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateContentTypeResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public UpdateContentTypeResult As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Sends Body as the DeleteContentType element directly in the SOAP body.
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
    ''' The result is raw XML, and it is omitted when Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class DeleteContentTypeResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public DeleteContentTypeResult As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' Unwrapped request; the Name given to Body becomes the outer element of the operation.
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

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateContentTypeXmlDocumentRequestBody
        ''' <summary>
        ''' Order 0 puts contentTypeId before newDocument (Order 1) in the message.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public contentTypeId As String
        ''' <summary>
        ''' The new document is sent as an XML fragment. When it is Nothing, the element is left
        ''' out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public newDocument As System.Xml.Linq.XElement
    End Class

    ''' <summary>
    ''' The result is returned as raw XML.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class UpdateContentTypeXmlDocumentResponseBody
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public UpdateContentTypeXmlDocumentResult As System.Xml.Linq.XElement
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class RemoveContentTypeXmlDocumentRequestBody
        ''' <summary>
        ''' Both members are strings. With EmitDefaultValue False, a Nothing value is dropped from
        ''' the message, while an empty string is still written.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public contentTypeId As String
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)> _
        Public documentUri As String
    End Class

    ''' <summary>
    ''' Body binds only to the RemoveContentTypeXmlDocumentResponse element in the SharePoint soap
    ''' namespace.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class RemoveContentTypeXmlDocumentResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="RemoveContentTypeXmlDocumentResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As RemoveContentTypeXmlDocumentResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As RemoveContentTypeXmlDocumentResponseBody)
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' No members, so the request body is an empty element.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetColumnsRequestBody
    End Class

    ''' <summary>
    ''' Use the one-argument constructor to wrap an existing body; otherwise Body starts as Nothing.
    ''' </summary>
    <System.ServiceModel.MessageContractAttribute(IsWrapped:=False)> _
    Public Class GetColumnsResponse
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetColumnsResponse", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)> _
        Public Body As GetColumnsResponseBody

        Public Sub New()
        End Sub

        Public Sub New(ByVal Body As GetColumnsResponseBody)
            Me.Body = Body
        End Sub
    End Class

    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class GetCustomizedPageStatusRequestBody
        ''' <summary>
        ''' This is the only data member, at Order 0. A Nothing value omits the element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)> _
        Public fileUrl As String
    End Class

End Namespace
