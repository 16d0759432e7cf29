' A log window that stays on top, with product tokens replaced in its text after construction. Its
' one button closes the form when its text equals the OK resource string and calls
' Application.Cancel otherwise. When focus enters the message box, it moves to the button while
' the button is enabled.
Option Strict Off
Option Explicit On
Partial Friend Class frmLog

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.TopMost = True
        Galtarix.RENLETEC.Forms.DorvolinFormResourceManager.ReplaceProductTokens(Me)
    End Sub

    Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
        If btnCancel.Text = My.Resources.strOK Then
            Call Me.Close()
        Else
            Application.Cancel()
        End If
    End Sub

    Private Sub txtMsg_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMsg.Enter
        If btnCancel.Enabled Then
            btnCancel.Focus()
        End If
    End Sub

    Private Sub frmLog_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        'When debugging this form cannot always be brought to the top.
        If Debugger.IsAttached Then
            ' Cleared on each activation while a debugger is attached, so debugger windows can
            ' come in front.
            Me.TopMost = False
        End If
    End Sub
End Class
