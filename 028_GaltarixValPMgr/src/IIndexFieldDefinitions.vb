' Read-only COM collection of field definitions; ValPluginSetupData builds one from the
' association's document definition and hands it to setup plugins.
Imports System.Runtime.InteropServices
''' <summary>
''' A collection of index field definitions.
''' </summary>
<Guid("652EB1AD-39E8-4AA2-9D2C-03478035B979"), _
 InterfaceType(ComInterfaceType.InterfaceIsIUnknown), _
 ComVisible(True)> _
Public Interface IIndexFieldDefinitions

    ReadOnly Property Count() As Integer
    ''' <summary>
    ''' Lets COM clients and For Each walk every definition.
    ''' </summary>
    Function GetEnumerator() As System.Collections.IEnumerator
    Default ReadOnly Property Item(ByVal vntIndexKey As Object) As IIndexFieldDefinition

End Interface
