' Defines SOAP message classes for the SharePoint webs service. They cover the operations
' GetWebCollection, GetWeb, GetListTemplates, GetAllSubWebCollection and WebUrlFromPageUrl. As
' with the versions messages, unwrapped message-contract envelopes hold one Body member that is
' written as the SOAP body element named after the operation. Data-contract body classes hold
' either ordered parameters or a single result. Most results are raw XElement trees for the caller
' to parse, while WebUrlFromPageUrl returns a plain string.
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace SP.Webs
    
    ''' <summary>
    ''' Request envelope for GetWebCollection. Its Body is written directly as the GetWebCollection
    ''' element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class GetWebCollectionRequest
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetWebCollection", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As GetWebCollectionRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetWebCollectionRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Content of the GetWebCollectionResponse element, with the result kept as untyped XML.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetWebCollectionResponseBody
        
        ''' <summary>
        ''' Stays Nothing when the response has no result element. Because EmitDefaultValue is
        ''' False, a Nothing value is also skipped when this body is serialized.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public GetWebCollectionResult As System.Xml.Linq.XElement
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetWebCollectionResult As System.Xml.Linq.XElement)
            MyBase.New
            Me.GetWebCollectionResult = GetWebCollectionResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Request envelope for GetWeb, written as the GetWeb element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class GetWebRequest
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetWeb", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As GetWebRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetWebRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Parameter body for GetWeb. Its namespace puts webUrl in the same SharePoint SOAP namespace
    ''' as the body element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetWebRequestBody
        
        ''' <summary>
        ''' The only parameter, at Order 0. It is left out of the message when Nothing instead of
        ''' being sent as a nil element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public webUrl As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Creates the body with webUrl already set. Passing Nothing gives an empty GetWeb element
        ''' on the wire.
        ''' </summary>
        Public Sub New(ByVal webUrl As String)
            MyBase.New
            Me.webUrl = webUrl
        End Sub
    End Class
    
    ''' <summary>
    ''' Response envelope for GetWeb, read from the GetWebResponse element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class GetWebResponse
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetWebResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As GetWebResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetWebResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Content of the GetWebResponse element, holding one XML result.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetWebResponseBody
        
        ''' <summary>
        ''' Raw XML returned by GetWeb, or Nothing if the response omits the element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public GetWebResult As System.Xml.Linq.XElement
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetWebResult As System.Xml.Linq.XElement)
            MyBase.New
            Me.GetWebResult = GetWebResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Request envelope for GetListTemplates. The operation takes no parameters, but the envelope
    ''' still supplies a body so that a GetListTemplates element is sent to name the operation.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class GetListTemplatesRequest
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListTemplates", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As GetListTemplatesRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetListTemplatesRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Empty parameter body. Unlike the other body classes, it gives no data contract namespace.
    ''' With no members, it serializes as an empty element whose name and namespace come from the
    ''' envelope's MessageBodyMember attribute.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute()>  _
    Public Class GetListTemplatesRequestBody
        
        ''' <summary>
        ''' The only constructor, since there is nothing to set.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    ''' <summary>
    ''' Response envelope for GetListTemplates, read from the GetListTemplatesResponse element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class GetListTemplatesResponse
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetListTemplatesResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As GetListTemplatesResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetListTemplatesResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Request envelope for GetAllSubWebCollection, written as the GetAllSubWebCollection element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class GetAllSubWebCollectionRequest
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetAllSubWebCollection", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As GetAllSubWebCollectionRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetAllSubWebCollectionRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Response envelope for GetAllSubWebCollection, read from the GetAllSubWebCollectionResponse
    ''' element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class GetAllSubWebCollectionResponse
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetAllSubWebCollectionResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As GetAllSubWebCollectionResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetAllSubWebCollectionResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Content of the GetAllSubWebCollectionResponse element, with the result kept as raw XML.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetAllSubWebCollectionResponseBody
        
        ''' <summary>
        ''' Stays Nothing when the response has no result element, and is not written when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public GetAllSubWebCollectionResult As System.Xml.Linq.XElement
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetAllSubWebCollectionResult As System.Xml.Linq.XElement)
            MyBase.New
            Me.GetAllSubWebCollectionResult = GetAllSubWebCollectionResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Request envelope for WebUrlFromPageUrl, written as the WebUrlFromPageUrl element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class WebUrlFromPageUrlRequest
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="WebUrlFromPageUrl", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As WebUrlFromPageUrlRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As WebUrlFromPageUrlRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Parameter body for WebUrlFromPageUrl, in the SharePoint SOAP namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class WebUrlFromPageUrlRequestBody
        
        ''' <summary>
        ''' The only parameter, at Order 0. It is omitted from the message when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public pageUrl As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal pageUrl As String)
            MyBase.New
            Me.pageUrl = pageUrl
        End Sub
    End Class
    
    ''' <summary>
    ''' Result body for WebUrlFromPageUrl. Unlike the other results in these services, it is a plain
    ''' String, so callers get the text directly with no XML to parse.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class WebUrlFromPageUrlResponseBody
        
        ''' <summary>
        ''' Nothing when the response has no result element. An empty result element yields an empty
        ''' string instead.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public WebUrlFromPageUrlResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Creates the body with its result already set, for example when building a response by
        ''' hand.
        ''' </summary>
        Public Sub New(ByVal WebUrlFromPageUrlResult As String)
            MyBase.New
            Me.WebUrlFromPageUrlResult = WebUrlFromPageUrlResult
        End Sub
    End Class
    
End Namespace
