' Shared helpers for interactive sign-in to a SharePoint site and for opening context help.
' InteractiveLogin tries a plain connection first and falls back to a claims-based web login,
' showing each failure in a message box before rethrowing it so callers still see it. ShowHelp
' loads a help interop assembly by reflection once, caches the assembly, type and instance in
' shared fields, and calls its ShowHelp method for a topic id.
Imports Microsoft.Win32
Imports System.Reflection
Imports System.IO
Imports System.Windows.Forms
Imports Galtarix.SharePoint.Connector

Friend Class SpUtils
    Private Const AscentRegKey As String = "Software\Galtarix Image Products\Ascent Capture\3.0"
    Private Shared sm_oKHelpFinder As System.Reflection.Assembly = Nothing
    Private Shared sm_oTypeChmHlp As System.Type = Nothing
    Private Shared sm_oChmHlp As Object = Nothing

    ''' <summary>
    ''' Folder that should hold the help interop assembly and Admin.exe. It stays empty if neither
    ''' the startup folder nor the registry supplies a path.
    ''' </summary>
    Private Shared sm_strCaptureExePath As String = ""   'Capture's exe path
    Friend Shared Sub InteractiveLogin(ByVal connector As Galtarix.SharePoint.Connector.Connector, ByVal url As System.Uri)
        Try
            ' The first attempt passes no credentials with the fifth argument True. Only an
            ' UnauthorizedException leads on to the claims login below.
            connector.Connect(Nothing, Nothing, url, Nothing, True, Nothing, Nothing, True)
        Catch oUnauthorizeException As Galtarix.SharePoint.Connector.UnauthorizedException
            Dim oLogin As New Galtarix.SharePoint.Connector.UI.Login
            Try
                Dim oClaimCookies As System.Net.CookieCollection = oLogin.ClaimsBasedWebLogin(url)
                If Not oClaimCookies Is Nothing Then
                    ' Retries in "Claim" mode with the cookies from the web login. An exception
                    ' thrown here is not caught by the outer ConnectionTargetException or
                    ' ArgumentException handlers, because those are sibling Catch clauses of the
                    ' same Try.
                    connector.Connect(Nothing, Nothing, url, Nothing, False, "Claim", oClaimCookies, True)
                Else
                    MessageBox.Show(My.Resources.AccessDenied, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Rethrows the original UnauthorizedException when the login window returned
                    ' no cookies.
                    Throw
                End If
            Catch oClaimsException As Galtarix.SharePoint.Connector.UI.Exceptions.ClaimsException
                'Authentication failed
                MessageBox.Show(String.Format(My.Resources.ClaimsAuthenticationsFail, url.ToString()), My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Throw
            Catch oUnsupportedException As Galtarix.SharePoint.Connector.UI.Exceptions.UnsupportedException
                MessageBox.Show(oUnsupportedException.Message, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Throw
            End Try
        Catch e As Galtarix.SharePoint.Connector.ConnectionTargetException
            MessageBox.Show(My.Resources.ErrorConnecting & e.Message, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw
        Catch e As ArgumentException
            MessageBox.Show(My.Resources.InvalidUrl, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw
        End Try
    End Sub

    Friend Shared Sub ShowHelp(ByVal nHelpID As Integer)

        Try
            ' Loading happens once. A failure before sm_oKHelpFinder is assigned leaves it
            ' Nothing, so the next call tries again.
            If sm_oKHelpFinder Is Nothing Then
                If File.Exists(Application.StartupPath & "\Galtarix.KHelpFinder.Interop.dll") Then
                    sm_strCaptureExePath = Application.StartupPath
                Else
                    'the dll is not in the current folder
                    Dim oKey As RegistryKey
                    oKey = Registry.LocalMachine.OpenSubKey(AscentRegKey)
                    If Not oKey Is Nothing Then
                        ' Falls back to the ExePath value under the machine-wide registry key.
                        sm_strCaptureExePath = TryCast(oKey.GetValue("ExePath"), String)
                        oKey.Close()
                    End If
                End If

                sm_oKHelpFinder = Assembly.LoadFrom(sm_strCaptureExePath & "\Galtarix.KHelpFinder.Interop.dll")
                sm_oTypeChmHlp = sm_oKHelpFinder.GetType("Galtarix.KHelpFinder.KChmHlpClass")
                sm_oChmHlp = Activator.CreateInstance(sm_oTypeChmHlp)
            End If

            If Not sm_oTypeChmHlp Is Nothing Then
                Dim oMethod As System.Reflection.MethodInfo = sm_oTypeChmHlp.GetMethod("ShowHelp")

                If Not oMethod Is Nothing Then
                    ' Calls the method late-bound, passing the Admin.exe path in that folder and
                    ' the topic id.
                    oMethod.Invoke(sm_oChmHlp, New Object() {System.IO.Path.Combine(sm_strCaptureExePath, "Admin.exe"), nHelpID})
                End If
            End If

        Catch
            ' Any failure in locating, loading or calling the helper ends here and is not
            ' rethrown.
            MessageBox.Show(My.Resources.SeeReleaseNotes, My.Resources.MessageTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub
End Class
