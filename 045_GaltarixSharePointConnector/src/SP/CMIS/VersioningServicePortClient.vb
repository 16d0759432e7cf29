' Wraps the CMIS versioning operations in a WCF client: check out, cancel check out, check in, and
' fetching the latest version or all versions. Each operation has a request-object method that
' forwards straight to the channel. Each also has a flat overload that builds the request, calls
' the request method through the service interface, and unpacks the response. Several flat
' overloads take ByRef parameters, so values the service returns, such as an object id or
' extension data, overwrite the caller's variables after the call.
Option Strict On
Option Explicit On


Namespace SP.CMIS
    
    ''' <summary>
    ''' One instance owns one ClientBase channel, and every method below goes through it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class VersioningServicePortClient
        Inherits System.ServiceModel.ClientBase(Of Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort)
        Implements Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort
        
        ''' <summary>
        ''' Uses the default endpoint configuration; the other constructors choose a named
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
        ''' Request form, which hands the request to the channel unchanged and is hidden from
        ''' default IntelliSense lists.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function checkOut(ByVal request As Galtarix.SharePoint.Connector.SP.CMIS.checkOutRequest) As Galtarix.SharePoint.Connector.SP.CMIS.checkOutResponse Implements Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort.checkOut
            Return MyBase.Channel.checkOut(request)
        End Function
        
        ''' <summary>
        ''' objectId goes in as the object to check out and extension is sent as given; after the
        ''' call both are overwritten from the response, and the response's contentCopied flag is
        ''' returned.
        ''' </summary>
        Public Function checkOut(ByVal repositoryId As String, ByRef objectId As String, ByRef extension As Galtarix.SharePoint.Connector.SP.CMIS.cmisExtensionType) As Boolean
            Dim inValue As Galtarix.SharePoint.Connector.SP.CMIS.checkOutRequest = New Galtarix.SharePoint.Connector.SP.CMIS.checkOutRequest
            inValue.repositoryId = repositoryId
            inValue.objectId = objectId
            inValue.extension = extension
            ' Casting to the interface sends the call through the request-form method, so
            ' exceptions from the channel reach the caller before any ByRef value is changed.
            Dim retVal As Galtarix.SharePoint.Connector.SP.CMIS.checkOutResponse = CType(Me,Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort).checkOut(inValue)
            ' The caller's variable now holds the id returned by the service, so keep a copy
            ' beforehand if the original id is still needed.
            objectId = retVal.objectId
            extension = retVal.extension
            Return retVal.contentCopied
        End Function
        
        ''' <summary>
        ''' Request form, forwarded unchanged to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function cancelCheckOut(ByVal request As Galtarix.SharePoint.Connector.SP.CMIS.cancelCheckOutRequest) As Galtarix.SharePoint.Connector.SP.CMIS.cancelCheckOutResponse Implements Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort.cancelCheckOut
            Return MyBase.Channel.cancelCheckOut(request)
        End Function
        
        ''' <summary>
        ''' Takes objectId by value, because the response carries no id to return; only extension is
        ''' written back.
        ''' </summary>
        Public Sub cancelCheckOut(ByVal repositoryId As String, ByVal objectId As String, ByRef extension As Galtarix.SharePoint.Connector.SP.CMIS.cmisExtensionType)
            Dim inValue As Galtarix.SharePoint.Connector.SP.CMIS.cancelCheckOutRequest = New Galtarix.SharePoint.Connector.SP.CMIS.cancelCheckOutRequest
            inValue.repositoryId = repositoryId
            inValue.objectId = objectId
            inValue.extension = extension
            Dim retVal As Galtarix.SharePoint.Connector.SP.CMIS.cancelCheckOutResponse = CType(Me,Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort).cancelCheckOut(inValue)
            ' Overwrites the caller's extension with the one from the response, even if the caller
            ' passed one in.
            extension = retVal.extension
        End Sub
        
        ''' <summary>
        ''' Request form, forwarded unchanged to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function checkIn(ByVal request As Galtarix.SharePoint.Connector.SP.CMIS.checkInRequest) As Galtarix.SharePoint.Connector.SP.CMIS.checkInResponse Implements Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort.checkIn
            Return MyBase.Channel.checkIn(request)
        End Function
        
        ''' <summary>
        ''' major is Nullable, so Nothing is passed through unset; properties, contentStream,
        ''' policies and both ACE lists are assigned by reference into the request.
        ''' </summary>
        Public Sub checkIn(ByVal repositoryId As String, ByRef objectId As String, ByVal major As System.Nullable(Of Boolean), ByVal properties As Galtarix.SharePoint.Connector.SP.CMIS.cmisPropertiesType, ByVal contentStream As Galtarix.SharePoint.Connector.SP.CMIS.cmisContentStreamType, ByVal checkinComment As String, ByVal policies() As String, ByVal addACEs As Galtarix.SharePoint.Connector.SP.CMIS.cmisAccessControlListType, ByVal removeACEs As Galtarix.SharePoint.Connector.SP.CMIS.cmisAccessControlListType, ByRef extension As Galtarix.SharePoint.Connector.SP.CMIS.cmisExtensionType)
            Dim inValue As Galtarix.SharePoint.Connector.SP.CMIS.checkInRequest = New Galtarix.SharePoint.Connector.SP.CMIS.checkInRequest
            inValue.repositoryId = repositoryId
            inValue.objectId = objectId
            inValue.major = major
            inValue.properties = properties
            inValue.contentStream = contentStream
            inValue.checkinComment = checkinComment
            inValue.policies = policies
            inValue.addACEs = addACEs
            inValue.removeACEs = removeACEs
            inValue.extension = extension
            ' All ten inputs are now in the request, and one interface call sends them together.
            Dim retVal As Galtarix.SharePoint.Connector.SP.CMIS.checkInResponse = CType(Me,Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort).checkIn(inValue)
            ' objectId is replaced, so a caller that passes in an id gets back whatever id the
            ' response carries for the checked-in object.
            objectId = retVal.objectId
            extension = retVal.extension
        End Sub
        
        ''' <summary>
        ''' Request form, forwarded unchanged to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function getObjectOfLatestVersion(ByVal request As Galtarix.SharePoint.Connector.SP.CMIS.getObjectOfLatestVersionRequest) As Galtarix.SharePoint.Connector.SP.CMIS.getObjectOfLatestVersionResponse Implements Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort.getObjectOfLatestVersion
            Return MyBase.Channel.getObjectOfLatestVersion(request)
        End Function
        
        ''' <summary>
        ''' Unlike checkIn, major here is a plain Boolean, so a value is always sent; the include
        ''' flags are Nullable and can be left as Nothing.
        ''' </summary>
        Public Function getObjectOfLatestVersion(ByVal repositoryId As String, ByVal objectId As String, ByVal major As Boolean, ByVal filter As String, ByVal includeAllowableActions As System.Nullable(Of Boolean), ByVal includeRelationships As System.Nullable(Of Galtarix.SharePoint.Connector.SP.CMIS.enumIncludeRelationships), ByVal renditionFilter As String, ByVal includePolicyIds As System.Nullable(Of Boolean), ByVal includeACL As System.Nullable(Of Boolean), ByVal extension As Galtarix.SharePoint.Connector.SP.CMIS.cmisExtensionType) As Galtarix.SharePoint.Connector.SP.CMIS.cmisObjectType
            Dim inValue As Galtarix.SharePoint.Connector.SP.CMIS.getObjectOfLatestVersionRequest = New Galtarix.SharePoint.Connector.SP.CMIS.getObjectOfLatestVersionRequest
            inValue.repositoryId = repositoryId
            inValue.objectId = objectId
            inValue.major = major
            inValue.filter = filter
            inValue.includeAllowableActions = includeAllowableActions
            inValue.includeRelationships = includeRelationships
            inValue.renditionFilter = renditionFilter
            inValue.includePolicyIds = includePolicyIds
            inValue.includeACL = includeACL
            inValue.extension = extension
            Dim retVal As Galtarix.SharePoint.Connector.SP.CMIS.getObjectOfLatestVersionResponse = CType(Me,Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort).getObjectOfLatestVersion(inValue)
            ' The brackets escape the VB keyword Object so the response member can be read; the
            ' single object is returned and the rest of the response is dropped.
            Return retVal.[object]
        End Function
        
        ''' <summary>
        ''' Request form, forwarded unchanged to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function getPropertiesOfLatestVersion(ByVal request As Galtarix.SharePoint.Connector.SP.CMIS.getPropertiesOfLatestVersionRequest) As Galtarix.SharePoint.Connector.SP.CMIS.getPropertiesOfLatestVersionResponse Implements Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort.getPropertiesOfLatestVersion
            Return MyBase.Channel.getPropertiesOfLatestVersion(request)
        End Function
        
        ''' <summary>
        ''' A lighter variant of getObjectOfLatestVersion that takes only the filter and returns the
        ''' properties, with no include options.
        ''' </summary>
        Public Function getPropertiesOfLatestVersion(ByVal repositoryId As String, ByVal objectId As String, ByVal major As Boolean, ByVal filter As String, ByVal extension As Galtarix.SharePoint.Connector.SP.CMIS.cmisExtensionType) As Galtarix.SharePoint.Connector.SP.CMIS.cmisPropertiesType
            Dim inValue As Galtarix.SharePoint.Connector.SP.CMIS.getPropertiesOfLatestVersionRequest = New Galtarix.SharePoint.Connector.SP.CMIS.getPropertiesOfLatestVersionRequest
            inValue.repositoryId = repositoryId
            inValue.objectId = objectId
            inValue.major = major
            inValue.filter = filter
            inValue.extension = extension
            Dim retVal As Galtarix.SharePoint.Connector.SP.CMIS.getPropertiesOfLatestVersionResponse = CType(Me,Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort).getPropertiesOfLatestVersion(inValue)
            ' Only the properties member of the response is returned.
            Return retVal.properties
        End Function
        
        ''' <summary>
        ''' Request form, forwarded unchanged to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function getAllVersions(ByVal request As Galtarix.SharePoint.Connector.SP.CMIS.getAllVersionsRequest) As Galtarix.SharePoint.Connector.SP.CMIS.getAllVersionsResponse Implements Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort.getAllVersions
            Return MyBase.Channel.getAllVersions(request)
        End Function
        
        ''' <summary>
        ''' Returns the response's objects array as is; this method does not copy, filter or reorder
        ''' it.
        ''' </summary>
        Public Function getAllVersions(ByVal repositoryId As String, ByVal objectId As String, ByVal filter As String, ByVal includeAllowableActions As System.Nullable(Of Boolean), ByVal extension As Galtarix.SharePoint.Connector.SP.CMIS.cmisExtensionType) As Galtarix.SharePoint.Connector.SP.CMIS.cmisObjectType()
            Dim inValue As Galtarix.SharePoint.Connector.SP.CMIS.getAllVersionsRequest = New Galtarix.SharePoint.Connector.SP.CMIS.getAllVersionsRequest
            inValue.repositoryId = repositoryId
            inValue.objectId = objectId
            inValue.filter = filter
            inValue.includeAllowableActions = includeAllowableActions
            inValue.extension = extension
            Dim retVal As Galtarix.SharePoint.Connector.SP.CMIS.getAllVersionsResponse = CType(Me,Galtarix.SharePoint.Connector.SP.CMIS.VersioningServicePort).getAllVersions(inValue)
            ' If the response has no objects array, the caller gets whatever value the response
            ' holds, which may be Nothing.
            Return retVal.objects
        End Function
    End Class
End Namespace
