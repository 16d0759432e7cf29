Imports System.Runtime.InteropServices
''' <summary>
''' An index field with its value and confidence.
''' </summary>
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown), _
 Guid("296ADDEF-AF96-42C5-A702-FE897BF27411"), _
 ComVisible(True)> _
Public Interface IIndexField

    ''' <summary>
    ''' Name is read-only. Value and Confidence can be changed.
    ''' </summary>
    ReadOnly Property Name() As String
    Property Value() As String
    Property Confidence() As Integer

End Interface
