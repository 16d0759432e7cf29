''' <summary>
''' Describes one backend column: its display and internal names, id, type, flags, length limit,
''' default, and a value held as a string. IsSupportedForUpload is read-only, so each implementation
''' decides it.
''' </summary>
Public Interface IBackendField
    Property DisplayName() As String
    Property Id() As String
    Property IsRequired() As Boolean
    Property IsHidden() As Boolean
    Property IsReadOnly() As Boolean

    ''' <summary>
    ''' Indicates if field is supported for upload (write) attempts
    ''' </summary>
    ReadOnly Property IsSupportedForUpload As Boolean

    Property Type() As TypeEnum
    ''' <summary>
    ''' Holds the value as text whatever Type is.
    ''' </summary>
    Property ValueString() As String
    Property Name() As String
    Property MaxLength() As Integer
    Property DefaultValue() As String

    Enum TypeEnum
        ''' <summary>
        ''' Members are numbered from 0 in order, from Bool 1 up to Counter 21. Inserting a member
        ''' shifts every later number.
        ''' </summary>
        Unknown = 0
        Bool
        BusinessData
        ObsoleteChoice
        Computed
        Currency
        DateTime
        File
        Lookup
        Other
        Note
        Number
        Text
        Url
        User
        UserMulti
        Taxonomy
        TaxonomyMulti
        SingleChoice
        MultiChoice
        LookupMulti
        Counter
        ' Other names of the members above, as the connector and its callers use them.
        Choice = SingleChoice
        ''' <summary>
        ''' Each alias shares its target's number. Choice, StringEnum and MetadataSingleChoice all
        ''' equal SingleChoice, 18, so comparisons treat them as one value, and ToString may return
        ''' any of these names.
        ''' </summary>
        StringEnum = SingleChoice
        MetadataSingleChoice = SingleChoice
        ChoiceMulti = MultiChoice
        MultiValueChoice = MultiChoice
        MultiLookup = LookupMulti
        MetadataTaxonomy = Taxonomy
        MetadataTerm = Taxonomy
        Managed = Taxonomy
        MultiTaxonomy = TaxonomyMulti
        KeywordsTaxonomy = TaxonomyMulti
        MetadataTermMulti = TaxonomyMulti
        typeDateTime = DateTime
        BooleanYesNo = Bool
        BooleanCheck = Bool
    End Enum
End Interface
