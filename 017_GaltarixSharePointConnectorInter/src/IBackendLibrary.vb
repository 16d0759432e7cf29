''' <summary>
''' Extends a container with checkout, hidden and field-list settings for a library.
''' </summary>
Public Interface IBackendLibrary
    Inherits IBackendContainer

    Property RequireCheckout() As Boolean

    Property Hidden() As Boolean

    ReadOnly Property Fields() As List(Of IBackendField)

End Interface
