' Collects taxonomy lookup results by grouping Term objects under the string value they were found
' for. Alongside sit plain data types for a term-store source and a term, and an exception for a
' term that cannot be found. QueryResult creates a value's list on its first add and hands lists
' out only as read-only wrappers.
Imports System.Collections.ObjectModel

Namespace Taxonomy
    Public Class QueryResult
        ''' <summary>
        ''' Keys use the default case-sensitive string comparer, and every key maps to at least one
        ''' term, because lists are created only by Add or by AddRange with a non-empty sequence.
        ''' </summary>
        Private ReadOnly _valToTerms As New Dictionary(Of String, List(Of Term))

        Public Sub Add(ByVal value As String, ByVal t As Term)
            GetList(value).Add(t)
        End Sub

        Public Sub AddRange(ByVal value As String, ByVal t As IEnumerable(Of Term))
            ' Count enumerates the sequence and AddRange enumerates it again; the early return
            ' keeps an empty sequence from creating a key with an empty list.
            If t.Count <= 0 Then
                Return
            End If
            GetList(value).AddRange(t)
        End Sub

        Public Function GetTerms(ByVal value As String) As ReadOnlyCollection(Of Term)
            Dim result As List(Of Term) = Nothing
            _valToTerms.TryGetValue(value, result)
            If result IsNot Nothing Then
                Return result.AsReadOnly
            End If
            ' Nothing, not an empty collection, signals a value that was never added.
            Return Nothing
        End Function

        Public Function GetValues() As String()
            Return _valToTerms.Keys.ToArray
        End Function

        Private Function GetList(ByVal value As String) As List(Of Term)
            If Not _valToTerms.ContainsKey(value) Then
                _valToTerms(value) = New List(Of Term)
            End If
            Return _valToTerms(value)
        End Function
    End Class

    Public Class TaxonomySource
        Public Property SspId As String
        Public Property TermSetId As String
        Public Property AnchorId As String
        Public Property Open As Boolean
    End Class

    Public Class Term
        Public Property Id As String
        Public Property Name As String
        Public Property Path As String
    End Class

    Public Class TermNotFoundException
        Inherits Exception
        Private ReadOnly _termName As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub

        Public Sub New(ByVal message As String, ByVal term As String)
            MyBase.New(message)
            ' Only this constructor sets the term name; with the other constructors TermName
            ' returns Nothing.
            _termName = term
        End Sub

        Public ReadOnly Property TermName() As String
            Get
                Return _termName
            End Get
        End Property
    End Class
End Namespace
