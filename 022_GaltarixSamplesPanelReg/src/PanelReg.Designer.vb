Option Strict Off
Option Explicit On
Partial Class PanelReg
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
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
	Private WithEvents cmdRemove As System.Windows.Forms.Button
	Private WithEvents lblLocation As System.Windows.Forms.Label
	Private WithEvents lblEventText As System.Windows.Forms.Label
	Private WithEvents lblMenuText As System.Windows.Forms.Label
	Private WithEvents frmRuntimeMenus As System.Windows.Forms.GroupBox
	Private WithEvents cmdExit As System.Windows.Forms.Button
	Private WithEvents cmdSave As System.Windows.Forms.Button
	Private WithEvents chkVisible As System.Windows.Forms.CheckBox
	Private WithEvents txtInitSizeY As System.Windows.Forms.TextBox
	Private WithEvents txtInitSizeX As System.Windows.Forms.TextBox
	Private WithEvents txtMinSizeY As System.Windows.Forms.TextBox
	Private WithEvents txtMinSizeX As System.Windows.Forms.TextBox
	Private WithEvents lblInitSizeY As System.Windows.Forms.Label
	Private WithEvents lblInitSizeX As System.Windows.Forms.Label
	Private WithEvents lblMinSizeY As System.Windows.Forms.Label
	Private WithEvents lblMinSizeX As System.Windows.Forms.Label
	Private WithEvents frmOptional As System.Windows.Forms.GroupBox
	Private WithEvents txtMenuBarMenu As System.Windows.Forms.TextBox
	Private WithEvents txtPanelName As System.Windows.Forms.TextBox
	Private WithEvents txtProgID As System.Windows.Forms.TextBox
	Private WithEvents txtDisplayName As System.Windows.Forms.TextBox
	Private WithEvents lblMenuBar As System.Windows.Forms.Label
	Private WithEvents lblPanelName As System.Windows.Forms.Label
	Private WithEvents lblProgID As System.Windows.Forms.Label
	Private WithEvents lblDisplayName As System.Windows.Forms.Label
	Private WithEvents frmRequired As System.Windows.Forms.GroupBox
	Private WithEvents frmModules As System.Windows.Forms.GroupBox
	Private WithEvents chkScan As System.Windows.Forms.CheckBox
	Private WithEvents chkQC As System.Windows.Forms.CheckBox
	Private WithEvents chkValidation As System.Windows.Forms.CheckBox
	Private WithEvents chkVerification As System.Windows.Forms.CheckBox
	Private WithEvents cmbRuntimeMenu1 As System.Windows.Forms.ComboBox
	Private WithEvents cmbRuntimeMenu2 As System.Windows.Forms.ComboBox
	Private WithEvents cmbRuntimeMenu3 As System.Windows.Forms.ComboBox
	Private WithEvents cmbRuntimeMenu4 As System.Windows.Forms.ComboBox
	Private WithEvents txtEventText1 As System.Windows.Forms.TextBox
	Private WithEvents txtEventText2 As System.Windows.Forms.TextBox
	Private WithEvents txtEventText3 As System.Windows.Forms.TextBox
	Private WithEvents txtEventText4 As System.Windows.Forms.TextBox
	Private WithEvents txtMenuText1 As System.Windows.Forms.TextBox
	Private WithEvents txtMenuText2 As System.Windows.Forms.TextBox
	Private WithEvents txtMenuText3 As System.Windows.Forms.TextBox
	Private WithEvents txtMenuText4 As System.Windows.Forms.TextBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PanelReg))
		Me.cmdRemove = New System.Windows.Forms.Button
		Me.frmRuntimeMenus = New System.Windows.Forms.GroupBox
		Me.txtMenuText4 = New System.Windows.Forms.TextBox
		Me.txtMenuText3 = New System.Windows.Forms.TextBox
		Me.txtMenuText2 = New System.Windows.Forms.TextBox
		Me.txtMenuText1 = New System.Windows.Forms.TextBox
		Me.txtEventText4 = New System.Windows.Forms.TextBox
		Me.txtEventText3 = New System.Windows.Forms.TextBox
		Me.txtEventText2 = New System.Windows.Forms.TextBox
		Me.txtEventText1 = New System.Windows.Forms.TextBox
		Me.cmbRuntimeMenu4 = New System.Windows.Forms.ComboBox
		Me.cmbRuntimeMenu3 = New System.Windows.Forms.ComboBox
		Me.cmbRuntimeMenu2 = New System.Windows.Forms.ComboBox
		Me.cmbRuntimeMenu1 = New System.Windows.Forms.ComboBox
		Me.lblLocation = New System.Windows.Forms.Label
		Me.lblEventText = New System.Windows.Forms.Label
		Me.lblMenuText = New System.Windows.Forms.Label
		Me.cmdExit = New System.Windows.Forms.Button
		Me.cmdSave = New System.Windows.Forms.Button
		Me.frmOptional = New System.Windows.Forms.GroupBox
		Me.chkVisible = New System.Windows.Forms.CheckBox
		Me.txtInitSizeY = New System.Windows.Forms.TextBox
		Me.txtInitSizeX = New System.Windows.Forms.TextBox
		Me.txtMinSizeY = New System.Windows.Forms.TextBox
		Me.txtMinSizeX = New System.Windows.Forms.TextBox
		Me.lblInitSizeY = New System.Windows.Forms.Label
		Me.lblInitSizeX = New System.Windows.Forms.Label
		Me.lblMinSizeY = New System.Windows.Forms.Label
		Me.lblMinSizeX = New System.Windows.Forms.Label
		Me.frmRequired = New System.Windows.Forms.GroupBox
		Me.txtMenuBarMenu = New System.Windows.Forms.TextBox
		Me.txtPanelName = New System.Windows.Forms.TextBox
		Me.txtProgID = New System.Windows.Forms.TextBox
		Me.txtDisplayName = New System.Windows.Forms.TextBox
		Me.lblMenuBar = New System.Windows.Forms.Label
		Me.lblPanelName = New System.Windows.Forms.Label
		Me.lblProgID = New System.Windows.Forms.Label
		Me.lblDisplayName = New System.Windows.Forms.Label
		Me.frmModules = New System.Windows.Forms.GroupBox
		Me.chkVerification = New System.Windows.Forms.CheckBox
		Me.chkValidation = New System.Windows.Forms.CheckBox
		Me.chkQC = New System.Windows.Forms.CheckBox
		Me.chkScan = New System.Windows.Forms.CheckBox
		Me.frmRuntimeMenus.SuspendLayout()
		Me.frmOptional.SuspendLayout()
		Me.frmRequired.SuspendLayout()
		Me.frmModules.SuspendLayout()
		Me.SuspendLayout()
		'
		'cmdRemove
		'
		Me.cmdRemove.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.cmdRemove, "cmdRemove")
		Me.cmdRemove.Name = "cmdRemove"
		Me.cmdRemove.UseVisualStyleBackColor = True
		'
		'frmRuntimeMenus
		'
		Me.frmRuntimeMenus.Controls.Add(Me.txtMenuText4)
		Me.frmRuntimeMenus.Controls.Add(Me.txtMenuText3)
		Me.frmRuntimeMenus.Controls.Add(Me.txtMenuText2)
		Me.frmRuntimeMenus.Controls.Add(Me.txtMenuText1)
		Me.frmRuntimeMenus.Controls.Add(Me.txtEventText4)
		Me.frmRuntimeMenus.Controls.Add(Me.txtEventText3)
		Me.frmRuntimeMenus.Controls.Add(Me.txtEventText2)
		Me.frmRuntimeMenus.Controls.Add(Me.txtEventText1)
		Me.frmRuntimeMenus.Controls.Add(Me.cmbRuntimeMenu4)
		Me.frmRuntimeMenus.Controls.Add(Me.cmbRuntimeMenu3)
		Me.frmRuntimeMenus.Controls.Add(Me.cmbRuntimeMenu2)
		Me.frmRuntimeMenus.Controls.Add(Me.cmbRuntimeMenu1)
		Me.frmRuntimeMenus.Controls.Add(Me.lblLocation)
		Me.frmRuntimeMenus.Controls.Add(Me.lblEventText)
		Me.frmRuntimeMenus.Controls.Add(Me.lblMenuText)
		resources.ApplyResources(Me.frmRuntimeMenus, "frmRuntimeMenus")
		Me.frmRuntimeMenus.Name = "frmRuntimeMenus"
		Me.frmRuntimeMenus.TabStop = False
		'
		'txtMenuText4
		'
		resources.ApplyResources(Me.txtMenuText4, "txtMenuText4")
		Me.txtMenuText4.Name = "txtMenuText4"
		'
		'txtMenuText3
		'
		resources.ApplyResources(Me.txtMenuText3, "txtMenuText3")
		Me.txtMenuText3.Name = "txtMenuText3"
		'
		'txtMenuText2
		'
		resources.ApplyResources(Me.txtMenuText2, "txtMenuText2")
		Me.txtMenuText2.Name = "txtMenuText2"
		'
		'txtMenuText1
		'
		resources.ApplyResources(Me.txtMenuText1, "txtMenuText1")
		Me.txtMenuText1.Name = "txtMenuText1"
		'
		'txtEventText4
		'
		resources.ApplyResources(Me.txtEventText4, "txtEventText4")
		Me.txtEventText4.Name = "txtEventText4"
		'
		'txtEventText3
		'
		resources.ApplyResources(Me.txtEventText3, "txtEventText3")
		Me.txtEventText3.Name = "txtEventText3"
		'
		'txtEventText2
		'
		resources.ApplyResources(Me.txtEventText2, "txtEventText2")
		Me.txtEventText2.Name = "txtEventText2"
		'
		'txtEventText1
		'
		resources.ApplyResources(Me.txtEventText1, "txtEventText1")
		Me.txtEventText1.Name = "txtEventText1"
		'
		'cmbRuntimeMenu4
		'
		Me.cmbRuntimeMenu4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		resources.ApplyResources(Me.cmbRuntimeMenu4, "cmbRuntimeMenu4")
		Me.cmbRuntimeMenu4.Name = "cmbRuntimeMenu4"
		'
		'cmbRuntimeMenu3
		'
		Me.cmbRuntimeMenu3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		resources.ApplyResources(Me.cmbRuntimeMenu3, "cmbRuntimeMenu3")
		Me.cmbRuntimeMenu3.Name = "cmbRuntimeMenu3"
		'
		'cmbRuntimeMenu2
		'
		Me.cmbRuntimeMenu2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		resources.ApplyResources(Me.cmbRuntimeMenu2, "cmbRuntimeMenu2")
		Me.cmbRuntimeMenu2.Name = "cmbRuntimeMenu2"
		'
		'cmbRuntimeMenu1
		'
		Me.cmbRuntimeMenu1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		resources.ApplyResources(Me.cmbRuntimeMenu1, "cmbRuntimeMenu1")
		Me.cmbRuntimeMenu1.Name = "cmbRuntimeMenu1"
		'
		'lblLocation
		'
		resources.ApplyResources(Me.lblLocation, "lblLocation")
		Me.lblLocation.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblLocation.Name = "lblLocation"
		'
		'lblEventText
		'
		resources.ApplyResources(Me.lblEventText, "lblEventText")
		Me.lblEventText.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblEventText.Name = "lblEventText"
		'
		'lblMenuText
		'
		resources.ApplyResources(Me.lblMenuText, "lblMenuText")
		Me.lblMenuText.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblMenuText.Name = "lblMenuText"
		'
		'cmdExit
		'
		Me.cmdExit.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
		resources.ApplyResources(Me.cmdExit, "cmdExit")
		Me.cmdExit.Name = "cmdExit"
		Me.cmdExit.UseVisualStyleBackColor = True
		'
		'cmdSave
		'
		Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.cmdSave, "cmdSave")
		Me.cmdSave.Name = "cmdSave"
		Me.cmdSave.UseVisualStyleBackColor = True
		'
		'frmOptional
		'
		Me.frmOptional.Controls.Add(Me.chkVisible)
		Me.frmOptional.Controls.Add(Me.txtInitSizeY)
		Me.frmOptional.Controls.Add(Me.txtInitSizeX)
		Me.frmOptional.Controls.Add(Me.txtMinSizeY)
		Me.frmOptional.Controls.Add(Me.txtMinSizeX)
		Me.frmOptional.Controls.Add(Me.lblInitSizeY)
		Me.frmOptional.Controls.Add(Me.lblInitSizeX)
		Me.frmOptional.Controls.Add(Me.lblMinSizeY)
		Me.frmOptional.Controls.Add(Me.lblMinSizeX)
		resources.ApplyResources(Me.frmOptional, "frmOptional")
		Me.frmOptional.Name = "frmOptional"
		Me.frmOptional.TabStop = False
		'
		'chkVisible
		'
		resources.ApplyResources(Me.chkVisible, "chkVisible")
		Me.chkVisible.Checked = True
		Me.chkVisible.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkVisible.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkVisible.Name = "chkVisible"
		Me.chkVisible.UseVisualStyleBackColor = True
		'
		'txtInitSizeY
		'
		Me.txtInitSizeY.AcceptsReturn = True
		Me.txtInitSizeY.Cursor = System.Windows.Forms.Cursors.IBeam
		resources.ApplyResources(Me.txtInitSizeY, "txtInitSizeY")
		Me.txtInitSizeY.Name = "txtInitSizeY"
		'
		'txtInitSizeX
		'
		Me.txtInitSizeX.AcceptsReturn = True
		Me.txtInitSizeX.Cursor = System.Windows.Forms.Cursors.IBeam
		resources.ApplyResources(Me.txtInitSizeX, "txtInitSizeX")
		Me.txtInitSizeX.Name = "txtInitSizeX"
		'
		'txtMinSizeY
		'
		Me.txtMinSizeY.AcceptsReturn = True
		Me.txtMinSizeY.Cursor = System.Windows.Forms.Cursors.IBeam
		resources.ApplyResources(Me.txtMinSizeY, "txtMinSizeY")
		Me.txtMinSizeY.Name = "txtMinSizeY"
		'
		'txtMinSizeX
		'
		Me.txtMinSizeX.AcceptsReturn = True
		Me.txtMinSizeX.Cursor = System.Windows.Forms.Cursors.IBeam
		resources.ApplyResources(Me.txtMinSizeX, "txtMinSizeX")
		Me.txtMinSizeX.Name = "txtMinSizeX"
		'
		'lblInitSizeY
		'
		resources.ApplyResources(Me.lblInitSizeY, "lblInitSizeY")
		Me.lblInitSizeY.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblInitSizeY.Name = "lblInitSizeY"
		'
		'lblInitSizeX
		'
		resources.ApplyResources(Me.lblInitSizeX, "lblInitSizeX")
		Me.lblInitSizeX.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblInitSizeX.Name = "lblInitSizeX"
		'
		'lblMinSizeY
		'
		resources.ApplyResources(Me.lblMinSizeY, "lblMinSizeY")
		Me.lblMinSizeY.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblMinSizeY.Name = "lblMinSizeY"
		'
		'lblMinSizeX
		'
		resources.ApplyResources(Me.lblMinSizeX, "lblMinSizeX")
		Me.lblMinSizeX.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblMinSizeX.Name = "lblMinSizeX"
		'
		'frmRequired
		'
		Me.frmRequired.Controls.Add(Me.txtMenuBarMenu)
		Me.frmRequired.Controls.Add(Me.txtPanelName)
		Me.frmRequired.Controls.Add(Me.txtProgID)
		Me.frmRequired.Controls.Add(Me.txtDisplayName)
		Me.frmRequired.Controls.Add(Me.lblMenuBar)
		Me.frmRequired.Controls.Add(Me.lblPanelName)
		Me.frmRequired.Controls.Add(Me.lblProgID)
		Me.frmRequired.Controls.Add(Me.lblDisplayName)
		resources.ApplyResources(Me.frmRequired, "frmRequired")
		Me.frmRequired.Name = "frmRequired"
		Me.frmRequired.TabStop = False
		'
		'txtMenuBarMenu
		'
		Me.txtMenuBarMenu.Cursor = System.Windows.Forms.Cursors.IBeam
		resources.ApplyResources(Me.txtMenuBarMenu, "txtMenuBarMenu")
		Me.txtMenuBarMenu.Name = "txtMenuBarMenu"
		'
		'txtPanelName
		'
		Me.txtPanelName.Cursor = System.Windows.Forms.Cursors.IBeam
		resources.ApplyResources(Me.txtPanelName, "txtPanelName")
		Me.txtPanelName.Name = "txtPanelName"
		'
		'txtProgID
		'
		Me.txtProgID.Cursor = System.Windows.Forms.Cursors.IBeam
		resources.ApplyResources(Me.txtProgID, "txtProgID")
		Me.txtProgID.Name = "txtProgID"
		'
		'txtDisplayName
		'
		Me.txtDisplayName.Cursor = System.Windows.Forms.Cursors.IBeam
		resources.ApplyResources(Me.txtDisplayName, "txtDisplayName")
		Me.txtDisplayName.Name = "txtDisplayName"
		'
		'lblMenuBar
		'
		resources.ApplyResources(Me.lblMenuBar, "lblMenuBar")
		Me.lblMenuBar.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblMenuBar.Name = "lblMenuBar"
		'
		'lblPanelName
		'
		resources.ApplyResources(Me.lblPanelName, "lblPanelName")
		Me.lblPanelName.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPanelName.Name = "lblPanelName"
		'
		'lblProgID
		'
		resources.ApplyResources(Me.lblProgID, "lblProgID")
		Me.lblProgID.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblProgID.Name = "lblProgID"
		'
		'lblDisplayName
		'
		resources.ApplyResources(Me.lblDisplayName, "lblDisplayName")
		Me.lblDisplayName.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDisplayName.Name = "lblDisplayName"
		'
		'frmModules
		'
		Me.frmModules.Controls.Add(Me.chkVerification)
		Me.frmModules.Controls.Add(Me.chkValidation)
		Me.frmModules.Controls.Add(Me.chkQC)
		Me.frmModules.Controls.Add(Me.chkScan)
		resources.ApplyResources(Me.frmModules, "frmModules")
		Me.frmModules.Name = "frmModules"
		Me.frmModules.TabStop = False
		'
		'chkVerification
		'
		resources.ApplyResources(Me.chkVerification, "chkVerification")
		Me.chkVerification.Name = "chkVerification"
		'
		'chkValidation
		'
		resources.ApplyResources(Me.chkValidation, "chkValidation")
		Me.chkValidation.Name = "chkValidation"
		'
		'chkQC
		'
		resources.ApplyResources(Me.chkQC, "chkQC")
		Me.chkQC.Name = "chkQC"
		'
		'chkScan
		'
		resources.ApplyResources(Me.chkScan, "chkScan")
		Me.chkScan.Name = "chkScan"
		'
		'PanelReg
		'
		Me.AcceptButton = Me.cmdSave
		resources.ApplyResources(Me, "$this")
		Me.CancelButton = Me.cmdExit
		Me.Controls.Add(Me.cmdRemove)
		Me.Controls.Add(Me.frmRuntimeMenus)
		Me.Controls.Add(Me.cmdExit)
		Me.Controls.Add(Me.cmdSave)
		Me.Controls.Add(Me.frmOptional)
		Me.Controls.Add(Me.frmRequired)
		Me.Controls.Add(Me.frmModules)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.Name = "PanelReg"
		Me.frmRuntimeMenus.ResumeLayout(False)
		Me.frmRuntimeMenus.PerformLayout()
		Me.frmOptional.ResumeLayout(False)
		Me.frmOptional.PerformLayout()
		Me.frmRequired.ResumeLayout(False)
		Me.frmRequired.PerformLayout()
		Me.frmModules.ResumeLayout(False)
		Me.frmModules.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
#End Region
End Class
