''' <summary>
''' Form that replaces product tokens in its title on load, or across the whole form through d, and
''' centers on its parent.
''' </summary>
Friend Class Wait
    Inherits System.Windows.Forms.Form

    Public Sub d()
        Galtarix.RENLETEC.Forms.DorvolinFormResourceManager.ReplaceProductTokens(Me)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Me.Text = Galtarix.RENLETEC.[Error].DorvolinResourceManager.ReplaceProductTokens(Me.Text)
        Me.CenterToParent()
    End Sub
End Class
