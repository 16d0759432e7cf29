Imports System.ServiceProcess

''' <summary>
''' The service of a service run (/SERVICE). ServiceBase.Run blocks until the service stops, so it
''' runs on its own thread; stopping it, by the service manager or after a final error, ends the program.
''' </summary>
Friend Class OCRFullTextService
    Inherits ServiceBase

    Private m_oAscView As frmAscent

    Public Sub New(ByVal oAscView As frmAscent)
        ServiceName = Galtarix.UnattendedModules.ApplicationState.Instance.ProjectInstaller.ServiceInstaller.ServiceName
        m_oAscView = oAscView

        Dim oThread As New System.Threading.Thread(AddressOf RunServiceDelegate)
        oThread.Start()
    End Sub

    Private Sub RunServiceDelegate()
        ServiceBase.Run(Me)
    End Sub

    Protected Overrides Sub OnStop()
        m_oAscView.StopTimer()
        Environment.Exit(ExitCode)
    End Sub

End Class
