Imports Galtarix.SharePoint.Validation.Interfaces

''' <summary>
''' Checks values against the choices of a choice column (ExtField.BackendField must be a
''' ChoiceBackendField). Choices compare without case; a match carries the choice as written.
''' </summary>
Public Class ChoiceValidator
    Implements IValidate, IAutoComplete, Interfaces.IEnumerable

    Private ReadOnly _spConnector As Connector.Connector
    Private ReadOnly _extField As SpExternalField

    Public Sub New(ByVal spConnector As Connector.Connector, ByVal extField As SpExternalField)
        _spConnector = spConnector
        _extField = extField
    End Sub

    ''' <summary>
    ''' The property is rebuilt from the backend field on every read. DirectCast throws
    ''' InvalidCastException if BackendField is not a ChoiceBackendField.
    ''' </summary>
    Private ReadOnly Property Choices As List(Of String)
        Get
            ' A Nothing choice list becomes an empty list, so validation and suggestions then
            ' return no matches.
            Return If(DirectCast(_extField.BackendField, Connector.ChoiceBackendField).Choices, New List(Of String))
        End Get
    End Property

    ''' <summary>
    ''' One result per value, in input order.
    ''' </summary>
    Public Function Validate(ByVal values() As Object, ByVal localeId As Integer) As List(Of ValidationResult) Implements IValidate.Validate
        Dim results As New List(Of ValidationResult)
        ' The value's text is trimmed before comparing, but the choice is not. For example, " red
        ' " matches the choice "Red", and the match carries "Red". A value with no match still
        ' gets a result, with empty Matches.
        For Each value In values
            Dim result As New ValidationResult
            result.Value = value
            ' Every equal choice is added, so duplicate choices give several matches for one
            ' value.
            result.Matches.AddRange(From c In Choices
                                    Where String.Compare(c, value.ToString().Trim(), StringComparison.OrdinalIgnoreCase) = 0
                                    Select New ValidationMatch(c, c, c))
            results.Add(result)
        Next
        Return results
    End Function

    Public Function GetSuggestions(ByVal value As String, ByVal maxResults As Integer, ByVal localeId As Integer) As List(Of ValidationMatch) Implements IAutoComplete.GetSuggestions
        ' Matches by case-insensitive prefix, keeping the order of the choice list, and stops
        ' after maxResults items. A maxResults of zero or less gives an empty list.
        Return (From c In Choices
                Where c.StartsWith(value, StringComparison.OrdinalIgnoreCase)
                Select New ValidationMatch(c, c, c)).Take(maxResults).ToList()
    End Function

    Public Function GetValues(ByVal maxResults As Integer, ByVal localeId As Integer) As List(Of ValidationMatch) Implements Interfaces.IEnumerable.GetValues
        ' An empty prefix matches every choice, so this returns the first maxResults choices in
        ' stored order.
        Return GetSuggestions(String.Empty, maxResults, localeId)
    End Function

End Class
