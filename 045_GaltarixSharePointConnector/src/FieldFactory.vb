Imports Galtarix.SharePoint.ConnectorInterface
Imports Galtarix.SharePoint.Connector.Taxonomy

''' <summary>
''' Builds backend fields from the Field elements of SharePoint's list, content type and column schemas.
''' </summary>
Friend Class FieldFactory
    Private ReadOnly _connector As Connector

    Public Sub New(ByVal connector As Connector)
        _connector = connector
    End Sub

    ''' <summary>
    ''' Chooses the BackendField subclass by the Type attribute, fills in the type-specific parts,
    ''' then sets the attributes common to every field. For example, a Field with no Type attribute
    ''' gets a plain BackendField with type Other.
    ''' </summary>
    Public Function FieldFromElement(ByVal element As XElement, ByVal site As Uri) As IBackendField
        Dim typeName As String = element.AttributeOrDefault("Type", "")
        Dim field As BackendField
        Select Case typeName
            Case "Choice", "MultiChoice"
                Dim choice As New ChoiceBackendField()
                ' Collects every CHOICE element anywhere below this Field in the SharePoint
                ' namespace, in document order, and keeps only their text.
                choice.Choices = element.Descendants(Connector.SpNs + "CHOICE").Select(Function(c) c.Value).ToList()
                choice.FillIn = IsTrue(element, "FillInChoice")
                field = choice
            Case "Lookup", "LookupMulti"
                Dim lookup As New LookupBackendField()
                lookup.SiteUrl = site
                lookup.MatchListId = element.AttributeOrDefault("List", "")
                ' ShowField defaults to "Title". The match field is always typed as Text, and the
                ' selected field is always the list item's ID counter.
                Dim showField As String = element.AttributeOrDefault("ShowField", "Title")
                lookup.MatchField = New BackendField(showField, showField, IBackendField.TypeEnum.Text, showField)
                lookup.SelectedField = New BackendField("ID", "ID", IBackendField.TypeEnum.Counter, "ID")
                field = lookup
            Case "TaxonomyFieldType", "TaxonomyFieldTypeMulti"
                Dim taxonomy As New TaxonomyBackendField()
                ' Each Property must have Name and Value children, and the names must be unique;
                ' otherwise this call throws.
                Dim properties = element.Descendants(Connector.SpNs + "Property").ToDictionary(
                    Function(p) p.Element(Connector.SpNs + "Name").Value, Function(p) p.Element(Connector.SpNs + "Value").Value)
                taxonomy.TaxSource.SspId = PropertyOrEmpty(properties, "SspId")
                taxonomy.TaxSource.TermSetId = PropertyOrEmpty(properties, "TermSetId")
                taxonomy.TaxSource.AnchorId = PropertyOrEmpty(properties, "AnchorId")
                taxonomy.TaxSource.Open = PropertyOrEmpty(properties, "Open").Equals("true", StringComparison.OrdinalIgnoreCase)
                ' The hidden note column that holds "label|id" pairs of the terms.
                Dim textFieldId As String = PropertyOrEmpty(properties, "TextField")
                ' Searches the Field elements that sit beside this one under the same parent for
                ' the one whose ID equals TextField, ignoring case. This requires the element to
                ' have a parent. When nothing matches, no related field is added.
                Dim noteField As XElement = element.Parent.Elements(Connector.SpNs + "Field").FirstOrDefault(
                    Function(f) String.Equals(f.AttributeOrDefault("ID", ""), textFieldId, StringComparison.OrdinalIgnoreCase))
                If noteField IsNot Nothing Then
                    ' The note field takes its name from StaticName, falling back to Name. Its id
                    ' is the TextField property value, not its own ID attribute.
                    taxonomy.RelatedFields.Add(New BackendField(noteField.AttributeOrDefault("StaticName", noteField.AttributeOrDefault("Name", "")),
                                                                textFieldId, IBackendField.TypeEnum.Note, noteField.AttributeOrDefault("DisplayName", "")))
                End If
                field = taxonomy
            Case Else
                field = New BackendField()
        End Select

        ' These assignments come after the Select, so they apply to every subclass. The type comes
        ' from the same Type text: for example, "Integer" gives a plain BackendField of type
        ' Number.
        field.Type = FieldTypeOf(typeName)
        field.Id = element.AttributeOrDefault("ID", "")
        ' Prefers StaticName, then Name, then an empty string. DisplayName falls back to that
        ' result: a Field with only Name="Title" gets "Title" for both.
        field.Name = element.AttributeOrDefault("StaticName", element.AttributeOrDefault("Name", ""))
        field.DisplayName = element.AttributeOrDefault("DisplayName", field.Name)
        field.IsRequired = IsTrue(element, "Required")
        field.IsHidden = IsTrue(element, "Hidden")
        field.IsReadOnly = IsTrue(element, "ReadOnly")
        ' When MaxLength is missing, the "0" default gives 0. When it is not a valid integer,
        ' TryParse also leaves 0.
        Integer.TryParse(element.AttributeOrDefault("MaxLength", "0"), field.MaxLength)
        Dim defaultElement As XElement = element.Element(Connector.SpNs + "Default")
        ' DefaultValue is set only when a Default child exists; otherwise it keeps whatever the
        ' new field object started with.
        If defaultElement IsNot Nothing Then field.DefaultValue = defaultElement.Value
        Return field
    End Function

    ''' <summary>
    ''' Matching is case-sensitive, so "boolean" or any unlisted name maps to Other.
    ''' </summary>
    Private Shared Function FieldTypeOf(ByVal typeName As String) As IBackendField.TypeEnum
        Select Case typeName
            Case "Boolean" : Return IBackendField.TypeEnum.Bool
            Case "BusinessData" : Return IBackendField.TypeEnum.BusinessData
            Case "Choice" : Return IBackendField.TypeEnum.SingleChoice
            Case "MultiChoice" : Return IBackendField.TypeEnum.MultiChoice
            Case "Computed" : Return IBackendField.TypeEnum.Computed
            Case "Currency" : Return IBackendField.TypeEnum.Currency
            Case "DateTime" : Return IBackendField.TypeEnum.DateTime
            Case "File" : Return IBackendField.TypeEnum.File
            Case "Lookup" : Return IBackendField.TypeEnum.Lookup
            Case "LookupMulti" : Return IBackendField.TypeEnum.LookupMulti
            Case "Note" : Return IBackendField.TypeEnum.Note
            Case "Number", "Integer" : Return IBackendField.TypeEnum.Number
            Case "Text" : Return IBackendField.TypeEnum.Text
            Case "URL" : Return IBackendField.TypeEnum.Url
            Case "User" : Return IBackendField.TypeEnum.User
            Case "UserMulti" : Return IBackendField.TypeEnum.UserMulti
            Case "TaxonomyFieldType" : Return IBackendField.TypeEnum.Taxonomy
            Case "TaxonomyFieldTypeMulti" : Return IBackendField.TypeEnum.TaxonomyMulti
            Case "Counter" : Return IBackendField.TypeEnum.Counter
            Case Else : Return IBackendField.TypeEnum.Other
        End Select
    End Function

    ''' <summary>
    ''' Only "TRUE" in any letter case counts as true. A missing attribute, "1" or "yes" all give
    ''' False.
    ''' </summary>
    Private Shared Function IsTrue(ByVal element As XElement, ByVal name As String) As Boolean
        Return element.AttributeOrDefault(name, "").Equals("TRUE", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A missing property yields an empty string, never Nothing. This is why a missing Open
    ''' property safely compares unequal to "true" and gives False.
    ''' </summary>
    Private Shared Function PropertyOrEmpty(ByVal properties As Dictionary(Of String, String), ByVal name As String) As String
        Dim value As String = Nothing
        Return If(properties.TryGetValue(name, value), value, String.Empty)
    End Function
End Class
