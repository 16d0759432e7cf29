''' <summary>
''' This form simply displays a SharePointTreeView control on 
''' a form, along with standard OK and Cancel buttons.
''' </summary>
''' <remarks></remarks>
Public Class SharePointTreeForm

    ''' <summary>
    ''' Center the buttons at the bottom of the form
    ''' </summary>
    ''' <param name="sender">Not used</param>
    ''' <param name="e">Not used</param>
    ''' <remarks></remarks>
    Private Sub SharePointTreeFormSizeChanged(ByVal sender As Object, _
                                              ByVal e As System.EventArgs) _
                                              Handles Me.SizeChanged

        ' Place the buttons in the center of the form horizontally
        Dim centerX As Double = Me.Width / 2
        ' Find how much width there is to work with over and above the width of the
        ' two buttons, and then divide that space into sections
        Dim buttonSpacing As Double = (sharePointTreeView.Width - buttonOk.Width - _
                                       buttonCancel.Width) / 4
        ' OK's right edge sits half a spacing left of centre, so the gap between the buttons is
        ' one spacing. Example: tree 400, buttons 75 each, spacing 62.5; form width 420 gives left
        ' 103.75, rounded to 104.
        buttonOk.Left = CType(centerX - buttonOk.Width - buttonSpacing / 2, Integer)
        ' Cancel's left edge sits half a spacing right of centre. With the same numbers, 241.25
        ' rounds to 241.
        buttonCancel.Left = CType(centerX + buttonSpacing / 2, Integer)

    End Sub

End Class
