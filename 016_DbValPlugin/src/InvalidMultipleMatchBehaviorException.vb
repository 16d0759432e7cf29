' Exception for an unrecognised multiple-match setting. Every constructor leads into the last one,
' which sets a fixed HResult.
Option Strict On


Friend Class InvalidMultipleMatchBehaviorException
  Inherits Exception

  Public Sub New()
    MyClass.New(Nothing, Nothing)
  End Sub

  Public Sub New(ByVal message As String)
    MyClass.New(message, Nothing)
  End Sub

  Public Sub New(ByVal message As String, ByVal innerException As Exception)
    MyBase.New(message, innerException)
    HResult = -2147212497
  End Sub
End Class
