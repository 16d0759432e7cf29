''' <summary>
''' Bundles an upload's content type, metadata fields, file parts and target location.
''' </summary>
Public Interface IBackendDocument

    Property BackendContentType() As BackendContentType

    ReadOnly Property MetaData As List(Of IBackendField)

    Property DocumentParts() As List(Of IBackendDocumentPart)

    Property DocumentLocation() As IBackendLocation

End Interface
