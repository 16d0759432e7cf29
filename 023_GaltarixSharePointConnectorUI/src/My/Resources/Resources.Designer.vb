Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Galtarix.SharePoint.Connector.UI.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property _0RootSiteColor() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("_0RootSiteColor", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property _10Column() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("_10Column", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property _1RootSiteGray() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("_1RootSiteGray", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property _2SubSiteColor() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("_2SubSiteColor", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property _3SubSiteGray() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("_3SubSiteGray", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property _4LibraryColor() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("_4LibraryColor", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property _5LibraryGray() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("_5LibraryGray", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property _6FolderColor() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("_6FolderColor", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property _7FolderGray() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("_7FolderGray", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property _8DocSetColor() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("_8DocSetColor", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property _9DocSetGray() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("_9DocSetGray", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Claims authentication is not enabled..
        '''</summary>
        Friend ReadOnly Property ClaimsNotEnabled() As String
            Get
                Return ResourceManager.GetString("ClaimsNotEnabled", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The specified library does not exist on this site..
        '''</summary>
        Friend ReadOnly Property LibraryMissing() As String
            Get
                Return ResourceManager.GetString("LibraryMissing", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to A node could not be found for the selected item..
        '''</summary>
        Friend ReadOnly Property NodeNotFound() As String
            Get
                Return ResourceManager.GetString("NodeNotFound", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Site collection.
        '''</summary>
        Friend ReadOnly Property SiteContainer() As String
            Get
                Return ResourceManager.GetString("SiteContainer", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Target URL is required..
        '''</summary>
        Friend ReadOnly Property TargetURLRequire() As String
            Get
                Return ResourceManager.GetString("TargetURLRequire", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Your selection matches more than {0} results. The first {1} results are displayed..
        '''</summary>
        Friend ReadOnly Property TooManyResults() As String
            Get
                Return ResourceManager.GetString("TooManyResults", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Error in data returned by the backend..
        '''</summary>
        Friend ReadOnly Property UnexpectedContainerType() As String
            Get
                Return ResourceManager.GetString("UnexpectedContainerType", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The selected node is not supported on this tree..
        '''</summary>
        Friend ReadOnly Property UnsupportedNodeType() As String
            Get
                Return ResourceManager.GetString("UnsupportedNodeType", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Connector requires a newer version of the wininet.dll. Upgrade to Internet Explorer 6.0 or newer..
        '''</summary>
        Friend ReadOnly Property UnsupportedWinInetVersion() As String
            Get
                Return ResourceManager.GetString("UnsupportedWinInetVersion", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
