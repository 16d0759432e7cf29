' Lets the user review and correct the values of one external field, starting from earlier
' validation results that are turned into items of a multi-value text box. While the user types,
' the box asks this form for suggestions, which come from the validator. Pressing OK revalidates
' the items still marked Typed, then applies the single-value rule, the required rule and the
' all-valid rule in that order before closing with OK. An optional browse control, built once on
' first use, adds picked values straight as valid items. Window size and location are kept in
' user-scoped settings, saved on closing and restored on load.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Galtarix.SharePoint.Connector.UI

Public Class ValidationForm

    ''' <summary>
    ''' Besides its own suggestion call, the validator is cast to IValidate on OK, to IBrowsable for
    ''' the browse panel and to IEnumerable for empty-prefix suggestions.
    ''' </summary>
    Private _validator As Interfaces.IAutoComplete
    Private _valResults As List(Of Interfaces.ValidationResult)
    Private _spExtField As SpExternalField
    ''' <summary>
    ''' True when the field allows one value but more than one item exists; while set, selecting an
    ''' item leaves the status text unchanged.
    ''' </summary>
    Private _multiValueErr As Boolean = False
    ''' <summary>
    ''' Makes sure the browse control is created and wired to OnValueSelected only once.
    ''' </summary>
    Private _browseInitialized = False
    ''' <summary>
    ''' Lowest form height used when the browse panel is expanded.
    ''' </summary>
    Private Shared _expandedHeight = 300
    ''' <summary>
    ''' Only the Height is read, as the form height whenever the browse panel is hidden.
    ''' </summary>
    Private Shared _collapsedSize = New Size(400, 135)


    Public Sub New(ByVal valResults As List(Of Interfaces.ValidationResult), ByVal validator As Interfaces.IAutoComplete, ByVal fieldName As String, ByVal extField As SpExternalField)
        InitializeComponent()
        _validator = validator
        _valResults = valResults
        _spExtField = extField
        lblFieldName.Text = fieldName & ":"
    End Sub

    ''' <summary>
    ''' Each item's AssociatedObject is cast to ValidationMatch; valid items built here carry a
    ''' match, while NotFound and ambiguous items carry their ValidationResult.
    ''' </summary>
    Public ReadOnly Property Values() As List(Of Interfaces.ValidationMatch)
        Get
            Return (From item As MultiValueTextBox.Item In txtSuggestions.Items Select item.AssociatedObject).Cast(Of Interfaces.ValidationMatch)().ToList
        End Get
    End Property

    Friend NotInheritable Class FormSettings
        Inherits System.Configuration.ApplicationSettingsBase

        <System.Configuration.UserScopedSetting()> _
        <System.Configuration.DefaultSettingValue("392, 135")> _
        Public Property FormSize() As Size
            Get
                ' The settings indexer gives Nothing for a missing value, and returning Nothing
                ' from a Size function yields an empty Size.
                Dim tmp As Object = Me("FormSize")
                If tmp Is Nothing Then
                    Return Nothing
                Else
                    Return CType(tmp, Size)
                End If
            End Get
            Set(ByVal value As Size)
                Me("FormSize") = value
            End Set
        End Property

        ''' <summary>
        ''' There is no default here, so the stored value stays Nothing until the first save, which
        ''' Load checks directly through the indexer.
        ''' </summary>
        <System.Configuration.UserScopedSetting()> _
        Public Property FormLocation() As Point
            Get
                Dim tmp As Object = Me("FormLocation")
                If tmp Is Nothing Then
                    Return Nothing
                Else
                    Return CType(tmp, Point)
                End If
            End Get
            Set(ByVal value As Point)
                Me("FormLocation") = value
            End Set
        End Property
    End Class

    Private Sub ValidationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With txtSuggestions
            .Seperators = New Char() {";"c}
        End With

        ' Browsing needs a validator that can create a browse control.
        btnBrowse.Enabled = TypeOf _validator Is Interfaces.IBrowsable

        txtSuggestions.Items.Clear()
        For Each vRes As Interfaces.ValidationResult In _valResults
            Dim item As New MultiValueTextBox.Item
            UpdateItemFromResult(vRes, item)
            txtSuggestions.Items.Add(item)
        Next
        txtSuggestions.UpdateText()

        ' The errors are checked in a fixed order: too many values first, then a missing required
        ' value, and only otherwise the first invalid item is selected.
        _multiValueErr = ((Not _spExtField.MultiValue) AndAlso (txtSuggestions.Items.Count > 1))
        Dim reqErr = (_spExtField.BackendField.IsRequired AndAlso String.IsNullOrEmpty(txtSuggestions.Text))

        If (_multiValueErr) Then
            statusLabel.Text = My.Resources.OnlySingleValueAllowed
        ElseIf (reqErr) Then
            statusLabel.Text = My.Resources.ValueRequired
        Else
            SelectFirstError()
        End If

        Dim settings As New FormSettings()
        ' The height is replaced by the collapsed height at the end of Load, so in effect only the
        ' saved width applies at start.
        Me.Size = settings.FormSize
        If settings("FormLocation") Is Nothing Then
            Me.StartPosition = FormStartPosition.CenterParent
        Else
            Me.Location = settings.FormLocation
        End If

        ' init with not expanded panel
        browsePanel.Hide()
        ' The panel starts hidden, so the form starts at the fixed collapsed height.
        Height = _collapsedSize.Height
    End Sub

    ''' <summary>
    ''' The item is filled in place. A Valid result uses its first match. An ambiguous match is
    ''' shown with NotFound status but a different message. Any other status leaves the item
    ''' untouched.
    ''' </summary>
    Private Sub UpdateItemFromResult(ByVal res As Interfaces.ValidationResult, ByVal item As MultiValueTextBox.Item)
        Select Case res.Status

            Case Interfaces.ValidationStatus.Valid
                item.Value = res.Matches(0).Value
                item.AssociatedObject = res.Matches(0)
                item.AutoCompleteValue = res.Matches(0).Description
                item.Status = MultiValueTextBox.ItemStatus.Valid


            Case Interfaces.ValidationStatus.NotFound
                item.Value = res.Value.ToString()
                item.Status = MultiValueTextBox.ItemStatus.NotFound
                item.AssociatedObject = res
                item.Message = My.Resources.ValueNotFound

            Case Interfaces.ValidationStatus.AmbigiousMatch
                item.Value = res.Value.ToString()
                item.Status = MultiValueTextBox.ItemStatus.NotFound
                item.AssociatedObject = res
                item.Message = My.Resources.AmbigiousMatch

        End Select
    End Sub

    Private Sub GetSuggestions(ByVal e As MultiValueTextBox.SuggestionEventArgs) Handles txtSuggestions.Suggestions
        Dim result As List(Of Interfaces.ValidationMatch)
        Try
            If String.IsNullOrEmpty(e.Prefix) Then
                Dim enumerable = TryCast(_validator, Interfaces.IEnumerable)
                If (enumerable Is Nothing) Then
                    ' With an empty prefix, suggestions are offered only by validators that can
                    ' list all values.
                    Return
                End If
                ' One more value than the limit is requested so that overflow can be detected. For
                ' example, with MaxSuggestions 10, eleven values are asked for, and eleven
                ' returned means too many.
                result = enumerable.GetValues(_spExtField.MaxSuggestions + 1, CultureInfo.CurrentUICulture.LCID)
            Else
                result = _validator.GetSuggestions(e.Prefix, _spExtField.MaxSuggestions + 1, CultureInfo.CurrentUICulture.LCID)
            End If
        Catch ex As Exception
            statusLabel.Text = My.Resources.ErrorGettingSuggestions & ex.Message
            ' After a failed lookup, browsing is turned off too, since it uses the same validator.
            btnBrowse.Enabled = False
            Return
        End Try
        If (result.Count > _spExtField.MaxSuggestions) Then
            e.TooManyResults = True
            Return
        End If
        e.Suggestions = (From vm As Interfaces.ValidationMatch In result Select New MultiValueTextBox.Item With {.Value = vm.Value, .AutoCompleteValue = vm.Description, .AssociatedObject = vm}).ToList()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Only items still marked Typed go to the validator; items already resolved keep their
        ' state.
        Dim itemsToValidate = (From item As MultiValueTextBox.Item In txtSuggestions.Items Where item.Status = MultiValueTextBox.ItemStatus.Typed).ToArray()
        If itemsToValidate.Length > 0 Then
            Dim val As Interfaces.IValidate = CType(_validator, Interfaces.IValidate)
            Try
                _valResults = val.Validate(itemsToValidate, CultureInfo.CurrentUICulture.LCID)
            Catch ex As Exception
                statusLabel.Text = ex.Message
                txtSuggestions.Focus()
                Return
            End Try
            For Each vRes In _valResults
                ' Each result's Value must be the very item object that was passed in, because the
                ' item is cast back from it and updated in place.
                Dim item = CType(vRes.Value, MultiValueTextBox.Item)
                UpdateItemFromResult(vRes, item)
            Next
            txtSuggestions.UpdateText()
        End If

        _multiValueErr = ((Not _spExtField.MultiValue) AndAlso (txtSuggestions.Items.Count > 1))

        If (_multiValueErr) Then
            statusLabel.Text = My.Resources.OnlySingleValueAllowed
            txtSuggestions.Focus()
            Return
        End If

        Dim reqErr = (_spExtField.BackendField.IsRequired AndAlso String.IsNullOrEmpty(txtSuggestions.Text))

        If reqErr Then
            statusLabel.Text = My.Resources.ValueRequired
            txtSuggestions.Focus()
            Return
        End If

        ' Any item that is not Valid, such as NotFound or ambiguous, blocks closing.
        Dim hasError As Boolean = (From item In txtSuggestions.Items Where Not (item.Status = MultiValueTextBox.ItemStatus.Valid)).Any()
        If hasError Then
            SelectFirstError()
            Return
        End If

        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub SelectFirstError()
        ' Picks the first item in display order that is not valid and shows its message.
        Dim item = (From it In txtSuggestions.Items Where Not it.Status = MultiValueTextBox.ItemStatus.Valid).FirstOrDefault()
        If item IsNot Nothing Then
            txtSuggestions.SelectedItem = item
            statusLabel.Text = txtSuggestions.SelectedItem.Message
            txtSuggestions.Focus()
        End If
    End Sub

    Private Sub txtSuggestions_ItemSelectionChanged(ByVal args As EventArgs) Handles txtSuggestions.ItemSelectionChanged
        If (Not _multiValueErr) Then
            ' While the too-many-values error is showing, its message is kept instead of being
            ' replaced by the item's message.
            statusLabel.Text = txtSuggestions.SelectedItem.Message
        End If
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        If Not _browseInitialized Then
            Dim validator As Interfaces.IBrowsable = CType(_validator, Interfaces.IBrowsable)
            Dim bc As Interfaces.BrowseControl = validator.CreateBrowseControl()
            AddHandler bc.ValueSelected, AddressOf OnValueSelected
            bc.Dock = DockStyle.Fill
            bc.Show()
            browsePanel.Controls.Add(bc)
            _browseInitialized = True
        End If
        ' Toggles the panel. For example, a saved height of 135 expands to 300, a saved height of
        ' 450 stays 450, and collapsing returns to 135.
        If browsePanel.Visible Then
            browsePanel.Hide()
            Height = _collapsedSize.Height
            btnBrowse.ImageKey = "downArrow"
        Else
            browsePanel.Show()
            With New ValidationForm.FormSettings()
                Me.Height = Math.Max(.FormSize.Height, _expandedHeight)
            End With
            btnBrowse.ImageKey = "upArrow"
        End If
    End Sub

    Private Sub OnValueSelected(ByVal validationMatch As Interfaces.ValidationMatch)
        Dim item As New MultiValueTextBox.Item
        item.Value = validationMatch.Value
        item.AssociatedObject = validationMatch
        item.Status = MultiValueTextBox.ItemStatus.Valid
        ' For a single-value field, a browsed value replaces the current items, which also clears
        ' any too-many-values error.
        If Not _spExtField.MultiValue Then
            txtSuggestions.Items.Clear()
            _multiValueErr = False
        End If
        txtSuggestions.Items.Add(item)
        txtSuggestions.UpdateText()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        MessageBox.Show(My.Resources.SeeReleaseNotes, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub ValidationForm_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        ' The text box is told only when another window has taken the foreground.
        If GetForegroundWindow() <> Handle Then
            txtSuggestions.ContainerDeactivating()
        End If
    End Sub

    <DllImport("user32.dll", SetLastError:=True)> _
    Private Shared Function GetForegroundWindow() As IntPtr
    End Function

    ''' <summary>
    ''' Mouse press in the non-client area, meaning the title bar, borders or caption buttons, which
    ''' raise no MouseDown on the form.
    ''' </summary>
    Const WM_NCLBUTTONDOWN As Long = &HA1

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case CInt(WM_NCLBUTTONDOWN)
                ' Click on window title, drag, resize, minimize, close
                txtSuggestions.ContainerDeactivating()


        End Select
        ' The message is always passed on, so dragging, resizing and closing still work after the
        ' text box is notified.
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' A click on the form's own surface outside child controls also counts as leaving the text
    ''' box.
    ''' </summary>
    Private Sub ValidationForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        txtSuggestions.ContainerDeactivating()
    End Sub

    Private Sub ValidationForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim settings As New ValidationForm.FormSettings()
        ' Size and location are saved whatever the dialog result, and the saved height, expanded
        ' or not, is reused when the browse panel next opens.
        settings.FormSize = Me.Size
        settings.FormLocation = Me.Location
        settings.Save()
    End Sub

End Class
