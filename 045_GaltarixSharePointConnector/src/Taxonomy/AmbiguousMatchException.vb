Namespace Taxonomy
    ''' <summary>
    ''' Thrown when a name matches more than one term.
    ''' </summary>
    Public Class AmbiguousMatchException
        Inherits Exception

        Private ReadOnly _termName As String

        Public Sub New(ByVal message As String, ByVal term As String)
            MyBase.New(message)
            _termName = term
        End Sub

        Public ReadOnly Property TermName() As String
            Get
                Return _termName
            End Get
        End Property
    End Class
End Namespace
