Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports Galtarix.RENLETEC.Error
Imports Galtarix.UnattendedModules

''' <summary>
''' The service installer of the import program: its service name, display name, description
''' and start type, which the unattended-modules framework installs.
''' </summary>
<RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer
    Implements IProjectInstaller

    ''' <summary>
    ''' The process installer sets the service's account, and the service installer sets its name,
    ''' description and start type.
    ''' </summary>
    Private serviceProcessInstaller As ServiceProcessInstaller
    Private _serviceInstaller As ServiceInstaller

    Public Sub New()
        MyBase.New()
        serviceProcessInstaller = New ServiceProcessInstaller
        _serviceInstaller = New ServiceInstaller
        serviceProcessInstaller.Account = ServiceAccount.LocalSystem
        ' The display name reuses the service name, and both come from the application-name
        ' resource after ReplaceProductTokens.
        _serviceInstaller.ServiceName = DorvolinResourceManager.ReplaceProductTokens(ResConst.g_strApplicationName)
        _serviceInstaller.DisplayName = _serviceInstaller.ServiceName
        _serviceInstaller.Description = DorvolinResourceManager.ReplaceProductTokens(ResConst.g_strApplicationDescription)
        ' The service runs as LocalSystem and starts automatically.
        _serviceInstaller.StartType = ServiceStartMode.Automatic
        ' Only installers added to Installers take part when the service is installed.
        Installers.Add(serviceProcessInstaller)
        Installers.Add(_serviceInstaller)
    End Sub

    ''' <summary>
    ''' This gives the unattended-modules framework the configured service installer through
    ''' IProjectInstaller.
    ''' </summary>
    Public ReadOnly Property ServiceInstaller() As ServiceInstaller Implements IProjectInstaller.ServiceInstaller
        Get
            Return _serviceInstaller
        End Get
    End Property
End Class
