' Runtime counterpart of IValPluginSetupData: the plugin's association settings plus the current
' document's index fields; only ErrorMessage is writable from the plugin's side.
Imports System.Runtime.InteropServices
<ComVisible(True), _
 InterfaceType(ComInterfaceType.InterfaceIsIUnknown), _
 Guid("BBA9765B-29A7-4343-9628-B3B5D2D67C3E")> _
Public Interface IValPluginRuntimeData

    ReadOnly Property Name() As String
    ''' <summary>
    ''' Mask of DorvolinValPluginRuntimeEvent flags held as Integer; catching PreField (&amp;H4) and
    ''' PostField (&amp;H8) gives &amp;HC.
    ''' </summary>
    ReadOnly Property RuntimeEventsCaught() As Integer
    ReadOnly Property ProcessOnlyIndexFieldName() As String
    ''' <summary>
    ''' The caller takes a DorvolinValPluginRuntimeCaller value.
    ''' </summary>
    ReadOnly Property Caller() As DorvolinValPluginRuntimeCaller
    ReadOnly Property IndexFieldName() As String
    ReadOnly Property IndexFields() As IIndexFields
    ReadOnly Property SupportsUI() As Boolean
    Property ErrorMessage() As String
    Sub LogError(ByVal Err1 As Integer, ByVal Err2 As Integer, ByVal Err3 As Integer, ByVal ErrorMessage As String, ByVal CodeModule As String, ByVal LineNumber As Integer)

End Interface
