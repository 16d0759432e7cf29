' Declares the dual COM interface a workflow agent uses for one batch step. It reads the possible
' states, modules and central sites, the current module, the batch type and the remote sites, and
' it sets the next state, module or site along with an error code and text. Collections and items
' come back as this assembly's COM-visible interfaces, not as SDK types.
Imports Galtarix.Capture.DBLiteOptCom

Imports System.Runtime.InteropServices

<ComVisible(True), _
	System.Runtime.InteropServices.InterfaceType(ComInterfaceType.InterfaceIsDual), _
	Guid("821A75FE-9AF0-11DF-9D0F-002170F70073")> _
    Public Interface IACWorkflowData

#Region "Public Methods"
        Function ExtractSetupACDataElement(ByVal lHints As Integer) As IACDataElement
        Function ExtractRuntimeACDataElement(ByVal lHints As Integer) As IACDataElement
#End Region

#Region "Public Properties"
        ReadOnly Property PossibleStates() As IACWorkflowStates
        Property NextState() As IACWorkflowState
        ReadOnly Property PossibleModules() As IACWorkflowModules
        ReadOnly Property PossibleCentralSites() As IACWorkflowCentralSites
        ReadOnly Property CurrentModule() As IACWorkflowModule
        Property NextModule() As IACWorkflowModule
        ReadOnly Property BatchType() As Integer
        Property ErrorCode() As Integer
        Property ErrorText() As String
        ReadOnly Property AvailableRemoteSites() As IACWorkflowSites
        Property NextSite() As IACWorkflowSite
        ReadOnly Property Recalled() As Boolean
        ReadOnly Property ServicePackVersion() As Short
        ''' <summary>
        ''' These four properties have only a setter, so COM clients can assign a string but can
        ''' never read it back.
        ''' </summary>
        WriteOnly Property GrantUserAccessToBatch() As String
        WriteOnly Property GrantUserAccessToBatch2() As String
        WriteOnly Property GrantGroupAccessToBatch() As String
        WriteOnly Property GrantGroupAccessToBatch2() As String
#End Region

#Region "Public Methods"
        Sub UseAlternateCentralSite(ByVal oSite As IACWorkflowSite)
        Sub SendSnmpNotification(ByVal strMessage As String)
        Sub Dispose()
#End Region

    End Interface
