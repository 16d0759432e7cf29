' Describes one column of a SharePoint list, together with the value a user supplied for it, in
' serializable form. Most metadata can only be set inside the assembly, while callers may write
' ValueString, MaxLength and DefaultValue. ProcessValues turns the raw user string into the
' SharePoint format for the field's type. Subclasses override it for choice, lookup and taxonomy
' columns and use SplitValue to read multi-valued input.
Imports System.Runtime.Serialization
Imports Galtarix.SharePoint.ConnectorInterface

''' <summary>
''' The KnownType entries let the serializer round-trip the three subclasses when they are held as
''' BackendField or IBackendField, for example inside a library's field list.
''' </summary>
<DataContract()> _
<KnownType(GetType(ChoiceBackendField)), KnownType(GetType(LookupBackendField)), KnownType(GetType(TaxonomyBackendField))> _
Public Class BackendField
    Implements IBackendField

    ''' <summary>
    ''' Field initializers run only through New. DataContractSerializer skips constructors, so
    ''' deserialized values come from the stream alone.
    ''' </summary>
    <DataMember()> Private _id As String = ""
    <DataMember()> Private _displayName As String = ""
    <DataMember()> Private _name As String = ""
    <DataMember()> Private _isHidden As Boolean = False
    <DataMember()> Private _isReadOnly As Boolean = False
    <DataMember()> Private _isRequired As Boolean = False
    <DataMember()> Private _type As IBackendField.TypeEnum
    <DataMember()> Private _valueString As String
    <DataMember()> Private _maxLength As Integer
    <DataMember()> Private _defaultValue As String
    ''' <summary>
    ''' RelatedFields returns this live list, so items added through that property land here and are
    ''' serialized with the field.
    ''' </summary>
    <DataMember()> Private _relatedFields As New List(Of IBackendField)

    <DataMember()> Public Property ValidationData As String

    Public Sub New(ByVal name As String, ByVal id As String, ByVal type As IBackendField.TypeEnum, ByVal displayName As String)
        _name = name
        _id = id
        _displayName = displayName
        _type = type
    End Sub

    Public Sub New()
    End Sub

    Public Property Id() As String Implements IBackendField.Id
        Get
            Return _id
        End Get
        Friend Set(ByVal value As String)
            _id = value
        End Set
    End Property

    Public Property DisplayName() As String Implements IBackendField.DisplayName
        Get
            Return _displayName
        End Get
        Friend Set(ByVal value As String)
            _displayName = value
        End Set
    End Property

    Public Property Name() As String Implements IBackendField.Name
        Get
            Return _name
        End Get
        Friend Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property IsHidden() As Boolean Implements IBackendField.IsHidden
        Get
            Return _isHidden
        End Get
        Friend Set(ByVal value As Boolean)
            _isHidden = value
        End Set
    End Property

    Public Property IsReadOnly() As Boolean Implements IBackendField.IsReadOnly
        Get
            Return _isReadOnly
        End Get
        Friend Set(ByVal value As Boolean)
            _isReadOnly = value
        End Set
    End Property

    Public Property IsRequired() As Boolean Implements IBackendField.IsRequired
        Get
            Return _isRequired
        End Get
        Friend Set(ByVal value As Boolean)
            _isRequired = value
        End Set
    End Property

    Public ReadOnly Property IsSupportedForUpload() As Boolean Implements IBackendField.IsSupportedForUpload
        Get
            ' The answer depends only on the field type; the value string plays no part.
            Return Upload.IsTypeSupportedForUpload(_type)
        End Get
    End Property

    Public Property Type() As IBackendField.TypeEnum Implements IBackendField.Type
        Get
            Return _type
        End Get
        Friend Set(ByVal value As IBackendField.TypeEnum)
            _type = value
        End Set
    End Property

    ' value from user
    Public Property ValueString() As String Implements IBackendField.ValueString
        Get
            Return _valueString
        End Get
        Set(ByVal value As String)
            _valueString = value
        End Set
    End Property

    ' max. number of characters
    Public Property MaxLength() As Integer Implements IBackendField.MaxLength
        Get
            Return _maxLength
        End Get
        Set(ByVal value As Integer)
            _maxLength = value
        End Set
    End Property

    Public Property DefaultValue() As String Implements IBackendField.DefaultValue
        Get
            Return _defaultValue
        End Get
        Set(ByVal value As String)
            _defaultValue = value
        End Set
    End Property

    ' holds the related fields (lookup specific field infos)
    Friend ReadOnly Property RelatedFields() As List(Of IBackendField)
        Get
            Return _relatedFields
        End Get
    End Property

    ''' <summary>
    ''' Converts ValueString in place, using the connector and the type. If conversion fails, the
    ''' assignment never happens, so the wrapping exception still carries the original user input.
    ''' </summary>
    Friend Overridable Sub ProcessValues(ByVal connector As Connector, ByVal lcid As Integer)
        Try
            ValueString = ExtensionMethods.ToSharePointString(ValueString, connector, Type, False)
        Catch ex As Exception
            ' Failures about resolving a user or group are recognized by their message prefix and
            ' passed on unchanged. Any other failure becomes a MetadataFormatException naming the
            ' field.
            If ex.Message.StartsWith("Can not receive information of user or group") Then
                Throw ex
            End If
            Throw New MetadataFormatException(My.Resources.ParsingDatatypeFailed, ex, DisplayName, Id, ValueString, Type)
        End Try
    End Sub

    ''' <summary>
    ''' Splits ValueString on semicolons, trims each part and drops empty ones, recomputing on each
    ''' access. For example, " a; ;b ;" yields {"a", "b"}. A Nothing ValueString throws.
    ''' </summary>
    Protected ReadOnly Property SplitValue() As String()
        Get
            Return (From v In ValueString.Split(";"c)
                    Let trimmed = v.Trim()
                    Where trimmed <> String.Empty
                    Select trimmed).ToArray()
        End Get
    End Property
End Class
