Imports System.Runtime.InteropServices
''' <summary>
''' The definition of an index field.
''' </summary>
<Guid("1A5FBEB0-B414-4136-A950-2C3DD8199269"), _
 ComVisible(True), _
 InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IIndexFieldDefinition

    ''' <summary>
    ''' This interface exposes only the definition's name.
    ''' </summary>
    ReadOnly Property Name() As String

End Interface
