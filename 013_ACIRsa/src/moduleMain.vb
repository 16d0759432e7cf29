' Holds a shared command-line flag and Win32 window declarations, along with the GetWindow and
' ShowWindow code constants. The Declare imports take window handles as Integer, while IsIconic
' takes an IntPtr.
Option Strict On
Imports Galtarix.RENLETEC.Configuration
Imports ACIRsa.My.Resources

Module moduleMain
    Public g_bFromCommandLine As Boolean

    Private Declare Function GetWindow Lib "User32" (ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer
    Private Declare Function ShowWindow Lib "User32" ( _
        ByVal hwnd As Integer, _
        ByVal nCmdShow As Integer) As Integer
    ''' <summary>
    ''' ANSI variant: the caller passes a preallocated String of cch characters for the title to be
    ''' copied into, and the return value is the number of characters copied.
    ''' </summary>
    Private Declare Function GetWindowText Lib "User32" Alias _
        "GetWindowTextA" (ByVal hwnd As Integer, _
        ByVal lpString As String, ByVal cch As Integer) As Integer
    <System.Runtime.InteropServices.DllImport("user32")> _
    Private Function IsIconic(ByVal hwnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' GetWindow relation codes; GW_MAX repeats the highest code, GW_CHILD.
    ''' </summary>
    Const GW_HWNDFIRST As Short = 0
    Const GW_HWNDLAST As Short = 1
    Const GW_HWNDNEXT As Short = 2
    Const GW_HWNDPREV As Short = 3
    Const GW_OWNER As Short = 4
    Const GW_CHILD As Short = 5
    Const GW_MAX As Short = 5
    ''' <summary>
    ''' ShowWindow commands; SW_MAXIMIZE shares 3 with SW_SHOWMAXIMIZED, and SW_MAX repeats the
    ''' highest, SW_SHOWDEFAULT.
    ''' </summary>
    Const SW_HIDE As Short = 0
    Const SW_SHOWNORMAL As Short = 1
    Const SW_SHOWMINIMIZED As Short = 2
    Const SW_SHOWMAXIMIZED As Short = 3
    Const SW_MAXIMIZE As Short = 3
    Const SW_SHOWNOACTIVATE As Short = 4
    Const SW_SHOW As Short = 5
    Const SW_MINIMIZE As Short = 6
    Const SW_SHOWMINNOACTIVE As Short = 7
    Const SW_SHOWNA As Short = 8
    Const SW_RESTORE As Short = 9
    Const SW_SHOWDEFAULT As Short = 10
    Const SW_MAX As Short = 10
End Module
