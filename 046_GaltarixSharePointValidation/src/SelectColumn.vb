' Dialog for picking a SharePoint column whose values drive validation. The user first logs in
' with an absolute URL, which gives the tree view a connector and enables it. Clicking OK copies
' the selected field node's backend field and the tree's selection into the one SpExternalField
' that the Field property exposes. Any other selection keeps the dialog open.
Imports System.Windows.Forms
Imports Galtarix.SharePoint.ConnectorInterface.Validation
Imports Galtarix.SharePoint.Connector.UI
Imports Galtarix.SharePoint.Connector
Imports System.Drawing
Imports Galtarix.SharePoint.ConnectorInterface

Public Class SelectColumn

    Private _connector As Galtarix.SharePoint.Connector.Connector
    Private _extField As New SpExternalField

    Private Sub SelectColumn_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Hidden and read-only fields are left out of the tree.
        spTreeView.IncludeHidden = False
        spTreeView.IncludeReadOnly = False
        ' Sites (the tree's root is one), libraries and folders are browsed, and only the listed
        ' field types can be picked as columns.
        spTreeView.ContainerTypes = IBackendContainer.TypeEnum.Site Or IBackendContainer.TypeEnum.Library Or IBackendContainer.TypeEnum.Folder

        spTreeView.FieldTypes.Add(IBackendField.TypeEnum.MetadataTerm)
        spTreeView.FieldTypes.Add(IBackendField.TypeEnum.MetadataTermMulti)
        spTreeView.FieldTypes.Add(IBackendField.TypeEnum.ChoiceMulti)
        spTreeView.FieldTypes.Add(IBackendField.TypeEnum.StringEnum)
        spTreeView.FieldTypes.Add(IBackendField.TypeEnum.BooleanYesNo)
        spTreeView.FieldTypes.Add(IBackendField.TypeEnum.BooleanCheck)
    End Sub

    Public ReadOnly Property Field() As ConnectorInterface.Validation.IExternalField
        Get
            ' The same instance is returned every time, and it stays empty until OK succeeds.
            Return _extField
        End Get
    End Property

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim selectedField As FieldTreeNode = TryCast(spTreeView.SelectedNode, FieldTreeNode)

        If selectedField Is Nothing Then
            MessageBox.Show(My.Resources.WrongSelection, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.[Error])
            ' Setting DialogResult back to None keeps the form open, so the user can choose again.
            DialogResult = Windows.Forms.DialogResult.None
            Return
        Else
            _extField.BackendField = selectedField.Field
            _extField.Location = spTreeView.Selected
        End If

        Me.Close()
    End Sub


    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        ' A new connector is created on every click, before the URL is even checked.
        _connector = New Galtarix.SharePoint.Connector.Connector

        If Not Uri.IsWellFormedUriString(txtUrl.Text, UriKind.Absolute) Then
            MessageBox.Show(My.Resources.InvalidUrl, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.[Error])
            Return
        End If

        Try
            SpUtils.InteractiveLogin(_connector, New Uri(txtUrl.Text))
        Catch ex As Exception
            Return
        End Try

        spTreeView.Connector = _connector
        ' The tree only becomes usable, with its normal window background, after a successful
        ' login.
        _spTreeView.Enabled = True
        _spTreeView.BackColor = SystemColors.Window
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        SpUtils.ShowHelp(135320)
    End Sub

End Class
