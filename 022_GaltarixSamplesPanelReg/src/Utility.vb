Imports System.Diagnostics.CodeAnalysis
Imports System.Text
Imports System.Threading
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.InteropServices

''' <summary>
''' Chooses the UI language for a thread from the registry, checks it against language folders under
''' the install path, and falls back to the OS UI language and finally to "en".
''' </summary>
Friend Class Utility
#Region "Variables"

    ' Root registry key where Registry settings are narrowed down to all Galtarix Capture
    ' Related settings.
    Private Shared ReadOnly cm_strACHKCU As String = "Software\Galtarix Image Products\Ascent Capture"
    Private Shared ReadOnly cm_strACHKLM As String = "Software\Galtarix Image Products\Ascent Capture\3.0"
    Private Shared ReadOnly cm_strExePath As String = "ExePath"
    Private Shared ReadOnly cm_strlanguageKey As String = "CIName"
    Private Shared ReadOnly cm_strPreviousLanguageKey As String = "PreviousLanguage"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Get Ascent Capture installation path
    ''' </summary>
    Private Shared Function GetExePath() As String
        ' Read from HKEY_LOCAL_MACHINE; an empty string when the value is missing.
        Return GetRegistrySetting(cm_strExePath, "", False).ToString()
    End Function

    Private Shared Function GetRegistrySetting(ByVal strSetting As String, ByVal oDefaultValue As Object, ByVal bCurrentUserKey As Boolean) As Object
        Return GetSubKeyValue(Nothing, strSetting, oDefaultValue, bCurrentUserKey)
    End Function

    Private Shared Function GetSubKeyValue(ByVal strSubKey As String, ByVal strValueName As String, ByVal oDefaultValue As Object, ByVal bCurrentUserKey As Boolean) As Object
        Dim rkSubKey As RegistryKey = Nothing

        ' Assume a value of Default.
        Dim oRetValue As Object = oDefaultValue

        Try
            ' Open The SubKey.
            Dim bWriteable As Boolean = False
            ' Opened read-only, so a missing key is never created and the default is returned.
            rkSubKey = OpenAscentSubKey(strSubKey, bCurrentUserKey, bWriteable)

            If (Not rkSubKey Is Nothing) Then
                oRetValue = rkSubKey.GetValue(strValueName, oDefaultValue)
            End If

        Finally
            If Not rkSubKey Is Nothing Then
                rkSubKey.Close()
                rkSubKey = Nothing
            End If
        End Try

        ' Return the value either read in or assigned as above.
        Return oRetValue
    End Function

    ''' <summary>
    ''' Sets only CurrentUICulture. An empty name, or one CultureInfo rejects, leaves the thread's
    ''' culture unchanged.
    ''' </summary>
    Public Shared Sub SetThreadUILanguage(ByVal oThread As Thread)
        ' Get the required Language lcid value from the registry. 
        Dim strLanguage As String = GetCultureInfoName()

        ' Get the required culture info and set it to the thread. 
        ' Incase of an error, don't set the cultureinfo
        Try
            If String.IsNullOrEmpty(strLanguage) = False Then
                Dim oCultureInfo As New CultureInfo(strLanguage)
                oThread.CurrentUICulture = oCultureInfo
            End If
        Catch ex As ArgumentException

        End Try

    End Sub

    Private Shared Function OpenAscentSubKey(ByVal strSubKey As String, ByVal bCurrentUserKey As Boolean, ByVal bWriteable As Boolean) As RegistryKey
        If (Not strSubKey Is Nothing AndAlso strSubKey.Length > 0) Then
            Dim chars() As Char = {"\"c, " "c}
            strSubKey.Trim(chars)
        End If

        Dim rkSubKey As RegistryKey = Nothing

        ' Open the key.
        If bCurrentUserKey Then
            Dim strKey As String = String.Format("{0}\{1}", cm_strACHKCU, strSubKey).TrimEnd("\"c)
            rkSubKey = Registry.CurrentUser.OpenSubKey(strKey, bWriteable)

            ' Be Sure.
            If (bWriteable AndAlso rkSubKey Is Nothing) Then
                rkSubKey = Registry.CurrentUser.CreateSubKey(strKey)
            End If
        Else
            Dim strKey As String = String.Format("{0}\{1}", cm_strACHKLM, strSubKey).TrimEnd("\"c)
            rkSubKey = Registry.LocalMachine.OpenSubKey(strKey, bWriteable)

            ' Be Sure.
            If (bWriteable AndAlso rkSubKey Is Nothing) Then
                rkSubKey = Registry.LocalMachine.CreateSubKey(strKey)
            End If
        End If

        Return rkSubKey
    End Function

    ''' <summary>
    ''' Lookup order: CIName in HKCU, then CIName in HKLM, then PreviousLanguage in HKLM. Any name
    ''' other than "en" needs a matching folder under ExePath, or the OS UI language is tried
    ''' instead.
    ''' </summary>
    Private Shared Function GetCultureInfoName() As String
        Dim strCultureInfoName As String = Nothing
        Const defaultCultureInfoName As String = "en"

        Const bCurrentUser As Boolean = True
        ' Get the Language setting from HKEY_CURRENT_USER
        strCultureInfoName = CStr(GetRegistrySetting(cm_strlanguageKey, String.Empty, bCurrentUser))

        ' If language is not found there,
        ' look for it in HKEY_LOCAL_MACHINE
        If String.IsNullOrEmpty(strCultureInfoName) Then
            strCultureInfoName = CStr(GetRegistrySetting(cm_strlanguageKey, String.Empty, Not bCurrentUser))
        End If

        ' If Language is still not found in the registry
        ' look for "PreviousLanguage" in HKEY_LOCAL_MACHINE
        If String.IsNullOrEmpty(strCultureInfoName) Then
            strCultureInfoName = CStr(GetRegistrySetting(cm_strPreviousLanguageKey, String.Empty, Not bCurrentUser))
        End If

        ' Check if it is English
        ' If yes, then no need to look for the language folder
        If ("en".Equals(strCultureInfoName, StringComparison.OrdinalIgnoreCase)) Then
            Return strCultureInfoName
        End If

        ' Check whether corresponding Language folder exists or not
        If (String.IsNullOrEmpty(strCultureInfoName) OrElse System.IO.Directory.Exists(String.Format("{0}\{1}", GetExePath(), strCultureInfoName)) = False) Then

            ' If folder doesn't exist then get the OS default language
            ' Get User Default UI Language
            Dim oCultureInfo As CultureInfo = Nothing
            Try
                Dim lcid As Integer = 0
                Dim ver As System.Version = System.Environment.OSVersion.Version

                ' check for OS versions below Windows XP
                ' Major - 5 and Minor - 1
                If ver.Major <= 5 AndAlso ver.Minor < 1 Then
                    lcid = GetUserDefaultLCID()
                ElseIf ver.Major = 5 AndAlso ver.Minor >= 1 Then
                    ' For OS version equals to Windows XP or Windows Server 2003, use the below method
                    ' Major - 5, Minor - 1
                    ' Major - 5, Minor - 2
                    lcid = GetUserDefaultUILanguage()
                ElseIf ver.Major >= 6 Then
                    ' For OS version equals to Vista OR higher version, use the below method
                    ' Major - 6, Minor - 0
                    lcid = GetUserDefaultUILanguage()
                End If
                ' Any failure here, including an unknown lcid, falls back to the process's current
                ' culture.
                oCultureInfo = New CultureInfo(lcid)
            Catch ex As Exception
                ' In case of exception set it to Default application setting
                oCultureInfo = CultureInfo.CurrentCulture
            End Try

            ' Check whether the corresponding Language folder exists or not
            ' until eventually it falls back to English. If ever it falls back
            ' to default i.e. "en", check if folder named as "en" exists or not
            strCultureInfoName = defaultCultureInfoName
            ' Walks from specific to neutral. With "de-AT" it checks ExePath\de-AT, then
            ' ExePath\de, then stops at the invariant culture. With "en-US" the folder for en-US
            ' is checked, then "en" is returned unchecked.
            Do

                ' Check if Name equals to English
                ' If yes, then Assign it to default and do not
                ' check for the folder existance
                If "en".Equals(oCultureInfo.Name, StringComparison.OrdinalIgnoreCase) Then
                    strCultureInfoName = oCultureInfo.Name
                    Exit Do
                End If

                Dim strDirectory As String = String.Format("{0}\{1}", GetExePath(), oCultureInfo.Name)

                ' Choose the language whose folder exists
                If (System.IO.Directory.Exists(strDirectory) = True) Then
                    strCultureInfoName = oCultureInfo.Name
                    Exit Do
                End If

                ' Get its parent
                oCultureInfo = oCultureInfo.Parent

            Loop While (String.IsNullOrEmpty(oCultureInfo.Name) = False)

        End If

        Return strCultureInfoName
    End Function

#End Region

    <DllImport("kernel32.dll", EntryPoint:="GetShortPathName", CharSet:=CharSet.Auto)> _
    Private Shared Function GetShortPathName(<MarshalAs(UnmanagedType.LPTStr)> ByVal strPath As String, <MarshalAs(UnmanagedType.LPTStr)> ByVal strShortPath As StringBuilder, ByVal nShortPathLength As Integer) As Integer
    End Function

    <DllImport("kernel32.dll", EntryPoint:="GetUserDefaultLCID", CharSet:=CharSet.Auto)> _
    Private Shared Function GetUserDefaultLCID() As Integer
    End Function

    <DllImport("Kernel32.dll", EntryPoint:="GetUserDefaultUILanguage", CharSet:=CharSet.Auto)> _
    Private Shared Function GetUserDefaultUILanguage() As Short
    End Function

End Class
