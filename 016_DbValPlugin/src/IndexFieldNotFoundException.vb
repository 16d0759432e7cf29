' Exception for an index field that cannot be found. Every constructor leads into the
' three-argument one, which formats the message, sets HResult from the index-field-not-found code
' and keeps the field name for the IndexField property.
Option Strict On


Friend Class IndexFieldNotFoundException
  Inherits Exception

  Public Sub New()
    MyClass.New(Nothing, Nothing, Nothing)
  End Sub

  Public Sub New(ByVal message As String, ByVal indexField As String)
    MyClass.New(message, indexField, Nothing)
  End Sub

  Public Sub New(ByVal message As String)
    MyClass.New(message, Nothing, Nothing)
  End Sub

  Public Sub New(ByVal message As String, ByVal innerException As Exception)
    MyClass.New(message, Nothing, innerException)
  End Sub

  Public Sub New( _
     ByVal message As String, _
     ByVal indexField As String, _
     ByVal innerException As Exception)

    MyBase.New(FormatMessage(message, indexField), innerException)
    HResult = ObroViaValResource.ObroViaValErrIndexFieldNotFound

    m_indexField = indexField
  End Sub

  ''' <summary>
  ''' A null or empty message falls back to the resource text. The field name is passed to
  ''' String.Format only when one is given, so New(Nothing, "Total", ex) formats the resource text
  ''' with "Total".
  ''' </summary>
  Private Shared Function FormatMessage( _
     ByVal message As String, _
     ByVal indexField As String) As String

    If String.IsNullOrEmpty(message) Then
      message = My.Resources.Resources.strIndexFieldNotFound
    End If

    If String.IsNullOrEmpty(indexField) Then
      Return message
    Else
      Return String.Format(message, indexField)
    End If
  End Function

  Public ReadOnly Property IndexField() As String
    Get
      Return m_indexField
    End Get
  End Property

  Private m_indexField As String
End Class
