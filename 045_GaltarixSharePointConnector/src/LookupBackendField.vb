Imports System.Runtime.Serialization
Imports Galtarix.SharePoint.ConnectorInterface

''' <summary>
''' A lookup column: its values are items of another list, matched by MatchField and stored as the
''' item's SelectedField (the ID) with the matched text.
''' </summary>
<DataContract()>
Public Class LookupBackendField
    Inherits BackendField

    <DataMember()>
    Public Property SiteUrl As Uri

    <DataMember()>
    Public Property MatchListId As String

    <DataMember()>
    Public Property MatchField As BackendField

    <DataMember()>
    Public Property SelectedField As BackendField

    ''' <summary>
    ''' Each value must match exactly one item of the lookup list; the value becomes "id;#text", several
    ''' values joined by ";#".
    ''' </summary>
    Friend Overrides Sub ProcessValues(ByVal connector As Connector, ByVal lcid As Integer)
        Dim values() As String = If(Type = IBackendField.TypeEnum.LookupMulti, SplitValue, New String() {ValueString.Trim()})
        Dim fields As New List(Of IBackendField) From {SelectedField}
        If SelectedField.Name <> MatchField.Name Then fields.Add(MatchField)
        Dim results As DataSet = connector.GetListItems(SiteUrl, MatchListId, MatchField, values, fields, values.Length + 1, "", True)
        Dim parts As New List(Of String)
        For Each value As String In values
            Dim rows As DataRowCollection = results.Tables(value).Rows
            If rows.Count = 0 Then
                Throw New Exception(String.Format(My.Resources.ValueDoesNotExist, DisplayName, value))
            ElseIf rows.Count > 1 Then
                Throw New Exception(String.Format(My.Resources.AmbigiousValue, DisplayName, value))
            End If
            parts.Add(rows(0)(SelectedField.Name).ToString() & ";#" & rows(0)(MatchField.Name).ToString())
        Next
        ValueString = String.Join(";#", parts)
    End Sub
End Class
