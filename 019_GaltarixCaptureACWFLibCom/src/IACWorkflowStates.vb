' Declares the dual COM interface that ACWorkflowStates implements, through which COM clients
' enumerate and dispose workflow states.
Imports System.Runtime.InteropServices

<ComVisible(True), _
	  InterfaceType(ComInterfaceType.InterfaceIsDual), _
	  Guid("821A7604-9AF0-11DF-9D0F-002170F70073")> _
    Public Interface IACWorkflowStates

#Region "Public Methods"
        Function GetEnumerator() As System.Collections.IEnumerator
        Sub Dispose()
#End Region

    End Interface
