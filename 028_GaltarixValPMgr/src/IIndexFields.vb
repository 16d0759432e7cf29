' Collection of a document's index fields, each with value and confidence, that runtime plugins
' reach through IValPluginRuntimeData.IndexFields, looked up by string key.
Imports System.Runtime.InteropServices
''' <summary>
''' A collection of index fields.
''' </summary>
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown), _
 ComVisible(True), _
 Guid("CAC54F70-F2E9-480A-AEF9-5DBDE2BFEB2A")> _
Public Interface IIndexFields

    ReadOnly Property Count() As Integer
    Function GetEnumerator() As System.Collections.IEnumerator
    Property Changed() As Boolean
    Default ReadOnly Property Item(ByVal strIndexKey As String) As IIndexField

End Interface
