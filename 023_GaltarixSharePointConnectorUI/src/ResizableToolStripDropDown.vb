Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' Drop-down whose hosted controls fill it, and which the user can resize by dragging its
''' bottom-right corner.
''' </summary>
Public Class ResizableToolStripDropDown
    Inherits ToolStripDropDown

    ''' <summary>
    ''' Side of the square in the bottom-right corner where a press starts a resize; twice this, 16
    ''' pixels, is also the smallest width and height a drag can give.
    ''' </summary>
    Private Const GripSize As Integer = 8
    Private _resizeStart As Point
    Private _sizeAtStart As Size
    Private _resizing As Boolean

    Public Sub New()
        ' Without AutoSize the drop-down keeps the size a drag sets instead of fitting itself to
        ' its items.
        AutoSize = False
        Padding = Padding.Empty
        Margin = Padding.Empty
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        MyBase.OnSizeChanged(e)
        For Each item As ToolStripItem In Items
            ' Every item gets the whole client area, so hosted controls follow each resize.
            item.Size = ClientSize
        Next
    End Sub

    Private Function InGrip(ByVal location As Point) As Boolean
        ' With a client size of 200 by 100, presses at X 192 or more and Y 92 or more are in the
        ' grip.
        Return location.X >= ClientSize.Width - GripSize AndAlso location.Y >= ClientSize.Height - GripSize
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        If InGrip(e.Location) Then
            _resizing = True
            ' Screen positions, so the drag delta does not depend on the drop-down's own
            ' coordinates.
            _resizeStart = Control.MousePosition
            _sizeAtStart = Size
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        If _resizing Then
            Dim now As Point = Control.MousePosition
            ' From 200 by 100, moving the mouse 30 right and 90 up gives 230 by 16, the height
            ' held at the minimum.
            Size = New Size(Math.Max(GripSize * 2, _sizeAtStart.Width + now.X - _resizeStart.X),
                            Math.Max(GripSize * 2, _sizeAtStart.Height + now.Y - _resizeStart.Y))
        Else
            Cursor = If(InGrip(e.Location), Cursors.SizeNWSE, Cursors.Default)
        End If
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        _resizing = False
        MyBase.OnMouseUp(e)
    End Sub

End Class
