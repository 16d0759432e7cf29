''' <summary>
''' Describes a content type by name and id, plus a field list that callers fill through the
''' returned Fields list. NameId stays empty until LoadNameId runs after those fields are loaded.
''' </summary>
Public Class BackendContentType

#Region " Properties "

    Private _id As String
    Private _name As String
    Private _nameid As String = String.Empty
    Private _fields As New List(Of IBackendField)

    Public ReadOnly Property Id As String
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Fields As List(Of IBackendField)
        Get
            Return _fields
        End Get
    End Property

    Public ReadOnly Property NameId As String
        Get
            Return _nameid
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New(ByVal name As String, ByVal id As String)
        _id = id
        _name = name
    End Sub

#End Region

#Region " Public methods "

    Public Function IsDocumentSet() As Boolean
        ' Decides by id prefix alone, so any id that begins with this prefix counts as a document
        ' set.
        Return Id.StartsWith("0x0120D520")
    End Function

    Public Sub LoadNameId()
        ' Single throws unless exactly one field is named FileLeafRef, and that field's Id becomes
        ' NameId.
        _nameid = (From f As IBackendField In _fields Where f.Name = "FileLeafRef" Select f.Id).Single
    End Sub

#End Region

End Class
