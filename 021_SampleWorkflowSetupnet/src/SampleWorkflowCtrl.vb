' Lets the capture admin application open a confidence setup dialog from its own menu. Setting
' Application stores the admin application and passes it to one WorkflowAgentSetup dialog, created
' along with this control, then adds a custom item under the batch class menu. When the host
' reports that this item was chosen through ActionEvent, the same dialog opens modally.
Imports System.Resources
Imports Galtarix.AscentCaptureAdminMod
Imports Galtarix.KHelpFinder

<System.Runtime.InteropServices.ProgId("SampleWorkflowSetup.net.SampleWorkflowCtrl"), _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDispatch), _
 System.Runtime.InteropServices.Guid("B4418E43-A98D-5B54-A76F-1F8A2CD4ACE2"), _
 System.CLSCompliant(False)> _
Public Class SampleWorkflowCtrl

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Constant Declarations"
    Private Const c_strBatchClassMenu As String = "BatchClass"
    Private Const c_strWorflowBatchClassMenu As String = "NET Workflow Agent Test Menu"
#End Region

#Region "Member Declarations"
    Private m_oApp As AdminApplication
    ''' <summary>
    ''' One dialog instance serves every opening, so it is hidden rather than closed between uses.
    ''' </summary>
    Private m_oWorkflowAgentSetup As WorkflowAgentSetup = New WorkflowAgentSetup
#End Region

#Region "Properties"
    Public WriteOnly Property Application() As AdminApplication
        Set(ByVal Value As AdminApplication)
            Try
                m_oApp = Value
                m_oWorkflowAgentSetup.SetApp(m_oApp)
                'This piece of code will add custom menu item into "Batch Class" toolbar menu
                m_oApp.AddMenu(c_strWorflowBatchClassMenu, My.Resources.MenuText, c_strBatchClassMenu, "")
            Catch ex As Exception
                ' A failure in SetApp or AddMenu shows only this generic message, and the custom
                ' menu item may then be missing.
                MsgBox("Application error")
            End Try
        End Set
    End Property
#End Region

#Region "Member Function Implementations"
    Public Function ActionEvent(ByVal nActionNumber As Integer, ByRef vArgument As Object, ByRef pnCancel As Integer) As Integer
        pnCancel = CancelAction.NoCancel
        ActionEvent = ActionReturn.NoReturn
        ' The argument is matched against the same key that was given first to AddMenu. Any other
        ' action returns with no cancel and no return value.
        If ((nActionNumber = ActionItems.EnterMenuItem) AndAlso (vArgument = c_strWorflowBatchClassMenu)) Then
            m_oWorkflowAgentSetup.ShowDialog(Me)
        End If
    End Function
#End Region

End Class
