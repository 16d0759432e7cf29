' Declares the dual COM interface for a set of workflow sites that can be enumerated and disposed.
' It also names four particular sites: the central, batch creation, current and rescan sites.
Imports System.Runtime.InteropServices

<ComVisible(True), _
	Guid("821A7602-9AF0-11DF-9D0F-002170F70073"), _
	InterfaceType(ComInterfaceType.InterfaceIsDual)> _
    Public Interface IACWorkflowSites

#Region "Public Properties"
        ReadOnly Property CentralSite() As IACWorkflowSite
        ReadOnly Property BatchCreationSite() As IACWorkflowSite
        ReadOnly Property CurrentSite() As IACWorkflowSite
        ReadOnly Property RescanSite() As IACWorkflowSite
#End Region

#Region "Public Methods"
        Function GetEnumerator() As System.Collections.IEnumerator
        Sub Dispose()
#End Region

    End Interface
