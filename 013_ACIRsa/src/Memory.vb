' Owns one block of unmanaged memory, allocated with LocalAlloc in the constructor and freed with
' LocalFree in Dispose. Callers pass its address on through ToIntPtr or ToInt32 while the object
' is alive; after Dispose the address reads as zero.
Imports System.Runtime.InteropServices 

Public Class Memory
    Implements IDisposable

    Private Const LMEM_FIXED As Integer = 0
    Private Const LMEM_ZEROINIT As Integer = &H40
    Private Const LPTR As Integer = LMEM_FIXED Or LMEM_ZEROINIT

    <DllImport("kernel32", SetLastError:=True)> _
    Private Shared Function LocalAlloc(ByVal uFlags As Integer, ByVal uBytes As Integer) As IntPtr
    End Function

    <DllImport("kernel32", SetLastError:=True)> _
    Private Shared Function LocalFree(ByVal hMem As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Zero when LocalAlloc failed or after Dispose, so a repeated Dispose frees nothing.
    ''' </summary>
    Private hLocal As IntPtr

    Public Sub New(ByVal cb As Integer)
        ' LMEM_FIXED is zero, so this asks for a fixed block filled with zeros.
        hLocal = LocalAlloc(LMEM_ZEROINIT, cb)
    End Sub

    Public Function ToIntPtr() As IntPtr
        Return hLocal
    End Function

    Public Function ToInt32() As Integer
        Return hLocal.ToInt32
    End Function

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If hLocal <> IntPtr.Zero Then
            LocalFree(hLocal)
            hLocal = IntPtr.Zero
        End If
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
