' Declares the dual COM interface for a single workflow module, exposing its name, ID, default
' site, queue ID and process ID as read-only values.
Imports System.Runtime.InteropServices

<ComVisible(True), _
	System.Runtime.InteropServices.InterfaceType(ComInterfaceType.InterfaceIsDual), _
	Guid("821A75FF-9AF0-11DF-9D0F-002170F70073")> _
    Public Interface IACWorkflowModule

#Region "Public Properties"
        ReadOnly Property Name() As String
        ReadOnly Property ID() As String
        ReadOnly Property DefaultSite() As IACWorkflowSite
        ReadOnly Property QueueID() As Integer
        ReadOnly Property ProcessID() As Integer
#End Region

    End Interface
