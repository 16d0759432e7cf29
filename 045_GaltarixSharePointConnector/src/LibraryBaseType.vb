Partial Public Class BackendLibrary

    ''' <summary>
    ''' Kinds of list a library can be. Each member is a distinct bit, so callers filter with a mask.
    ''' </summary>
    <Flags()>
    Public Enum LibraryBaseType
        None = 0
        GenericList = 1
        DocumentLibrary = 16
        DiscussionBoard = 256
        Survey = 4096
        Issue = 65536
        All = GenericList Or DocumentLibrary Or DiscussionBoard Or Survey Or Issue
    End Enum

End Class
