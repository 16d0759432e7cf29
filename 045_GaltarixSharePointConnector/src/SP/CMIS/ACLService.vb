' Defines the CMIS access control list payload and a WCF client that reads and changes the ACL of
' a repository object. cmisACLType carries the returned list, the exact flag and any unrecognised
' XML, and it notifies listeners whenever a property is set. ACLServicePortClient exposes each
' operation twice. The request-object form passes straight to the underlying channel. The
' flat-parameter form packs its arguments into a request, calls the request form through the
' service interface, and returns only the ACL from the response. The constructor chooses the
' endpoint and binding, and after that the two operations can be called in any order.
Option Strict On
Option Explicit On


Namespace SP.CMIS
    
    ''' <summary>
    ''' Serializable ACL payload that XmlSerializer reads and writes as elements in the CMIS
    ''' messaging namespace.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/messaging/200908/"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")>  _
    Public Class cmisACLType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private aCLField As cmisAccessControlListType
        
        Private exactField As Boolean
        
        ''' <summary>
        ''' Backing flag for exactSpecified; while it is False, XmlSerializer leaves the exact
        ''' element out, and when reading it becomes True only if the element was present.
        ''' </summary>
        Private exactFieldSpecified As Boolean
        
        ''' <summary>
        ''' Holds child elements that match no named member, so extension content survives a read
        ''' followed by a write.
        ''' </summary>
        Private anyField() As System.Xml.XmlElement
        
        Private anyAttrField() As System.Xml.XmlAttribute
        
        ''' <summary>
        ''' Order values 0, 1 and 2 fix the element sequence as ACL, then exact, then any extra
        ''' elements.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property ACL() As cmisAccessControlListType
            Get
                Return Me.aCLField
            End Get
            Set
                Me.aCLField = value
                ' The event is raised on every assignment, even when the new value equals the old
                ' one, so handlers must tolerate repeated notifications.
                Me.RaisePropertyChanged("ACL")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property exact() As Boolean
            Get
                Return Me.exactField
            End Get
            Set
                ' Assigning exact alone does not make it serialize; exactSpecified must also be
                ' True.
                Me.exactField = value
                Me.RaisePropertyChanged("exact")
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps this flag out of the XML, while XmlSerializer recognises the
        ''' member-name-plus-Specified pattern and uses it to decide whether exact is written.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property exactSpecified() As Boolean
            Get
                Return Me.exactFieldSpecified
            End Get
            Set
                Me.exactFieldSpecified = value
                Me.RaisePropertyChanged("exactSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' Collects unknown child elements in document order after the named ones.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute(Order:=2)>  _
        Public Property Any() As System.Xml.XmlElement()
            Get
                Return Me.anyField
            End Get
            Set
                Me.anyField = value
                Me.RaisePropertyChanged("Any")
            End Set
        End Property
        
        ''' <summary>
        ''' Collects attributes on the element that no member maps, so they are kept when the object
        ''' is written back.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Xml.XmlAttribute()
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
                Me.RaisePropertyChanged("AnyAttr")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' All setters share this helper; when nothing has subscribed, RaiseEvent does nothing and
        ''' raises no error.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace

Namespace SP.CMIS
    
    ''' <summary>
    ''' Inherits channel creation and lifetime from ClientBase, and implements the port interface so
    ''' both call styles reach the same channel.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ACLServicePortClient
        Inherits System.ServiceModel.ClientBase(Of Galtarix.SharePoint.Connector.SP.CMIS.ACLServicePort)
        Implements Galtarix.SharePoint.Connector.SP.CMIS.ACLServicePort
        
        ''' <summary>
        ''' Uses the default endpoint from configuration; the other overloads name an endpoint
        ''' configuration, override its address, or supply a binding and address without reading
        ''' configuration.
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
        ''' Request form, which forwards unchanged to the channel; EditorBrowsable Advanced hides it
        ''' from default IntelliSense lists, so callers see the flat overload first.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function getACL(ByVal request As Galtarix.SharePoint.Connector.SP.CMIS.getACLRequest) As Galtarix.SharePoint.Connector.SP.CMIS.getACLResponse Implements Galtarix.SharePoint.Connector.SP.CMIS.ACLServicePort.getACL
            Return MyBase.Channel.getACL(request)
        End Function
        
        ''' <summary>
        ''' Flat form; a Nothing onlyBasicPermissions or extension is copied into the request as is.
        ''' </summary>
        Public Function getACL(ByVal repositoryId As String, ByVal objectId As String, ByVal onlyBasicPermissions As System.Nullable(Of Boolean), ByVal extension As Galtarix.SharePoint.Connector.SP.CMIS.cmisExtensionType) As Galtarix.SharePoint.Connector.SP.CMIS.cmisACLType
            Dim inValue As Galtarix.SharePoint.Connector.SP.CMIS.getACLRequest = New Galtarix.SharePoint.Connector.SP.CMIS.getACLRequest
            inValue.repositoryId = repositoryId
            inValue.objectId = objectId
            inValue.onlyBasicPermissions = onlyBasicPermissions
            inValue.extension = extension
            ' Casting Me to the interface routes the call through the request form above, so both
            ' styles share one path to the channel, and any fault or communication exception
            ' propagates uncaught.
            Dim retVal As Galtarix.SharePoint.Connector.SP.CMIS.getACLResponse = CType(Me,Galtarix.SharePoint.Connector.SP.CMIS.ACLServicePort).getACL(inValue)
            ' Only the ACL is handed back, and the other members of the response are dropped.
            Return retVal.ACL
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function applyACL(ByVal request As Galtarix.SharePoint.Connector.SP.CMIS.applyACLRequest) As Galtarix.SharePoint.Connector.SP.CMIS.applyACLResponse Implements Galtarix.SharePoint.Connector.SP.CMIS.ACLServicePort.applyACL
            Return MyBase.Channel.applyACL(request)
        End Function
        
        ''' <summary>
        ''' addACEs and removeACEs travel as separate lists in one request, and an ACLPropagation of
        ''' Nothing is passed through unset.
        ''' </summary>
        Public Function applyACL(ByVal repositoryId As String, ByVal objectId As String, ByVal addACEs As Galtarix.SharePoint.Connector.SP.CMIS.cmisAccessControlListType, ByVal removeACEs As Galtarix.SharePoint.Connector.SP.CMIS.cmisAccessControlListType, ByVal ACLPropagation As System.Nullable(Of Galtarix.SharePoint.Connector.SP.CMIS.enumACLPropagation), ByVal extension As Galtarix.SharePoint.Connector.SP.CMIS.cmisExtensionType) As Galtarix.SharePoint.Connector.SP.CMIS.cmisACLType
            Dim inValue As Galtarix.SharePoint.Connector.SP.CMIS.applyACLRequest = New Galtarix.SharePoint.Connector.SP.CMIS.applyACLRequest
            inValue.repositoryId = repositoryId
            inValue.objectId = objectId
            inValue.addACEs = addACEs
            inValue.removeACEs = removeACEs
            inValue.ACLPropagation = ACLPropagation
            inValue.extension = extension
            ' The call takes the same interface route as getACL, so errors surface here as
            ' exceptions.
            Dim retVal As Galtarix.SharePoint.Connector.SP.CMIS.applyACLResponse = CType(Me,Galtarix.SharePoint.Connector.SP.CMIS.ACLServicePort).applyACL(inValue)
            ' Returns the ACL carried in the response, not the lists that were passed in.
            Return retVal.ACL
        End Function
    End Class
End Namespace
