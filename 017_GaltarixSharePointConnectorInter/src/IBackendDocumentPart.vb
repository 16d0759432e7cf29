''' <summary>
''' Names one file part of a document and its source path.
''' </summary>
Public Interface IBackendDocumentPart
    Property Name() As String
    Property SourcePath() As String
End Interface
