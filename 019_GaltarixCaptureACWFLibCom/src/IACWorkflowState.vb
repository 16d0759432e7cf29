' Declares the read-only dual COM interface for one workflow state, giving its name and its
' integer state ID.
Imports System.Runtime.InteropServices

<Guid("821A7603-9AF0-11DF-9D0F-002170F70073"), _
	InterfaceType(ComInterfaceType.InterfaceIsDual), _
    ComVisible(True)> _
    Public Interface IACWorkflowState

#Region "Public Properties"
        ReadOnly Property Name() As String
        ReadOnly Property StateID() As Integer
#End Region

    End Interface
