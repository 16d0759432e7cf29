' Extends the taxonomy validator so that a taxonomy-backed column can be browsed in a tree and
' listed as plain values. Both paths cast the external field's backend field to
' TaxonomyBackendField and use the shared connector, one feeding a MetadataBrowser and the other
' reading every term of the set.
Imports Galtarix.SharePoint.Connector
Imports Galtarix.SharePoint.Connector.Taxonomy
Imports Galtarix.SharePoint.Validation.Interfaces

Public Class MetadataValidator
    Inherits TaxonomyValidator
    Implements IBrowsable, Interfaces.IEnumerable


    Public Sub New(ByVal spConnector As Galtarix.SharePoint.Connector.Connector, ByVal extField As SpExternalField)
        MyBase.New(spConnector, extField)
    End Sub

    Public Function CreateBrowseControl() As BrowseControl Implements IBrowsable.CreateBrowseControl
        ' Connector and Field are assigned before LoadData because LoadData reads both of them.
        Dim browser As New MetadataBrowser
        browser.Connector = Me.SpConnector
        browser.Field = CType(Me.ExtField.BackendField, TaxonomyBackendField)
        browser.LoadData()
        Return browser
    End Function

    Public Function GetValues(ByVal maxResults As Integer, ByVal localeId As Integer) As System.Collections.Generic.List(Of ValidationMatch) Implements Interfaces.IEnumerable.GetValues

        Dim field As TaxonomyBackendField = CType(Me.ExtField.BackendField, TaxonomyBackendField)
        ' localeId is passed straight through, so names and details come back in the caller's
        ' language.
        Dim terms As System.Collections.ObjectModel.ReadOnlyCollection(Of Term) = Me.SpConnector.GetAllTermsInSet(field.TaxSource, localeId, False)
        ' Each term becomes a match with name as Value, id as Tag and the text from
        ' GetTermDetailed as Description.
        Return terms.Select(Function(t)
                                Dim match As New ValidationMatch
                                match.Value = t.Name
                                match.Tag = t.Id
                                match.Description = Me.GetTermDetailed(t)

                                Return match
                            End Function).ToList
    End Function
End Class
