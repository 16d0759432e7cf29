' Defines the SOAP messages for the SharePoint versions service and a client that sends them. The
' operations are GetVersions, RestoreVersion, DeleteVersion and DeleteAllVersions. Each operation
' has an unwrapped message-contract class, whose one Body member is written as the SOAP body
' element under the operation's name, and a data-contract body class that holds the parameters or
' the result. VersionsSoapClient offers two entry points for each operation. One is an interface
' member that passes a ready request to the WCF channel. The other takes plain strings, builds the
' request and body, routes them through that interface member and returns the result element from
' the response body. Results come back as raw XElement trees, so callers parse the returned XML
' themselves.
Imports System.Runtime.Serialization
Imports System.ServiceModel


Namespace SP.Versions

    ''' <summary>
    ''' Parameter body for GetVersions. The data contract namespace puts the fileName element in the
    ''' same SharePoint SOAP namespace as the enclosing GetVersions body element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetVersionsRequestBody
        
        ''' <summary>
        ''' Because EmitDefaultValue is False, a Nothing fileName is left out of the message instead
        ''' of being sent as a nil element. Order 0 makes it the first child of the body.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public fileName As String
        
        ''' <summary>
        ''' The parameterless constructor lets the serializer and callers create an empty body and
        ''' set fileName afterwards, as GetVersions(fileName) does.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal fileName As String)
            MyBase.New
            Me.fileName = fileName
        End Sub
    End Class
    
    ''' <summary>
    ''' Response envelope for GetVersions. Because the contract is unwrapped, the Body member is
    ''' read straight from the GetVersionsResponse element of the SOAP body, with no extra wrapper
    ''' around it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class GetVersionsResponse
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetVersionsResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As GetVersionsResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetVersionsResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Content of the GetVersionsResponse element. Its one member keeps the service's answer as an
    ''' untyped XML tree rather than mapping it onto typed classes.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class GetVersionsResponseBody
        
        ''' <summary>
        ''' Stays Nothing when the response carries no result element. When this class is
        ''' serialized, a Nothing value is not written at all.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public GetVersionsResult As System.Xml.Linq.XElement
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetVersionsResult As System.Xml.Linq.XElement)
            MyBase.New
            Me.GetVersionsResult = GetVersionsResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Request envelope for RestoreVersion. The unwrapped contract writes its Body directly as the
    ''' RestoreVersion element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class RestoreVersionRequest
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="RestoreVersion", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As RestoreVersionRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As RestoreVersionRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Parameters for RestoreVersion, sent as two child elements in a fixed order.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class RestoreVersionRequestBody
        
        ''' <summary>
        ''' Order 0 here and Order 1 on fileVersion fix the element sequence as fileName then
        ''' fileVersion. Swapping the Order values would change the order on the wire.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public fileName As String
        
        ''' <summary>
        ''' Like fileName, a Nothing fileVersion is dropped from the message rather than sent empty.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
        Public fileVersion As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sets both parameters at once. Either one may be Nothing, and that element is then
        ''' omitted when the body is serialized.
        ''' </summary>
        Public Sub New(ByVal fileName As String, ByVal fileVersion As String)
            MyBase.New
            Me.fileName = fileName
            Me.fileVersion = fileVersion
        End Sub
    End Class
    
    ''' <summary>
    ''' Response envelope for RestoreVersion, read from the RestoreVersionResponse element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class RestoreVersionResponse
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="RestoreVersionResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As RestoreVersionResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As RestoreVersionResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Request envelope for DeleteVersion, written as the DeleteVersion element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class DeleteVersionRequest
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DeleteVersion", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As DeleteVersionRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As DeleteVersionRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Parameters for DeleteVersion, with the same two-element layout and ordering as
    ''' RestoreVersionRequestBody.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class DeleteVersionRequestBody
        
        ''' <summary>
        ''' Serialized first (Order 0) and omitted when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public fileName As String
        
        ''' <summary>
        ''' Serialized second (Order 1) and omitted when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
        Public fileVersion As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal fileName As String, ByVal fileVersion As String)
            MyBase.New
            Me.fileName = fileName
            Me.fileVersion = fileVersion
        End Sub
    End Class
    
    ''' <summary>
    ''' Response envelope for DeleteVersion, read from the DeleteVersionResponse element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class DeleteVersionResponse
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DeleteVersionResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As DeleteVersionResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As DeleteVersionResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Request envelope for DeleteAllVersions, written as the DeleteAllVersions element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class DeleteAllVersionsRequest
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DeleteAllVersions", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As DeleteAllVersionsRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As DeleteAllVersionsRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Parameters for DeleteAllVersions. Only a file name is sent, with no version element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class DeleteAllVersionsRequestBody
        
        ''' <summary>
        ''' Omitted from the message when Nothing, so the service then receives an empty
        ''' DeleteAllVersions element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public fileName As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal fileName As String)
            MyBase.New
            Me.fileName = fileName
        End Sub
    End Class
    
    ''' <summary>
    ''' Response envelope for DeleteAllVersions, read from the DeleteAllVersionsResponse element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
    Public Class DeleteAllVersionsResponse
        
        '''<summary>
        '''The body of the message.
        '''</summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DeleteAllVersionsResponse", Namespace:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As DeleteAllVersionsResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As DeleteAllVersionsResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Content of the DeleteAllVersionsResponse element, again kept as raw XML.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class DeleteAllVersionsResponseBody
        
        ''' <summary>
        ''' Stays Nothing when the response has no result element, and the convenience
        ''' DeleteAllVersions then returns Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public DeleteAllVersionsResult As System.Xml.Linq.XElement
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal DeleteAllVersionsResult As System.Xml.Linq.XElement)
            MyBase.New
            Me.DeleteAllVersionsResult = DeleteAllVersionsResult
        End Sub
    End Class
    
    ''' <summary>
    ''' WCF client for the versions contract. ClientBase supplies the endpoint, the lazily created
    ''' channel and the Open/Close/Abort lifetime. This class adds members that forward to the
    ''' channel and overloads that take plain strings. Each instance owns a channel, so it should be
    ''' closed, or aborted after a fault, once it is no longer needed.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class VersionsSoapClient
        Inherits System.ServiceModel.ClientBase(Of Galtarix.SharePoint.Connector.SP.Versions.VersionsSoap)
        Implements Galtarix.SharePoint.Connector.SP.Versions.VersionsSoap
        
        ''' <summary>
        ''' Uses the one client endpoint in the application configuration for this contract.
        ''' ClientBase throws if the configuration has none or more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects a client endpoint from configuration by its name.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Takes the binding and behaviours from the named endpoint but replaces its address with
        ''' the given URI string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string overload, but the address is given as an EndpointAddress, which can
        ''' also carry identity and headers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client entirely in code from a binding and an address, with no configuration
        ''' lookup.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Implements the contract's GetVersions by sending the prepared request over the channel
        ''' unchanged. The first access to Channel creates and opens it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SP_Versions_VersionsSoap_GetVersions(ByVal request As Galtarix.SharePoint.Connector.SP.Versions.GetVersionsRequest) As Galtarix.SharePoint.Connector.SP.Versions.GetVersionsResponse Implements Galtarix.SharePoint.Connector.SP.Versions.VersionsSoap.GetVersions
            Return MyBase.Channel.GetVersions(request)
        End Function
        
        ''' <summary>
        ''' Wraps fileName in a new request and body and calls through the VersionsSoap interface.
        ''' The cast reaches SP_Versions_VersionsSoap_GetVersions even though that member has a
        ''' different public name. The method returns only the result XML. A response without a Body
        ''' makes retVal.Body throw NullReferenceException.
        ''' </summary>
        Public Function GetVersions(ByVal fileName As String) As System.Xml.Linq.XElement
            Dim inValue As Galtarix.SharePoint.Connector.SP.Versions.GetVersionsRequest = New Galtarix.SharePoint.Connector.SP.Versions.GetVersionsRequest()
            inValue.Body = New Galtarix.SharePoint.Connector.SP.Versions.GetVersionsRequestBody()
            inValue.Body.fileName = fileName
            Dim retVal As Galtarix.SharePoint.Connector.SP.Versions.GetVersionsResponse = CType(Me,Galtarix.SharePoint.Connector.SP.Versions.VersionsSoap).GetVersions(inValue)
            Return retVal.Body.GetVersionsResult
        End Function
        
        ''' <summary>
        ''' Implements the contract's RestoreVersion by forwarding the prepared request to the
        ''' channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RestoreVersion(ByVal request As Galtarix.SharePoint.Connector.SP.Versions.RestoreVersionRequest) As Galtarix.SharePoint.Connector.SP.Versions.RestoreVersionResponse Implements Galtarix.SharePoint.Connector.SP.Versions.VersionsSoap.RestoreVersion
            Return MyBase.Channel.RestoreVersion(request)
        End Function
        
        ''' <summary>
        ''' Fills a new request body with fileName then fileVersion and invokes the contract through
        ''' the interface cast. It returns the result element from the response body. This overload
        ''' and the interface member share the name RestoreVersion, and the cast names the contract
        ''' call explicitly.
        ''' </summary>
        Public Function RestoreVersion(ByVal fileName As String, ByVal fileVersion As String) As System.Xml.Linq.XElement
            Dim inValue As Galtarix.SharePoint.Connector.SP.Versions.RestoreVersionRequest = New Galtarix.SharePoint.Connector.SP.Versions.RestoreVersionRequest()
            inValue.Body = New Galtarix.SharePoint.Connector.SP.Versions.RestoreVersionRequestBody()
            inValue.Body.fileName = fileName
            inValue.Body.fileVersion = fileVersion
            Dim retVal As Galtarix.SharePoint.Connector.SP.Versions.RestoreVersionResponse = CType(Me,Galtarix.SharePoint.Connector.SP.Versions.VersionsSoap).RestoreVersion(inValue)
            Return retVal.Body.RestoreVersionResult
        End Function
        
        ''' <summary>
        ''' Implements the contract's DeleteVersion by forwarding the prepared request to the
        ''' channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function DeleteVersion(ByVal request As Galtarix.SharePoint.Connector.SP.Versions.DeleteVersionRequest) As Galtarix.SharePoint.Connector.SP.Versions.DeleteVersionResponse Implements Galtarix.SharePoint.Connector.SP.Versions.VersionsSoap.DeleteVersion
            Return MyBase.Channel.DeleteVersion(request)
        End Function
        
        ''' <summary>
        ''' Follows the same build, call and unwrap steps as RestoreVersion(fileName, fileVersion),
        ''' using DeleteVersion messages. Nothing for either string drops that element from the
        ''' request.
        ''' </summary>
        Public Function DeleteVersion(ByVal fileName As String, ByVal fileVersion As String) As System.Xml.Linq.XElement
            Dim inValue As Galtarix.SharePoint.Connector.SP.Versions.DeleteVersionRequest = New Galtarix.SharePoint.Connector.SP.Versions.DeleteVersionRequest()
            inValue.Body = New Galtarix.SharePoint.Connector.SP.Versions.DeleteVersionRequestBody()
            inValue.Body.fileName = fileName
            inValue.Body.fileVersion = fileVersion
            Dim retVal As Galtarix.SharePoint.Connector.SP.Versions.DeleteVersionResponse = CType(Me,Galtarix.SharePoint.Connector.SP.Versions.VersionsSoap).DeleteVersion(inValue)
            Return retVal.Body.DeleteVersionResult
        End Function
        
        ''' <summary>
        ''' Implements the contract's DeleteAllVersions under a separate public name. The string
        ''' overload reaches it only through the interface cast.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SP_Versions_VersionsSoap_DeleteAllVersions(ByVal request As Galtarix.SharePoint.Connector.SP.Versions.DeleteAllVersionsRequest) As Galtarix.SharePoint.Connector.SP.Versions.DeleteAllVersionsResponse Implements Galtarix.SharePoint.Connector.SP.Versions.VersionsSoap.DeleteAllVersions
            Return MyBase.Channel.DeleteAllVersions(request)
        End Function
        
        ''' <summary>
        ''' Sends only fileName, then returns the DeleteAllVersionsResult element from the response
        ''' body, or Nothing if the service sent none.
        ''' </summary>
        Public Function DeleteAllVersions(ByVal fileName As String) As System.Xml.Linq.XElement
            Dim inValue As Galtarix.SharePoint.Connector.SP.Versions.DeleteAllVersionsRequest = New Galtarix.SharePoint.Connector.SP.Versions.DeleteAllVersionsRequest()
            inValue.Body = New Galtarix.SharePoint.Connector.SP.Versions.DeleteAllVersionsRequestBody()
            inValue.Body.fileName = fileName
            Dim retVal As Galtarix.SharePoint.Connector.SP.Versions.DeleteAllVersionsResponse = CType(Me,Galtarix.SharePoint.Connector.SP.Versions.VersionsSoap).DeleteAllVersions(inValue)
            Return retVal.Body.DeleteAllVersionsResult
        End Function
    End Class
End Namespace
