' Holds the SharePoint Copy web service data types and the WCF client that calls the service.
' CopyResult and FieldInformation serialize their members as XML attributes, and both raise
' PropertyChanged on every set. CopySoapClient offers CopyIntoItemsLocal, which forwards directly
' to the channel, and CopyIntoItems and GetItem, which each have a request-object form and a flat
' form. The flat forms build the request, call through the service interface, assign the out
' parameters from the response, and return the service's UInteger result. CopyIntoItemsResponse is
' the wrapped message that carries that result first and the Results array second.
Option Strict On
Option Explicit On


Namespace SP.Copy
    
    ''' <summary>
    ''' One copy outcome; all three members map to XML attributes of a single element rather than to
    ''' child elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class CopyResult
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds a CopyErrorCode value; because it is a value type, it is always written as an
        ''' attribute.
        ''' </summary>
        Private errorCodeField As CopyErrorCode
        
        Private errorMessageField As String
        
        Private destinationUrlField As String
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ErrorCode() As CopyErrorCode
            Get
                Return Me.errorCodeField
            End Get
            Set
                Me.errorCodeField = value
                ' Fires on every assignment, including one that repeats the current value.
                Me.RaisePropertyChanged("ErrorCode")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property ErrorMessage() As String
            Get
                Return Me.errorMessageField
            End Get
            Set
                Me.errorMessageField = value
                Me.RaisePropertyChanged("ErrorMessage")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property DestinationUrl() As String
            Get
                Return Me.destinationUrlField
            End Get
            Set
                Me.destinationUrlField = value
                Me.RaisePropertyChanged("DestinationUrl")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Describes one item field with its value held as a string; Type holds a FieldType value and
    ''' Id holds a Guid.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class FieldInformation
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private typeField As FieldType
        
        Private displayNameField As String
        
        Private internalNameField As String
        
        ''' <summary>
        ''' Guid is a value type, so the Id attribute is always written, even when it was never
        ''' assigned.
        ''' </summary>
        Private idField As System.Guid
        
        Private valueField As String
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Type() As FieldType
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
                Me.RaisePropertyChanged("Type")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property DisplayName() As String
            Get
                Return Me.displayNameField
            End Get
            Set
                Me.displayNameField = value
                Me.RaisePropertyChanged("DisplayName")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property InternalName() As String
            Get
                Return Me.internalNameField
            End Get
            Set
                Me.internalNameField = value
                Me.RaisePropertyChanged("InternalName")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Id() As System.Guid
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
                Me.RaisePropertyChanged("Id")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                ' Inside the setter, value is the incoming parameter rather than this Value
                ' property, even though VB ignores case.
                Me.valueField = value
                Me.RaisePropertyChanged("Value")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Shared by every setter; with no subscribers, RaiseEvent does nothing.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' IsWrapped True puts both body members inside one CopyIntoItemsResponse wrapper element, and
    ''' Order writes the numeric result before Results.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="CopyIntoItemsResponse", WrapperNamespace:="http://schemas.microsoft.com/sharepoint/soap/", IsWrapped:=true),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class CopyIntoItemsResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public CopyIntoItemsResult As UInteger
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=1)>  _
        Public Results() As CopyResult
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores both arguments as given; the Results array is kept by reference, not copied.
        ''' </summary>
        Public Sub New(ByVal CopyIntoItemsResult As UInteger, ByVal Results() As CopyResult)
            MyBase.New
            Me.CopyIntoItemsResult = CopyIntoItemsResult
            Me.Results = Results
        End Sub
    End Class
    
    ''' <summary>
    ''' Client for the Copy service; channel creation and lifetime come from ClientBase.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class CopySoapClient
        Inherits System.ServiceModel.ClientBase(Of Galtarix.SharePoint.Connector.SP.Copy.CopySoap)
        Implements Galtarix.SharePoint.Connector.SP.Copy.CopySoap
        
        ''' <summary>
        ''' Uses the default endpoint configuration; the other constructors select a named
        ''' configuration, an address override, or an explicit binding and address.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Calls the channel directly, with no request object; Results is marked Out, so it carries
        ''' data back from the service into the caller's variable.
        ''' </summary>
        Public Function CopyIntoItemsLocal(<System.Runtime.InteropServices.OutAttribute()> ByRef Results() As CopyResult, ByVal SourceUrl As String, ByVal DestinationUrls() As String) As UInteger Implements Galtarix.SharePoint.Connector.SP.Copy.CopySoap.CopyIntoItemsLocal
            Return MyBase.Channel.CopyIntoItemsLocal(Results, SourceUrl, DestinationUrls)
        End Function
        
        ''' <summary>
        ''' Request form, forwarded unchanged to the channel and hidden from default IntelliSense
        ''' lists.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CopyIntoItems(ByVal request As Galtarix.SharePoint.Connector.SP.Copy.CopyIntoItemsRequest) As Galtarix.SharePoint.Connector.SP.Copy.CopyIntoItemsResponse Implements Galtarix.SharePoint.Connector.SP.Copy.CopySoap.CopyIntoItems
            Return MyBase.Channel.CopyIntoItems(request)
        End Function
        
        ''' <summary>
        ''' Results is only written here, never read, so any value the caller passes in is
        ''' discarded; SourceUrl, DestinationUrls, Fields and Stream go into the request unchanged.
        ''' </summary>
        Public Function CopyIntoItems(ByVal SourceUrl As String, ByVal DestinationUrls() As String, ByVal Fields() As FieldInformation, ByVal Stream() As Byte, <System.Runtime.InteropServices.OutAttribute()> ByRef Results() As CopyResult) As UInteger
            Dim inValue As Galtarix.SharePoint.Connector.SP.Copy.CopyIntoItemsRequest = New Galtarix.SharePoint.Connector.SP.Copy.CopyIntoItemsRequest
            inValue.SourceUrl = SourceUrl
            inValue.DestinationUrls = DestinationUrls
            inValue.Fields = Fields
            inValue.Stream = Stream
            ' Goes through the request-form method via the interface, so a channel exception
            ' leaves Results unassigned.
            Dim retVal As Galtarix.SharePoint.Connector.SP.Copy.CopyIntoItemsResponse = CType(Me,Galtarix.SharePoint.Connector.SP.Copy.CopySoap).CopyIntoItems(inValue)
            ' Results is taken straight from the response, so it is whatever array the service
            ' returned.
            Results = retVal.Results
            ' The service's UInteger result is returned as is; this method does not interpret it.
            Return retVal.CopyIntoItemsResult
        End Function
        
        ''' <summary>
        ''' Request form, forwarded unchanged to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetItem(ByVal request As Galtarix.SharePoint.Connector.SP.Copy.GetItemRequest) As Galtarix.SharePoint.Connector.SP.Copy.GetItemResponse Implements Galtarix.SharePoint.Connector.SP.Copy.CopySoap.GetItem
            Return MyBase.Channel.GetItem(request)
        End Function
        
        ''' <summary>
        ''' Only Url is sent; after the call, Fields and Stream are filled from the response and the
        ''' UInteger result is returned.
        ''' </summary>
        Public Function GetItem(ByVal Url As String, <System.Runtime.InteropServices.OutAttribute()> ByRef Fields() As FieldInformation, <System.Runtime.InteropServices.OutAttribute()> ByRef Stream() As Byte) As UInteger
            Dim inValue As Galtarix.SharePoint.Connector.SP.Copy.GetItemRequest = New Galtarix.SharePoint.Connector.SP.Copy.GetItemRequest
            inValue.Url = Url
            Dim retVal As Galtarix.SharePoint.Connector.SP.Copy.GetItemResponse = CType(Me,Galtarix.SharePoint.Connector.SP.Copy.CopySoap).GetItem(inValue)
            Fields = retVal.Fields
            ' Stream receives the response's byte array by reference, so it is not copied.
            Stream = retVal.Stream
            Return retVal.GetItemResult
        End Function
    End Class
End Namespace
