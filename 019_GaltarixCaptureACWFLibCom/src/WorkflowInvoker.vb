' Calls InvokeWorkflowAgents_v3 on a controller object whose type is not known at compile time,
' which is why the controller is held as Object. Assigning WorkflowController checks once, by
' reflection, whether the object has a public method of that name. InvokeWorkflowAgents_v3 then
' either throws or forwards all of its arguments through Visual Basic late binding. Dispose
' forwards a Dispose call to the controller.
Imports System.Reflection
Imports System.Runtime.InteropServices

<ComVisible(False)> _
    Friend Class WorkflowInvoker : Implements IDisposable

#Region "Member Data"
        Private m_oACWorkflowController As Object
        ''' <summary>
        ''' Set only by the WorkflowController setter; it stays False when no controller has been
        ''' assigned.
        ''' </summary>
        Private m_bMethodFound As Boolean = False
        Private m_bDisposed As Boolean = False
#End Region
 
        Public Property WorkflowController() As Object
            Set(ByVal value As Object)
                m_oACWorkflowController = value
                ' Reset before the scan so that a new controller never inherits the result found
                ' for the previous one.
                m_bMethodFound = False
                If value IsNot Nothing Then
                    Dim objType As Type = m_oACWorkflowController.GetType()
                    Dim methods As MethodInfo() = objType.GetMethods()
                    Dim minfo As MethodInfo
                    For Each minfo In methods
                        ' The match is on the exact, case-sensitive name only; the parameter count
                        ' and types are resolved by late binding at call time.
                        If minfo.Name.Equals("InvokeWorkflowAgents_v3") Then
                            m_bMethodFound = True
                            Exit For
                        End If
                    Next
                End If
            End Set
            Get
                Return m_oACWorkflowController
            End Get
        End Property

        Public Sub InvokeWorkflowAgents_v3(ByRef oBatchDatabase As Galtarix.IKdoLib.KdoDatabase, _
                                      ByVal lBatchID As Integer, _
                                      ByVal bProcessChange As Boolean, _
                                      ByVal lCurrentProcess As Integer, _
                                      ByVal bIsMonitoringEnabled As Boolean, _
                                      ByRef lNextState As Integer, _
                                      ByRef lNextQueue As Integer, _
                                      ByRef lNextProcess As Integer, _
                                      ByRef strNextSiteGuid As String, _
                                      ByRef strNextSiteName As String, _
                                      ByRef lBatchType As Integer, _
                                      ByRef lErrorCode As Integer, _
                                      ByRef strErrorText As String, _
                                      ByRef recordsetArray As Galtarix.AscentCapture.CaptureDataObjectsCom.IKdoRecordsetArray, _
                                      ByVal reportingEditSession As ReportingCom.Interfaces.IBatchEditSession)

            ' Also true when WorkflowController was never set or was set to Nothing, so the caller
            ' gets a COMException rather than a null reference error.
            If Not m_bMethodFound Then
                Throw New COMException("InvokeWorkflowAgents_v3 cannot be found in the current implementation.")
            Else
                ' Late binding resolves the call at run time and copies the ByRef arguments back,
                ' so the next state, queue, process, site, batch type and error values reach the
                ' caller.
                m_oACWorkflowController.InvokeWorkflowAgents_v3(oBatchDatabase, _
                                       lBatchID, _
                                       bProcessChange, _
                                       lCurrentProcess, _
                                       bIsMonitoringEnabled, _
                                       lNextState, _
                                       lNextQueue, _
                                       lNextProcess, _
                                       strNextSiteGuid, _
                                       strNextSiteName, _
                                       lBatchType, _
                                       lErrorCode, _
                                       strErrorText, _
                                       recordsetArray, _
                                       reportingEditSession)
            End If

        End Sub

#Region "IDisposable"

        Public Sub Dispose() Implements IDisposable.Dispose
            ' After the first call, the flag blocks any further Dispose call on the controller; a
            ' controller assigned after that first call is not disposed here.
            If Not m_bDisposed AndAlso m_oACWorkflowController IsNot Nothing Then
                m_oACWorkflowController.Dispose()
            End If
            m_bDisposed = True
        End Sub

#End Region

    End Class
