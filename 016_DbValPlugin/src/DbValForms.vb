''' <summary>
''' Runtime error box: the validation's name and the error, with Retry (run the event again) and
''' Cancel.
''' </summary>
Friend Class DbvError
    Inherits Form

    ''' <summary>
    ''' Builds the whole dialog in code. The caller learns the choice from ShowDialog's result:
    ''' Retry or Cancel, both set through the buttons' DialogResult.
    ''' </summary>
    Public Sub New(ByVal strName As String, ByVal strMessage As String, ByVal bRetry As Boolean)
        Text = My.Resources.strDatabaseValidation & " - " & strName
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(420, 150)
        Dim lbl As New Label With {.Text = strMessage, .Location = New Point(12, 12), .Size = New Size(396, 90), .Name = "lblMessage"}
        ' When bRetry is False the Retry button is disabled, so Cancel is the only way out.
        Dim cmdRetry As New Button With {.Text = "&Retry", .DialogResult = DialogResult.Retry, .Location = New Point(252, 112), .Enabled = bRetry, .Name = "cmdRetry"}
        Dim cmdCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(333, 112), .Name = "cmdCancel"}
        Controls.AddRange(New Control() {lbl, cmdRetry, cmdCancel})
        ' Esc closes the dialog with Cancel, the same as clicking the Cancel button.
        CancelButton = cmdCancel
    End Sub
End Class

