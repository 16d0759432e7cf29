' Declares the read-only dual COM interface for one workflow site, identified by its GUID string
' and its name.
Imports System.Runtime.InteropServices

<InterfaceType(ComInterfaceType.InterfaceIsDual), _
  Guid("821A7601-9AF0-11DF-9D0F-002170F70073"), _
  ComVisible(True)> _
    Public Interface IACWorkflowSite

#Region "Public Properties"
        ReadOnly Property SiteGUID() As String
        ReadOnly Property Name() As String
#End Region

    End Interface
