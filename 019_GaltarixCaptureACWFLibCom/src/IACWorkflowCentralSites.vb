' Declares the dual COM interface, under a fixed GUID, through which COM clients count, enumerate
' and dispose a collection of workflow central sites.
Imports System.Runtime.InteropServices

<InterfaceType(ComInterfaceType.InterfaceIsDual), _
  Guid("821A75FC-9AF0-11DF-9D0F-002170F70073"), _
 ComVisible(True)> _
    Public Interface IACWorkflowCentralSites

#Region "Public Properties"
        ReadOnly Property Count() As Integer
#End Region

#Region "Public Methods"
        Function GetEnumerator() As System.Collections.IEnumerator
        Sub Dispose()
#End Region

    End Interface
