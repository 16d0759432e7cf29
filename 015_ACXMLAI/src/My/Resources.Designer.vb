Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The program's strings (My\Resources.resx).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ACXMLAI.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ApplicationName() As String
            Get
                Return ResourceManager.GetString("ApplicationName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CachingFiles() As String
            Get
                Return ResourceManager.GetString("CachingFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProcessingBatch() As String
            Get
                Return ResourceManager.GetString("ProcessingBatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustBeAdministrator() As String
            Get
                Return ResourceManager.GetString("MustBeAdministrator", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
