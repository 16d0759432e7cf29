Partial Class SmpSetUp
	Inherits System.Windows.Forms.UserControl

#Region "Windows Form Designer generated code "
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents cmdRefreshFolderClasses As System.Windows.Forms.Button
	Friend WithEvents txtFolderClasses As System.Windows.Forms.TextBox
	Friend WithEvents txtBatchClasses As System.Windows.Forms.TextBox
	Friend WithEvents cmdRefreshBatchClasses As System.Windows.Forms.Button
	Friend WithEvents cmdRefreshFieldTypes As System.Windows.Forms.Button
	Friend WithEvents cmdRefreshDocumentClasses As System.Windows.Forms.Button
	Friend WithEvents txtFieldTypes As System.Windows.Forms.TextBox
	Friend WithEvents txtDocumentClasses As System.Windows.Forms.TextBox
	Friend WithEvents lblFolderClasses As System.Windows.Forms.Label
	Friend WithEvents lblBatchClasses As System.Windows.Forms.Label
	Friend WithEvents lblFieldTypes As System.Windows.Forms.Label
	Friend WithEvents cmdRefreshUsers As System.Windows.Forms.Button
	Friend WithEvents txtUsers As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents cmdRefreshGroups As System.Windows.Forms.Button
	Friend WithEvents txtGroups As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents cmdRefreshRemoteSites As System.Windows.Forms.Button
	Friend WithEvents txtRemoteSites As System.Windows.Forms.TextBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblDocumentClasses As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SmpSetUp))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdRefreshFolderClasses = New System.Windows.Forms.Button
        Me.txtFolderClasses = New System.Windows.Forms.TextBox
        Me.txtBatchClasses = New System.Windows.Forms.TextBox
        Me.cmdRefreshBatchClasses = New System.Windows.Forms.Button
        Me.cmdRefreshFieldTypes = New System.Windows.Forms.Button
        Me.cmdRefreshDocumentClasses = New System.Windows.Forms.Button
        Me.txtFieldTypes = New System.Windows.Forms.TextBox
        Me.txtDocumentClasses = New System.Windows.Forms.TextBox
        Me.lblFolderClasses = New System.Windows.Forms.Label
        Me.lblBatchClasses = New System.Windows.Forms.Label
        Me.lblFieldTypes = New System.Windows.Forms.Label
        Me.lblDocumentClasses = New System.Windows.Forms.Label
        Me.cmdRefreshUsers = New System.Windows.Forms.Button
        Me.txtUsers = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdRefreshGroups = New System.Windows.Forms.Button
        Me.txtGroups = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmdRefreshRemoteSites = New System.Windows.Forms.Button
        Me.txtRemoteSites = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdRefreshFolderClasses
        '
        Me.cmdRefreshFolderClasses.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshFolderClasses.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.cmdRefreshFolderClasses, "cmdRefreshFolderClasses")
        Me.cmdRefreshFolderClasses.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshFolderClasses.Name = "cmdRefreshFolderClasses"
        Me.cmdRefreshFolderClasses.UseVisualStyleBackColor = False
        '
        'txtFolderClasses
        '
        Me.txtFolderClasses.AcceptsReturn = True
        Me.txtFolderClasses.BackColor = System.Drawing.SystemColors.Menu
        Me.txtFolderClasses.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtFolderClasses, "txtFolderClasses")
        Me.txtFolderClasses.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderClasses.Name = "txtFolderClasses"
        '
        'txtBatchClasses
        '
        Me.txtBatchClasses.AcceptsReturn = True
        Me.txtBatchClasses.BackColor = System.Drawing.SystemColors.Menu
        Me.txtBatchClasses.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtBatchClasses, "txtBatchClasses")
        Me.txtBatchClasses.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBatchClasses.Name = "txtBatchClasses"
        '
        'cmdRefreshBatchClasses
        '
        Me.cmdRefreshBatchClasses.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshBatchClasses.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.cmdRefreshBatchClasses, "cmdRefreshBatchClasses")
        Me.cmdRefreshBatchClasses.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshBatchClasses.Name = "cmdRefreshBatchClasses"
        Me.cmdRefreshBatchClasses.UseVisualStyleBackColor = False
        '
        'cmdRefreshFieldTypes
        '
        Me.cmdRefreshFieldTypes.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshFieldTypes.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.cmdRefreshFieldTypes, "cmdRefreshFieldTypes")
        Me.cmdRefreshFieldTypes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshFieldTypes.Name = "cmdRefreshFieldTypes"
        Me.cmdRefreshFieldTypes.UseVisualStyleBackColor = False
        '
        'cmdRefreshDocumentClasses
        '
        Me.cmdRefreshDocumentClasses.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshDocumentClasses.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.cmdRefreshDocumentClasses, "cmdRefreshDocumentClasses")
        Me.cmdRefreshDocumentClasses.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshDocumentClasses.Name = "cmdRefreshDocumentClasses"
        Me.cmdRefreshDocumentClasses.UseVisualStyleBackColor = False
        '
        'txtFieldTypes
        '
        Me.txtFieldTypes.AcceptsReturn = True
        Me.txtFieldTypes.BackColor = System.Drawing.SystemColors.Menu
        Me.txtFieldTypes.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtFieldTypes, "txtFieldTypes")
        Me.txtFieldTypes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFieldTypes.Name = "txtFieldTypes"
        '
        'txtDocumentClasses
        '
        Me.txtDocumentClasses.AcceptsReturn = True
        Me.txtDocumentClasses.BackColor = System.Drawing.SystemColors.Menu
        Me.txtDocumentClasses.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtDocumentClasses, "txtDocumentClasses")
        Me.txtDocumentClasses.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDocumentClasses.Name = "txtDocumentClasses"
        '
        'lblFolderClasses
        '
        Me.lblFolderClasses.BackColor = System.Drawing.SystemColors.Control
        Me.lblFolderClasses.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.lblFolderClasses, "lblFolderClasses")
        Me.lblFolderClasses.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFolderClasses.Name = "lblFolderClasses"
        '
        'lblBatchClasses
        '
        Me.lblBatchClasses.BackColor = System.Drawing.SystemColors.Control
        Me.lblBatchClasses.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.lblBatchClasses, "lblBatchClasses")
        Me.lblBatchClasses.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBatchClasses.Name = "lblBatchClasses"
        '
        'lblFieldTypes
        '
        Me.lblFieldTypes.BackColor = System.Drawing.SystemColors.Control
        Me.lblFieldTypes.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.lblFieldTypes, "lblFieldTypes")
        Me.lblFieldTypes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFieldTypes.Name = "lblFieldTypes"
        '
        'lblDocumentClasses
        '
        Me.lblDocumentClasses.BackColor = System.Drawing.SystemColors.Control
        Me.lblDocumentClasses.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.lblDocumentClasses, "lblDocumentClasses")
        Me.lblDocumentClasses.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDocumentClasses.Name = "lblDocumentClasses"
        '
        'cmdRefreshUsers
        '
        Me.cmdRefreshUsers.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshUsers.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.cmdRefreshUsers, "cmdRefreshUsers")
        Me.cmdRefreshUsers.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshUsers.Name = "cmdRefreshUsers"
        Me.cmdRefreshUsers.UseVisualStyleBackColor = False
        '
        'txtUsers
        '
        Me.txtUsers.AcceptsReturn = True
        Me.txtUsers.BackColor = System.Drawing.SystemColors.Menu
        Me.txtUsers.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtUsers, "txtUsers")
        Me.txtUsers.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUsers.Name = "txtUsers"
        Me.txtUsers.ReadOnly = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Name = "Label1"
        '
        'cmdRefreshGroups
        '
        Me.cmdRefreshGroups.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshGroups.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.cmdRefreshGroups, "cmdRefreshGroups")
        Me.cmdRefreshGroups.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshGroups.Name = "cmdRefreshGroups"
        Me.cmdRefreshGroups.UseVisualStyleBackColor = False
        '
        'txtGroups
        '
        Me.txtGroups.AcceptsReturn = True
        Me.txtGroups.BackColor = System.Drawing.SystemColors.Menu
        Me.txtGroups.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtGroups, "txtGroups")
        Me.txtGroups.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtGroups.Name = "txtGroups"
        Me.txtGroups.ReadOnly = True
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Name = "Label2"
        '
        'cmdRefreshRemoteSites
        '
        Me.cmdRefreshRemoteSites.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefreshRemoteSites.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.cmdRefreshRemoteSites, "cmdRefreshRemoteSites")
        Me.cmdRefreshRemoteSites.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefreshRemoteSites.Name = "cmdRefreshRemoteSites"
        Me.cmdRefreshRemoteSites.UseVisualStyleBackColor = False
        '
        'txtRemoteSites
        '
        Me.txtRemoteSites.AcceptsReturn = True
        Me.txtRemoteSites.BackColor = System.Drawing.SystemColors.Menu
        Me.txtRemoteSites.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.txtRemoteSites, "txtRemoteSites")
        Me.txtRemoteSites.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRemoteSites.Name = "txtRemoteSites"
        Me.txtRemoteSites.ReadOnly = True
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Name = "Label3"
        '
        'SmpSetUp
        '
        Me.Controls.Add(Me.cmdRefreshRemoteSites)
        Me.Controls.Add(Me.txtRemoteSites)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdRefreshGroups)
        Me.Controls.Add(Me.txtGroups)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdRefreshUsers)
        Me.Controls.Add(Me.txtUsers)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdRefreshFolderClasses)
        Me.Controls.Add(Me.txtFolderClasses)
        Me.Controls.Add(Me.txtBatchClasses)
        Me.Controls.Add(Me.cmdRefreshBatchClasses)
        Me.Controls.Add(Me.cmdRefreshFieldTypes)
        Me.Controls.Add(Me.cmdRefreshDocumentClasses)
        Me.Controls.Add(Me.txtFieldTypes)
        Me.Controls.Add(Me.txtDocumentClasses)
        Me.Controls.Add(Me.lblFolderClasses)
        Me.Controls.Add(Me.lblBatchClasses)
        Me.Controls.Add(Me.lblFieldTypes)
        Me.Controls.Add(Me.lblDocumentClasses)
        resources.ApplyResources(Me, "$this")
        Me.Name = "SmpSetUp"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

End Class
