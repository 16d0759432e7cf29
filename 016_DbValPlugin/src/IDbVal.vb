''' <summary>
''' Contract for objects that expose one readable and writable name.
''' </summary>
Public Interface IDbVal
    Property Name As String

End Interface
