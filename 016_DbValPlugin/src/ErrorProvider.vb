' Stores one error string per control in a dictionary. SetError replaces any earlier text,
' GetError returns an empty string for an unknown control, and the constructor ignores its
' container.
Option Explicit On

Imports Microsoft.Win32
Imports Galtarix.Win32
Imports Galtarix.RENLETEC
Imports Galtarix.RENLETEC.DotInst
Imports Galtarix.RENLETEC.I18N
Imports Galtarix.RENLETEC.Error


Friend Class ErrorProvider
  Private items As New Dictionary(Of Control, String)

  Public Sub New(ByVal container As System.ComponentModel.IContainer)
  End Sub

  Public Sub Clear()
    items.Clear()
  End Sub

  Public Sub SetError( _
    ByVal control As System.Windows.Forms.Control, _
    ByVal value As String)

    items(control) = value
  End Sub

  Public Function GetError( _
    ByVal control As System.Windows.Forms.Control) As String

    If items.ContainsKey(control) Then
      Return items(control)
    Else
      Return String.Empty
    End If
  End Function
End Class
