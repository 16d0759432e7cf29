<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Friend Class ACIRsaService
    Inherits System.ServiceProcess.ServiceBase

    Private m_oAscView As frmMain
    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ServiceName = "ACIS Remote Synchronization Agent"
    End Sub

    Public Sub New(ByVal oAscView As frmMain)
        MyBase.New()
        InitializeComponent()
        m_oAscView = oAscView
        'enable sync timer
        m_oAscView.SyncTimerNeeded = True
        'start a new thread for running this service
        Dim oServiceThread As New System.Threading.Thread(AddressOf RunServiceDelegate)
        oServiceThread.Start()
    End Sub

    Private Sub RunServiceDelegate()
        MyBase.Run(Me)
    End Sub
    Protected Overrides Sub OnStart(ByVal args() As String)
    End Sub

    Protected Overrides Sub OnStop()
        ' Stopping ends the program through the form's UI thread. Before the form has a handle,
        ' OnStop does nothing.
        If m_oAscView.IsHandleCreated Then
            m_oAscView.Invoke(New System.Action(AddressOf Application.Exit))
        End If

    End Sub


End Class
