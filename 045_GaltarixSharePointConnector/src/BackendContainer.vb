' Holds the identity and location of a SharePoint container (library, folder or document set, per
' its type enum) as a serializable value object. The data contract serializes the private fields,
' while the interface properties are read-only to other assemblies because their setters are
' Friend. The full constructor normalizes the path to end in exactly one slash. The parameterless
' one leaves Path as Nothing and the type at its zero value.
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports Galtarix.SharePoint.ConnectorInterface

<DataContract()> _
Public Class BackendContainer
    Implements IBackendContainer

    <DataMember()> Private _canContainDocuments As Boolean
    <DataMember()> Private _id As String
    <DataMember()> Private _name As String
    <DataMember()> Private _path As Uri
    <DataMember()> Private _type As IBackendContainer.TypeEnum

    Public Sub New()
        _canContainDocuments = False
        _id = String.Empty
        _name = String.Empty
        ' Assigning Nothing to an enum field stores its zero value, whatever member that is.
        _type = Nothing
    End Sub

    Public Sub New(ByVal canContainDocuments As Boolean, ByVal id As String, ByVal name As String, ByVal path As Uri, ByVal type As IBackendContainer.TypeEnum)
        _canContainDocuments = canContainDocuments
        _id = id
        _name = name
        ' Strips one trailing space or slash, then appends a slash, so paths ending in Docs or
        ' Docs/ both become Docs/. A Nothing path throws here.
        _path = New Uri(String.Concat(Regex.Replace(path.ToString(), "[ /]$", String.Empty), "/"))
        _type = type
    End Sub

    Public Property CanContainDocuments() As Boolean Implements IBackendContainer.CanContainDocuments
        Get
            Return _canContainDocuments
        End Get
        Friend Set(ByVal value As Boolean)
            _canContainDocuments = value
        End Set
    End Property

    Public Property Id() As String Implements IBackendContainer.Id
        Get
            Return _id
        End Get
        Friend Set(ByVal value As String)
            _id = value
        End Set
    End Property

    Public Property Name() As String Implements IBackendContainer.Name
        Get
            Return _name
        End Get
        Friend Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property Path() As Uri Implements IBackendContainer.Path
        Get
            Return _path
        End Get
        Friend Set(ByVal value As Uri)
            _path = value
        End Set
    End Property

    Public Property ContainerType() As IBackendContainer.TypeEnum Implements IBackendContainer.ContainerType
        Get
            Return _type
        End Get
        Friend Set(ByVal value As IBackendContainer.TypeEnum)
            _type = value
        End Set
    End Property

End Class
