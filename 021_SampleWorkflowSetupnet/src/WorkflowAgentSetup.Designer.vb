Partial Class WorkflowAgentSetup
    Inherits System.Windows.Forms.Form

    'Clean up any resources being used.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WorkflowAgentSetup))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblConfidence = New System.Windows.Forms.Label()
        Me.SliderConfidence = New System.Windows.Forms.TrackBar()
        Me.OptSkipManual = New System.Windows.Forms.RadioButton()
        Me.OptManuallyValidate = New System.Windows.Forms.RadioButton()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdHelp = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        CType(Me.SliderConfidence, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblConfidence)
        Me.GroupBox1.Controls.Add(Me.SliderConfidence)
        Me.GroupBox1.Controls.Add(Me.OptSkipManual)
        Me.GroupBox1.Controls.Add(Me.OptManuallyValidate)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'lblConfidence
        '
        resources.ApplyResources(Me.lblConfidence, "lblConfidence")
        Me.lblConfidence.Name = "lblConfidence"
        '
        'SliderConfidence
        '
        resources.ApplyResources(Me.SliderConfidence, "SliderConfidence")
        Me.SliderConfidence.Maximum = 100
        Me.SliderConfidence.Name = "SliderConfidence"
        Me.SliderConfidence.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'OptSkipManual
        '
        resources.ApplyResources(Me.OptSkipManual, "OptSkipManual")
        Me.OptSkipManual.Name = "OptSkipManual"
        '
        'OptManuallyValidate
        '
        resources.ApplyResources(Me.OptManuallyValidate, "OptManuallyValidate")
        Me.OptManuallyValidate.Name = "OptManuallyValidate"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.Name = "cmdCancel"
        '
        'cmdHelp
        '
        resources.ApplyResources(Me.cmdHelp, "cmdHelp")
        Me.cmdHelp.Name = "cmdHelp"
        '
        'WorkflowAgentSetup
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WorkflowAgentSetup"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.SliderConfidence, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents OptManuallyValidate As System.Windows.Forms.RadioButton
    Friend WithEvents OptSkipManual As System.Windows.Forms.RadioButton
    Friend WithEvents SliderConfidence As System.Windows.Forms.TrackBar
    Friend WithEvents lblConfidence As System.Windows.Forms.Label

End Class
