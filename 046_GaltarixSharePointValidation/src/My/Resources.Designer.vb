' Strongly-typed access to My/Resources.resx (the plug-in's messages).
Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Galtarix.SharePoint.Validation.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property AccessDenied() As String
            Get
                Return ResourceManager.GetString("AccessDenied", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AmbigiousMatch() As String
            Get
                Return ResourceManager.GetString("AmbigiousMatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChangesSuccessful() As String
            Get
                Return ResourceManager.GetString("ChangesSuccessful", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ClaimsAuthenticationsFail() As String
            Get
                Return ResourceManager.GetString("ClaimsAuthenticationsFail", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnNotFound() As String
            Get
                Return ResourceManager.GetString("ColumnNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorConnecting() As String
            Get
                Return ResourceManager.GetString("ErrorConnecting", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorGettingSuggestions() As String
            Get
                Return ResourceManager.GetString("ErrorGettingSuggestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidTermSelected() As String
            Get
                Return ResourceManager.GetString("InvalidTermSelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidUrl() As String
            Get
                Return ResourceManager.GetString("InvalidUrl", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MessageTitle() As String
            Get
                Return ResourceManager.GetString("MessageTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnlySingleValueAllowed() As String
            Get
                Return ResourceManager.GetString("OnlySingleValueAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RefreshError() As String
            Get
                Return ResourceManager.GetString("RefreshError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SeeReleaseNotes() As String
            Get
                Return ResourceManager.GetString("SeeReleaseNotes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValueNotFound() As String
            Get
                Return ResourceManager.GetString("ValueNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValueRequired() As String
            Get
                Return ResourceManager.GetString("ValueRequired", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongSelection() As String
            Get
                Return ResourceManager.GetString("WrongSelection", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
