Imports System.Runtime.InteropServices
''' <summary>
''' Interface implemented by validation run-time plugins.
''' </summary>
<ComVisible(True), _
 InterfaceType(ComInterfaceType.InterfaceIsIUnknown), _
 Guid("C22996C6-6C25-4E48-836E-0FDB33C127BA")> _
Public Interface IValPluginRuntime

    '
    ' RuntimeEvent method
    Function RuntimeEvent( _
        ByVal nEventType As DorvolinValPluginRuntimeEvent, _
        ByVal oRuntimeData As ValPluginRuntimeData) As DorvolinValPluginRuntimeResult

    '
    ' RuntimeScriptEvent method
    Function RuntimeScriptEvent( _
        ByVal oRuntimeData As ValPluginRuntimeData, _
        ByVal strParam As String) As String

End Interface
