' Extends a container with what describes a document library: whether it is hidden, whether
' checkout is required, its base type and its field definitions. As in the base class, state is
' serialized through private data members and changed only from within the assembly.
Imports System.Runtime.Serialization
Imports Galtarix.SharePoint.ConnectorInterface

<DataContract()> _
Partial Public Class BackendLibrary
    Inherits BackendContainer
    Implements IBackendLibrary

    <DataMember()> Private _hidden As Boolean = False
    <DataMember()> Private _fields As New List(Of IBackendField)
    <DataMember()> Private _requiresCheckout As Boolean
    <DataMember()> Private _baseType As LibraryBaseType

    Public Sub New()
        _requiresCheckout = False
    End Sub

    ''' <summary>
    ''' The site URL becomes the container Path, which the base constructor normalizes to end in one
    ''' slash.
    ''' </summary>
    Public Sub New(ByVal canContainDocuments As Boolean, ByVal id As String, ByVal name As String, ByVal siteUrl As Uri, ByVal type As IBackendContainer.TypeEnum)
        MyBase.New(canContainDocuments, id, name, siteUrl, type)
    End Sub

    Public Property RequireCheckout() As Boolean Implements IBackendLibrary.RequireCheckout
        Get
            Return _requiresCheckout
        End Get
        Friend Set(ByVal value As Boolean)
            _requiresCheckout = value
        End Set
    End Property

    Public Property BaseType() As LibraryBaseType
        Get
            Return _baseType
        End Get
        Friend Set(ByVal value As LibraryBaseType)
            _baseType = value
        End Set
    End Property

    Public Property Hidden() As Boolean Implements IBackendLibrary.Hidden
        Get
            Return _hidden
        End Get
        Friend Set(ByVal value As Boolean)
            _hidden = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live list, not a copy, so code that fills in field definitions adds to it
    ''' directly.
    ''' </summary>
    Public ReadOnly Property Fields() As List(Of IBackendField) Implements IBackendLibrary.Fields
        Get
            Return _fields
        End Get
    End Property

End Class
