<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FieldProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FieldProperties))
        Me.lblMaxDropdown = New System.Windows.Forms.Label()
        Me.maxDropdown = New System.Windows.Forms.NumericUpDown()
        Me.maxSuggestions = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.tlpLayout = New System.Windows.Forms.TableLayoutPanel()
        CType(Me.maxDropdown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.maxSuggestions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMaxDropdown
        '
        resources.ApplyResources(Me.lblMaxDropdown, "lblMaxDropdown")
        Me.lblMaxDropdown.Name = "lblMaxDropdown"
        '
        'maxDropdown
        '
        resources.ApplyResources(Me.maxDropdown, "maxDropdown")
        Me.maxDropdown.Name = "maxDropdown"
        '
        'maxSuggestions
        '
        resources.ApplyResources(Me.maxSuggestions, "maxSuggestions")
        Me.maxSuggestions.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.maxSuggestions.Name = "maxSuggestions"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'btnUpdate
        '
        resources.ApplyResources(Me.btnUpdate, "btnUpdate")
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Name = "btnOk"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'tlpLayout
        '
        resources.ApplyResources(Me.tlpLayout, "tlpLayout")
        Me.tlpLayout.Controls.Add(Me.lblMaxDropdown, 0, 0)
        Me.tlpLayout.Controls.Add(Me.maxDropdown, 1, 0)
        Me.tlpLayout.Controls.Add(Me.Label2, 0, 1)
        Me.tlpLayout.Controls.Add(Me.maxSuggestions, 1, 1)
        Me.tlpLayout.Controls.Add(Me.btnUpdate, 0, 2)
        Me.tlpLayout.Name = "tlpLayout"
        '
        'FieldProperties
        '
        Me.AcceptButton = Me.btnOk
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.tlpLayout)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FieldProperties"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        CType(Me.maxDropdown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.maxSuggestions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpLayout.ResumeLayout(False)
        Me.tlpLayout.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblMaxDropdown As System.Windows.Forms.Label
    Friend WithEvents maxDropdown As System.Windows.Forms.NumericUpDown
    Friend WithEvents maxSuggestions As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents tlpLayout As TableLayoutPanel

End Class
