Partial Class SharePointTreeView
    Inherits System.Windows.Forms.TreeView

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SharePointImageList As System.Windows.Forms.ImageList

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' for UserControl.
    ' Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SharePointImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'SharePointImageList
        '
        Me.SharePointImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.SharePointImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.SharePointImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'SharePointTreeView1
        '
        Me.HideSelection = False
        Me.ImageIndex = 0
        Me.ImageList = Me.SharePointImageList
        Me.LineColor = System.Drawing.Color.Black
        Me.SelectedImageIndex = 0
        Me.ResumeLayout(False)

    End Sub

End Class
