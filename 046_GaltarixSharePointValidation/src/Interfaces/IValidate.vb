' Defines the statuses a validation can report and four independent contracts a validator may
' offer: validating values, building a browse control, suggesting matches for typed text, and
' listing available values.
Namespace Interfaces
	Public Enum ValidationStatus
		Valid
		NotFound
		AmbigiousMatch
	End Enum

	Public Interface IValidate
		Function Validate(ByVal values As Object(), ByVal localeId As Integer) As List(Of ValidationResult)
	End Interface

	Public Interface IBrowsable
		Function CreateBrowseControl() As BrowseControl
	End Interface

	Public Interface IAutoComplete
		Function GetSuggestions(ByVal value As String, ByVal maxResults As Integer, ByVal localeId As Integer) As List(Of ValidationMatch)
	End Interface

	Public Interface IEnumerable
		Function GetValues(ByVal maxResults As Integer, ByVal localeId As Integer) As List(Of ValidationMatch)
	End Interface
End Namespace
