Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports Galtarix.Capture.SDK.Workflow

Imports Galtarix.IKdoLib ' tlb
Imports Galtarix.AscentCapture.CaptureDataObjectsCom
Imports Galtarix.Capture.ReportingCom.Interfaces

''' <summary>
''' ACWorkflowController object
''' </summary>
<ClassInterface(ClassInterfaceType.None), _
 ComVisible(True), _
 Guid("43C7AE94-9AF1-11DF-9D0F-002170F70073")> _
Public Class ACWorkflowController
    Implements IACWorkflowController


#Region "Constructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        'Purpose: There is no 'initialize' method to call so this
        '   constructor simply instantiates an internal Workflow Invoker object.
        'Arguments: none
        'Returns:   n/a
        m_oWorkflowInvoker = New WorkflowInvoker
        ' CoCreateInstanceless creation of the ACDataElem object.
        Dim sName As String
        ' Same name mapping as the other wrappers: "ACWFLibCom" is replaced with "ACWFLib" to
        ' reach the matching controller type.
        Dim tType As Type
        sName = Me.GetType().AssemblyQualifiedName.Replace("ACWFLibCom", "ACWFLib") ' replace the Com assembly name with the regular assembly name
        tType = Type.GetType(sName)

        ' The controller is stored untyped, with no cast. An unresolved type makes
        ' Activator.CreateInstance throw here, before any invocation.
        m_oWorkflowInvoker.WorkflowController = Activator.CreateInstance(tType)

    End Sub

#End Region

    ''' <param name="oBatchDatabase">The batch database</param>
    ''' <param name="lBatchID">The batch ID</param>
    ''' <param name="bProcessChange">Process change
    ''' flag</param>
    ''' <param name="lCurrentProcess">The current process ID</param>
    ''' <param name="bIsMonitoringEnabled">Whether monitoring is enabled</param>
    ''' <param name="lNextState">The next state</param>
    ''' <param name="lNextQueue">The next queue ID</param>
    ''' <param name="lNextProcess">The next process ID</param>
    ''' <param name="strNextSiteGuid">The next site GUID</param>
    ''' <param name="strNextSiteName">The next site name</param>
    ''' <param name="lBatchType">The batch type</param>
    ''' <param name="lErrorCode">The error code</param>
    ''' <param name="strErrorText">The error text</param>
    ''' <param name="recordsetArray">Array of recordsets</param>
    ''' <param name="reportingEditSession">The reporting edit session</param>
    ''' <summary>
    ''' Calls the processing method for the workflow agents
    ''' </summary>
    Public Sub InvokeWorkflowAgents_v3(ByRef oBatchDatabase As KdoDatabase, _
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
                                ByRef recordsetArray As IKdoRecordsetArray, _
                                ByVal reportingEditSession As IBatchEditSession) Implements IACWorkflowController.InvokeWorkflowAgents_v3
        'Purpose: Calls the public InvokeWorkflowAgents_v3 method of the internal WorkflowInvoker
        '   object.
        'Arguments: Refer to the WorkflowInvoker.InvokeWorkflowAgents_v3 method for explanation.
        'Returns:   n/a

        If Not m_oWorkflowInvoker.WorkflowController Is Nothing Then
            ' The next-state, queue, process, site, batch type, error and recordset arguments
            ' are ByRef, so whatever the invoker sets flows back to the COM caller.
            m_oWorkflowInvoker.InvokeWorkflowAgents_v3(oBatchDatabase, _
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
        Else
            ' A COMException reaches the COM caller as a failed HRESULT, E_FAIL by default,
            ' with this message.
            Throw New COMException("Cannot create object - Galtarix.Capture.ACWFLib")
        End If
    End Sub

    ''' <summary>
    ''' Disposes object
    ''' </summary>
    Public Sub Dispose() Implements IACWorkflowController.Dispose
        ' Disposes the invoker once. A second call, or a call with no invoker, does nothing.
        If Not m_bDisposed AndAlso Not m_oWorkflowInvoker Is Nothing Then
            m_oWorkflowInvoker.Dispose()
        End If
        m_bDisposed = True
    End Sub

#Region "Member Variables"
    ''' <summary>
    ''' The workflow invoker object
    ''' </summary>
    Private m_oWorkflowInvoker As WorkflowInvoker

    ''' <summary>
    ''' Nothing
    ''' </summary>
    Private m_oACWorkflowController As Object

    ''' <summary>
    ''' Indicates whether the object has been disposed
    ''' </summary>
    Private m_bDisposed As Boolean = False
#End Region

End Class
