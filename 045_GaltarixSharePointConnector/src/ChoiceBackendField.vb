' Validates and formats input for a choice column against its allowed Choices, comparing
' case-insensitively and skipping the check when FillIn permits free values. Multi-choice input is
' rewritten to the ;#-delimited form, while single-choice input is only trimmed. Neither path
' calls the base conversion.
Imports System.Runtime.Serialization
Imports Galtarix.SharePoint.ConnectorInterface

<DataContract()> _
Public Class ChoiceBackendField
    Inherits BackendField

    Public Sub New()
        FillIn = False
    End Sub

    <DataMember()> _
    Public Property Choices() As List(Of String)

    <DataMember()> _
    Public Property FillIn() As Boolean ' true if filling in own values is allowed

    Friend Overrides Sub ProcessValues(ByVal connector As Connector, ByVal lcid As Integer)
        Dim exists As Boolean
        Dim value As String
        Dim found As Boolean

        If Type = IBackendField.TypeEnum.MultiChoice Then
            If Not FillIn Then
                For Each value In SplitValue
                    exists = Choices.Any(Function(choice) String.Compare(choice, value, StringComparison.OrdinalIgnoreCase) = 0)
                    If Not exists Then
                        Throw New Exception(String.Format(My.Resources.ValueDoesNotExist, DisplayName, value))
                    End If
                Next
            End If
            ' Keeps the user's casing and wraps each part. For example, "Red; blue" becomes
            ' ";#Red;#blue;#", and empty input becomes ";#;#".
            ValueString = String.Concat(";#", String.Join(";#", SplitValue), ";#")
        Else
            ValueString = ValueString.Trim()
            found = Choices.Any(Function(choice) String.Compare(choice, ValueString, StringComparison.OrdinalIgnoreCase) = 0)
            ' A trimmed empty value fails here unless FillIn is set or one of the choices is
            ' empty.
            If Not FillIn And Not found Then
                Throw New Exception(String.Format(My.Resources.ValueDoesNotExist, DisplayName, ValueString))
            End If
        End If
    End Sub

End Class
