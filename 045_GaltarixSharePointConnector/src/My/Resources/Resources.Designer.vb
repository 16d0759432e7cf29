Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Galtarix.SharePoint.Connector.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Access to SharePoint was denied for Content Types..
        '''</summary>
        Friend ReadOnly Property AccessGetListContentTypesFailed() As String
            Get
                Return ResourceManager.GetString("AccessGetListContentTypesFailed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Access to SharePoint was denied for the List..
        '''</summary>
        Friend ReadOnly Property AccessGetListFailed() As String
            Get
                Return ResourceManager.GetString("AccessGetListFailed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Access to SharePoint was denied for Items and Folders in the provided SharePoint Path..
        '''</summary>
        Friend ReadOnly Property AccessGetListItemsFailed() As String
            Get
                Return ResourceManager.GetString("AccessGetListItemsFailed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Access to SharePoint was denied for Web Service..
        '''</summary>
        Friend ReadOnly Property AccessListServiceFailed() As String
            Get
                Return ResourceManager.GetString("AccessListServiceFailed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Error in Accessing Web Service method. Please check the configuration..
        '''</summary>
        Friend ReadOnly Property AccessWebServiceFailed() As String
            Get
                Return ResourceManager.GetString("AccessWebServiceFailed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Access to SharePoint was denied for Web WebServiceContentTypes. Please contact the administrator.
        '''</summary>
        Friend ReadOnly Property AccessWebServiceGetContentTypesFailed() As String
            Get
                Return ResourceManager.GetString("AccessWebServiceGetContentTypesFailed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The value is ambigious..
        '''</summary>
        Friend ReadOnly Property AmbigiousValue() As String
            Get
                Return ResourceManager.GetString("AmbigiousValue", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot complete the operation, as the SharePoint file checkin is failed..
        '''</summary>
        Friend ReadOnly Property CannotCheckinFile() As String
            Get
                Return ResourceManager.GetString("CannotCheckinFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot find the file at the provided path for the operation.
        '''</summary>
        Friend ReadOnly Property CannotFindFile() As String
            Get
                Return ResourceManager.GetString("CannotFindFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot find the term with the given name exists..
        '''</summary>
        Friend ReadOnly Property CannotFindTerm() As String
            Get
                Return ResourceManager.GetString("CannotFindTerm", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The value set does not contain the value.
        '''</summary>
        Friend ReadOnly Property CannotFindValue() As String
            Get
                Return ResourceManager.GetString("CannotFindValue", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot complete the operation, as the SharePoint file is cannot be checked out..
        '''</summary>
        Friend ReadOnly Property CannotUnCheckout() As String
            Get
                Return ResourceManager.GetString("CannotUnCheckout", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot complete the operation, as the previous version of file is not found..
        '''</summary>
        Friend ReadOnly Property CannotUnCheckoutNoPreviousVersion() As String
            Get
                Return ResourceManager.GetString("CannotUnCheckoutNoPreviousVersion", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The Connection with SharePoint is lost..
        '''</summary>
        Friend ReadOnly Property ConnectionLost() As String
            Get
                Return ResourceManager.GetString("ConnectionLost", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Could not find content type with the name.
        '''</summary>
        Friend ReadOnly Property ContentTypeIDNotFound() As String
            Get
                Return ResourceManager.GetString("ContentTypeIDNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File Copy failed. Password of the user needs to be changed and try again..
        '''</summary>
        Friend ReadOnly Property CopyOperation() As String
            Get
                Return ResourceManager.GetString("CopyOperation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Create Folder failed.
        '''</summary>
        Friend ReadOnly Property CreateFolderFailed() As String
            Get
                Return ResourceManager.GetString("CreateFolderFailed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The Domain Server is currently not reachable.
        '''</summary>
        Friend ReadOnly Property DomainServerDown() As String
            Get
                Return ResourceManager.GetString("DomainServerDown", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Term Set is in Empty state. It does not contain any Terms..
        '''</summary>
        Friend ReadOnly Property EmptyTermSetResult() As String
            Get
                Return ResourceManager.GetString("EmptyTermSetResult", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The Folder is already available in the provided path..
        '''</summary>
        Friend ReadOnly Property FolderExist() As String
            Get
                Return ResourceManager.GetString("FolderExist", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Folder not found in the provided path..
        '''</summary>
        Friend ReadOnly Property FolderNotFound() As String
            Get
                Return ResourceManager.GetString("FolderNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Name cannot contain the following character &apos;{0}&apos;.
        '''</summary>
        Friend ReadOnly Property InvalidCharacter() As String
            Get
                Return ResourceManager.GetString("InvalidCharacter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The specified name is not valid.
        '''</summary>
        Friend ReadOnly Property InvalidFolderName() As String
            Get
                Return ResourceManager.GetString("InvalidFolderName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Web URL is invalid..
        '''</summary>
        Friend ReadOnly Property InvalidURL() As String
            Get
                Return ResourceManager.GetString("InvalidURL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Library was not found at the provided SharePoint Path..
        '''</summary>
        Friend ReadOnly Property LibrayNotFound() As String
            Get
                Return ResourceManager.GetString("LibrayNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This method should be invoked from SharePoint site.
        '''</summary>
        Friend ReadOnly Property MethodDisposed() As String
            Get
                Return ResourceManager.GetString("MethodDisposed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to There is no such method..
        '''</summary>
        Friend ReadOnly Property MissingMethod() As String
            Get
                Return ResourceManager.GetString("MissingMethod", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Multiple matches present with the name, do search with Path instead of Name..
        '''</summary>
        Friend ReadOnly Property MultipleMatchesTerm() As String
            Get
                Return ResourceManager.GetString("MultipleMatchesTerm", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Multiple value not supported..
        '''</summary>
        Friend ReadOnly Property MultiValueNotSupported() As String
            Get
                Return ResourceManager.GetString("MultiValueNotSupported", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Name contains a period in succession.
        '''</summary>
        Friend ReadOnly Property NameContainConsecutiveDots() As String
            Get
                Return ResourceManager.GetString("NameContainConsecutiveDots", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Name cannot contain a period at the end.
        '''</summary>
        Friend ReadOnly Property NameEndWithADot() As String
            Get
                Return ResourceManager.GetString("NameEndWithADot", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Name property cannot be empty or null..
        '''</summary>
        Friend ReadOnly Property NameNotEmpty() As String
            Get
                Return ResourceManager.GetString("NameNotEmpty", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to folderName.
        '''</summary>
        Friend ReadOnly Property NameParam() As String
            Get
                Return ResourceManager.GetString("NameParam", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Name cannot contain a period at the start.
        '''</summary>
        Friend ReadOnly Property NameStartWithADot() As String
            Get
                Return ResourceManager.GetString("NameStartWithADot", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The name is too long.
        '''</summary>
        Friend ReadOnly Property NameTooLong() As String
            Get
                Return ResourceManager.GetString("NameTooLong", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Parent content type was not found in the provided path..
        '''</summary>
        Friend ReadOnly Property ParentContentTypeNotFound() As String
            Get
                Return ResourceManager.GetString("ParentContentTypeNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Parent folder not found in the provided path..
        '''</summary>
        Friend ReadOnly Property ParentFolderNotFound() As String
            Get
                Return ResourceManager.GetString("ParentFolderNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Could not parse the data type.
        '''</summary>
        Friend ReadOnly Property ParsingDatatypeFailed() As String
            Get
                Return ResourceManager.GetString("ParsingDatatypeFailed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Site collection has been changed or deleted on the provided path..
        '''</summary>
        Friend ReadOnly Property SiteNotFound() As String
            Get
                Return ResourceManager.GetString("SiteNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Source folder cannot be empty or null..
        '''</summary>
        Friend ReadOnly Property SourcePathNotEmpty() As String
            Get
                Return ResourceManager.GetString("SourcePathNotEmpty", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to sourceFolderName.
        '''</summary>
        Friend ReadOnly Property SourcePathParam() As String
            Get
                Return ResourceManager.GetString("SourcePathParam", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unable to find content type..
        '''</summary>
        Friend ReadOnly Property UnableToFindContentType() As String
            Get
                Return ResourceManager.GetString("UnableToFindContentType", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The user does not have access to SharePoint. Either they lack the permissions or they are logged in with incorrect credentails. Please contact administrator.
        '''</summary>
        Friend ReadOnly Property UnauthorizedGetListCollection() As String
            Get
                Return ResourceManager.GetString("UnauthorizedGetListCollection", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The user does not have access to SharePoint. Either they lack the permissions or they are logged in with incorrect credentails. Please contact administrator for Content Types.
        '''</summary>
        Friend ReadOnly Property UnauthorizedGetListContentTypes() As String
            Get
                Return ResourceManager.GetString("UnauthorizedGetListContentTypes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The user does not have access to SharePoint. Either they lack the permissions or they are logged in with incorrect credentails. Please contact administrator for Items and Folders.
        '''</summary>
        Friend ReadOnly Property UnauthorizedGetListItems() As String
            Get
                Return ResourceManager.GetString("UnauthorizedGetListItems", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The user does not have access to SharePoint. Either they lack the permissions or they are logged in with incorrect credentails. Please contact administrator for Taxonomy.
        '''</summary>
        Friend ReadOnly Property UnauthorizedTaxonomy() As String
            Get
                Return ResourceManager.GetString("UnauthorizedTaxonomy", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The user does not have access to SharePoint. Either they lack the permissions or they are logged in with incorrect credentails. Please contact administrator for Web Service.
        '''</summary>
        Friend ReadOnly Property UnauthorizedWebService() As String
            Get
                Return ResourceManager.GetString("UnauthorizedWebService", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File Update failed..
        '''</summary>
        Friend ReadOnly Property UpdateOperation() As String
            Get
                Return ResourceManager.GetString("UpdateOperation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to User lacks authorization..
        '''</summary>
        Friend ReadOnly Property UserLackAuthorization() As String
            Get
                Return ResourceManager.GetString("UserLackAuthorization", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The specified name is not valid. Ensure and try again.
        '''</summary>
        Friend ReadOnly Property UserNameIsNotValid() As String
            Get
                Return ResourceManager.GetString("UserNameIsNotValid", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The specified value does not exist.
        '''</summary>
        Friend ReadOnly Property ValueDoesNotExist() As String
            Get
                Return ResourceManager.GetString("ValueDoesNotExist", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
