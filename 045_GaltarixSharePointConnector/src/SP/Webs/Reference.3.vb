' Option Strict Off allows implicit narrowing conversions and late binding throughout. The file
' defines the SOAP message shapes for the SharePoint Webs service and a client, WebsSoapClient,
' that sends them. Each operation has a request wrapper holding a request body and a response
' wrapper holding a response body; the body classes carry the actual parameters or the result. For
' each operation the client exposes two members. One builds the wrapper from plain arguments,
' calls the interface member through WebsSoap, and unwraps the single result. The interface member
' passes the wrapper to the ClientBase channel. The only state the calls share is the channel and
' endpoint chosen when the client is constructed.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace SP.Webs
    
    ''' <summary>
    ''' Response body for GetCustomizedPageStatus, holding one result. The serializer matches the
    ''' result element by its name and by this SharePoint SOAP namespace. If the reply uses another
    ''' name or namespace, the element is skipped and the field keeps its type default instead of
    ''' raising an error. Unlike the string members in this file, the field has no
    ''' EmitDefaultValue:=false, so it is written even when it holds its default value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetCustomizedPageStatusResponseBody
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public GetCustomizedPageStatusResult As CustomizedPageStatus
        
        '''<remarks/>
        Public Sub New()
            ' Leaves GetCustomizedPageStatusResult at its type default until the caller or the
            ' serializer sets it.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal GetCustomizedPageStatusResult As CustomizedPageStatus)
            MyBase.New()
            ' The value is stored as given; no check is made on it.
            Me.GetCustomizedPageStatusResult = GetCustomizedPageStatusResult
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class RevertFileContentStreamRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="RevertFileContentStream", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As RevertFileContentStreamRequestBody
        
        '''<remarks/>
        Public Sub New()
            ' Request wrapper for RevertFileContentStream. Because IsWrapped is false, Body is
            ' written as the only child of the SOAP body. That element takes its name,
            ' RevertFileContentStream, and its namespace from the MessageBodyMember attribute, not
            ' from the class name, so renaming the class does not change the XML.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal Body As RevertFileContentStreamRequestBody)
            MyBase.New()
            ' Body may be Nothing if a caller passes Nothing.
            ' WebsSoapClient.RevertFileContentStream never does: it creates a fresh body before
            ' sending.
            Me.Body = Body
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class RevertFileContentStreamRequestBody
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public fileUrl As String
        
        '''<remarks/>
        Public Sub New()
            ' Body carries the single fileUrl argument. With EmitDefaultValue:=false, a Nothing
            ' fileUrl is left out of the XML entirely instead of being sent as a nil element. For
            ' example, RevertFileContentStream(Nothing) sends an empty RevertFileContentStream
            ' element, and the server then sees the parameter as missing.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal fileUrl As String)
            MyBase.New()
            ' An empty string is not Nothing, so "" is still written as an empty fileUrl element.
            Me.fileUrl = fileUrl
        End Sub
    End Class
    
    'CODEGEN: Generating message contract since the operation RevertFileContentStream is neither RPC nor document wrapped.
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class RevertFileContentStreamResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="RevertFileContentStreamResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As RevertFileContentStreamResponseBody
        
        '''<remarks/>
        Public Sub New()
            ' Reply wrapper for RevertFileContentStream. With IsWrapped false, the SOAP body's
            ' child must be named RevertFileContentStreamResponse in the SharePoint namespace for
            ' Body to be filled.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal Body As RevertFileContentStreamResponseBody)
            MyBase.New()
            ' This constructor only stores the body and is not used by the client code here.
            Me.Body = Body
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute()>  _
    Public Class RevertFileContentStreamResponseBody
        
        '''<remarks/>
        Public Sub New()
            ' The body has no members, so the reply carries no data back. Any content inside the
            ' response element is ignored on reading. Its DataContract has no explicit namespace,
            ' unlike the bodies that carry values.
            MyBase.New()
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CustomizeCssRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CustomizeCss", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As CustomizeCssRequestBody
        
        '''<remarks/>
        Public Sub New()
            ' Request wrapper for CustomizeCss. The Name CustomizeCss on Body is the element that
            ' tells the two CSS operations apart on the wire; the body shape is the same as
            ' RevertCss.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal Body As CustomizeCssRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class CustomizeCssRequestBody
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public cssFile As String
        
        '''<remarks/>
        Public Sub New()
            ' cssFile is the only parameter. A Nothing value is omitted from the XML because of
            ' EmitDefaultValue:=false; an empty string is still sent.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal cssFile As String)
            MyBase.New()
            ' The file name is stored as passed; no trimming or validation is done.
            Me.cssFile = cssFile
        End Sub
    End Class
    
    'CODEGEN: Generating message contract since the operation CustomizeCss is neither RPC nor document wrapped.
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class CustomizeCssResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CustomizeCssResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As CustomizeCssResponseBody
        
        '''<remarks/>
        Public Sub New()
            ' Reply wrapper for CustomizeCss. Body is filled only if the reply's body element is
            ' named CustomizeCssResponse in the SharePoint namespace.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal Body As CustomizeCssResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute()>  _
    Public Class CustomizeCssResponseBody
        
        '''<remarks/>
        Public Sub New()
            ' The body has no members; WebsSoapClient.CustomizeCss discards the reply after the
            ' call returns.
            MyBase.New()
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class RevertCssRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="RevertCss", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As RevertCssRequestBody
        
        '''<remarks/>
        Public Sub New()
            ' Request wrapper for RevertCss. It uses the same body shape as CustomizeCssRequest;
            ' only the element name RevertCss on Body selects the reverse action.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal Body As RevertCssRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class RevertCssRequestBody
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public cssFile As String
        
        '''<remarks/>
        Public Sub New()
            ' Same single cssFile member as CustomizeCssRequestBody. Keep the member name and
            ' namespace in step with the service, or the server receives an element it does not
            ' recognise.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal cssFile As String)
            MyBase.New()
            ' A Nothing cssFile here leads to the cssFile element being left out of the request.
            Me.cssFile = cssFile
        End Sub
    End Class
    
    'CODEGEN: Generating message contract since the operation RevertCss is neither RPC nor document wrapped.
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class RevertCssResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="RevertCssResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As RevertCssResponseBody
        
        '''<remarks/>
        Public Sub New()
            ' Reply wrapper for RevertCss, read from an element named RevertCssResponse.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal Body As RevertCssResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute()>  _
    Public Class RevertCssResponseBody
        
        '''<remarks/>
        Public Sub New()
            ' The body has no members; the reply only signals that the call finished without a
            ' SOAP fault.
            MyBase.New()
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetActivatedFeaturesRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetActivatedFeatures", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As GetActivatedFeaturesRequestBody
        
        '''<remarks/>
        Public Sub New()
            ' Request wrapper for GetActivatedFeatures. Body is sent as an element named
            ' GetActivatedFeatures.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal Body As GetActivatedFeaturesRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute()>  _
    Public Class GetActivatedFeaturesRequestBody
        
        '''<remarks/>
        Public Sub New()
            ' The operation takes no arguments, so this body has no members and the request
            ' element is sent empty.
            MyBase.New()
        End Sub
    End Class
    
    'CODEGEN: Generating message contract since the operation GetActivatedFeatures is neither RPC nor document wrapped.
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetActivatedFeaturesResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetActivatedFeaturesResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As GetActivatedFeaturesResponseBody
        
        '''<remarks/>
        Public Sub New()
            ' Reply wrapper for GetActivatedFeatures. Body stays Nothing if the reply element is
            ' not named GetActivatedFeaturesResponse in the SharePoint namespace.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal Body As GetActivatedFeaturesResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetActivatedFeaturesResponseBody
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetActivatedFeaturesResult As String
        
        '''<remarks/>
        Public Sub New()
            ' GetActivatedFeaturesResult is a plain string, not XML. If the reply omits the
            ' element, the field stays Nothing and the client returns Nothing.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal GetActivatedFeaturesResult As String)
            MyBase.New()
            ' The result string is stored as received; no parsing is done here.
            Me.GetActivatedFeaturesResult = GetActivatedFeaturesResult
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetObjectIdFromUrlRequest
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectIdFromUrl", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As GetObjectIdFromUrlRequestBody
        
        '''<remarks/>
        Public Sub New()
            ' Request wrapper for GetObjectIdFromUrl. Body is written as the GetObjectIdFromUrl
            ' element.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal Body As GetObjectIdFromUrlRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetObjectIdFromUrlRequestBody
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public objectUrl As String
        
        '''<remarks/>
        Public Sub New()
            ' objectUrl is the only parameter. A Nothing value is omitted from the request instead
            ' of being sent as nil.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal objectUrl As String)
            MyBase.New()
            ' The URL is passed through as given; it is not made absolute or escaped here.
            Me.objectUrl = objectUrl
        End Sub
    End Class
    
    'CODEGEN: Generating message contract since the operation GetObjectIdFromUrl is neither RPC nor document wrapped.
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetObjectIdFromUrlResponse
        
        '''<remarks/>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectIdFromUrlResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As GetObjectIdFromUrlResponseBody
        
        '''<remarks/>
        Public Sub New()
            ' Reply wrapper for GetObjectIdFromUrl, read from an element named
            ' GetObjectIdFromUrlResponse.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal Body As GetObjectIdFromUrlResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetObjectIdFromUrlResponseBody
        
        '''<remarks/>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetObjectIdFromUrlResult As System.Xml.Linq.XElement
        
        '''<remarks/>
        Public Sub New()
            ' The result is kept as an XElement, so the caller receives the returned XML as is and
            ' must read any identifiers from it.
            MyBase.New()
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal GetObjectIdFromUrlResult As System.Xml.Linq.XElement)
            MyBase.New()
            ' The XElement reference is stored directly in the field.
            Me.GetObjectIdFromUrlResult = GetObjectIdFromUrlResult
        End Sub
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class WebsSoapClient
        Inherits System.ServiceModel.ClientBase(Of Galtarix.SharePoint.Connector.SP.Webs.WebsSoap)
        Implements Galtarix.SharePoint.Connector.SP.Webs.WebsSoap
        
        '''<remarks/>
        Public Sub New()
            ' With no arguments, ClientBase reads the endpoint for the WebsSoap contract from
            ' configuration. This throws if the configuration has no such endpoint, or more than
            ' one without a name to choose between them.
            MyBase.New
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal endpointConfigurationName As String)
            ' Selects the configured endpoint whose name matches endpointConfigurationName, with
            ' its binding and address.
            MyBase.New(endpointConfigurationName)
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            ' Uses the binding from the named configuration but replaces its address with
            ' remoteAddress. This is how one configuration entry can target different SharePoint
            ' sites.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' Same as the string overload, but takes a ready-made EndpointAddress, which can also
            ' carry an identity and headers.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        '''<remarks/>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' Needs no configuration at all: the binding and address passed in fully define the
            ' endpoint.
            MyBase.New(binding, remoteAddress)
        End Sub
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetWebCollection(ByVal request As GetWebCollectionRequest) As GetWebCollectionResponse Implements WebsSoap.GetWebCollection
            ' Implements the interface member by passing the wrapper straight to the channel.
            ' MyBase.Channel is created by ClientBase on first use. SOAP faults come back as
            ' FaultException, and transport failures as CommunicationException.
            Return MyBase.Channel.GetWebCollection(request)
        End Function
        
         ''' <summary>
         ''' Convenience form with no arguments, for callers who want the web collection XML without
         ''' handling message wrappers.
         ''' </summary>
         Function GetWebCollection() As System.Xml.Linq.XElement
                Dim inValue As GetWebCollectionRequest = New GetWebCollectionRequest()
                ' The body must be set even though it has no fields. Without it Body would be
                ' Nothing and the request would carry no GetWebCollection element.
                inValue.Body = New GetWebCollectionRequestBody()
                ' The cast to WebsSoap dispatches through the interface, so the call reaches the
                ' member that implements it whatever that member is named.
                Dim retVal As GetWebCollectionResponse = CType(Me,WebsSoap).GetWebCollection(inValue)
                ' If the reply has no body element, retVal.Body is Nothing and this line throws
                ' NullReferenceException instead of returning Nothing.
                Return retVal.Body.GetWebCollectionResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SP_Webs_WebsSoap_GetWeb(ByVal request As GetWebRequest) As GetWebResponse Implements WebsSoap.GetWeb
            ' Named differently from the interface member it implements, so it is reached only
            ' through a WebsSoap reference or by this prefixed name.
            Return MyBase.Channel.GetWeb(request)
        End Function
        
         ''' <summary>
         ''' Returns the GetWeb result for webUrl. A Nothing webUrl leaves the parameter out of the
         ''' request, because the body omits default values.
         ''' </summary>
         Public Function GetWeb(ByVal webUrl As String) As System.Xml.Linq.XElement
                Dim inValue As GetWebRequest = New GetWebRequest()
                inValue.Body = New GetWebRequestBody()
                inValue.Body.webUrl = webUrl
                ' Through the WebsSoap cast, this call lands in SP_Webs_WebsSoap_GetWeb and then
                ' on the channel.
                Dim retVal As GetWebResponse = CType(Me,WebsSoap).GetWeb(inValue)
                Return retVal.Body.GetWebResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetListTemplates(ByVal request As GetListTemplatesRequest) As GetListTemplatesResponse Implements WebsSoap.GetListTemplates
            ' Forwards the list-templates request wrapper to the channel unchanged.
            Return MyBase.Channel.GetListTemplates(request)
        End Function
        
         Function GetListTemplates() As System.Xml.Linq.XElement
                Dim inValue As GetListTemplatesRequest = New GetListTemplatesRequest()
                ' An empty body is still required so the GetListTemplates element is present in
                ' the request.
                inValue.Body = New GetListTemplatesRequestBody()
                Dim retVal As GetListTemplatesResponse = CType(Me,WebsSoap).GetListTemplates(inValue)
                Return retVal.Body.GetListTemplatesResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetAllSubWebCollection(ByVal request As GetAllSubWebCollectionRequest) As GetAllSubWebCollectionResponse Implements WebsSoap.GetAllSubWebCollection
            ' Forwards the all-sub-webs request wrapper to the channel.
            Return MyBase.Channel.GetAllSubWebCollection(request)
        End Function
        
         Function GetAllSubWebCollection() As System.Xml.Linq.XElement
                Dim inValue As GetAllSubWebCollectionRequest = New GetAllSubWebCollectionRequest()
                inValue.Body = New GetAllSubWebCollectionRequestBody()
                ' The result is the raw XElement for all sub-webs; this method does no filtering
                ' or paging.
                Dim retVal As GetAllSubWebCollectionResponse = CType(Me,WebsSoap).GetAllSubWebCollection(inValue)
                Return retVal.Body.GetAllSubWebCollectionResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SP_Webs_WebsSoap_WebUrlFromPageUrl(ByVal request As WebUrlFromPageUrlRequest) As WebUrlFromPageUrlResponse Implements WebsSoap.WebUrlFromPageUrl
            ' Implements WebUrlFromPageUrl under a prefixed name; the convenience method below
            ' reaches it through the WebsSoap cast.
            Return MyBase.Channel.WebUrlFromPageUrl(request)
        End Function
        
         ''' <summary>
         ''' Unlike most operations here, this returns a plain string. That string is whatever the
         ''' response body holds, or Nothing if the element was absent.
         ''' </summary>
         Function WebUrlFromPageUrl(ByVal pageUrl As String) As String
                Dim inValue As WebUrlFromPageUrlRequest = New WebUrlFromPageUrlRequest()
                inValue.Body = New WebUrlFromPageUrlRequestBody()
                inValue.Body.pageUrl = pageUrl
                Dim retVal As WebUrlFromPageUrlResponse = CType(Me,WebsSoap).WebUrlFromPageUrl(inValue)
                Return retVal.Body.WebUrlFromPageUrlResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetContentTypes(ByVal request As GetContentTypesRequest) As GetContentTypesResponse Implements WebsSoap.GetContentTypes
            ' Forwards the content-types request wrapper to the channel.
            Return MyBase.Channel.GetContentTypes(request)
        End Function
        
         Function GetContentTypes() As System.Xml.Linq.XElement
                Dim inValue As GetContentTypesRequest = New GetContentTypesRequest()
                inValue.Body = New GetContentTypesRequestBody()
                Dim retVal As GetContentTypesResponse = CType(Me,WebsSoap).GetContentTypes(inValue)
                ' The content types come back as one XElement for the caller to parse.
                Return retVal.Body.GetContentTypesResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SP_Webs_WebsSoap_GetContentType(ByVal request As GetContentTypeRequest) As GetContentTypeResponse Implements WebsSoap.GetContentType
            ' Implements GetContentType under a prefixed name; it is reached through WebsSoap or
            ' by this name.
            Return MyBase.Channel.GetContentType(request)
        End Function
        
         ''' <summary>
         ''' Looks up one content type by contentTypeId. The id string is sent as given, without
         ''' checks.
         ''' </summary>
         Public Function GetContentType(ByVal contentTypeId As String) As System.Xml.Linq.XElement
                Dim inValue As GetContentTypeRequest = New GetContentTypeRequest()
                inValue.Body = New GetContentTypeRequestBody()
                inValue.Body.contentTypeId = contentTypeId
                Dim retVal As GetContentTypeResponse = CType(Me,WebsSoap).GetContentType(inValue)
                Return retVal.Body.GetContentTypeResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CreateContentType(ByVal request As CreateContentTypeRequest) As CreateContentTypeResponse Implements WebsSoap.CreateContentType
            ' Forwards the create request to the channel; the server performs the creation.
            Return MyBase.Channel.CreateContentType(request)
        End Function
        
         ''' <summary>
         ''' Builds a CreateContentType request from four arguments. The two XElement arguments are
         ''' sent as XML fragments, and the returned string is the server's result for the new type.
         ''' </summary>
         Function CreateContentType(ByVal displayName As String, ByVal parentType As String, ByVal newFields As System.Xml.Linq.XElement, ByVal contentTypeProperties As System.Xml.Linq.XElement) As String
                Dim inValue As CreateContentTypeRequest = New CreateContentTypeRequest()
                inValue.Body = New CreateContentTypeRequestBody()
                inValue.Body.displayName = displayName
                inValue.Body.parentType = parentType
                ' The XElement arguments are attached by reference, so changing them before the
                ' call returns would change what is sent.
                inValue.Body.newFields = newFields
                inValue.Body.contentTypeProperties = contentTypeProperties
                Dim retVal As CreateContentTypeResponse = CType(Me,WebsSoap).CreateContentType(inValue)
                Return retVal.Body.CreateContentTypeResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UpdateContentType(ByVal request As UpdateContentTypeRequest) As UpdateContentTypeResponse Implements WebsSoap.UpdateContentType
            ' Forwards the update request wrapper to the channel.
            Return MyBase.Channel.UpdateContentType(request)
        End Function
        
         ''' <summary>
         ''' Sends property changes together with added, changed and removed fields in one request,
         ''' so the server sees all changes to the type in a single call.
         ''' </summary>
         Function UpdateContentType(ByVal contentTypeId As String, ByVal contentTypeProperties As System.Xml.Linq.XElement, ByVal newFields As System.Xml.Linq.XElement, ByVal updateFields As System.Xml.Linq.XElement, ByVal deleteFields As System.Xml.Linq.XElement) As System.Xml.Linq.XElement
                Dim inValue As UpdateContentTypeRequest = New UpdateContentTypeRequest()
                inValue.Body = New UpdateContentTypeRequestBody()
                inValue.Body.contentTypeId = contentTypeId
                inValue.Body.contentTypeProperties = contentTypeProperties
                inValue.Body.newFields = newFields
                inValue.Body.updateFields = updateFields
                ' All five body fields are set before sending. Each one that is Nothing is still
                ' assigned here; whether it then appears in the XML depends on the body's
                ' serialization settings.
                inValue.Body.deleteFields = deleteFields
                Dim retVal As UpdateContentTypeResponse = CType(Me,WebsSoap).UpdateContentType(inValue)
                Return retVal.Body.UpdateContentTypeResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SP_Webs_WebsSoap_DeleteContentType(ByVal request As DeleteContentTypeRequest) As DeleteContentTypeResponse Implements WebsSoap.DeleteContentType
            ' Implements DeleteContentType under a prefixed name; the public DeleteContentType
            ' below calls it through WebsSoap.
            Return MyBase.Channel.DeleteContentType(request)
        End Function
        
         ''' <summary>
         ''' Deletes by contentTypeId and returns the server's XElement result. A failed delete
         ''' reported as a SOAP fault surfaces as an exception, not as a return value.
         ''' </summary>
         Public Function DeleteContentType(ByVal contentTypeId As String) As System.Xml.Linq.XElement
                Dim inValue As DeleteContentTypeRequest = New DeleteContentTypeRequest()
                inValue.Body = New DeleteContentTypeRequestBody()
                inValue.Body.contentTypeId = contentTypeId
                Dim retVal As DeleteContentTypeResponse = CType(Me,WebsSoap).DeleteContentType(inValue)
                Return retVal.Body.DeleteContentTypeResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UpdateContentTypeXmlDocument(ByVal request As UpdateContentTypeXmlDocumentRequest) As UpdateContentTypeXmlDocumentResponse Implements WebsSoap.UpdateContentTypeXmlDocument
            ' Forwards the XML-document update to the channel.
            Return MyBase.Channel.UpdateContentTypeXmlDocument(request)
        End Function
        
         ''' <summary>
         ''' Attaches newDocument to the content type identified by contentTypeId and returns the
         ''' server's XML reply.
         ''' </summary>
         Function UpdateContentTypeXmlDocument(ByVal contentTypeId As String, ByVal newDocument As System.Xml.Linq.XElement) As System.Xml.Linq.XElement
                Dim inValue As UpdateContentTypeXmlDocumentRequest = New UpdateContentTypeXmlDocumentRequest()
                inValue.Body = New UpdateContentTypeXmlDocumentRequestBody()
                inValue.Body.contentTypeId = contentTypeId
                inValue.Body.newDocument = newDocument
                Dim retVal As UpdateContentTypeXmlDocumentResponse = CType(Me,WebsSoap).UpdateContentTypeXmlDocument(inValue)
                Return retVal.Body.UpdateContentTypeXmlDocumentResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RemoveContentTypeXmlDocument(ByVal request As RemoveContentTypeXmlDocumentRequest) As RemoveContentTypeXmlDocumentResponse Implements WebsSoap.RemoveContentTypeXmlDocument
            ' Forwards the XML-document removal to the channel.
            Return MyBase.Channel.RemoveContentTypeXmlDocument(request)
        End Function
        
         ''' <summary>
         ''' Removes the document identified by documentUri from the given content type. Both values
         ''' are sent as strings without checks.
         ''' </summary>
         Function RemoveContentTypeXmlDocument(ByVal contentTypeId As String, ByVal documentUri As String) As System.Xml.Linq.XElement
                Dim inValue As RemoveContentTypeXmlDocumentRequest = New RemoveContentTypeXmlDocumentRequest()
                inValue.Body = New RemoveContentTypeXmlDocumentRequestBody()
                inValue.Body.contentTypeId = contentTypeId
                inValue.Body.documentUri = documentUri
                Dim retVal As RemoveContentTypeXmlDocumentResponse = CType(Me,WebsSoap).RemoveContentTypeXmlDocument(inValue)
                Return retVal.Body.RemoveContentTypeXmlDocumentResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetColumns(ByVal request As GetColumnsRequest) As GetColumnsResponse Implements WebsSoap.GetColumns
            ' Forwards the columns request wrapper to the channel.
            Return MyBase.Channel.GetColumns(request)
        End Function
        
         Function GetColumns() As System.Xml.Linq.XElement
                Dim inValue As GetColumnsRequest = New GetColumnsRequest()
                ' As with other argument-free operations, an empty body is still created so the
                ' request element is written.
                inValue.Body = New GetColumnsRequestBody()
                Dim retVal As GetColumnsResponse = CType(Me,WebsSoap).GetColumns(inValue)
                Return retVal.Body.GetColumnsResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UpdateColumns(ByVal request As UpdateColumnsRequest) As UpdateColumnsResponse Implements WebsSoap.UpdateColumns
            ' Forwards the column update request to the channel.
            Return MyBase.Channel.UpdateColumns(request)
        End Function
        
         ''' <summary>
         ''' Sends added, changed and removed columns together in one request. Each XElement
         ''' argument is placed into its own body field in the same order as the parameters.
         ''' </summary>
         Function UpdateColumns(ByVal newFields As System.Xml.Linq.XElement, ByVal updateFields As System.Xml.Linq.XElement, ByVal deleteFields As System.Xml.Linq.XElement) As System.Xml.Linq.XElement
                Dim inValue As UpdateColumnsRequest = New UpdateColumnsRequest()
                inValue.Body = New UpdateColumnsRequestBody()
                inValue.Body.newFields = newFields
                inValue.Body.updateFields = updateFields
                inValue.Body.deleteFields = deleteFields
                Dim retVal As UpdateColumnsResponse = CType(Me,WebsSoap).UpdateColumns(inValue)
                Return retVal.Body.UpdateColumnsResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SP_Webs_WebsSoap_GetCustomizedPageStatus(ByVal request As GetCustomizedPageStatusRequest) As GetCustomizedPageStatusResponse Implements WebsSoap.GetCustomizedPageStatus
            ' Implements GetCustomizedPageStatus under a prefixed name.
            Return MyBase.Channel.GetCustomizedPageStatus(request)
        End Function
        
         ''' <summary>
         ''' Returns the status value from the response body. If the reply's result element is
         ''' missing, this is the type's default value, because the field is never Nothing-checked.
         ''' </summary>
         Function GetCustomizedPageStatus(ByVal fileUrl As String) As CustomizedPageStatus
                Dim inValue As GetCustomizedPageStatusRequest = New GetCustomizedPageStatusRequest()
                inValue.Body = New GetCustomizedPageStatusRequestBody()
                inValue.Body.fileUrl = fileUrl
                Dim retVal As GetCustomizedPageStatusResponse = CType(Me,WebsSoap).GetCustomizedPageStatus(inValue)
                Return retVal.Body.GetCustomizedPageStatusResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SP_Webs_WebsSoap_RevertFileContentStream(ByVal request As RevertFileContentStreamRequest) As RevertFileContentStreamResponse Implements WebsSoap.RevertFileContentStream
            ' Implements RevertFileContentStream under a prefixed name, and returns the empty
            ' reply wrapper.
            Return MyBase.Channel.RevertFileContentStream(request)
        End Function
        
         ''' <summary>
         ''' Sub form: it sends fileUrl and waits for the reply, but returns nothing because the
         ''' response body has no members.
         ''' </summary>
         Sub RevertFileContentStream(ByVal fileUrl As String)
                Dim inValue As RevertFileContentStreamRequest = New RevertFileContentStreamRequest()
                inValue.Body = New RevertFileContentStreamRequestBody()
                inValue.Body.fileUrl = fileUrl
                ' retVal is not read. The call is still synchronous, and a SOAP fault is raised as
                ' an exception from this line.
                Dim retVal As RevertFileContentStreamResponse = CType(Me,WebsSoap).RevertFileContentStream(inValue)
        End Sub
        
        '''<remarks/>
         Sub RevertAllFileContentStreams() Implements WebsSoap.RevertAllFileContentStreams
            ' This operation has no message wrappers: the interface member takes no arguments, so
            ' the call goes straight to the channel with nothing to build or unwrap.
            MyBase.Channel.RevertAllFileContentStreams
        End Sub
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SP_Webs_WebsSoap_CustomizeCss(ByVal request As CustomizeCssRequest) As CustomizeCssResponse Implements WebsSoap.CustomizeCss
            ' Implements CustomizeCss under a prefixed name and returns the empty reply wrapper.
            Return MyBase.Channel.CustomizeCss(request)
        End Function
        
         Sub CustomizeCss(ByVal cssFile As String)
                Dim inValue As CustomizeCssRequest = New CustomizeCssRequest()
                inValue.Body = New CustomizeCssRequestBody()
                inValue.Body.cssFile = cssFile
                ' The reply is discarded. Success means only that no exception was raised.
                Dim retVal As CustomizeCssResponse = CType(Me,WebsSoap).CustomizeCss(inValue)
        End Sub
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SP_Webs_WebsSoap_RevertCss(ByVal request As RevertCssRequest) As RevertCssResponse Implements WebsSoap.RevertCss
            ' Implements RevertCss under a prefixed name.
            Return MyBase.Channel.RevertCss(request)
        End Function
        
         Sub RevertCss(ByVal cssFile As String)
                Dim inValue As RevertCssRequest = New RevertCssRequest()
                inValue.Body = New RevertCssRequestBody()
                inValue.Body.cssFile = cssFile
                ' As with CustomizeCss, the empty reply is ignored; errors arrive only as
                ' exceptions from this call.
                Dim retVal As RevertCssResponse = CType(Me,WebsSoap).RevertCss(inValue)
        End Sub
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetActivatedFeatures(ByVal request As GetActivatedFeaturesRequest) As GetActivatedFeaturesResponse Implements WebsSoap.GetActivatedFeatures
            ' Forwards the activated-features request wrapper to the channel.
            Return MyBase.Channel.GetActivatedFeatures(request)
        End Function
        
         Function GetActivatedFeatures() As String
                Dim inValue As GetActivatedFeaturesRequest = New GetActivatedFeaturesRequest()
                inValue.Body = New GetActivatedFeaturesRequestBody()
                Dim retVal As GetActivatedFeaturesResponse = CType(Me,WebsSoap).GetActivatedFeatures(inValue)
                ' Returns the features result as a plain string, or Nothing if the reply omitted
                ' it.
                Return retVal.Body.GetActivatedFeaturesResult
        End Function
        
        '''<remarks/>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SP_Webs_WebsSoap_GetObjectIdFromUrl(ByVal request As GetObjectIdFromUrlRequest) As GetObjectIdFromUrlResponse Implements WebsSoap.GetObjectIdFromUrl
            ' Implements GetObjectIdFromUrl under a prefixed name; the convenience method below
            ' reaches it through WebsSoap.
            Return MyBase.Channel.GetObjectIdFromUrl(request)
        End Function
        
         ''' <summary>
         ''' Wraps objectUrl in a request and returns the XML describing that object. A Nothing
         ''' objectUrl is sent as an empty request element, because the body omits default values.
         ''' </summary>
         Public Function GetObjectIdFromUrl(ByVal objectUrl As String) As System.Xml.Linq.XElement
                Dim inValue As GetObjectIdFromUrlRequest = New GetObjectIdFromUrlRequest()
                inValue.Body = New GetObjectIdFromUrlRequestBody()
                inValue.Body.objectUrl = objectUrl
                Dim retVal As GetObjectIdFromUrlResponse = CType(Me,WebsSoap).GetObjectIdFromUrl(inValue)
                ' Throws NullReferenceException if the reply carried no body element, since Body
                ' is read without a check.
                Return retVal.Body.GetObjectIdFromUrlResult
        End Function
    End Class
    
End Namespace
