Imports System.Text.RegularExpressions


''' <summary>
''' Stores a resource URI and its site URI, both trimmed of leading and trailing spaces and slashes
''' at construction and then exposed read-only through the two properties.
''' </summary>
Public Class BackendUri

#Region " Private members "

    Private _uriPath As Uri
    Private _sitePath As Uri

#End Region

#Region " Set/Get "

    Public ReadOnly Property SitePath As Uri
        Get
            Return _sitePath
        End Get
    End Property

    Public ReadOnly Property FullPath As Uri
        Get
            Return _uriPath
        End Get
    End Property

#End Region

#Region " Constructors "


    Public Sub New(ByVal fullUriPath As Uri, ByVal fullSiteUriPath As Uri)
        _uriPath = New Uri(Regex.Replace(fullUriPath.ToString(), "^[ /]+|[ /]+$", String.Empty))
        _sitePath = New Uri(Regex.Replace(fullSiteUriPath.ToString(), "^[ /]+|[ /]+$", String.Empty))
    End Sub

#End Region

End Class
