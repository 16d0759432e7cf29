' Declares the dual COM interface for a collection of workflow modules that COM clients enumerate
' and dispose.
Imports System.Runtime.InteropServices

<Guid("821A7600-9AF0-11DF-9D0F-002170F70073"), _
	InterfaceType(ComInterfaceType.InterfaceIsDual), _
	ComVisible(True)> _
    Public Interface IACWorkflowModules

#Region "Public Methods"
        Function GetEnumerator() As System.Collections.IEnumerator
        Sub Dispose()
#End Region

    End Interface
