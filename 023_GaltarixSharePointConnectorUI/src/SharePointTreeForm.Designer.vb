<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SharePointTreeForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SharePointTreeForm))
        Dim SharePointLocation1 As Galtarix.SharePoint.Connector.SharePointLocation = New Galtarix.SharePoint.Connector.SharePointLocation
        Me.buttonOk = New System.Windows.Forms.Button
        Me.buttonCancel = New System.Windows.Forms.Button
        Me.sharePointTreeView = New Galtarix.SharePoint.Connector.UI.SharePointTreeView
        Me.SuspendLayout()
        '
        'buttonOk
        '
        resources.ApplyResources(Me.buttonOk, "buttonOk")
        Me.buttonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonOk.Name = "buttonOk"
        Me.buttonOk.UseVisualStyleBackColor = True
        '
        'buttonCancel
        '
        resources.ApplyResources(Me.buttonCancel, "buttonCancel")
        Me.buttonCancel.CausesValidation = False
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'sharePointTreeView
        '
        resources.ApplyResources(Me.sharePointTreeView, "sharePointTreeView")
        Me.sharePointTreeView.Connector = Nothing
        Me.sharePointTreeView.IncludeHidden = False
        Me.sharePointTreeView.ItemLimit = 2147483647
        Me.sharePointTreeView.LibraryBaseTypes = CType(16, Galtarix.SharePoint.Connector.BackendLibrary.LibraryBaseType)
        Me.sharePointTreeView.Name = "sharePointTreeView"
        Me.sharePointTreeView.ContainerTypes = CType(273, Galtarix.SharePoint.ConnectorInterface.IBackendContainer.TypeEnum)
        SharePointLocation1.FolderNames = ""
        SharePointLocation1.FolderSeparator = Global.Microsoft.VisualBasic.ChrW(47)
        SharePointLocation1.LibraryDisplayName = ""
        SharePointLocation1.LibraryId = ""
        SharePointLocation1.TargetUrl = Nothing
        Me.sharePointTreeView.Selected = SharePointLocation1
        '
        'SharePointTreeForm
        '
        Me.AcceptButton = Me.buttonOk
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.buttonCancel
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonOk)
        Me.Controls.Add(Me.sharePointTreeView)
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SharePointTreeForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents buttonOk As System.Windows.Forms.Button
    Friend WithEvents buttonCancel As System.Windows.Forms.Button
    Public WithEvents sharePointTreeView As Galtarix.SharePoint.Connector.UI.SharePointTreeView
End Class
