''' <summary>
''' Returns the currently active native window as an IWin32Window so dialogs can be owned by it; a
''' missing native library or entry point yields Nothing instead of an exception.
''' </summary>
Friend Module UnsafeNativeMethods
    <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="GetActiveWindow")> _
  Public Function NativeGetActiveWindow() As IntPtr

    End Function

    Public Function GetActiveWindow() As System.Windows.Forms.IWin32Window
        Try
            Return New WindowWrapper(NativeGetActiveWindow())
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            Return Nothing ' no user32 (Mono): the dialog gets no owner
        End Try
    End Function

    ''' <summary>
    ''' Minimal IWin32Window around a raw handle; it neither checks nor releases that handle.
    ''' </summary>
    Public Class WindowWrapper
        Implements System.Windows.Forms.IWin32Window
        Public Sub New(ByVal handle As IntPtr)
            m_handle = handle
        End Sub
        Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return m_handle
            End Get
        End Property

        Private m_handle As IntPtr
    End Class
End Module
