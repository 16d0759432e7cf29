' Declares the dual COM interface for a workflow controller that runs workflow agents on one
' batch. Through its ByRef parameters it reports the next state, queue, process and site, the
' batch type, and any error code and text.
Imports System.Runtime.InteropServices
Imports Galtarix.Capture.ReportingCom


<Guid("821A75FD-9AF0-11DF-9D0F-002170F70073"), _
	ComVisible(True), _
	InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IACWorkflowController

#Region "Public Methods"

#Region "Special Built-In Methods"

#Region "InvokeWorkflowAgents_v3"

        ''' <summary>
        ''' WorkflowInvoker calls a method with this exact name and these fifteen arguments, in this
        ''' order, by late binding, so renaming it or reordering its parameters breaks that call.
        ''' </summary>
        Sub InvokeWorkflowAgents_v3(ByRef oBatchDatabase As Galtarix.IKdoLib.KdoDatabase, _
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
                                    ByRef arrRecordsets As Galtarix.AscentCapture.CaptureDataObjectsCom.IKdoRecordsetArray, _
                                   ByVal reportingBatchEditSession As ReportingCom.Interfaces.IBatchEditSession)

#End Region

#End Region

        Sub Dispose()

#End Region

    End Interface
