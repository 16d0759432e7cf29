''' <summary>
''' A place in the backend a document goes to: site, library and column.
''' </summary>
Public Interface IBackendLocation
    Property TargetUrl() As Uri
    Property LibraryId() As String
    Property LibraryDisplayName() As String
    Property ColumnId() As String
    Property ColumnDisplayName() As String
    Function ToString() As String
    Function Equals(ByVal obj As Object) As Boolean
End Interface
