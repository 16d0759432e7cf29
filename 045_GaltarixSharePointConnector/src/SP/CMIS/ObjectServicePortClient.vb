' Wraps the object operations of a remote repository service in a WCF client, and gives each
' operation two overloads. The message overload hands a request object to ClientBase.Channel
' unchanged and returns the whole response. The loose-argument overload copies every argument into
' a new request object and passes it through the message overload by casting Me to the contract
' interface. It then copies selected response fields back as the return value and, where
' parameters are ByRef, into the caller's variables. The class has no fields of its own, so calls
' are independent apart from the channel they share; channel exceptions pass through unchanged.
Imports System.ServiceModel

Namespace SP.CMIS
	''' <summary>
	''' Every member is a constructor, a message overload that implements the contract, or a
	''' loose-argument overload built on one. DebuggerStepThrough makes the debugger step over all
	''' of them. ClientBase creates the channel they share on first access to Channel.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>
	<System.Diagnostics.DebuggerStepThroughAttribute()>
	Public Class ObjectServicePortClient
		Inherits System.ServiceModel.ClientBase(Of Galtarix.SharePoint.Connector.SP.CMIS.ObjectServicePort)
		Implements Galtarix.SharePoint.Connector.SP.CMIS.ObjectServicePort
		
		''' <summary>
		''' Takes binding and address from the one client endpoint in application configuration
		''' whose contract matches ObjectServicePort; ClientBase raises an error if it cannot pick
		''' exactly one.
		''' </summary>
		Public Sub New()
			MyBase.New
		End Sub
		
		''' <summary>
		''' Selects the configuration endpoint element with this name and takes both binding and
		''' address from it.
		''' </summary>
		Public Sub New(ByVal endpointConfigurationName As String)
			MyBase.New(endpointConfigurationName)
		End Sub
		
		''' <summary>
		''' Keeps the binding of the named configuration endpoint but replaces its address with this
		''' string, which must parse as an absolute URI.
		''' </summary>
		Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
			MyBase.New(endpointConfigurationName, remoteAddress)
		End Sub
		
		''' <summary>
		''' Same as the string form, but takes a ready EndpointAddress, which can also carry
		''' identity and headers.
		''' </summary>
		Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
			MyBase.New(endpointConfigurationName, remoteAddress)
		End Sub
		
		''' <summary>
		''' Skips configuration entirely: the caller builds binding and address in code, for example
		''' from settings read at run time.
		''' </summary>
		Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
			MyBase.New(binding, remoteAddress)
		End Sub
		
		''' <summary>
		''' EditorBrowsable Advanced hides the message overloads from ordinary IntelliSense listings
		''' so callers see the loose-argument forms first. These overloads add nothing to the
		''' request or response.
		''' </summary>
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function createDocument(ByVal request As createDocumentRequest) As createDocumentResponse Implements ObjectServicePort.createDocument
			Return MyBase.Channel.createDocument(request)
		End Function
		
		''' <summary>
		''' Returns only objectId from the response. extension goes out with the request and is then
		''' overwritten by the response's extension, so the caller's variable becomes Nothing if the
		''' response carries none. A versioningState of Nothing leaves that request field unset.
		''' </summary>
		Public Function createDocument(ByVal repositoryId As String, ByVal properties As cmisPropertiesType, ByVal folderId As String, ByVal contentStream As cmisContentStreamType, ByVal versioningState As Global.System.Nullable(Of enumVersioningState), ByVal policies() As String, ByVal addACEs As cmisAccessControlListType, ByVal removeACEs As cmisAccessControlListType, ByRef [extension] As cmisExtensionType) As String
			Dim inValue As createDocumentRequest = New createDocumentRequest()
			inValue.repositoryId = repositoryId
			inValue.properties = properties
			inValue.folderId = folderId
			inValue.contentStream = contentStream
			inValue.versioningState = versioningState
			inValue.policies = policies
			inValue.addACEs = addACEs
			inValue.removeACEs = removeACEs
			inValue.extension = [extension]
			' The cast picks the one-argument contract method, so anything added to the message
			' overload affects both forms of the call.
			Dim retVal As createDocumentResponse = CType(Me, ObjectServicePort).createDocument(inValue)
			' Copy-back runs only after the call returns, so if the channel throws, the caller's
			' extension keeps the value it had.
			[extension] = retVal.extension
			Return retVal.objectId
		End Function
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function createDocumentFromSource(ByVal request As createDocumentFromSourceRequest) As createDocumentFromSourceResponse Implements ObjectServicePort.createDocumentFromSource
			Return MyBase.Channel.createDocumentFromSource(request)
		End Function
		
		''' <summary>
		''' Follows the createDocument flow, but identifies an existing object by sourceId and sends
		''' no content stream; only objectId comes back.
		''' </summary>
		Public Function createDocumentFromSource(ByVal repositoryId As String, ByVal sourceId As String, ByVal properties As cmisPropertiesType, ByVal folderId As String, ByVal versioningState As Global.System.Nullable(Of enumVersioningState), ByVal policies() As String, ByVal addACEs As cmisAccessControlListType, ByVal removeACEs As cmisAccessControlListType, ByRef [extension] As cmisExtensionType) As String
			Dim inValue As createDocumentFromSourceRequest = New createDocumentFromSourceRequest()
			inValue.repositoryId = repositoryId
			inValue.sourceId = sourceId
			inValue.properties = properties
			inValue.folderId = folderId
			inValue.versioningState = versioningState
			inValue.policies = policies
			inValue.addACEs = addACEs
			inValue.removeACEs = removeACEs
			inValue.extension = [extension]
			Dim retVal As createDocumentFromSourceResponse = CType(Me, ObjectServicePort).createDocumentFromSource(inValue)
			[extension] = retVal.extension
			Return retVal.objectId
		End Function
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function createFolder(ByVal request As createFolderRequest) As createFolderResponse Implements ObjectServicePort.createFolder
			Return MyBase.Channel.createFolder(request)
		End Function
		
		''' <summary>
		''' Same pattern: folderId, policies and both ACE lists are only sent, objectId is returned,
		''' and extension is replaced from the response.
		''' </summary>
		Public Function createFolder(ByVal repositoryId As String, ByVal properties As cmisPropertiesType, ByVal folderId As String, ByVal policies() As String, ByVal addACEs As cmisAccessControlListType, ByVal removeACEs As cmisAccessControlListType, ByRef [extension] As cmisExtensionType) As String
			Dim inValue As createFolderRequest = New createFolderRequest()
			inValue.repositoryId = repositoryId
			inValue.properties = properties
			inValue.folderId = folderId
			inValue.policies = policies
			inValue.addACEs = addACEs
			inValue.removeACEs = removeACEs
			inValue.extension = [extension]
			Dim retVal As createFolderResponse = CType(Me, ObjectServicePort).createFolder(inValue)
			[extension] = retVal.extension
			Return retVal.objectId
		End Function
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function createRelationship(ByVal request As createRelationshipRequest) As createRelationshipResponse Implements ObjectServicePort.createRelationship
			Return MyBase.Channel.createRelationship(request)
		End Function
		
		''' <summary>
		''' The only create overload without a folderId argument. Everything else the request needs
		''' travels in properties.
		''' </summary>
		Public Function createRelationship(ByVal repositoryId As String, ByVal properties As cmisPropertiesType, ByVal policies() As String, ByVal addACEs As cmisAccessControlListType, ByVal removeACEs As cmisAccessControlListType, ByRef [extension] As cmisExtensionType) As String
			Dim inValue As createRelationshipRequest = New createRelationshipRequest()
			inValue.repositoryId = repositoryId
			inValue.properties = properties
			inValue.policies = policies
			inValue.addACEs = addACEs
			inValue.removeACEs = removeACEs
			inValue.extension = [extension]
			Dim retVal As createRelationshipResponse = CType(Me, ObjectServicePort).createRelationship(inValue)
			[extension] = retVal.extension
			Return retVal.objectId
		End Function
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function createPolicy(ByVal request As createPolicyRequest) As createPolicyResponse Implements ObjectServicePort.createPolicy
			Return MyBase.Channel.createPolicy(request)
		End Function
		
		''' <summary>
		''' Takes the same arguments as createFolder in the same order; only the request and
		''' response types differ.
		''' </summary>
		Public Function createPolicy(ByVal repositoryId As String, ByVal properties As cmisPropertiesType, ByVal folderId As String, ByVal policies() As String, ByVal addACEs As cmisAccessControlListType, ByVal removeACEs As cmisAccessControlListType, ByRef [extension] As cmisExtensionType) As String
			Dim inValue As createPolicyRequest = New createPolicyRequest()
			inValue.repositoryId = repositoryId
			inValue.properties = properties
			inValue.folderId = folderId
			inValue.policies = policies
			inValue.addACEs = addACEs
			inValue.removeACEs = removeACEs
			inValue.extension = [extension]
			Dim retVal As createPolicyResponse = CType(Me, ObjectServicePort).createPolicy(inValue)
			[extension] = retVal.extension
			Return retVal.objectId
		End Function
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function getAllowableActions(ByVal request As getAllowableActionsRequest) As getAllowableActionsResponse Implements ObjectServicePort.getAllowableActions
			Return MyBase.Channel.getAllowableActions(request)
		End Function
		
		''' <summary>
		''' extension is ByVal here, as in every get overload in this class. It is sent, but any
		''' extension in the response is discarded, and only allowableActions is returned.
		''' </summary>
		Public Function getAllowableActions(ByVal repositoryId As String, ByVal objectId As String, ByVal [extension] As cmisExtensionType) As cmisAllowableActionsType
			Dim inValue As getAllowableActionsRequest = New getAllowableActionsRequest()
			inValue.repositoryId = repositoryId
			inValue.objectId = objectId
			inValue.extension = [extension]
			Dim retVal As getAllowableActionsResponse = CType(Me, ObjectServicePort).getAllowableActions(inValue)
			Return retVal.allowableActions
		End Function
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function getObject(ByVal request As getObjectRequest) As getObjectResponse Implements ObjectServicePort.getObject
			Return MyBase.Channel.getObject(request)
		End Function
		
		''' <summary>
		''' Each Nullable flag left as Nothing leaves its request field unset instead of sending
		''' False. Only the object part of the response reaches the caller.
		''' </summary>
		Public Function getObject(ByVal repositoryId As String, ByVal objectId As String, ByVal filter As String, ByVal includeAllowableActions As Global.System.Nullable(Of Boolean), ByVal includeRelationships As Global.System.Nullable(Of enumIncludeRelationships), ByVal renditionFilter As String, ByVal includePolicyIds As Global.System.Nullable(Of Boolean), ByVal includeACL As Global.System.Nullable(Of Boolean), ByVal [extension] As cmisExtensionType) As cmisObjectType
			Dim inValue As getObjectRequest = New getObjectRequest()
			inValue.repositoryId = repositoryId
			inValue.objectId = objectId
			inValue.filter = filter
			inValue.includeAllowableActions = includeAllowableActions
			inValue.includeRelationships = includeRelationships
			inValue.renditionFilter = renditionFilter
			inValue.includePolicyIds = includePolicyIds
			inValue.includeACL = includeACL
			inValue.extension = [extension]
			Dim retVal As getObjectResponse = CType(Me, ObjectServicePort).getObject(inValue)
			Return retVal.object
		End Function
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function getProperties(ByVal request As getPropertiesRequest) As getPropertiesResponse Implements ObjectServicePort.getProperties
			Return MyBase.Channel.getProperties(request)
		End Function
		
		''' <summary>
		''' Only properties is returned. filter passes through as given, so an empty or Nothing
		''' filter is left to the service to interpret.
		''' </summary>
		Public Function getProperties(ByVal repositoryId As String, ByVal objectId As String, ByVal filter As String, ByVal [extension] As cmisExtensionType) As cmisPropertiesType
			Dim inValue As getPropertiesRequest = New getPropertiesRequest()
			inValue.repositoryId = repositoryId
			inValue.objectId = objectId
			inValue.filter = filter
			inValue.extension = [extension]
			Dim retVal As getPropertiesResponse = CType(Me, ObjectServicePort).getProperties(inValue)
			Return retVal.properties
		End Function
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function getRenditions(ByVal request As getRenditionsRequest) As getRenditionsResponse Implements ObjectServicePort.getRenditions
			Return MyBase.Channel.getRenditions(request)
		End Function
		
		''' <summary>
		''' maxItems and skipCount are strings and are copied without parsing or range checks. A
		''' value such as "abc" reaches the request unchanged, and any rejection happens at the
		''' service as a channel exception.
		''' </summary>
		Public Function getRenditions(ByVal repositoryId As String, ByVal objectId As String, ByVal renditionFilter As String, ByVal maxItems As String, ByVal skipCount As String, ByVal [extension] As cmisExtensionType) As cmisRenditionType()
			Dim inValue As getRenditionsRequest = New getRenditionsRequest()
			inValue.repositoryId = repositoryId
			inValue.objectId = objectId
			inValue.renditionFilter = renditionFilter
			inValue.maxItems = maxItems
			inValue.skipCount = skipCount
			inValue.extension = [extension]
			Dim retVal As getRenditionsResponse = CType(Me, ObjectServicePort).getRenditions(inValue)
			Return retVal.renditions
		End Function
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function getObjectByPath(ByVal request As getObjectByPathRequest) As getObjectByPathResponse Implements ObjectServicePort.getObjectByPath
			Return MyBase.Channel.getObjectByPath(request)
		End Function
		
		''' <summary>
		''' Matches getObject field for field, except that the object is located by path instead of
		''' objectId.
		''' </summary>
		Public Function getObjectByPath(ByVal repositoryId As String, ByVal path As String, ByVal filter As String, ByVal includeAllowableActions As Global.System.Nullable(Of Boolean), ByVal includeRelationships As Global.System.Nullable(Of enumIncludeRelationships), ByVal renditionFilter As String, ByVal includePolicyIds As Global.System.Nullable(Of Boolean), ByVal includeACL As Global.System.Nullable(Of Boolean), ByVal [extension] As cmisExtensionType) As cmisObjectType
			Dim inValue As getObjectByPathRequest = New getObjectByPathRequest()
			inValue.repositoryId = repositoryId
			inValue.path = path
			inValue.filter = filter
			inValue.includeAllowableActions = includeAllowableActions
			inValue.includeRelationships = includeRelationships
			inValue.renditionFilter = renditionFilter
			inValue.includePolicyIds = includePolicyIds
			inValue.includeACL = includeACL
			inValue.extension = [extension]
			Dim retVal As getObjectByPathResponse = CType(Me, ObjectServicePort).getObjectByPath(inValue)
			Return retVal.object
		End Function
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function getContentStream(ByVal request As getContentStreamRequest) As getContentStreamResponse Implements ObjectServicePort.getContentStream
			Return MyBase.Channel.getContentStream(request)
		End Function
		
		''' <summary>
		''' offset and length are strings passed through unchecked, as in getRenditions. The whole
		''' contentStream object from the response is returned.
		''' </summary>
		Public Function getContentStream(ByVal repositoryId As String, ByVal objectId As String, ByVal streamId As String, ByVal offset As String, ByVal length As String, ByVal [extension] As cmisExtensionType) As cmisContentStreamType
			Dim inValue As getContentStreamRequest = New getContentStreamRequest()
			inValue.repositoryId = repositoryId
			inValue.objectId = objectId
			inValue.streamId = streamId
			inValue.offset = offset
			inValue.length = length
			inValue.extension = [extension]
			Dim retVal As getContentStreamResponse = CType(Me, ObjectServicePort).getContentStream(inValue)
			Return retVal.contentStream
		End Function
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function updateProperties(ByVal request As updatePropertiesRequest) As updatePropertiesResponse Implements ObjectServicePort.updateProperties
			Return MyBase.Channel.updateProperties(request)
		End Function
		
		''' <summary>
		''' objectId, changeToken and extension are ByRef and are all replaced from the response.
		''' After the call, the caller holds whatever id and token the response carried. To send
		''' another update, pass the returned token rather than the original one.
		''' </summary>
		Public Sub updateProperties(ByVal repositoryId As String, ByRef objectId As String, ByRef changeToken As String, ByVal properties As cmisPropertiesType, ByRef [extension] As cmisExtensionType)
			Dim inValue As updatePropertiesRequest = New updatePropertiesRequest()
			inValue.repositoryId = repositoryId
			inValue.objectId = objectId
			inValue.changeToken = changeToken
			inValue.properties = properties
			inValue.extension = [extension]
			Dim retVal As updatePropertiesResponse = CType(Me, ObjectServicePort).updateProperties(inValue)
			' These assignments are unconditional: if the response leaves objectId or changeToken
			' empty, the caller's variable becomes Nothing.
			objectId = retVal.objectId
			changeToken = retVal.changeToken
			[extension] = retVal.extension
		End Sub
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function moveObject(ByVal request As moveObjectRequest) As moveObjectResponse Implements ObjectServicePort.moveObject
			Return MyBase.Channel.moveObject(request)
		End Function
		
		''' <summary>
		''' Only objectId and extension are written back. targetFolderId and sourceFolderId are sent
		''' but never returned.
		''' </summary>
		Public Sub moveObject(ByVal repositoryId As String, ByRef objectId As String, ByVal targetFolderId As String, ByVal sourceFolderId As String, ByRef [extension] As cmisExtensionType)
			Dim inValue As moveObjectRequest = New moveObjectRequest()
			inValue.repositoryId = repositoryId
			inValue.objectId = objectId
			inValue.targetFolderId = targetFolderId
			inValue.sourceFolderId = sourceFolderId
			inValue.extension = [extension]
			Dim retVal As moveObjectResponse = CType(Me, ObjectServicePort).moveObject(inValue)
			objectId = retVal.objectId
			[extension] = retVal.extension
		End Sub
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function deleteObject(ByVal request As deleteObjectRequest) As deleteObjectResponse Implements ObjectServicePort.deleteObject
			Return MyBase.Channel.deleteObject(request)
		End Function
		
		''' <summary>
		''' Returns no value; the only thing written back is extension. An allVersions of Nothing
		''' leaves that request field unset.
		''' </summary>
		Public Sub deleteObject(ByVal repositoryId As String, ByVal objectId As String, ByVal allVersions As Global.System.Nullable(Of Boolean), ByRef [extension] As cmisExtensionType)
			Dim inValue As deleteObjectRequest = New deleteObjectRequest()
			inValue.repositoryId = repositoryId
			inValue.objectId = objectId
			inValue.allVersions = allVersions
			inValue.extension = [extension]
			Dim retVal As deleteObjectResponse = CType(Me, ObjectServicePort).deleteObject(inValue)
			[extension] = retVal.extension
		End Sub
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function deleteTree(ByVal request As deleteTreeRequest) As deleteTreeResponse Implements ObjectServicePort.deleteTree
			Return MyBase.Channel.deleteTree(request)
		End Function
		
		''' <summary>
		''' Returns failedToDelete without inspecting it, so the caller must check its objectIds,
		''' which may be Nothing or empty. extension is ByVal, so the response extension is
		''' discarded.
		''' </summary>
		Public Function deleteTree(ByVal repositoryId As String, ByVal folderId As String, ByVal allVersions As Global.System.Nullable(Of Boolean), ByVal unfileObjects As Global.System.Nullable(Of enumUnfileObject), ByVal continueOnFailure As Global.System.Nullable(Of Boolean), ByVal [extension] As cmisExtensionType) As deleteTreeResponseFailedToDelete
			Dim inValue As deleteTreeRequest = New deleteTreeRequest()
			inValue.repositoryId = repositoryId
			inValue.folderId = folderId
			inValue.allVersions = allVersions
			inValue.unfileObjects = unfileObjects
			inValue.continueOnFailure = continueOnFailure
			inValue.extension = [extension]
			Dim retVal As deleteTreeResponse = CType(Me, ObjectServicePort).deleteTree(inValue)
			Return retVal.failedToDelete
		End Function
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function setContentStream(ByVal request As setContentStreamRequest) As setContentStreamResponse Implements ObjectServicePort.setContentStream
			Return MyBase.Channel.setContentStream(request)
		End Function
		
		''' <summary>
		''' Writes objectId, changeToken and extension back from the response, like
		''' updateProperties. An overwriteFlag of Nothing leaves that request field unset.
		''' </summary>
		Public Sub setContentStream(ByVal repositoryId As String, ByRef objectId As String, ByVal overwriteFlag As Global.System.Nullable(Of Boolean), ByRef changeToken As String, ByVal contentStream As cmisContentStreamType, ByRef [extension] As cmisExtensionType)
			Dim inValue As setContentStreamRequest = New setContentStreamRequest()
			inValue.repositoryId = repositoryId
			inValue.objectId = objectId
			inValue.overwriteFlag = overwriteFlag
			inValue.changeToken = changeToken
			inValue.contentStream = contentStream
			inValue.extension = [extension]
			Dim retVal As setContentStreamResponse = CType(Me, ObjectServicePort).setContentStream(inValue)
			objectId = retVal.objectId
			changeToken = retVal.changeToken
			[extension] = retVal.extension
		End Sub
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
		Public Function deleteContentStream(ByVal request As deleteContentStreamRequest) As deleteContentStreamResponse Implements ObjectServicePort.deleteContentStream
			Return MyBase.Channel.deleteContentStream(request)
		End Function
		
		''' <summary>
		''' Follows the setContentStream copy-back but sends no stream and no overwrite flag; the
		''' caller's objectId and changeToken are replaced from the response.
		''' </summary>
		Public Sub deleteContentStream(ByVal repositoryId As String, ByRef objectId As String, ByRef changeToken As String, ByRef [extension] As cmisExtensionType)
			Dim inValue As deleteContentStreamRequest = New deleteContentStreamRequest()
			inValue.repositoryId = repositoryId
			inValue.objectId = objectId
			inValue.changeToken = changeToken
			inValue.extension = [extension]
			Dim retVal As deleteContentStreamResponse = CType(Me, ObjectServicePort).deleteContentStream(inValue)
			objectId = retVal.objectId
			changeToken = retVal.changeToken
			[extension] = retVal.extension
		End Sub
		
	End Class
End Namespace
