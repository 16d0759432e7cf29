' Defines the shapes lookup results take: a user control base that announces a picked
' ValidationMatch, a match holding value, description and tag, and a result whose status comes
' from its match count.
Imports Galtarix.SharePoint.ConnectorInterface


Namespace Interfaces

    ''' <summary>
    ''' A UserControl that offers BrowseControl-Capability to the lookup module
    ''' </summary>
    ''' <remarks></remarks>
    Public Class BrowseControl
        Inherits UserControl

        Public Event ValueSelected(val As ValidationMatch)

        ''' <summary>
        ''' Derived browse controls call this to raise ValueSelected, and because it is Overridable,
        ''' a subclass can act on the value before it is raised.
        ''' </summary>
        Protected Overridable Sub OnValueChanged(val As ValidationMatch)
            RaiseEvent ValueSelected(val)
        End Sub
    End Class

    Public Class ValidationMatch
        Public Sub New()

        End Sub

        Public Sub New(value As String, valueDetailed As String, tag As String)
            Me.Value = value
            Me.Description = valueDetailed
            Me.Tag = tag
        End Sub

        Public Property Value As String
        Public Property Description As String
        Public Property Tag As String
    End Class

    Public Class ValidationResult
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Derived on each read from Matches, for example 0 matches gives NotFound, 1 gives Valid,
        ''' and 2 or more give AmbigiousMatch, so duplicate matches also count as ambiguous.
        ''' </summary>
        Public ReadOnly Property Status As ValidationStatus
            Get
                If Matches.Count = 0 Then
                    Return ValidationStatus.NotFound
                ElseIf Matches.Count = 1 Then
                    Return ValidationStatus.Valid
                Else
                    Return ValidationStatus.AmbigiousMatch
                End If
            End Get
        End Property

        Public Value As Object
        Public Matches As New List(Of ValidationMatch)
    End Class

End Namespace
