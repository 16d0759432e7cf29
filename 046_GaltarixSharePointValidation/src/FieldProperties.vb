''' <summary>
''' Lets the user edit the dropdown limit and suggestion count of the SpExternalField passed to the
''' constructor, and refresh its backend column from the server. On load, the field's values fill
''' the spinners, and the dropdown spinner's maximum is widened so a larger stored limit still fits;
''' a field without dropdown support gets 0 and a disabled spinner. OK writes both spinners back, so
''' such a field then gets a DropdownLimit of 0. Update logs in, reads the site columns when no
''' library id is set and otherwise the library's fields, then swaps in the column whose Id matches
''' the current one. A failed or cancelled login returns silently, while a missing column or any
''' other exception shows an error instead of the success message.
''' </summary>
Public Class FieldProperties

    Private _spExtField As SpExternalField

    Public Sub New(spExtField As SpExternalField)
        _spExtField = spExtField

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Private Sub FieldProperties_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If _spExtField.SupportsDropdown Then
            maxDropdown.Maximum = Math.Max(maxDropdown.Maximum, _spExtField.DropdownLimit)
            maxDropdown.Value = _spExtField.DropdownLimit
        Else
            maxDropdown.Value = 0
            maxDropdown.Enabled = False
            lblMaxDropdown.Enabled = False
        End If

        maxSuggestions.Value = _spExtField.MaxSuggestions
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        _spExtField.DropdownLimit = maxDropdown.Value
        _spExtField.MaxSuggestions = maxSuggestions.Value
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Try
            Dim spConnector As New Connector.Connector
            Try
                SpUtils.InteractiveLogin(spConnector, _spExtField.Location.TargetUrl)
            Catch ex As Exception
                ' Nothing to do here. Maybe the user clicked Cancel.
                Return
            End Try

            Dim fields As List(Of ConnectorInterface.IBackendField)
            If String.IsNullOrEmpty(_spExtField.Location.LibraryId) Then
                fields = spConnector.GetSiteColumnCollection(_spExtField.Location.TargetUrl)
            Else
                fields = spConnector.GetLibrary(_spExtField.Location.LibraryIdUrl).Fields
            End If

            Dim column As ConnectorInterface.IBackendField = fields.FirstOrDefault(
                Function(f)
                    Return f.Id = _spExtField.BackendField.Id
                End Function)

            If column IsNot Nothing Then
                _spExtField.BackendField = column
            Else
                MessageBox.Show(My.Resources.ColumnNotFound, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
        Catch ex As Exception
            MessageBox.Show(My.Resources.RefreshError & ex.Message, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        MessageBox.Show(My.Resources.ChangesSuccessful, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        SpUtils.ShowHelp(135321)
    End Sub

End Class
