' Holds a location chosen by the user, exposed through IBackendLocation. It is made of a target
' URL, a library id and display name, a folder path in one delimited string, and a column id and
' display name. The URL, library, folder and separator setters store a new value and raise
' PropertyChanged only when it differs from the current one. LibraryIdUrl and FolderIdUrl build
' nested URLs from the stored parts on every read, falling back to the parent level when a part is
' empty. ToString renders the parts as a breadcrumb for display, and Equals compares them
' case-insensitively.
Imports System.ComponentModel

Imports Galtarix.SharePoint.ConnectorInterface

''' <summary>
''' Represents user specified location in SharePoint.
''' </summary>
Public Class SharePointLocation
    Implements INotifyPropertyChanged
    Implements IBackendLocation

    ''' <summary>
    ''' Separator used until FolderSeparator is changed; Equals also treats a location holding only
    ''' this separator and no other parts as empty.
    ''' </summary>
    Private Const DefaultFolderSeparator As Char = "/"c

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Left as Nothing until set; ToString and Equals both handle that case, and it counts as part
    ''' of the empty state.
    ''' </summary>
    Private _targetUrl As System.Uri
    Private _libraryId As String = String.Empty
    Private _libraryDisplayName As String = String.Empty
    ''' <summary>
    ''' A whole folder path kept in one string, split on _folderSeparator only when ToString renders
    ''' it.
    ''' </summary>
    Private _folderNames As String = String.Empty
    Private _folderSeparator As Char = DefaultFolderSeparator

#Region "IBackendLocation Interface Implementation"

    Private _columnId As String = String.Empty
    Private _columnDisplayName As String = String.Empty

    Public Property TargetUrl() As Uri Implements ConnectorInterface.IBackendLocation.TargetUrl
        Get
            Return _targetUrl
        End Get
        Set(ByVal value As Uri)
            ' The Uri equality operator accepts Nothing on either side, so assigning Nothing to a
            ' fresh instance raises no event.
            If value = _targetUrl Then
                Exit Property
            End If
            _targetUrl = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("TargetUrl"))
        End Set
    End Property

    ''' <summary>
    ''' The LibraryId server relative url.
    ''' </summary>
    Public Property LibraryId() As String Implements ConnectorInterface.IBackendLocation.LibraryId
        Get
            Return _libraryId
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so replacing one with
            ' the other raises no event.
            If value = _libraryId Then
                Exit Property
            End If
            _libraryId = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("LibraryId"))
        End Set
    End Property

    ''' <summary>
    ''' The LibraryDisplayName.
    ''' </summary>
    Public Property LibraryDisplayName() As String Implements ConnectorInterface.IBackendLocation.LibraryDisplayName
        Get
            Return _libraryDisplayName
        End Get
        Set(ByVal value As String)
            If value = _libraryDisplayName Then
                Exit Property
            End If
            _libraryDisplayName = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("LibraryDisplayName"))
        End Set
    End Property

#Region "No need for Interenal, because we do not have Setter for LibraryId and FolderId"
    ''' <summary>
    ''' Computed on every read and never cached: with no library id it is the target URL itself,
    ''' otherwise the library id is passed to AppendFolder on the target URL.
    ''' </summary>
    Public ReadOnly Property LibraryIdUrl() As Uri
        Get
            If String.IsNullOrEmpty(_libraryId) Then
                Return _targetUrl
            End If
            Return _targetUrl.AppendFolder(_libraryId)
        End Get
    End Property

    ''' <summary>
    ''' Builds on LibraryIdUrl rather than _targetUrl, so when the library id and the folders are
    ''' both empty the result falls back to the target URL.
    ''' </summary>
    Public ReadOnly Property FolderIdUrl() As Uri
        Get
            If String.IsNullOrEmpty(_folderNames) Then
                Return LibraryIdUrl
            End If
            Return LibraryIdUrl.AppendFolder(_folderNames)
        End Get
    End Property
#End Region

    Public Property FolderNames() As String
        Get
            Return _folderNames
        End Get
        Set(ByVal value As String)
            If value = _folderNames Then
                Exit Property
            End If
            _folderNames = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("FolderNames"))
        End Set
    End Property

    Public Property FolderSeparator() As Char
        Get
            Return _folderSeparator
        End Get
        Set(ByVal value As Char)
            ' Changing the separator does not rewrite FolderNames; the same path string is simply
            ' split differently by ToString.
            If value = _folderSeparator Then
                Exit Property
            End If
            _folderSeparator = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("FolderSeparator"))
        End Set
    End Property

    ''' <summary>
    ''' The ColumnId (InternalName).
    ''' </summary>
    Public Property ColumnId() As String Implements ConnectorInterface.IBackendLocation.ColumnId
        Get
            Return _columnId
        End Get
        Set(ByVal value As String)
            ' Unlike the properties above, there is no equality check and no PropertyChanged
            ' event; Equals also ignores both column fields.
            _columnId = value
        End Set
    End Property

    ''' <summary>
    ''' The ColumnDisplaName (Title).
    ''' </summary>
    Public Property ColumnDisplayName() As String Implements ConnectorInterface.IBackendLocation.ColumnDisplayName
        Get
            Return _columnDisplayName
        End Get
        Set(ByVal value As String)
            _columnDisplayName = value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Returns string representation of SharePointLocation.
    ''' DO NOT use this function from code. 
    ''' It is provided for display purposes only and may change over time.
    ''' </summary>
    Public Overrides Function ToString() As String Implements ConnectorInterface.IBackendLocation.ToString
        ' Starts empty so that a location without a target URL still yields a breadcrumb of its
        ' remaining parts.
        Dim result As String = String.Empty
        If Me._targetUrl IsNot Nothing Then
            result = Me._targetUrl.AbsoluteUri
        End If
        result = result.Trim(New Char() {"/"c})

        If Not String.IsNullOrEmpty(Me.LibraryDisplayName) Then
            result = String.Format("{0} > {1}", result, Me.LibraryDisplayName)
        End If
        If Not String.IsNullOrEmpty(Me.FolderNames) Then
            result = String.Format("{0} > {1}", result, String.Join(" > ", Me.FolderNames.Split(Me.FolderSeparator)))
        End If
        Return result
    End Function

    ''' <summary>
    ''' All fields are compared, including DisplayNames.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean Implements ConnectorInterface.IBackendLocation.Equals
        ' TryCast yields Nothing both for a null argument and for an object of any other type, and
        ' both cases take the first branch.
        Dim oth As SharePointLocation = TryCast(obj, SharePointLocation)
        If oth Is Nothing Then
            ' Against anything that is not a SharePointLocation, the result is True only when this
            ' instance still holds its defaults, so New SharePointLocation().Equals(Nothing)
            ' returns True.
            If Me._targetUrl IsNot Nothing OrElse _
               Not String.IsNullOrEmpty(Me._libraryId) OrElse _
               Not String.IsNullOrEmpty(Me._libraryDisplayName) OrElse _
               Not String.IsNullOrEmpty(Me._folderNames) OrElse _
               Me._folderSeparator <> DefaultFolderSeparator Then

                Return False
            End If
        Else   ' oth is not Nothing
            ' Strings are compared ordinally ignoring case, so a library id of docs equals DOCS,
            ' and the separator is compared the same way through its one-character string.
            If Me._targetUrl <> oth._targetUrl OrElse _
               String.Compare(Me._libraryId, oth._libraryId, StringComparison.OrdinalIgnoreCase) <> 0 OrElse _
               String.Compare(Me._libraryDisplayName, oth._libraryDisplayName, StringComparison.OrdinalIgnoreCase) <> 0 OrElse _
               String.Compare(Me._folderNames, oth._folderNames, StringComparison.OrdinalIgnoreCase) <> 0 OrElse _
               String.Compare(CStr(Me._folderSeparator), CStr(oth._folderSeparator), StringComparison.OrdinalIgnoreCase) <> 0 Then

                Return False
            End If
        End If
        Return True
    End Function

End Class
