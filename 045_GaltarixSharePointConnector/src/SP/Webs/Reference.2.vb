' Defines the SOAP message shapes for a SharePoint web-level service covering content types, site
' columns and customized page status, as used by a WCF client. Each outer class is an unwrapped
' message contract whose single Body field becomes the whole SOAP body element, named by its
' attribute in the SharePoint soap namespace. Each inner body class is a data contract whose
' ordered fields become that element's children, with raw XML fragments carried as XElement
' values. A caller fills a body object, wraps it in its request class and hands it to the channel;
' replies arrive the same way and are read through Body and its result field.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.ServiceModel
Imports System.Xml.Serialization
Imports System.Xml.Linq


Namespace SP.Webs
    
    ''' <summary>
    ''' Unwrapped message contract for the reply listing content types; because IsWrapped is false,
    ''' no extra wrapper element surrounds the Body member, so the element named in the attribute
    ''' below is the direct child of the SOAP body.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetContentTypesResponse
        
        ''' <summary>
        ''' The wire name comes from the Name argument, not from the field, so renaming Body in code
        ''' leaves the XML unchanged while editing Name or Namespace breaks matching against the
        ''' service's reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetContentTypesResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As Galtarix.SharePoint.Connector.SP.Webs.GetContentTypesResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the given body object as is; passing Nothing leaves Body empty and the message
        ''' then carries no content.
        ''' </summary>
        Public Sub New(ByVal Body As Galtarix.SharePoint.Connector.SP.Webs.GetContentTypesResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Data contract holding the content type list; its fields are serialized as child elements in
    ''' the SharePoint soap namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetContentTypesResponseBody
        
        ''' <summary>
        ''' Element name on the wire is the field name itself because DataMember sets no Name, so
        ''' renaming this field changes what is read from the reply. With EmitDefaultValue false, a
        ''' Nothing value is left out of the XML rather than written as a nil element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetContentTypesResult As System.Xml.Linq.XElement
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Keeps the XElement reference passed in, so later edits to that element through another
        ''' reference show here too.
        ''' </summary>
        Public Sub New(ByVal GetContentTypesResult As System.Xml.Linq.XElement)
            MyBase.New
            Me.GetContentTypesResult = GetContentTypesResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Request message asking for a single content type; the body element is named GetContentType
    ''' in the soap namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetContentTypeRequest
        
        ''' <summary>
        ''' Element name and namespace here must match the service operation exactly, as they decide
        ''' which operation the server dispatches to.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetContentType", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As Galtarix.SharePoint.Connector.SP.Webs.GetContentTypeRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As Galtarix.SharePoint.Connector.SP.Webs.GetContentTypeRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Body of the single content type request, carrying only the identifier string.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetContentTypeRequestBody
        
        ''' <summary>
        ''' Serialized under the exact lowercase name contentTypeId; if left Nothing,
        ''' EmitDefaultValue false drops the element, so the request body is sent with no identifier
        ''' at all.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public contentTypeId As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Convenience constructor setting the identifier in one call; the parameterless form above
        ''' lets the field be set afterwards instead.
        ''' </summary>
        Public Sub New(ByVal contentTypeId As String)
            MyBase.New
            Me.contentTypeId = contentTypeId
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply message for a single content type; it wraps a body whose result field holds the
    ''' returned XML.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetContentTypeResponse
        
        ''' <summary>
        ''' Reading the reply depends on this name matching the element the service sends; a
        ''' mismatch leaves Body unset rather than filled.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetContentTypeResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As Galtarix.SharePoint.Connector.SP.Webs.GetContentTypeResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As Galtarix.SharePoint.Connector.SP.Webs.GetContentTypeResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Data contract whose only member is the XML describing the requested content type.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetContentTypeResponseBody
        
        ''' <summary>
        ''' The result stays as an untyped XElement, so callers must walk its attributes and
        ''' children themselves; a missing element leaves it Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetContentTypeResult As System.Xml.Linq.XElement
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetContentTypeResult As System.Xml.Linq.XElement)
            MyBase.New
            Me.GetContentTypeResult = GetContentTypeResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Body for creating a content type, with four members sent in the order given by their Order
    ''' values, 0 through 3.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class CreateContentTypeRequestBody
        
        ''' <summary>
        ''' First child element on the wire; Order 0 places it before parentType regardless of field
        ''' declaration order.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public displayName As String
        
        ''' <summary>
        ''' Second element, serialized under the name parentType; a Nothing value is left out of the
        ''' message entirely.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public parentType As String
        
        ''' <summary>
        ''' Third element, holding the new field definitions as an XML fragment embedded inside the
        ''' newFields element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public newFields As System.Xml.Linq.XElement
        
        ''' <summary>
        ''' Fourth element with content type properties as XML; reordering the Order values would
        ''' reorder elements on the wire, which a schema-checking service may reject.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public contentTypeProperties As System.Xml.Linq.XElement
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sets all four members at once. For example, passing a name, a parent id, a fields
        ''' element and Nothing for properties produces three child elements, displayName,
        ''' parentType and newFields, with contentTypeProperties omitted.
        ''' </summary>
        Public Sub New(ByVal displayName As String, ByVal parentType As String, ByVal newFields As System.Xml.Linq.XElement, ByVal contentTypeProperties As System.Xml.Linq.XElement)
            MyBase.New
            Me.displayName = displayName
            Me.parentType = parentType
            Me.newFields = newFields
            Me.contentTypeProperties = contentTypeProperties
        End Sub
    End Class
    
    ''' <summary>
    ''' Request message for updating a content type; the body element is named UpdateContentType in
    ''' the soap namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UpdateContentTypeRequest
        
        ''' <summary>
        ''' The Body field's type carries the update's arguments; only the Name here decides the
        ''' outer element's name.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateContentType", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As Galtarix.SharePoint.Connector.SP.Webs.UpdateContentTypeRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As Galtarix.SharePoint.Connector.SP.Webs.UpdateContentTypeRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Body for deleting a content type, identified by one string.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class DeleteContentTypeRequestBody
        
        ''' <summary>
        ''' Serialized as contentTypeId; leaving it Nothing sends an empty body because default
        ''' values are not emitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public contentTypeId As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal contentTypeId As String)
            MyBase.New
            Me.contentTypeId = contentTypeId
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply message confirming deletion of a content type.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class DeleteContentTypeResponse
        
        ''' <summary>
        ''' Name must match the response element the service returns, otherwise the body is not
        ''' bound to this field.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DeleteContentTypeResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As Galtarix.SharePoint.Connector.SP.Webs.DeleteContentTypeResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As Galtarix.SharePoint.Connector.SP.Webs.DeleteContentTypeResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply message for adding or replacing an XML document on a content type.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UpdateContentTypeXmlDocumentResponse
        
        ''' <summary>
        ''' Element name includes the Response suffix, following the same request/response naming
        ''' pattern as the other replies in this namespace.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateContentTypeXmlDocumentResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As Galtarix.SharePoint.Connector.SP.Webs.UpdateContentTypeXmlDocumentResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As Galtarix.SharePoint.Connector.SP.Webs.UpdateContentTypeXmlDocumentResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Request message for removing an XML document from a content type.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class RemoveContentTypeXmlDocumentRequest
        
        ''' <summary>
        ''' Operation element RemoveContentTypeXmlDocument in the soap namespace; the body type
        ''' holds the arguments.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="RemoveContentTypeXmlDocument", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As Galtarix.SharePoint.Connector.SP.Webs.RemoveContentTypeXmlDocumentRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As Galtarix.SharePoint.Connector.SP.Webs.RemoveContentTypeXmlDocumentRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Data contract for the removal reply, carrying whatever XML the service returns.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class RemoveContentTypeXmlDocumentResponseBody
        
        ''' <summary>
        ''' Read as an XElement result; if the reply has no such element, the field stays Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public RemoveContentTypeXmlDocumentResult As System.Xml.Linq.XElement
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal RemoveContentTypeXmlDocumentResult As System.Xml.Linq.XElement)
            MyBase.New
            Me.RemoveContentTypeXmlDocumentResult = RemoveContentTypeXmlDocumentResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Request message for listing the site's columns.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetColumnsRequest
        
        ''' <summary>
        ''' Element GetColumns in the soap namespace; the body type below it decides any child
        ''' elements.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetColumns", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As Galtarix.SharePoint.Connector.SP.Webs.GetColumnsRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As Galtarix.SharePoint.Connector.SP.Webs.GetColumnsRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Data contract holding the column list reply.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetColumnsResponseBody
        
        ''' <summary>
        ''' Column definitions come back as one XML element; parsing individual fields is left to
        ''' the caller.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetColumnsResult As System.Xml.Linq.XElement
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetColumnsResult As System.Xml.Linq.XElement)
            MyBase.New
            Me.GetColumnsResult = GetColumnsResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Request message for adding, changing and removing site columns in one call.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UpdateColumnsRequest
        
        ''' <summary>
        ''' Element UpdateColumns wraps all three field groups held by the body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateColumns", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As Galtarix.SharePoint.Connector.SP.Webs.UpdateColumnsRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As Galtarix.SharePoint.Connector.SP.Webs.UpdateColumnsRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Body with three XML fragments, serialized in Order 0, 1, 2 as newFields, updateFields,
    ''' deleteFields.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class UpdateColumnsRequestBody
        
        ''' <summary>
        ''' Fields to add; Order 0 puts this first on the wire.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public newFields As System.Xml.Linq.XElement
        
        ''' <summary>
        ''' Fields to change; when Nothing, the element is skipped and the other two keep their
        ''' relative order.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public updateFields As System.Xml.Linq.XElement
        
        ''' <summary>
        ''' Fields to remove, always last among those present because of Order 2.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public deleteFields As System.Xml.Linq.XElement
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Example: newFields set, updateFields Nothing, deleteFields set yields a body with
        ''' newFields followed by deleteFields and no updateFields element; each value is the
        ''' caller's own reference.
        ''' </summary>
        Public Sub New(ByVal newFields As System.Xml.Linq.XElement, ByVal updateFields As System.Xml.Linq.XElement, ByVal deleteFields As System.Xml.Linq.XElement)
            MyBase.New
            Me.newFields = newFields
            Me.updateFields = updateFields
            Me.deleteFields = deleteFields
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply message for the column update call.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UpdateColumnsResponse
        
        ''' <summary>
        ''' Must match the service's response element name for the reply to bind to Body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateColumnsResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As Galtarix.SharePoint.Connector.SP.Webs.UpdateColumnsResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As Galtarix.SharePoint.Connector.SP.Webs.UpdateColumnsResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Data contract for the column update reply.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class UpdateColumnsResponseBody
        
        ''' <summary>
        ''' Result XML from the update, kept as an XElement; absent in the reply means Nothing here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UpdateColumnsResult As System.Xml.Linq.XElement
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal UpdateColumnsResult As System.Xml.Linq.XElement)
            MyBase.New
            Me.UpdateColumnsResult = UpdateColumnsResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Request message asking whether a page has been customized.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetCustomizedPageStatusRequest
        
        ''' <summary>
        ''' Element GetCustomizedPageStatus in the soap namespace; its arguments sit in the body
        ''' type.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomizedPageStatus", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As Galtarix.SharePoint.Connector.SP.Webs.GetCustomizedPageStatusRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As Galtarix.SharePoint.Connector.SP.Webs.GetCustomizedPageStatusRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply message for the page customization status request.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetCustomizedPageStatusResponse
        
        ''' <summary>
        ''' Element name and namespace must match the service reply; otherwise Body remains unset
        ''' after deserialization.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomizedPageStatusResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As Galtarix.SharePoint.Connector.SP.Webs.GetCustomizedPageStatusResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As Galtarix.SharePoint.Connector.SP.Webs.GetCustomizedPageStatusResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
End Namespace