''' <summary>
''' Lists the rows that matched and lets the operator choose one.
''' </summary>
Friend Class DbvMulti
    Inherits Form

    ''' <summary>
    ''' A read-only grid with single, full-row selection makes CurrentRow the operator's choice.
    ''' With AllowUserToAddRows off, there is no trailing blank new row whose index would lie past
    ''' the end of the table's rows.
    ''' </summary>
    Private ReadOnly m_oGrid As New DataGridView With {.Name = "grdRows", .ReadOnly = True, .AllowUserToAddRows = False, .MultiSelect = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .Location = New Point(12, 12), .Size = New Size(496, 220), .RowHeadersVisible = False}
    ''' <summary>
    ''' Kept so that SelectedRow can turn the grid's current row index back into a DataRow, by
    ''' position in Rows.
    ''' </summary>
    Private m_oTable As DataTable

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(520, 280)
        Dim cmdOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(352, 244), .Name = "cmdOK"}
        Dim cmdCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(433, 244), .Name = "cmdCancel"}
        Controls.AddRange(New Control() {m_oGrid, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        ' A double-click on a cell sets DialogResult to OK, which closes the modal form just as
        ' the OK button does.
        AddHandler m_oGrid.CellDoubleClick, Sub() DialogResult = DialogResult.OK
    End Sub

    ''' <summary>Shows the rows' named columns (display names; a SharePoint column by its internal name in the row).</summary>
    Public Function ShowForm(ByVal strName As String, ByVal oTable As DataTable, ByVal astrColumns() As String) As DialogResult
        Text = My.Resources.strDatabaseValidation & " - " & strName
        m_oTable = oTable
        m_oGrid.AutoGenerateColumns = True
        m_oGrid.DataSource = oTable
        AddHandler Shown, Sub()
                              For Each oColumn As DataGridViewColumn In m_oGrid.Columns
                                  ' An empty astrColumns shows every column. Otherwise only the
                                  ' listed names stay visible. For example, {"Id","City"} on a
                                  ' table with Id, City and Zip hides Zip.
                                  oColumn.Visible = astrColumns.Contains(oColumn.Name) OrElse astrColumns.Length = 0
                              Next
                          End Sub
        ' Blocks until the dialog closes. OK comes from OK, Enter or a double-click; Cancel comes
        ' from Cancel or Esc.
        Return ShowDialog()
    End Function

    Public ReadOnly Property SelectedRow As DataRow
        Get
            ' With no current row the first row is returned. On an empty table, Rows(0) throws.
            If m_oGrid.CurrentRow Is Nothing Then Return m_oTable.Rows(0)
            ' The grid row's index is used directly as the position in m_oTable.Rows.
            Return m_oTable.Rows(m_oGrid.CurrentRow.Index)
        End Get
    End Property
End Class

''' <summary>
''' The ODBC data source picker: the DSNs that unixODBC knows (odbc.ini files), with user name and
''' password; ConnectionString as "DSN=...;UID=...;PWD=...".
''' </summary>
Friend Class ODBC
    Inherits Form

    Friend ReadOnly lstDataSources As New ListBox With {.Name = "lstDataSources", .Location = New Point(12, 12), .Size = New Size(300, 150)}
    Friend ReadOnly txtUid As New TextBox With {.Name = "txtUid", .Location = New Point(90, 170), .Size = New Size(222, 20)}
    Friend ReadOnly txtPwd As New TextBox With {.Name = "txtPwd", .Location = New Point(90, 196), .Size = New Size(222, 20), .UseSystemPasswordChar = True}

    Public Sub New()
        Text = My.Resources.strDataSourceName
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(324, 260)
        Dim cmdOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(156, 226), .Name = "cmdOK"}
        Dim cmdCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(237, 226), .Name = "cmdCancel"}
        Controls.AddRange(New Control() {lstDataSources, New Label With {.Text = "User name:", .Location = New Point(12, 173), .AutoSize = True}, txtUid,
                          New Label With {.Text = "Password:", .Location = New Point(12, 199), .AutoSize = True}, txtPwd, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        ' The list is filled once, at construction, from the odbc.ini files found at that moment.
        lstDataSources.Items.AddRange(DataSourceNames().ToArray())
        ' The first DSN is preselected, so when any DSN exists, lstDataSources.Text and
        ' ConnectionString name one.
        If lstDataSources.Items.Count > 0 Then lstDataSources.SelectedIndex = 0
    End Sub

    ''' <summary>The [sections] of $ODBCINI, ~/.odbc.ini and $ODBCSYSINI/odbc.ini (or /etc/odbc.ini).</summary>
    Private Shared Function DataSourceNames() As List(Of String)
        ' Names keep the order of the files below. A DSN found in more than one file is listed
        ' once.
        Dim oNames As New List(Of String)
        ' ODBCINI may be unset (Nothing). The system file is odbc.ini under ODBCSYSINI, or under
        ' /etc when that variable is unset.
        Dim astrFiles() As String = {Environment.GetEnvironmentVariable("ODBCINI"),
            IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".odbc.ini"),
            IO.Path.Combine(If(Environment.GetEnvironmentVariable("ODBCSYSINI"), "/etc"), "odbc.ini")}
        For Each strFile As String In astrFiles
            ' An unset variable or a missing file is skipped, not an error.
            If String.IsNullOrEmpty(strFile) OrElse Not IO.File.Exists(strFile) Then Continue For
            For Each strLine As String In IO.File.ReadAllLines(strFile)
                strLine = strLine.Trim()
                ' A section header is a trimmed line in brackets. [ODBC] holds driver-manager
                ' settings rather than a DSN. Trim removes every leading and trailing bracket,
                ' e.g. "[Sales]" gives "Sales".
                If strLine.StartsWith("[") AndAlso strLine.EndsWith("]") AndAlso strLine <> "[ODBC]" AndAlso Not oNames.Contains(strLine.Trim("[]".ToCharArray)) Then
                    oNames.Add(strLine.Trim("[]".ToCharArray))
                End If
            Next
        Next
        Return oNames
    End Function

    Public ReadOnly Property ConnectionString As String
        Get
            ' The selected name and both boxes are joined as they are. For example, DSN Sales with
            ' empty user and password gives "DSN=Sales;UID=;PWD=".
            Return String.Format("DSN={0};UID={1};PWD={2}", lstDataSources.Text, txtUid.Text, txtPwd.Text)
        End Get
    End Property
End Class

''' <summary>
''' Reads the server's ACConfig.xml (the ACI server is present when it lists the service).
''' </summary>
Friend Class clsConfig
    Public ReadOnly Property ConfigXml As String
        Get
            ' Each read makes and initializes a new ACConfig and returns what Read gives. Nothing
            ' is cached, so every get reads again.
            Dim oConfig As Galtarix.ACConfiguration.IACConfig = New Galtarix.ACConfiguration.ACConfig
            oConfig.Initialize(String.Empty, String.Empty)
            Return oConfig.Read
        End Get
    End Property
End Class

''' <summary>
''' The grid of the lookup table's columns, each with the index field it fills (column 1).
''' </summary>
Public Class DatabaseColumnDataGridView
    Inherits DataGridView

    ''' <summary>
    ''' The source of the index field names. It must be set before the combo column joins the grid,
    ''' because the column fills its items only when its DataGridView changes.
    ''' </summary>
    Friend Property SetupData As Galtarix.ValPMgr.ValPluginSetupData

    ''' <summary>Commits the edited cell so its value reaches the bound column.</summary>
    Public Sub PerformValidation()
        ' Pushes a cell that is still being edited into the bound data. Call it before reading or
        ' saving the bound columns, or the last edit is lost.
        If IsCurrentCellDirty Then CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub
End Class

''' <summary>
''' The index-field column: a combo box of the document class's index fields, bound to
''' DbValColumn.IndexField.
''' </summary>
Public Class DataGridViewDatabaseColumnColumn
    Inherits DataGridViewComboBoxColumn

    Public Sub New()
        HeaderText = "Index Field"
        ' Binds each cell to the IndexField property of the row's bound object.
        DataPropertyName = "IndexField"
        Name = "IndexField"
    End Sub

    ''' <summary>
    ''' Runs when the column is added to, or removed from, a grid.
    ''' </summary>
    Protected Overrides Sub OnDataGridViewChanged()
        MyBase.OnDataGridViewChanged()
        Dim oGrid = TryCast(DataGridView, DatabaseColumnDataGridView)
        ' Outside a DatabaseColumnDataGridView, or before SetupData is set, the items are left as
        ' they are.
        If oGrid Is Nothing OrElse oGrid.SetupData Is Nothing Then Return
        Items.Clear()
        ' The empty first item is a valid value for a column's default empty IndexField; a combo
        ' cell whose value is missing from Items raises DataError. Choosing it leaves the column
        ' unmapped (IsMapped False).
        Items.Add(String.Empty)
        For Each oDefinition As Galtarix.ValPMgr.IIndexFieldDefinition In oGrid.SetupData.IndexFieldDefinitions
            Items.Add(oDefinition.Name)
        Next
    End Sub
End Class
