' Validates and autocompletes values of a SharePoint taxonomy field by querying its terms through
' the connector. Keyword fields and managed-metadata fields use different connector queries.
' Validate asks for exact matches of all values at once, GetSuggestions asks for terms starting
' with one typed value, and both map the returned terms to ValidationMatch objects.
Imports Galtarix.SharePoint.Connector
Imports Galtarix.SharePoint.Connector.Taxonomy
Imports Galtarix.SharePoint.Validation.Interfaces

Public Class TaxonomyValidator
   Implements IValidate, IAutoComplete

   Protected SpConnector As Connector.Connector
   Protected ExtField As SpExternalField
   Private Const MaxTerms As Integer = 1000000

   Public Sub New(spConnector As Connector.Connector, extField As SpExternalField)

       Me.SpConnector = spConnector
       Me.ExtField = extField
   End Sub

   Public Function Validate(values() As Object, localeId As Integer) As List(Of ValidationResult) _
       Implements IValidate.Validate

       ' DirectCast throws if the field's backend field is not a TaxonomyBackendField.
       Dim backendField = DirectCast(Me.ExtField.BackendField, Connector.TaxonomyBackendField)
       Dim result As QueryResult
       If backendField.IsKeywords Then
           ' A single batched query covers all values, capped at MaxTerms, and the term source's
           ' Open flag is passed for keyword fields.
           result = SpConnector.GetTermIdsKeywords(values.Select(Function(v) v.ToString()).ToArray(), MaxTerms, localeId, Connector.Connector.MatchType.Exact, backendField.TaxSource.Open)
       Else
           result = SpConnector.GetTermIdsMetadata(values.Select(Function(v) v.ToString()).ToArray(), backendField.TaxSource, Connector.Connector.MatchType.Exact, localeId, True)

       End If

       Dim validationResults As New List(Of ValidationResult)
       ' Produces one result per input, in input order. A value the query did not find still gets
       ' a result, with no matches added.
       For Each value In values
           Dim terms = result.GetTerms(value.ToString())
           Dim valResult As New ValidationResult
           valResult.Value = value
           If Not IsNothing(terms) Then
               valResult.Matches.AddRange(terms.Select(Function(m) New ValidationMatch(m.Name, Nothing, m.Id)))
           End If
           validationResults.Add(valResult)
       Next        

       Return validationResults
   End Function

   Public Function GetSuggestions(value As String, maxResults As Integer, localeId As Integer) As List(Of ValidationMatch) _
       Implements IAutoComplete.GetSuggestions


       Dim backendField = DirectCast(Me.ExtField.BackendField, Connector.TaxonomyBackendField)
       Dim result As QueryResult
       If backendField.IsKeywords Then
           ' maxResults reaches only the keyword query, because the metadata query takes no count.
           result = SpConnector.GetTermIdsKeywords(New String() {value}, maxResults, localeId, Connector.Connector.MatchType.StartsWith, False)
       Else
           result = SpConnector.GetTermIdsMetadata(New String() {value}, backendField.TaxSource, Connector.Connector.MatchType.StartsWith, localeId, False)
       End If

       Dim terms = result.GetTerms(value)
       Dim matches = New List(Of Interfaces.ValidationMatch)()
       If Not IsNothing(terms) Then
           matches.AddRange(terms.Select(Function(m) New ValidationMatch(m.Name, GetTermDetailed(m), m.Id)))
       End If
       Return matches
   End Function

   Protected Function GetTermDetailed(term As Term) As String
       ' For example, a term "Paris" with path "Europe/France" is shown as "Paris
       ' [Europe/France]", and with no path it is shown as just "Paris".
       If String.IsNullOrEmpty(term.Path) Then
           Return term.Name
       End If
       Return String.Format("{0} [{1}]", term.Name, term.Path)
   End Function
End Class
