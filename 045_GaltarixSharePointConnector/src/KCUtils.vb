' Finds the capture server path from one of two sources. It first loads an SDK assembly by
' reflection and reads a ServerPath property from a new CaptureInfo instance. It then falls back
' to a machine-wide registry value of the same name. The method returns Nothing when neither
' source yields a string.
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Security.AccessControl

''' <summary>
''' utils on KC SDK
''' </summary>
''' <remarks></remarks>
Public Class KCUtils
    ''' <summary>
    ''' The registry key is opened under HKEY_LOCAL_MACHINE, so the fallback reads a machine-wide
    ''' value rather than a per-user one.
    ''' </summary>
    Const AscentRegKey As String = "Software\Galtarix Image Products\Ascent Capture\3.0"
    Const ServerPathValName As String = "ServerPath"

    ''' <summary>
    ''' get the KC server path, 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetServerPath() As String

        Dim AscentServerPath As String = Nothing

        ' Any failure here is swallowed: missing assembly, missing type or property, or a
        ' constructor error. Each of these leaves the path Nothing and leads to the registry
        ' lookup.
        Try
            Dim captureInfoObj As Object
            Dim CaptureInfoType As Type
            Dim asm As Reflection.Assembly = Reflection.Assembly.Load("Galtarix.SDK.CaptureInfo")
            CaptureInfoType = asm.GetType("Galtarix.SDK.CaptureInfo.CaptureInfo")
            captureInfoObj = Activator.CreateInstance(CaptureInfoType)
            Dim ServerPathProp As PropertyInfo = CaptureInfoType.GetProperty(ServerPathValName)
            ' TryCast yields Nothing for a non-string value, which also sends control to the
            ' registry.
            AscentServerPath = TryCast(ServerPathProp.GetValue(captureInfoObj, Nothing), String)
        Catch ex As Exception
        End Try

        If AscentServerPath Is Nothing Then 'try the registry
            Using KCRegKey As RegistryKey = Registry.LocalMachine.OpenSubKey(AscentRegKey)
                ' OpenSubKey returns Nothing for an absent key; the result then stays Nothing.
                If KCRegKey IsNot Nothing Then
                    AscentServerPath = TryCast(KCRegKey.GetValue(ServerPathValName), String)
                End If
            End Using
        End If

        Return AscentServerPath
    End Function

End Class
