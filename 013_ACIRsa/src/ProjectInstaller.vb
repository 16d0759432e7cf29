' Installs the program as a Windows service that starts automatically under LocalSystem, then
' rewrites the service's command line in the registry. Install lets the base installer register
' the service first and only then opens the service's key and replaces ImagePath, because the key
' does not have to exist before that step.
Imports System
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports Galtarix.UnattendedModules
Imports Galtarix.RENLETEC.Configuration

<RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer
    Implements IProjectInstaller

#Region " Designer Generated Code "

    'Required by the Component Designer
    Friend WithEvents serviceProcessInstaller As ServiceProcessInstaller
    ''' <summary>
    ''' Its ServiceName also builds the registry path in Install, so a rename here moves that path
    ''' too.
    ''' </summary>
    Friend WithEvents _serviceInstaller As ServiceInstaller
    Private components As IContainer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Installer overrides Dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' NOTE: the following procedure is required by the Component Designer
    ' You can modify this procedure using the Component Designer
    '  Do not use the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.serviceProcessInstaller = New System.ServiceProcess.ServiceProcessInstaller
        Me._serviceInstaller = New System.ServiceProcess.ServiceInstaller
        '
        'serviceProcessInstaller
        '
        Me.serviceProcessInstaller.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        serviceProcessInstaller.Password = Nothing
        serviceProcessInstaller.Username = Nothing
        '
        'serviceInstaller
        '
        Me._serviceInstaller.Description = "ACIS Remote Synchronization Agent"
        Me._serviceInstaller.DisplayName = "ACIS Remote Synchronization Agent"
        Me._serviceInstaller.ServiceName = "ACIS Remote Synchronization Agent"
        Me._serviceInstaller.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        ' Add installers to collection.
        Me.Installers.Add(Me.serviceProcessInstaller)
        Me.Installers.Add(Me._serviceInstaller)
    End Sub

#End Region

#Region "Public Service Installer that implements IProjectInstaller"
    ''' <summary>
    ''' Hands IProjectInstaller callers the service installer that InitializeComponent built, with
    ''' its settings intact.
    ''' </summary>
    Public ReadOnly Property ServiceInstaller() As ServiceInstaller Implements IProjectInstaller.ServiceInstaller
        Get
            Return _serviceInstaller
        End Get
    End Property
#End Region

    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Install(stateSaver)
        Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & Me._serviceInstaller.ServiceName, True)

        Try
            Dim strServicePath As String
            ' The quotes keep a path with spaces as one argument; instance 2, for example, yields
            ' "<path>" /SERVICE -instance:2, while instance 1 or lower leaves out the instance
            ' switch.
            If AscentInfo.InstanceID > 1 Then
                strServicePath = String.Format("""{0}"" /SERVICE -instance:{1}", Me.Context.Parameters("assemblypath"), AscentInfo.InstanceID)
            Else
                strServicePath = String.Format("""{0}"" /SERVICE", Me.Context.Parameters("assemblypath"))
            End If

            regKey.SetValue("ImagePath", strServicePath)
        Finally
            ' Closing in Finally releases the key even when SetValue throws.
            regKey.Close()
        End Try
    End Sub
End Class
