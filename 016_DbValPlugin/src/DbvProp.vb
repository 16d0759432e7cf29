' Provides the setup dialog for a database validation plugin. FormShow takes the caller's setup
' data, and LoadData fills five tabs from a DbValidation loaded from it; the user then edits the
' connection, lookup table, match column, trigger and cache settings. Most edits set
' cmdApply.Enabled, which also serves as the pending-change flag. SaveData copies every tab back
' into m_oValidation only while that flag is set, and StoreSetupData then serializes it into the
' setup object and calls Apply. Changing the connection, database type or table can dispose
' m_oValidation and rebuild it after asking the user, while Validating handlers record errors in
' an ErrorProvider that ShowValidationResults reports one at a time.
Imports Galtarix.RENLETEC.Tools
Imports System.IO
Imports Galtarix.RENLETEC.Error
Imports Galtarix.RENLETEC.Forms

''' <summary>
''' Callers reach this form through FormShow, which must run before anything else, because LoadData
''' and every Save method read m_oSetupData.
''' </summary>
Friend Class DbvProp
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Galtarix.RENLETEC.Configuration.AscentInfo.SetThreadUILanguage(Threading.Thread.CurrentThread)
        InitializeComponent()

        Galtarix.RENLETEC.Forms.DorvolinFormResourceManager.ReplaceProductTokens(Me)
        ' The SharePoint entry is appended after designer setup. GetDatabaseType maps combo index
        ' 2 to SharePoint and SetDatabaseType uses the enum value minus one, so this entry's
        ' position must stay aligned with both.
        Me.cboDatabaseTypes.Items.Add(My.Resources.DataBaseTypeSharePoint)
    End Sub

    ''' <summary>
    ''' The caller's setup object, stored by FormShow. StoreSetupData writes the name, the
    ''' serialized settings and the event value back into it.
    ''' </summary>
    Private m_oSetupData As Galtarix.ValPMgr.ValPluginSetupData
    ''' <summary>
    ''' Holds the working settings and the live connection. OpenDatabase, OkToChangeDb and
    ''' SetDatabaseValidationError dispose it and put a new instance in its place, so a reference to
    ''' it, or to its LookupTable or Config, must not be held across those calls.
    ''' </summary>
    Private m_oValidation As New DbValidation
    ''' <summary>
    ''' Collects, during LoadData only, whether loading itself changed the settings.
    ''' CheckIndexFields sets it when it blanks an index field, and LoadData then copies it to
    ''' cmdApply.Enabled.
    ''' </summary>
    Private m_bEnableApply As Boolean
    ''' <summary>
    ''' Result of ACIServerPresent, taken once in FormShow. SetKCNServerControlEnabledStates needs
    ''' it to decide whether the ACI server frame can be used.
    ''' </summary>
    Private m_bACIServerActive As Boolean
    ''' <summary>
    ''' Holds the per-control error text written by the Validating handlers. ShowValidationResults
    ''' reads it back to find and report the first invalid control.
    ''' </summary>
    Private errorProvider As New ErrorProvider(components)
    ''' <summary>
    ''' The grid row that was current when the grid last lost focus, reselected on Enter.
    ''' cboTables_SelectedIndexChanged disposes and clears it when the lookup table is replaced,
    ''' because the row belongs to the old binding.
    ''' </summary>
    Private databaseColumnSelectedRow As DataGridViewRow
    ''' <summary>
    ''' Table name returned by the connection Browse dialog. OnUpdateTables preselects it when no
    ''' lookup table name is available, and accepting a table change clears it.
    ''' </summary>
    Private m_strBrowseSelectedTable As String
    ''' <summary>
    ''' Provider name searched for inside exception messages; when it appears, the dialog shows
    ''' strAccess2010Missing instead of the raw message.
    ''' </summary>
    Public Const strACE2010Driver As String = "Microsoft.ACE.OLEDB.12.0"

    Public Sub FormShow(ByRef oSetupData As Galtarix.ValPMgr.ValPluginSetupData)
        m_oSetupData = oSetupData
        Me.databaseColumnDataGridView.SetupData = m_oSetupData
        ' Must be set before LoadData, because LoadKCNServerTab ends in
        ' SetKCNServerControlEnabledStates, which reads this flag.
        m_bACIServerActive = ACIServerPresent()

        Dim hWndP As IWin32Window
        ' The active window becomes the owner passed to ShowDialog, so the modal form is tied to
        ' whichever host window was active.
        hWndP = UnsafeNativeMethods.GetActiveWindow

        LoadData()

        ' Blocks until the form closes. The DialogResult set by cmdOK_Click or cmdCancel_Click
        ' decides when that happens.
        Me.ShowDialog(hWndP)
    End Sub

    ''' <summary>
    ''' Loads the saved settings into m_oValidation in setup mode, then fills each tab from it. A
    ''' missing column or table, a database error or an InvalidOperationException empties
    ''' CustomStorageString and shows a warning. The tabs are still filled afterwards, from whatever
    ''' the failed Load left in m_oValidation; any other exception type propagates to the caller of
    ''' FormShow.
    ''' </summary>
    Private Sub LoadData()
        m_oValidation.Mode = modEnums.ObroViaValMode.ObroViaValModeSetup
        Try
            m_oValidation.Load(m_oSetupData, False, False)
        Catch e As ColumnNotFoundException
            ' Clears the stored settings string on the caller's object. The dialog then goes on
            ' with the state the failed Load produced.
            m_oSetupData.CustomStorageString = String.Empty
            MessageBox.Show(My.Resources.strMissingColumn, My.Resources.strDatabaseValidation, _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch e As TableNotInDatabaseException
            m_oSetupData.CustomStorageString = String.Empty
            ' A missing table reports the same missing-column message as the case above.
            MessageBox.Show(My.Resources.strMissingColumn, My.Resources.strDatabaseValidation, _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch e As System.Data.Common.DbException
            m_oSetupData.CustomStorageString = String.Empty
            MessageBox.Show(e.Message, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch e As InvalidOperationException
            Dim message As String = e.Message
            ' The missing-provider case is recognised by the provider name appearing in the
            ' message text. Any other InvalidOperationException shows its own message unchanged.
            If message.Contains(strACE2010Driver) Then
                message = DorvolinResourceManager.ReplaceProductTokens(My.Resources.strAccess2010Missing)
            End If
            m_oSetupData.CustomStorageString = String.Empty
            MessageBox.Show(message, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        Me.txtName.Text = m_oSetupData.Name
        ' Reset before the tab loaders run. CheckIndexFields, called from LoadTableSettingsTab,
        ' may set it to True so that corrected index fields can be saved.
        m_bEnableApply = False
        LoadDatabaseTab()
        LoadTableSettingsTab()
        LoadOptionsTab()
        LoadWorkstationTab()
        LoadKCNServerTab()
        ' Overrides whatever the Checked, Text and ValueChanged handlers set while the tabs were
        ' being filled. Apply therefore starts enabled only when loading itself altered the
        ' settings.
        Me.cmdApply.Enabled = m_bEnableApply
    End Sub

    ''' <summary>
    ''' OnUpdateDatabaseType runs first because it blanks the connection, password and workgroup
    ''' boxes and sets a default user name. The saved values in the With block are written
    ''' afterwards so they are not wiped.
    ''' </summary>
    Private Sub LoadDatabaseTab()
        Dim eDatabaseType As modEnums.ObroViaType
        eDatabaseType = m_oValidation.Config.DatabaseType
        OnUpdateDatabaseType(eDatabaseType)
        ' Selecting the index raises cboDatabaseTypes_SelectedIndexChanged, which does nothing
        ' here because the selection already matches Config.DatabaseType.
        SetDatabaseType(eDatabaseType)
        With (m_oValidation.Config)
            ' Each of these assignments raises a TextChanged handler and so OnDbChange. The form
            ' is not yet visible, so no prompt appears and only cmdApply is touched, which
            ' LoadData resets afterwards.
            Me.txtConnection.Text = .Name
            Me.txtWorkgroup.Text = .WorkgroupFilename
            Me.txtUserName.Text = .UserName
            Me.txtPassword.Text = .Password
        End With
    End Sub

    ''' <summary>
    ''' Maps the enum to a combo index by subtracting one. It round-trips with GetDatabaseType only
    ''' if Access, ODBC and SharePoint have the enum values 1, 2 and 3; for example, 3 selects index
    ''' 2, the SharePoint entry. A value of 0 gives -1, which leaves no type selected.
    ''' </summary>
    Private Sub SetDatabaseType(ByRef eDatabaseType As modEnums.ObroViaType)
        Me.cboDatabaseTypes.SelectedIndex = eDatabaseType - 1
    End Sub

    ''' <summary>
    ''' Builds the grid's two columns once; the Count check stops a second load from adding them
    ''' again. It then repairs the index fields, fills the index field combo from the setup's
    ''' definitions, and loads the tables, match columns and auto-fill flag.
    ''' </summary>
    Private Sub LoadTableSettingsTab()
        If (0 = Me.databaseColumnDataGridView.Columns.Count) Then
            Me.databaseColumnDataGridView.AutoGenerateColumns = False
            '//first column contains the database column name label
            Me.databaseColumnDataGridView.Columns.Add("Column", My.Resources.strDatabaseColumn)
            ' Each grid row shows the Name property of a bound column object. OnUpdateMatchColumns
            ' supplies those objects through a BindingSource.
            Me.databaseColumnDataGridView.Columns(0).DataPropertyName = "Name"
            Me.databaseColumnDataGridView.Columns(0).ReadOnly = True
            '//second column contains the corresponding index value combo box.
            Me.databaseColumnDataGridView.Columns.Add(New DataGridViewDatabaseColumnColumn)
        End If
        ' Some of our index field names may be invalid
        ' So check and correct if necessary before loading combo box
        CheckIndexFields()
        Dim strIndexField As String
        Dim strSelect As String
        strSelect = m_oValidation.InputIndexField
        For Each indexFieldDefinition As Galtarix.ValPMgr.IIndexFieldDefinition In m_oSetupData.IndexFieldDefinitions()
            strIndexField = indexFieldDefinition.Name
            Me.cboIndexFields.Items.Add(strIndexField)
        Next
        ' Text is set only when a field is saved. CheckIndexFields has already blanked any name
        ' missing from the definitions, so only a known name can reach the combo here.
        If strSelect <> "" Then
            Me.cboIndexFields.Text = strSelect
        End If

        ' The order matters. LoadTables fills cboTables with the lookup table preselected,
        ' OnUpdateTables may load the lookup table and refill the list, and OnUpdateMatchColumns
        ' then needs LookupTable to fill the column combo and the grid.
        LoadTables()
        OnUpdateTables()
        OnUpdateMatchColumns()
        Me.chkAutoFill.Checked = m_oValidation.AutoFill
        ' The grid is shown only while auto-fill is on; chkAutoFill_CheckStateChanged keeps it in
        ' step after loading.
        Me.databaseColumnDataGridView.Visible = Me.chkAutoFill.Checked
    End Sub

    ''' <summary>
    ''' With no table collection or no lookup table, both combos are emptied. Otherwise the table
    ''' list is loaded with the lookup table's name preselected. That preselection raises
    ''' cboTables_SelectedIndexChanged, which finds the same name and changes nothing.
    ''' </summary>
    Private Sub LoadTables()
        If m_oValidation.Tables Is Nothing Or m_oValidation.LookupTable Is Nothing Then
            Me.cboTables.Items.Clear()
            Me.cboColumns.Items.Clear()
        Else
            ' The parentheses pass a copy of Name to the ByRef parameter, so LoadComboBox cannot
            ' write back to the property.
            LoadComboBox(Me.cboTables, (m_oValidation.Tables.Values), m_oValidation.LookupTable.Name)
        End If
    End Sub

    ''' <summary>
    ''' Checks that the input index field and the index field of every mapped lookup column name an
    ''' entry in the setup's IndexFieldDefinitions. Any name the lookup rejects with
    ''' KeyNotFoundException is blanked. If anything was blanked, it warns once and sets
    ''' m_bEnableApply so the repaired settings can be saved.
    ''' </summary>
    Public Sub CheckIndexFields()
        ' Make sure that the index fields of this setup define a 
        ' legitimate index field i.e. the names must be in agreement with the ones specified
        ' by the Admin module
        Dim bFoundNonCompliantIndex As Boolean
        Dim strIndexField As String
        Dim dbvColumn As DbValColumn
        Dim indexDefinition As Galtarix.ValPMgr.IIndexFieldDefinition

        bFoundNonCompliantIndex = False
        If m_oValidation.InputIndexField <> "" Then
            Try
                strIndexField = m_oValidation.InputIndexField
                ' The indexer is called only for its KeyNotFoundException; the definition it
                ' returns is not kept.
                indexDefinition = m_oSetupData.IndexFieldDefinitions(strIndexField)
            Catch e As Generic.KeyNotFoundException
                bFoundNonCompliantIndex = True
                m_oValidation.InputIndexField = ""
            End Try
        End If
        If Not (m_oValidation.LookupTable Is Nothing) Then
            ' Only mapped columns are checked; the IndexField of an unmapped column is left as it
            ' is.
            For Each dbvColumn In m_oValidation.LookupTable.Columns.Values
                If dbvColumn.IsMapped Then
                    Try
                        strIndexField = dbvColumn.IndexField
                        indexDefinition = m_oSetupData.IndexFieldDefinitions(strIndexField)
                    Catch e As Generic.KeyNotFoundException
                        bFoundNonCompliantIndex = True
                        dbvColumn.IndexField = ""
                    End Try
                End If
            Next
        End If
        ' One warning covers any number of blanked fields.
        If bFoundNonCompliantIndex Then
            MessageBox.Show(My.Resources.strMissingSetupIndexField, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            m_bEnableApply = True
        End If
    End Sub

    ''' <summary>
    ''' Clears the combo and adds the Name of each element, treating every element as IDbVal; an
    ''' element that does not implement it throws InvalidCastException. A Nothing collection leaves
    ''' the combo empty. Setting Text to a name that is in the list selects that item and raises
    ''' SelectedIndexChanged.
    ''' </summary>
    Private Sub LoadComboBox(ByVal cboControl As System.Windows.Forms.ComboBox, ByVal oCollection As ICollection, ByRef strSelect As String)
        Dim iObject As IDbVal
        Dim strName As String
        cboControl.Items.Clear()
        If Not oCollection Is Nothing Then
            For Each iObject In oCollection
                strName = iObject.Name
                cboControl.Items.Add(strName)
            Next iObject
            ' An empty name leaves nothing selected, since Items.Clear has already reset the
            ' selection.
            If strSelect <> "" Then
                cboControl.Text = strSelect
            End If
        End If
    End Sub

    Private Sub LoadOptionsTab()
        ' The trigger options are set before the match-behaviour options. The trigger option that
        ' ends up checked fires its handler, which runs OnUpdateTrigger and may switch the Remain
        ' choices before the saved match values below are applied.
        Me.optDocumentPreprocess.Checked = (m_oValidation.Trigger = ObroViaValTrigger.ObroViaValDocumentPreProcess)
        Me.optFieldPreprocess.Checked = (m_oValidation.Trigger = ObroViaValTrigger.ObroViaValFieldPreProcess)
        Me.optFieldPostprocess.Checked = (m_oValidation.Trigger = ObroViaValTrigger.ObroViaValFieldPostProcess)
        Me.optDocumentPostprocess.Checked = (m_oValidation.Trigger = ObroViaValTrigger.ObroViaValDocumentPostProcess)
        Me.optScriptDriven.Checked = (m_oValidation.Trigger = ObroViaValTrigger.ObroViaValTriggerNone)
        Me.optNoMatchRemain.Checked = (m_oValidation.NoMatchBehavior = ObroViaValNoMatch.ObroViaValNoMatchRemainOnField)
        Me.optNoMatchContinue.Checked = (m_oValidation.NoMatchBehavior = ObroViaValNoMatch.ObroViaValNoMatchContinue)
        Me.optMultipleRemain.Checked = (m_oValidation.MultipleMatchBehavior = ObroViaValMultipleMatch.ObroViaValMultipleMatchRemainOnField)
        Me.optMultipleContinue.Checked = (m_oValidation.MultipleMatchBehavior = ObroViaValMultipleMatch.ObroViaValMultipleMatchContinue)
        Me.optMultipleChoose.Checked = (m_oValidation.MultipleMatchBehavior = ObroViaValMultipleMatch.ObroViaValMultipleMatchChoose)
        Me.chkNeverOverwrite.Checked = m_oValidation.NeverOverwrite
        Me.chkVerificationInValidation.Checked = m_oValidation.ApplyToVerification
        Me.chkFatalErrorToQC.Checked = m_oValidation.FatalErrorToQC
    End Sub

    ''' <summary>
    ''' Resets the connection, password and workgroup text and relabels the connection field for the
    ''' chosen type. Access preloads the user name "Admin" and enables the workgroup controls, ODBC
    ''' blanks the user name, and SharePoint also disables the user name and password. Any other
    ''' type keeps the previous label and user name, leaves the workgroup controls disabled (the
    ''' Boolean default) and keeps authentication enabled.
    ''' </summary>
    Public Sub OnUpdateDatabaseType(ByVal eDatabaseType As modEnums.ObroViaType)
        Dim bEnableAuthentication As Boolean
        Dim bEnableWorkgroup As Boolean
        bEnableAuthentication = True
        ' Each real change of text raises the matching TextChanged handler and so OnDbChange.
        Me.txtConnection.Text = String.Empty
        Me.txtPassword.Text = String.Empty
        Me.txtWorkgroup.Text = String.Empty

        Select Case eDatabaseType
            Case ObroViaType.ObroViaTypeAccess
                Me.lblConnection.Text = My.Resources.strAccessFilename
                Me.txtUserName.Text = "Admin"
                bEnableWorkgroup = True
            Case ObroViaType.ObroViaTypeODBC
                Me.lblConnection.Text = My.Resources.strDataSourceName
                Me.txtUserName.Text = String.Empty
                bEnableWorkgroup = False
            Case ObroViaType.ObroViaTypeSharePoint
                Me.lblConnection.Text = My.Resources.SharePointUrl
                Me.txtUserName.Text = String.Empty
                Me.txtPassword.Text = String.Empty
                bEnableWorkgroup = False
                bEnableAuthentication = False
        End Select

        Me.txtWorkgroup.Enabled = bEnableWorkgroup
        Me.lblWorkgroup.Enabled = bEnableWorkgroup
        Me.cmdWorkgroupBrowse.Enabled = bEnableWorkgroup

        Me.lblUserName.Enabled = bEnableAuthentication
        Me.txtUserName.Enabled = bEnableAuthentication
        Me.lblPassword.Enabled = bEnableAuthentication
        Me.txtPassword.Enabled = bEnableAuthentication
    End Sub

    ''' <summary>
    ''' Runs together with chkDiscardCachedResultsAfterPeriod_CheckedChanged on every toggle of the
    ''' same box; both do the same work.
    ''' </summary>
    Private Sub chkDiscardCachedResultsAfterPeriod_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDiscardCachedResultsAfterPeriod.CheckStateChanged
        SetWorkstationControlEnabledStates()
        Me.cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Builds a temporary connection from the current field values and lets that connection's
    ''' Browse dialog choose the name, user name, password and table. The fields are updated only on
    ''' OK. The Using block disposes the temporary connection either way, and any exception is shown
    ''' in a message box rather than passed on.
    ''' </summary>
    Private Sub cmdConnectionBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdConnectionBrowse.Click

        Dim eDbType As modEnums.ObroViaType
        Dim strWorkgroup As String
        Dim strName As String
        Dim strUsername As String
        Dim strPassword As String
        Dim oConnectionConfig As DbValConnectionConfig
        Dim eResult As System.Windows.Forms.DialogResult

        eDbType = GetDatabaseType()
        strName = Me.txtConnection.Text
        strWorkgroup = Me.txtWorkgroup.Text
        strUsername = Me.txtUserName.Text
        strPassword = Me.txtPassword.Text

        Try
            oConnectionConfig = New DbValConnectionConfig(eDbType, strName, strWorkgroup, strUsername, strPassword, Nothing)

            Using oConnection As IDbValConnection = DbValConnectionFactory.Create(oConnectionConfig)
                ' The values written to the boxes on OK are these variables as Browse leaves them.
                eResult = oConnection.Browse(Me, strName, strUsername, strPassword, m_strBrowseSelectedTable)
                If System.Windows.Forms.DialogResult.OK = eResult Then
                    ' Setting these boxes raises their TextChanged handlers and so OnDbChange,
                    ' which may ask before replacing an open connection.
                    Me.txtConnection.Text = strName
                    Me.txtUserName.Text = strUsername
                    Me.txtPassword.Text = strPassword

                    ' Whether using the "Browse" dialog or manually specifying the value,
                    ' set the text value so that other steps knows what to set as the actual table.
                    Me.cboTables.Text = m_strBrowseSelectedTable
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Opens a file picker for workgroup files, seeded from the current text. A path ending in .mda
    ''' or .mdw becomes the file name, with its folder as the starting directory; any other
    ''' non-empty text is used as the starting directory; empty text starts at C:\. On OK the chosen
    ''' file goes into txtWorkgroup and Apply is enabled.
    ''' </summary>
    Private Sub cmdWorkgroupBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdWorkgroupBrowse.Click

        ' Show System.Windows.Forms.OpenFileDialog:
        Dim strWorkgroup As String
        Dim strExtension As String
        Dim strDirectory As String

        Using dialog As New System.Windows.Forms.OpenFileDialog

            dialog.CheckFileExists = True
            dialog.CheckPathExists = True
            dialog.ShowReadOnly = False
            dialog.Filter = String.Format("{0} (*.mda;*.mdw)|*.mda;*.mdw|{1} (*.*)|*.*", My.Resources.strWorkgroupFiles, My.Resources.strAllFiles)

            strWorkgroup = Me.txtWorkgroup.Text

            If Not String.IsNullOrEmpty(strWorkgroup) Then
                ' See if a known workgroup extension.
                strExtension = LCase(Strings.Right(strWorkgroup, 4))
                If strExtension = ".mda" Or strExtension = ".mdw" Then
                    ' Looks like a valid filename.  Set as the filename.
                    strDirectory = System.IO.Path.GetDirectoryName(strWorkgroup)
                    dialog.FileName = strWorkgroup
                    If Not String.IsNullOrEmpty(strDirectory) Then
                        dialog.InitialDirectory = strDirectory
                    End If
                Else
                    ' Doesn't look like a valid filename.  Just set the directory name.
                    dialog.FileName = String.Empty
                    dialog.InitialDirectory() = strWorkgroup
                End If
            Else
                ' Set a default directory if none specified.
                dialog.FileName = String.Empty
                ' The dialog was created just above and nothing has set InitialDirectory in this
                ' branch, so the default is applied every time.
                If String.IsNullOrEmpty(dialog.InitialDirectory) Then
                    dialog.InitialDirectory = "C:\" ' use default
                End If
            End If

            If System.Windows.Forms.DialogResult.OK = dialog.ShowDialog(Me) Then
                ' Setting the text raises txtWorkgroup_TextChanged, which can prompt before
                ' discarding an open connection.
                Me.txtWorkgroup.Text = dialog.FileName
                dialog.InitialDirectory = System.IO.Path.GetDirectoryName(dialog.FileName)
                Me.cmdApply.Enabled = True
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The inverse of SetDatabaseType: combo indexes 0, 1 and 2 give Access, ODBC and SharePoint.
    ''' No selection (-1) or any other index gives ObroViaTypeUnknown, which NoConnectionMessage
    ''' rejects by throwing.
    ''' </summary>
    Private Function GetDatabaseType() As modEnums.ObroViaType
        Dim eType As modEnums.ObroViaType
        Select Case Me.cboDatabaseTypes.SelectedIndex
            Case 0
                eType = ObroViaType.ObroViaTypeAccess
            Case 1
                eType = ObroViaType.ObroViaTypeODBC
            Case 2
                eType = ObroViaType.ObroViaTypeSharePoint
            Case Else
                eType = ObroViaType.ObroViaTypeUnknown
        End Select
        Return eType
    End Function

    ''' <summary>
    ''' CheckedChanged fires both when this option is checked and when it is unchecked, so the
    ''' dependent workstation controls are refreshed whichever way it flips.
    ''' </summary>
    Private Sub optCacheWorkstationResults_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optCacheWorkstationResults.CheckedChanged
        SetWorkstationControlEnabledStates()
        Me.cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' The count and discard controls follow the caching option; the discard period label and
    ''' spinner need both caching and the discard box. For example, caching on with discard off
    ''' enables the count spinner and the box but leaves the period spinner disabled.
    ''' </summary>
    Private Sub SetWorkstationControlEnabledStates()
        Me.lblNumCacheResultsPerWorkstation.Enabled = Me.optCacheWorkstationResults.Checked
        Me.numCachedResultsPerWorkstationUpDown.Enabled = Me.optCacheWorkstationResults.Checked
        Me.chkDiscardCachedResultsAfterPeriod.Enabled = Me.optCacheWorkstationResults.Checked
        Me.lblDiscardCachedResultsAfterPeriod.Enabled = Me.optCacheWorkstationResults.Checked And chkDiscardCachedResultsAfterPeriod.Checked
        Me.discardCachedResultsAfterPeriodUpDown.Enabled = Me.optCacheWorkstationResults.Checked And chkDiscardCachedResultsAfterPeriod.Checked
    End Sub

    ''' <summary>
    ''' Fires on both check and uncheck, so the ACI-related controls are refreshed whenever the
    ''' direct option flips.
    ''' </summary>
    Private Sub optDirectDBConnect_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDirectDBConnect.CheckedChanged
        SetKCNServerControlEnabledStates()
        Me.cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Likewise, a flip of the no-cache option is what refreshes the cache count and timeout
    ''' controls.
    ''' </summary>
    Private Sub optNoCacheACIServerResults_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optNoCacheACIServerResults.CheckedChanged
        SetKCNServerControlEnabledStates()
        Me.cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Discards the current DbValidation and opens a new connection built from the form's fields.
    ''' Empty connection text throws InvalidOperationException before anything is disposed. The new
    ''' object starts with no lookup table, so the table and column lists must be reloaded
    ''' afterwards, as databaseTabPage_Validating does.
    ''' </summary>
    Private Sub OpenDatabase()
        ' Only open when you load the data not when you change a minor control
        Dim strConnection As String
        Dim eDbType As modEnums.ObroViaType
        Dim oConnectionConfig As DbValConnectionConfig
        strConnection = Me.txtConnection.Text
        If String.IsNullOrEmpty(strConnection) Then
            Throw New InvalidOperationException("No connection string")
        End If

        ' The old object is disposed before the replacement opens its connection.
        m_oValidation.Dispose()
        m_oValidation = New DbValidation()

        eDbType = GetDatabaseType()
        m_oValidation.Name = Me.txtName.Text
        oConnectionConfig = New DbValConnectionConfig(eDbType, Me.txtConnection.Text, Me.txtWorkgroup.Text, Me.txtUserName.Text, Me.txtPassword.Text, Nothing)
        m_oValidation.OpenConnection(oConnectionConfig)
    End Sub

    ''' <summary>
    ''' Chooses the empty-connection message for the selected type. With no type selected it throws,
    ''' and that exception comes out of databaseTabPage_Validating when the connection box is empty.
    ''' </summary>
    Private ReadOnly Property NoConnectionMessage() As String
        Get
            Select Case GetDatabaseType()
                Case ObroViaType.ObroViaTypeAccess
                    Return My.Resources.strNoAccessConnection
                Case ObroViaType.ObroViaTypeODBC
                    Return My.Resources.strNoODBCConnection
                Case ObroViaType.ObroViaTypeSharePoint
                    Return My.Resources.NoSharePointConnection
                Case Else
                    Throw New InvalidOperationException("DatabaseType is not ObroViaTypeAccess or ObroViaTypeODBC")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Relabels the validate-table caption for SharePoint, or restores the designer caption for
    ''' other types. It then tries to make sure a lookup table is loaded and refills cboTables,
    ''' preselecting the lookup table's name or, when that is unavailable, the table chosen in
    ''' Browse. A missing table or column while loading leaves LookupTable as Nothing.
    ''' </summary>
    Private Sub OnUpdateTables()
        ' keep the existing table name to
        ' help us find the table in the new database
        Dim eDbType As modEnums.ObroViaType = GetDatabaseType()
        If ObroViaType.ObroViaTypeSharePoint = eDbType Then
            Me.lblValidateTable.Text = My.Resources.SharePointValidateTableText
        Else
            ' Re-applies the caption from the form's resources, which undoes the SharePoint text
            ' after switching away from SharePoint.
            Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(DbvProp))
            resources.ApplyResources(Me.lblValidateTable, "lblValidateTable")
        End If

        Dim strCurrentTableName As String = String.Empty
        Dim oCurrentLookupTable As DbValTable = m_oValidation.LookupTable
        If oCurrentLookupTable Is Nothing Then
            Try
                ' Missing-table and missing-column failures are caught and ignored; the list is
                ' then filled without a loaded lookup table.
                m_oValidation.LoadLookupTable()
            Catch e As TableNotInDatabaseException
                ' fine, added this catch to prevent crash
            Catch e As ColumnNotFoundException
                ' fine, added this catch to prevent crash
            End Try
            oCurrentLookupTable = m_oValidation.LookupTable
        End If
        If oCurrentLookupTable Is Nothing Then
            ' Do nothing.
        Else
            strCurrentTableName = oCurrentLookupTable.Name
        End If
        If String.IsNullOrEmpty(strCurrentTableName) Then
            strCurrentTableName = m_strBrowseSelectedTable
        End If
        ' Preselecting a name raises cboTables_SelectedIndexChanged. With no lookup table set,
        ' that handler adopts the selected table without asking.
        LoadComboBox(Me.cboTables, m_oValidation.Tables.Values, (strCurrentTableName))
    End Sub

    ''' <summary>
    ''' Clears the match column list and, if a lookup table exists, fills cboColumns with its
    ''' columns, preselecting the saved MatchColumn. It also binds the grid to the same column
    ''' collection. With no lookup table the grid keeps its previous data source. The grid's current
    ''' cell is cleared in every case.
    ''' </summary>
    Private Sub OnUpdateMatchColumns()
        ' Only load when you select the table required, or it gets loaded.
        Dim oTable As DbValTable
        Me.cboColumns.Items.Clear()
        oTable = m_oValidation.LookupTable
        If Not oTable Is Nothing Then
            If (oTable.Columns.Count = 0) Then
                ' Columns are loaded only while the collection is empty; a table that really has
                ' no columns asks the connection again on every call.
                m_oValidation.Connection.LoadColumns(oTable)
            End If
            LoadComboBox(Me.cboColumns, (oTable.Columns.Values), oTable.MatchColumn)

            Dim bindingSource As System.Windows.Forms.BindingSource
            bindingSource = New System.Windows.Forms.BindingSource()
            bindingSource.DataSource = oTable.Columns.Values
            Me.databaseColumnDataGridView.DataSource = bindingSource
        End If
        Me.databaseColumnDataGridView.CurrentCell = Nothing
    End Sub

    ''' <summary>
    ''' Decides whether a new selection replaces the lookup table. With no lookup table it switches
    ''' without asking, and reselecting the table already in use does nothing. Any other change asks
    ''' first. On Yes the table and its columns are reloaded and the remembered grid row is dropped;
    ''' on No the combo text goes back to the current table.
    ''' </summary>
    Private Sub cboTables_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboTables.SelectedIndexChanged
        Dim bResetDatabase As Boolean
        Dim bAskFirst As Boolean
        bResetDatabase = True
        bAskFirst = True
        If m_oValidation.LookupTable Is Nothing Then
            bAskFirst = False
        Else
            ' A negative index, meaning cleared or unmatched text, skips the same-name check and
            ' so still asks.
            If Me.cboTables.SelectedIndex >= 0 Then
                Dim strNewTableName As String
                strNewTableName = Me.cboTables.Text
                If m_oValidation.LookupTable.Name = strNewTableName Then
                    bAskFirst = False
                    bResetDatabase = False
                End If
            End If
        End If

        If bAskFirst Then
            bResetDatabase = (System.Windows.Forms.DialogResult.Yes = MessageBox.Show(My.Resources.strOkToChangeDb, My.Resources.strDatabaseValidation, MessageBoxButtons.YesNo, MessageBoxIcon.Question))
        End If

        If bResetDatabase Then
            m_strBrowseSelectedTable = Nothing ' clear this, no longer used
            OnUpdateLookupTable()
            Me.cmdApply.Enabled = True
            If Not databaseColumnSelectedRow Is Nothing Then
                ' The row came from the old binding, so it is disposed rather than reselected on
                ' the next Enter.
                databaseColumnSelectedRow.Dispose()
            End If
            databaseColumnSelectedRow = Nothing
        Else
            ' Restoring the text reselects the current table and raises this handler again. That
            ' second pass finds the same name and does nothing.
            Me.cboTables.Text = m_oValidation.LookupTable.Name
        End If
    End Sub

    ''' <summary>
    ''' Sets LookupTable from the combo selection, or to Nothing when nothing is selected, and then
    ''' refreshes the columns. Tables is indexed by the combo text, so whenever an item is selected
    ''' that text must be a key of Tables.
    ''' </summary>
    Private Sub OnUpdateLookupTable()
        With m_oValidation
            If Me.cboTables.SelectedIndex < 0 Then
                .LookupTable = Nothing
            Else
                .LookupTable = .Tables(Me.cboTables.Text)
            End If
        End With
        OnUpdateMatchColumns()
    End Sub

    ''' <summary>
    ''' Keeps the grid's visibility in step with auto-fill and leaves no cell active after the
    ''' toggle.
    ''' </summary>
    Private Sub chkAutoFill_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAutoFill.CheckStateChanged
        Me.databaseColumnDataGridView.Visible = Me.chkAutoFill.Checked
        Me.databaseColumnDataGridView.CurrentCell = Nothing
        Me.cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns the number of columns of the lookup table, or 0 when no lookup table is set.
    ''' </summary>
    Private Function GetColumnCount() As Integer
        Dim oLookupTable As DbValTable
        oLookupTable = m_oValidation.LookupTable
        If oLookupTable Is Nothing Then
            Return 0
        Else
            Return oLookupTable.Columns.Count
        End If
    End Function

    ''' <summary>
    ''' Setting DialogResult to OK closes the modal form, while None keeps it open so the user can
    ''' correct what validation reported.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If SaveData() Then
            DialogResult = Windows.Forms.DialogResult.OK
        Else
            DialogResult = Windows.Forms.DialogResult.None
        End If

    End Sub

    ''' <summary>
    ''' With changes pending (Apply enabled), it asks whether to save. Yes keeps the form open only
    ''' when saving fails, Cancel keeps it open, and No leaves DialogResult untouched.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        If Me.cmdApply.Enabled Then
            Select Case MessageBox.Show(My.Resources.strCancelSave, My.Resources.strDatabaseValidation, _
                            MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                Case System.Windows.Forms.DialogResult.Yes
                    If Not SaveData() Then
                        DialogResult = Windows.Forms.DialogResult.None
                    End If
                Case System.Windows.Forms.DialogResult.Cancel
                    DialogResult = Windows.Forms.DialogResult.None
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The result is ignored. A failed validation has already shown its message, and SaveData
    ''' leaves Apply enabled in that case.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
        SaveData()
    End Sub

    ''' <summary>
    ''' Validates every control first; the parameterless call reaches the ValidateChildren override
    ''' below, which also shows the first error and switches to its tab. Only when validation passes
    ''' and Apply is enabled are the five tabs copied into m_oValidation and stored. With nothing
    ''' pending it still returns True without writing anything.
    ''' </summary>
    Private Function SaveData() As Boolean
        If Me.ValidateChildren Then
            If Me.cmdApply.Enabled Then
                SaveDatabaseTab()
                SaveTableSettingsTab()
                SaveOptionsTab()
                SaveWorkstationTab()
                SaveACIServerTab()

                StoreSetupData()
                ' Disabling Apply marks the settings as saved; cmdCancel_Click and the next
                ' SaveData read it as the pending-change flag.
                Me.cmdApply.Enabled = False
            End If
            SaveData = True
        Else
            SaveData = False
        End If
    End Function

    ''' <summary>
    ''' The workgroup file is kept only for Access; every other type stores an empty string, even
    ''' when the box has text.
    ''' </summary>
    Private Sub SaveDatabaseTab()
        With m_oValidation.Config
            .DatabaseType = GetDatabaseType()
            .Name = Me.txtConnection.Text
            If .DatabaseType = ObroViaType.ObroViaTypeAccess Then
                .WorkgroupFilename = Me.txtWorkgroup.Text
            Else
                .WorkgroupFilename = ""
            End If
            .UserName = Me.txtUserName.Text
            .Password = Me.txtPassword.Text
        End With
    End Sub

    ''' <summary>
    ''' Looks up the table by the combo text, using ContainsKey so an unknown name gives Nothing
    ''' instead of throwing, and stores the match column on it. With auto-fill off, every column's
    ''' mapping is removed before the settings are stored.
    ''' </summary>
    Private Sub SaveTableSettingsTab()
        Dim strTableName As String
        Dim dbvColumn As DbValColumn
        m_oValidation.InputIndexField = Me.cboIndexFields.Text
        strTableName = Me.cboTables.Text
        With m_oValidation
            If .Tables.ContainsKey(strTableName) Then
                .LookupTable = .Tables.Item(strTableName)
            Else
                .LookupTable = Nothing
            End If
            If .LookupTable IsNot Nothing Then
                .LookupTable.MatchColumn = Me.cboColumns.Text
            End If
        End With
        m_oValidation.AutoFill = Me.chkAutoFill.Checked
        '//clean up old auto fill
        If Not Me.chkAutoFill.Checked AndAlso m_oValidation.LookupTable IsNot Nothing Then
            For Each dbvColumn In m_oValidation.LookupTable.Columns.Values
                Call dbvColumn.RemoveMapping()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Within each group, if no option is checked, m_oValidation keeps its previous value.
    ''' </summary>
    Private Sub SaveOptionsTab()

        If Me.optDocumentPreprocess.Checked Then
            m_oValidation.Trigger = ObroViaValTrigger.ObroViaValDocumentPreProcess
        ElseIf Me.optFieldPreprocess.Checked Then
            m_oValidation.Trigger = ObroViaValTrigger.ObroViaValFieldPreProcess
        ElseIf Me.optFieldPostprocess.Checked Then
            m_oValidation.Trigger = ObroViaValTrigger.ObroViaValFieldPostProcess
        ElseIf Me.optDocumentPostprocess.Checked Then
            m_oValidation.Trigger = ObroViaValTrigger.ObroViaValDocumentPostProcess
        ElseIf Me.optScriptDriven.Checked Then
            m_oValidation.Trigger = ObroViaValTrigger.ObroViaValTriggerNone
        End If

        If Me.optNoMatchRemain.Checked Then
            m_oValidation.NoMatchBehavior = ObroViaValNoMatch.ObroViaValNoMatchRemainOnField
        ElseIf Me.optNoMatchContinue.Checked Then
            m_oValidation.NoMatchBehavior = ObroViaValNoMatch.ObroViaValNoMatchContinue
        End If

        If Me.optMultipleRemain.Checked Then
            m_oValidation.MultipleMatchBehavior = ObroViaValMultipleMatch.ObroViaValMultipleMatchRemainOnField
        ElseIf Me.optMultipleContinue.Checked Then
            m_oValidation.MultipleMatchBehavior = ObroViaValMultipleMatch.ObroViaValMultipleMatchContinue
        ElseIf Me.optMultipleChoose.Checked Then
            m_oValidation.MultipleMatchBehavior = ObroViaValMultipleMatch.ObroViaValMultipleMatchChoose
        End If

        ' Any state other than Unchecked counts as on, so a box in the Indeterminate state saves
        ' True.
        m_oValidation.NeverOverwrite = (Me.chkNeverOverwrite.CheckState <> CheckState.Unchecked)

        m_oValidation.ApplyToVerification = (Me.chkVerificationInValidation.CheckState <> CheckState.Unchecked)

        m_oValidation.FatalErrorToQC = (Me.chkFatalErrorToQC.CheckState <> CheckState.Unchecked)

    End Sub

    ''' <summary>
    ''' Writes the name and the serialized settings from m_oValidation.Store into the setup object,
    ''' chooses RuntimeEventsCaught for the trigger, and then calls Apply.
    ''' </summary>
    Private Sub StoreSetupData()
        Me.m_oSetupData.Name = Me.txtName.Text
        Me.m_oSetupData.CustomStorageString = m_oValidation.Store
        Select Case m_oValidation.Trigger
            Case ObroViaValTrigger.ObroViaValDocumentPreProcess
                ' Each trigger stores its own fixed RuntimeEventsCaught value; script-driven
                ' catches load and unload only (so the script call finds the settings loaded),
                ' any other trigger stores 0. Keep this table in step with the trigger options
                ' whenever a trigger is added or renamed.
                Me.m_oSetupData.RuntimeEventsCaught = 35
            Case ObroViaValTrigger.ObroViaValDocumentPostProcess
                Me.m_oSetupData.RuntimeEventsCaught = 49
            Case ObroViaValTrigger.ObroViaValFieldPreProcess
                Me.m_oSetupData.RuntimeEventsCaught = 37
            Case ObroViaValTrigger.ObroViaValFieldPostProcess
                Me.m_oSetupData.RuntimeEventsCaught = 41
            Case ObroViaValTrigger.ObroViaValTriggerNone
                Me.m_oSetupData.RuntimeEventsCaught = 33
            Case Else
                Me.m_oSetupData.RuntimeEventsCaught = 0
        End Select
        'IMPORTANT - always call persist after SetupData objects has been setup or some
        'setup data object references will not be initialized, unpredictable results may occur
        'in validation script.
        Me.m_oSetupData.Apply()
    End Sub

    ''' <summary>
    ''' Unlike the other handlers, this one also disables Apply when the name is emptied, even if
    ''' other changes are pending. Typing a name enables it again.
    ''' </summary>
    Private Sub txtName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtName.TextChanged
        Me.cmdApply.Enabled = txtName.Text.Length > 0
    End Sub

    ''' <summary>
    ''' Acts only on a real change of type. With no connection name configured it switches at once;
    ''' otherwise OkToChangeDb asks and, on Yes, replaces m_oValidation. The new type is written to
    ''' the current Config, and OnUpdateDatabaseType resets the connection fields. On No the combo
    ''' is set back, which re-enters this handler with a matching type and does nothing.
    ''' </summary>
    Private Sub cboDatabaseTypes_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboDatabaseTypes.SelectedIndexChanged
        Dim eDbType As modEnums.ObroViaType
        eDbType = GetDatabaseType()
        If eDbType <> m_oValidation.Config.DatabaseType Then
            If String.IsNullOrEmpty(m_oValidation.Config.Name) OrElse OkToChangeDb() Then
                eDbType = GetDatabaseType()
                m_oValidation.Config.DatabaseType = eDbType
                OnUpdateDatabaseType(eDbType)
                Me.cmdApply.Enabled = True
            Else
                SetDatabaseType(m_oValidation.Config.DatabaseType)
            End If
        End If
    End Sub

    ''' <summary>
    ''' While a pre-process trigger is chosen, both Remain options are disabled. No-match is forced
    ''' to Continue, and a multiple-match Remain is switched to Choose. Post-process and
    ''' script-driven triggers re-enable the Remain options without changing the current choice.
    ''' </summary>
    Private Sub OnUpdateTrigger()
        Dim bEnableRemain As Boolean
        bEnableRemain = Not (Me.optDocumentPreprocess.Checked Or Me.optFieldPreprocess.Checked)
        Me.optNoMatchRemain.Enabled = bEnableRemain
        Me.optMultipleRemain.Enabled = bEnableRemain
        If Not bEnableRemain Then
            Me.optNoMatchContinue.Checked = True
            If Me.optMultipleRemain.Checked Then
                Me.optMultipleChoose.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compares against Config.Name as it stands when the event fires, in whichever m_oValidation
    ''' is current.
    ''' </summary>
    Private Sub txtConnection_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtConnection.TextChanged
        OnDbChange(Me.txtConnection, m_oValidation.Config.Name)
    End Sub

    Private Sub txtWorkgroup_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWorkgroup.TextChanged
        OnDbChange(Me.txtWorkgroup, m_oValidation.Config.WorkgroupFilename)
    End Sub

    Private Sub txtUserName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUserName.TextChanged
        OnDbChange(Me.txtUserName, m_oValidation.Config.UserName)
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        OnDbChange(Me.txtPassword, m_oValidation.Config.Password)
    End Sub

    ''' <summary>
    ''' Prompts only when the form is visible, the current connection is valid and the text differs
    ''' from the stored value. On Yes, OkToChangeDb replaces m_oValidation; on No, the old text is
    ''' put back. In every other case it only marks Apply. Afterwards the workgroup controls follow
    ''' the connection text: for example, "C:\Data\Lookup.MDB" enables them and
    ''' "C:\Data\Lookup.accdb" disables them.
    ''' </summary>
    Private Sub OnDbChange(ByRef txtChanged As System.Windows.Forms.TextBox, ByRef strOldValue As String)
        Dim bResetDatabase As Boolean
        Dim bIsAccess As Boolean
        bResetDatabase = Me.Visible AndAlso m_oValidation.Connection.IsValid AndAlso Not (txtChanged.Text = strOldValue)
        If bResetDatabase Then
            bResetDatabase = OkToChangeDb()
            If bResetDatabase Then
                Me.cmdApply.Enabled = True
            Else
                ' Revert back to previous value.
                txtChanged.Text = strOldValue
            End If
        Else
            Me.cmdApply.Enabled = True
        End If

        bIsAccess = Me.txtConnection.Text.ToLower.EndsWith(".mdb")
        Me.cmdWorkgroupBrowse.Enabled = bIsAccess
        Me.txtWorkgroup.Enabled = bIsAccess
        Me.lblWorkgroup.Enabled = bIsAccess
    End Sub

    ''' <summary>
    ''' On Yes it disposes m_oValidation and starts from an empty one, then refreshes the table
    ''' combo, the lookup table and the columns from that object. It returns the user's answer, and
    ''' the caller decides what else to reset.
    ''' </summary>
    Private Function OkToChangeDb() As Boolean
        Dim bResetDatabase As Boolean
        bResetDatabase = (System.Windows.Forms.DialogResult.Yes = MessageBox.Show(My.Resources.strOkToChangeDb, My.Resources.strDatabaseValidation, MessageBoxButtons.YesNo, MessageBoxIcon.Question))
        If bResetDatabase Then
            m_oValidation.Dispose()
            m_oValidation = New DbValidation()
            LoadTables()
            OnUpdateLookupTable()
        End If
        Return bResetDatabase
    End Function

    ''' <summary>
    ''' Any index field selection counts as a pending change.
    ''' </summary>
    Private Sub cboIndexFields_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboIndexFields.SelectedIndexChanged
        Me.cmdApply.Enabled = True
    End Sub

    Private Sub cboColumns_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboColumns.SelectedIndexChanged
        Me.cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' The option being unchecked also raises CheckedChanged but is ignored, so OnUpdateTrigger
    ''' runs once per switch; the other trigger handlers follow the same pattern.
    ''' </summary>
    Private Sub optDocumentPreprocess_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDocumentPreprocess.CheckedChanged
        If Me.optDocumentPreprocess.Checked Then
            OnUpdateTrigger()
            Me.cmdApply.Enabled = True
        End If
    End Sub

    Private Sub optFieldPreprocess_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optFieldPreprocess.CheckedChanged
        If Me.optFieldPreprocess.Checked Then
            OnUpdateTrigger()
            Me.cmdApply.Enabled = True
        End If
    End Sub


    Private Sub optFieldPostprocess_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optFieldPostprocess.CheckedChanged
        If Me.optFieldPostprocess.Checked Then
            OnUpdateTrigger()
            Me.cmdApply.Enabled = True
        End If
    End Sub


    Private Sub optDocumentPostprocess_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDocumentPostprocess.CheckedChanged
        If Me.optDocumentPostprocess.Checked Then
            OnUpdateTrigger()
            Me.cmdApply.Enabled = True
        End If
    End Sub

    Private Sub optScriptDriven_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optScriptDriven.CheckedChanged
        If Me.optScriptDriven.Checked Then
            OnUpdateTrigger()
            Me.cmdApply.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shared handler for options that only need to mark a pending change.
    ''' chkDiscardCachedAPIResultsAfterTime also has its own handler, which additionally refreshes
    ''' enabled states.
    ''' </summary>
    Private Sub chkNeverOverwrite_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkNeverOverwrite.CheckedChanged, optNoMatchContinue.CheckedChanged, optMultipleChoose.CheckedChanged, optMultipleContinue.CheckedChanged, _
     optNoMatchRemain.CheckedChanged, optMultipleRemain.CheckedChanged, chkVerificationInValidation.CheckedChanged, _
     chkFatalErrorToQC.CheckedChanged, chkDiscardCachedAPIResultsAfterTime.CheckedChanged
        Me.cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' The help topic is the database-tab ID offset by the selected tab index, so the help IDs must
    ''' run in tab order. For example, the third tab (index 2) opens
    ''' HIDD_DATABASE_VALIDATION_DATABASE_TAB + 2.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHelp.Click
        Help.ShowAdmin(HIDD_DATABASE_VALIDATION_DATABASE_TAB + tabDatabase.SelectedIndex)
    End Sub

    ''' <summary>
    ''' A help request not handled by the base processing is routed to the Help button. Marking it
    ''' handled stops the request from bubbling up to parent controls.
    ''' </summary>
    Protected Overrides Sub OnHelpRequested(ByVal hevent As System.Windows.Forms.HelpEventArgs)
        MyBase.OnHelpRequested(hevent)
        If Not hevent.Handled Then
            Me.cmdHelp.PerformClick()
            hevent.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Picks one of the two workstation cache options, then loads the discard flag, the result
    ''' count and the timeout. The timeout spinner keeps its designer value when the saved timeout
    ''' is 0 or negative. A value outside a spinner's Minimum and Maximum makes NumericUpDown throw
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub LoadWorkstationTab()

        If (m_oValidation.WorkstationCacheEnabled) Then
            Me.optCacheWorkstationResults.Checked = True
        Else
            Me.optNoCacheWorkstationResults.Checked = True
        End If

        ' The stored flag goes through Math.Abs and back to Boolean, so the box is checked
        ' whenever the stored value is non-zero.
        Me.chkDiscardCachedResultsAfterPeriod.Checked = Math.Abs(m_oValidation.WorkstationCacheUserDefinedTimeout)
        Me.numCachedResultsPerWorkstationUpDown.Value = m_oValidation.WorkstationCacheResults
        If m_oValidation.WorkstationCacheTimeout > 0 Then
            Me.discardCachedResultsAfterPeriodUpDown.Value = m_oValidation.WorkstationCacheTimeout
        End If

        SetWorkstationControlEnabledStates()

    End Sub

    ''' <summary>
    ''' A remote connection with service caching selects both the ACI route and its cache option.
    ''' Remote without caching selects only the route and leaves the cache options as they are.
    ''' Otherwise the direct route is chosen. As on the workstation tab, a timeout of 0 or less
    ''' keeps the spinner's designer value.
    ''' </summary>
    Private Sub LoadKCNServerTab()

        If (m_oValidation.Config.ConnectRemotely And m_oValidation.ServiceCacheEnabled) Then
            Me.optDBConnectThruACI.Checked = True
            Me.optCacheACIServerResults.Checked = True
        ElseIf (m_oValidation.Config.ConnectRemotely) Then
            Me.optDBConnectThruACI.Checked = True
        Else
            Me.optDirectDBConnect.Checked = True
        End If

        If m_oValidation.ServiceCacheTimeout > 0 Then
            Me.discardCachedAPIResultsAfterTimeUpDown.Value = m_oValidation.ServiceCacheTimeout
        End If
        Me.numResultsPerACIServiceUpDown.Value = m_oValidation.ServiceCacheResults
        ' Uses the same non-zero-to-checked conversion as the workstation discard box.
        Me.chkDiscardCachedAPIResultsAfterTime.Checked = Math.Abs(m_oValidation.ServiceCacheUserDefinedTimeout)
        ' Runs last so the enabled states reflect all the values just loaded; it also reads
        ' m_bACIServerActive, which FormShow set earlier.
        SetKCNServerControlEnabledStates()

    End Sub

    ''' <summary>
    ''' Stores the spinner values even when caching is off or the discard box is clear, so they
    ''' return unchanged next time. CInt rounds a fractional spinner value to the nearest even
    ''' integer at halves; for example, 2.5 becomes 2.
    ''' </summary>
    Private Sub SaveWorkstationTab()

        m_oValidation.WorkstationCacheTimeout = CInt(Me.discardCachedResultsAfterPeriodUpDown.Value)
        m_oValidation.WorkstationCacheResults = CInt(Me.numCachedResultsPerWorkstationUpDown.Value)
        m_oValidation.WorkstationCacheEnabled = Me.optCacheWorkstationResults.Checked
        m_oValidation.WorkstationCacheUserDefinedTimeout = Me.chkDiscardCachedResultsAfterPeriod.Checked

    End Sub

    ''' <summary>
    ''' ConnectRemotely follows the ACI route option even while the ACI frame is disabled, because
    ''' disabled controls keep the Checked value they were loaded with.
    ''' </summary>
    Private Sub SaveACIServerTab()

        m_oValidation.Config.ConnectRemotely = Me.optDBConnectThruACI.Checked
        m_oValidation.ServiceCacheTimeout = CInt(Me.discardCachedAPIResultsAfterTimeUpDown.Value)
        m_oValidation.ServiceCacheUserDefinedTimeout = Me.chkDiscardCachedAPIResultsAfterTime.Checked
        m_oValidation.ServiceCacheResults = CInt(Me.numResultsPerACIServiceUpDown.Value)
        m_oValidation.ServiceCacheEnabled = Me.optCacheACIServerResults.Checked

    End Sub

    ''' <summary>
    ''' Reads the application configuration XML and returns True only when the Services/ACIS/Service
    ''' element exists and its Key attribute equals "ACIS\ACI Service" exactly, with the same case.
    ''' A missing element or a missing attribute gives False.
    ''' </summary>
    Public Function ACIServerPresent() As Boolean
        Dim appConfig As New clsConfig
        Dim ascentConfig As New Galtarix.RENLETEC.Xml.DataElement
        Dim serviceElement As New Galtarix.RENLETEC.Xml.DataElement

        ascentConfig.SetXmlString(appConfig.ConfigXml)
        serviceElement = ascentConfig.FindSingleChildElementByName("Services/ACIS/Service")
        If Not serviceElement.IsNull Then
            If serviceElement.GetStringAttribute("Key", String.Empty) = "ACIS\ACI Service" Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Fires as soon as a cell edit begins, before the value is committed, so Apply is enabled on
    ''' the first keystroke or combo pick in the grid.
    ''' </summary>
    Private Sub databaseColumnDataGridView_CurrentCellDirtyStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles databaseColumnDataGridView.CurrentCellDirtyStateChanged
        Me.cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' The same box is also handled by chkNeverOverwrite_CheckedChanged; this handler additionally
    ''' refreshes which timeout controls are enabled.
    ''' </summary>
    Private Sub chkDiscardCachedAPIResultsAfterTime_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDiscardCachedAPIResultsAfterTime.CheckedChanged
        SetKCNServerControlEnabledStates()
        Me.cmdApply.Enabled = True
    End Sub

    Private Sub chkDiscardCachedResultsAfterPeriod_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDiscardCachedResultsAfterPeriod.CheckedChanged
        SetWorkstationControlEnabledStates()
        Me.cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' The ACI frame is enabled only when an ACI server was found and the type is not SharePoint.
    ''' The controls inside it form a chain: the cache choices need the ACI route, the count and the
    ''' discard box also need caching, and the timeout needs all three. For example, route on,
    ''' caching on and discard off enables the count spinner but not the timeout. A disabled frame
    ''' disables everything inside it, whatever these flags say.
    ''' </summary>
    Private Sub SetKCNServerControlEnabledStates()
        Me.fraACIServer.Enabled = m_bACIServerActive And Not (Me.GetDatabaseType = ObroViaType.ObroViaTypeSharePoint)
        Me.fraACICacheOptions.Enabled = Me.optDBConnectThruACI.Checked
        Me.optNoCacheACIServerResults.Enabled = Me.optDBConnectThruACI.Checked
        Me.optCacheACIServerResults.Enabled = Me.optDBConnectThruACI.Checked
        Me.lblNumResultsPerACIService.Enabled = Me.optDBConnectThruACI.Checked AndAlso Me.optCacheACIServerResults.Checked
        Me.numResultsPerACIServiceUpDown.Enabled = Me.optDBConnectThruACI.Checked AndAlso Me.optCacheACIServerResults.Checked
        Me.chkDiscardCachedAPIResultsAfterTime.Enabled = Me.optDBConnectThruACI.Checked AndAlso Me.optCacheACIServerResults.Checked
        Me.lblDiscardCachedAPIResultsAfterTime.Enabled = Me.optDBConnectThruACI.Checked AndAlso Me.chkDiscardCachedAPIResultsAfterTime.Checked AndAlso Me.optCacheACIServerResults.Checked
        Me.discardCachedAPIResultsAfterTimeUpDown.Enabled = Me.optDBConnectThruACI.Checked AndAlso Me.chkDiscardCachedAPIResultsAfterTime.Checked AndAlso Me.optCacheACIServerResults.Checked
    End Sub

    ''' <summary>
    ''' Entering any cell outside the index value column, such as the read-only name column, sends
    ''' focus to column 1 of the same row.
    ''' </summary>
    Private Sub databaseColumnDataGridView_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles databaseColumnDataGridView.CellEnter
        ' Column 1 is the index value column, the second column added in LoadTableSettingsTab.
        Const IndexColumnIndex As Integer = 1
        If IndexColumnIndex <> e.ColumnIndex AndAlso Me.IsHandleCreated Then
            ' Setting CurrentCell from inside CellEnter is a reentrant call the DataGridView
            ' rejects. The move to the index value column is therefore posted to run after the
            ' event finishes (once the form has a window: binding before it is shown enters a cell
            ' on Mono).
            Me.BeginInvoke(New MethodInvoker(AddressOf MoveToIndexValueColumn))
        End If
    End Sub

    ''' <summary>
    ''' Runs later through BeginInvoke, so it checks again that a row is still current. A Y of -1
    ''' means there is no current cell, for example because CurrentCell was set to Nothing in the
    ''' meantime.
    ''' </summary>
    Private Sub MoveToIndexValueColumn()
        If Me.databaseColumnDataGridView.CurrentCellAddress.Y >= 0 Then
            Me.databaseColumnDataGridView.CurrentCell = Me.databaseColumnDataGridView.Item(1, Me.databaseColumnDataGridView.CurrentCellAddress.Y)
        End If
    End Sub

    ''' <summary>
    ''' Leaving the database tab checks its connection immediately. Old errors are cleared, the
    ''' page's Validating logic runs, and a failure cancels the switch and shows the message.
    ''' Leaving any other tab is not checked here.
    ''' </summary>
    Private Sub tabDatabase_Deselecting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles tabDatabase.Deselecting
        If e.TabPage Is Me.databaseTabPage Then
            Me.errorProvider.Clear()
            Dim args As New System.ComponentModel.CancelEventArgs()
            Me.databaseTabPage_Validating(Me, args)
            e.Cancel = args.Cancel
            ' Scans the whole form, but because errorProvider was just cleared, only an error from
            ' the database page can be reported.
            Me.ShowValidationResults(Me.Controls)
        End If
    End Sub

    ''' <summary>
    ''' An empty connection box is an error with a message for the selected type. Otherwise, if the
    ''' current connection is not yet valid, it opens one and reloads the tables and columns; a
    ''' connection that is already valid is not reopened. ODBC failures show the first driver error,
    ''' ArgumentException shows the invalid-characters message, the missing-provider case shows
    ''' strAccess2010Missing, and anything else shows its own message.
    ''' </summary>
    Private Sub databaseTabPage_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles databaseTabPage.Validating
        If String.IsNullOrEmpty(Me.txtConnection.Text) Then
            Me.errorProvider.SetError(Me.txtConnection, Me.NoConnectionMessage)
            e.Cancel = True
        ElseIf Not m_oValidation.Connection.IsValid Then
            Try
                Me.OpenDatabase()
                Me.OnUpdateTables()
                Me.OnUpdateMatchColumns()
            Catch ex As System.Data.Odbc.OdbcException
                ' Only the first of the ODBC error records is reported.
                Me.SetDatabaseValidationError(ex.Errors(0).Message)
                e.Cancel = True
            Catch ex As System.ArgumentException
                Me.SetDatabaseValidationError(My.Resources.strInvalidDatabaseCharacters)
                e.Cancel = True
            Catch ex As Exception
                If TypeOf ex Is InvalidOperationException And ex.Message.Contains(strACE2010Driver) Then
                    Me.SetDatabaseValidationError(DorvolinResourceManager.ReplaceProductTokens(My.Resources.strAccess2010Missing))
                Else
                    Me.SetDatabaseValidationError(ex.Message)
                End If
                e.Cancel = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Records the message on the connection box, then disposes the DbValidation whose opening
    ''' failed and leaves a new one in its place.
    ''' </summary>
    Private Sub SetDatabaseValidationError(ByVal strMessage As String)
        Me.errorProvider.SetError(Me.txtConnection, strMessage)
        Me.m_oValidation.Dispose()
        m_oValidation = New DbValidation()
    End Sub

    ''' <summary>
    ''' Requires an index field, a table and a match column, and reports only the first one that is
    ''' missing. With auto-fill on, it also rejects one index field assigned to two columns that are
    ''' not display-only: Dictionary.Add throws ArgumentException on a repeated key. For example,
    ''' columns A and B both mapped to "Amount" fail at B, unless B is display-only. Keys are
    ''' case-sensitive, so "Amount" and "amount" do not clash.
    ''' </summary>
    Private Sub tableSettingsTabPage_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tableSettingsTabPage.Validating
        If String.IsNullOrEmpty(Me.cboIndexFields.Text) Then
            Me.errorProvider.SetError(Me.cboIndexFields, My.Resources.strSelectIndexField)
            e.Cancel = True
        ElseIf String.IsNullOrEmpty(Me.cboTables.Text) Then
            Me.errorProvider.SetError(Me.cboTables, My.Resources.strSelectTable)
            e.Cancel = True
        ElseIf String.IsNullOrEmpty(Me.cboColumns.Text) Then
            Me.errorProvider.SetError(Me.cboColumns, My.Resources.strSelectMatchColumn)
            e.Cancel = True
        Else
            ' Valid at this point, check for duplicate index field assignement
            Dim dictionary As Generic.Dictionary(Of String, DbValColumn) = New Generic.Dictionary(Of String, DbValColumn)
            If Me.chkAutoFill.Checked AndAlso Not (m_oValidation.LookupTable Is Nothing) Then
                For Each oColumn As DbValColumn In m_oValidation.LookupTable.Columns.Values
                    Try
                        If Not String.IsNullOrEmpty(oColumn.IndexField) AndAlso Not oColumn.DisplayOnly Then
                            dictionary.Add(oColumn.IndexField, Nothing)
                        End If
                    Catch ae As ArgumentException
                        Dim message As String = String.Format(My.Resources.strIndexFieldMultiplyMatched, oColumn.IndexField)
                        errorProvider.SetError(Me.databaseColumnDataGridView, message)
                        e.Cancel = True
                        Return
                    End Try
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty name fails validation and puts its message on the name box.
    ''' </summary>
    Private Sub txtName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtName.Validating
        If String.IsNullOrEmpty(Me.txtName.Text) Then
            Me.errorProvider.SetError(Me.txtName, My.Resources.strNameRequired)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Clears old errors before running the Validating handlers, so only this round's errors are
    ''' reported. It then shows the first error, switches to its tab and focuses that control. The
    ''' base result is returned unchanged.
    ''' </summary>
    Public Overrides Function ValidateChildren(ByVal validationConstraints As System.Windows.Forms.ValidationConstraints) As Boolean
        Me.errorProvider.Clear()
        Dim result As Boolean = MyBase.ValidateChildren(validationConstraints)
        Dim firstInvalidControl As Control = Me.ShowValidationResults(Me.Controls)
        If firstInvalidControl IsNot Nothing Then
            ' The tab is selected before Focus because a control on a tab page that is not shown
            ' cannot take focus.
            Me.SelectTabPage(firstInvalidControl)
            firstInvalidControl.Focus()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Searches depth-first in control order, checking a container's children before the container
    ''' itself. The first control with error text has its message shown and is returned, so each
    ''' call shows at most one message. The connection box uses the connection-error caption instead
    ''' of the general one.
    ''' </summary>
    Private Function ShowValidationResults(ByVal controls As System.Windows.Forms.Control.ControlCollection) As System.Windows.Forms.Control
        If controls IsNot Nothing Then
            For Each control As Control In controls
                Dim invalidControl As Control = ShowValidationResults(control.Controls)
                If invalidControl IsNot Nothing Then
                    Return invalidControl
                End If
                Dim errorMessage As String = Me.errorProvider.GetError(control)
                If Not String.IsNullOrEmpty(errorMessage) Then
                    If control Is Me.txtConnection Then
                        MessageBox.Show(errorMessage, My.Resources.strDatabaseConnectionError, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        MessageBox.Show(errorMessage, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    Return control
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Walks up the parent chain to the nearest TabPage and selects it in tabDatabase; a control on
    ''' no tab page changes nothing. Changing tabs raises tabDatabase_Deselecting, so leaving the
    ''' database page this way runs its connection check again.
    ''' </summary>
    Private Sub SelectTabPage(ByVal control As System.Windows.Forms.Control)
        If Not (control.Parent Is Nothing) Then
            If TypeOf control.Parent Is TabPage Then
                Me.tabDatabase.SelectedTab = control.Parent
            Else
                SelectTabPage(control.Parent)
            End If
        End If
    End Sub

    Private Sub databaseColumnDataGridView_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles databaseColumnDataGridView.CellLeave
        ' Force validation when the cell value changes.
        Me.databaseColumnDataGridView.PerformValidation()
    End Sub

    Private Sub databaseColumnDataGridView_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles databaseColumnDataGridView.Enter
        ' Select the last selected row when the control receives the focus
        If Not databaseColumnSelectedRow Is Nothing Then
            databaseColumnSelectedRow.Selected = True
        End If
    End Sub

    Private Sub databaseColumnDataGridView_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles databaseColumnDataGridView.Leave
        ' Store a copy of the last selected row before clearing the selection
        ' By clearning the selection we prevent the frustrating situaiton when the user
        ' selects a different control (like a button) but the datagridview under the focus stays
        ' with its selected cell and will not let go of a selected row
        databaseColumnSelectedRow = databaseColumnDataGridView.CurrentRow
        databaseColumnDataGridView.ClearSelection()
    End Sub

    ''' <summary>
    ''' Runs only after a completed switch; a switch cancelled in tabDatabase_Deselecting never gets
    ''' here.
    ''' </summary>
    Private Sub tabDatabase_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabDatabase.SelectedIndexChanged
        Me.databaseColumnDataGridView.CurrentCell = Nothing
    End Sub

    ''' <summary>
    ''' Shared by all four spinners. Any value change, including those made by the Load*Tab methods,
    ''' marks a pending change, and LoadData resets Apply after loading.
    ''' </summary>
    Private Sub UpDown_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles discardCachedAPIResultsAfterTimeUpDown.ValueChanged, discardCachedResultsAfterPeriodUpDown.ValueChanged, numCachedResultsPerWorkstationUpDown.ValueChanged, numResultsPerACIServiceUpDown.ValueChanged
        Me.cmdApply.Enabled = True
    End Sub

End Class
