Imports Galtarix.SharePoint.ConnectorInterface

Public Class LookupValidator
    Implements Interfaces.IValidate
    Implements Interfaces.IAutoComplete
    Implements Interfaces.IEnumerable

    Private ReadOnly _spConnector As Connector.Connector
    Private ReadOnly _extField As SpExternalField

    Public Sub New(spConnector As Connector.Connector, extField As SpExternalField)
        _spConnector = spConnector
        _extField = extField
    End Sub

    ''' <summary>
    ''' BackendField must be a LookupBackendField, or the cast throws. Returns one result per input
    ''' value, in input order.
    ''' </summary>
    Public Function Validate(values() As Object, localeId As Integer) As System.Collections.Generic.List(Of Interfaces.ValidationResult) Implements Interfaces.IValidate.Validate
        ' A table containing the should-be matches
        Dim lookupField = DirectCast(_extField.BackendField, Connector.LookupBackendField)
        Dim fields As New List(Of IBackendField)
        fields.Add(lookupField.SelectedField)

        ' Reduce traffic a bit, no need to query the Match column, when it already is the selected one
        If lookupField.SelectedField.Name <> lookupField.MatchField.Name Then fields.Add(lookupField.MatchField)

        ' Values are sent as strings, so none of them may be Nothing.
        Dim lookupResults As DataSet = _spConnector.GetListItems(
            lookupField.SiteUrl,
            lookupField.MatchListId,
            lookupField.MatchField,
            values.Select(Function(v) v.ToString()).ToArray(), fields,
            values.Count + 1, "", True)

        Dim results As New List(Of Interfaces.ValidationResult)

        For Each value In values
            Dim matches As New Interfaces.ValidationResult
            matches.Value = value

            ' If we found something, then gather all matches and add them to the result list
            For Each row As DataRow In lookupResults.Tables(value.ToString()).Rows
                ' The matched text becomes both Value and Description; the SelectedField text
                ' becomes Tag.
                Dim match = row(lookupField.MatchField.Name).ToString()
                Dim tag = row(lookupField.SelectedField.Name).ToString()
                Dim result As New Interfaces.ValidationMatch(match, match, tag)

                ' there can be duplicates. This is alright.
                matches.Matches.Add(result)
            Next
            results.Add(matches)
        Next

        Return results
    End Function

    Public Function GetSuggestions(value As String, maxResults As Integer, localeId As Integer) As List(Of Interfaces.ValidationMatch) Implements Interfaces.IAutoComplete.GetSuggestions
        Dim lookupField = DirectCast(_extField.BackendField, Connector.LookupBackendField)

        ' A table containing the suggestions
        Dim fields As New List(Of IBackendField)
        fields.Add(lookupField.SelectedField)

        ' Reduce traffic a bit, no need to query the Match column, when it already is the selected one
        If lookupField.SelectedField.Name <> lookupField.MatchField.Name Then fields.Add(lookupField.MatchField)

        Dim resultTable As DataTable = _spConnector.GetListItemsAutocomplete(lookupField.SiteUrl, lookupField.MatchListId, lookupField.MatchField, value, fields, maxResults)
        Dim results As New List(Of Interfaces.ValidationMatch)

        ' add suggestions to the list
        For Each result As DataRow In resultTable.Rows
            Dim match = result(lookupField.MatchField.Name).ToString()
            Dim tag = result(lookupField.SelectedField.Name).ToString()
            Dim resultMatch As New Interfaces.ValidationMatch(match, match, tag)

            ' there can be duplicates, they are not removed here.
            results.Add(resultMatch)
        Next

        Return results
    End Function

    Public Function GetValues(maxResults As Integer, localeId As Integer) As List(Of Interfaces.ValidationMatch) Implements Interfaces.IEnumerable.GetValues
        ' Reuses GetSuggestions with an empty search text, so entries come back in the same
        ' Value/Description/Tag shape.
        Return GetSuggestions(String.Empty, maxResults, localeId)
    End Function
End Class
