''' <summary>
''' Name and description strings for the application, each containing a {ProductName} token.
''' </summary>
Module ResConst
   Public Const g_strApplicationName As String =
      "{ProductName} Import Connector - XML"
   Public Const g_strApplicationDescription As String =
                "{ProductName} XML Import Connector Service"

End Module
