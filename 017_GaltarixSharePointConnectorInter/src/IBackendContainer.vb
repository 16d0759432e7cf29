''' <summary>
''' Describes a container by name, id, path and kind, and says whether it can hold documents.
''' </summary>
Public Interface IBackendContainer
    Property Name() As String
    Property Id() As String
    Property CanContainDocuments() As Boolean
    Property ContainerType() As TypeEnum
    Property Path() As System.Uri

    ''' <summary>
    ''' Each kind is a separate bit, so kinds can be combined with Or.
    ''' </summary>
    <Flags()> _
    Enum TypeEnum
        None = 0
        Site = 1
        Library = 16
        Folder = 256
        DocumentSet = 4096
        FieldCollection = 65536
    End Enum
End Interface
