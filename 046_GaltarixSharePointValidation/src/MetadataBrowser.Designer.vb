<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MetadataBrowser
    Inherits Interfaces.BrowseControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MetadataBrowser))
        Me.metadataViewer = New Galtarix.SharePoint.Connector.UI.ManagedMetadataViewer(Me.components)
        Me.selectButton = New System.Windows.Forms.Button
        Me.addButton = New System.Windows.Forms.Button
        Me.tlpLayout = New System.Windows.Forms.TableLayoutPanel
        Me.tlpLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'metadataViewer
        '
        resources.ApplyResources(Me.metadataViewer, "metadataViewer")
        Me.metadataViewer.Name = "metadataViewer"
        '
        'selectButton
        '
        resources.ApplyResources(Me.selectButton, "selectButton")
        Me.selectButton.Name = "selectButton"
        Me.selectButton.UseVisualStyleBackColor = True
        '
        'addButton
        '
        resources.ApplyResources(Me.addButton, "addButton")
        Me.addButton.Name = "addButton"
        Me.tlpLayout.SetRowSpan(Me.addButton, 2)
        Me.addButton.UseVisualStyleBackColor = True
        '
        'tlpLayout
        '
        resources.ApplyResources(Me.tlpLayout, "tlpLayout")
        Me.tlpLayout.Controls.Add(Me.selectButton, 0, 0)
        Me.tlpLayout.Controls.Add(Me.addButton, 1, 0)
        Me.tlpLayout.Name = "tlpLayout"
        '
        'MetadataBrowser
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpLayout)
        Me.Controls.Add(Me.metadataViewer)
        Me.Name = "MetadataBrowser"
        Me.tlpLayout.ResumeLayout(False)
        Me.tlpLayout.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents metadataViewer As Galtarix.SharePoint.Connector.UI.ManagedMetadataViewer
    Friend WithEvents selectButton As System.Windows.Forms.Button
    Friend WithEvents addButton As System.Windows.Forms.Button
    Friend WithEvents tlpLayout As System.Windows.Forms.TableLayoutPanel

End Class
