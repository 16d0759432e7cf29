''' <summary>
''' Two disposable wrappers that release COM interop objects at a known point. ComDisposer fully
''' releases one object. ComEnumerator passes enumeration through to a wrapped enumerator, then
''' releases the COM collection behind it when disposed. Both are used in Using blocks, so the
''' release also happens when the loop throws.
''' </summary>
Friend Class ComDisposer
  Implements IDisposable
  Private comObject As Object
  Sub New(ByVal comObject As Object)
    Me.comObject = comObject
  End Sub
  Sub Dispose() Implements IDisposable.Dispose
    ' Release comObject
    If comObject IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(comObject) Then
      ' Drops every reference count of the runtime callable wrapper, so any other managed
      ' reference to the same object becomes unusable; managed objects are skipped.
      System.Runtime.InteropServices.Marshal.FinalReleaseComObject(comObject)
      ' Clearing the field makes a second Dispose do nothing.
      comObject = Nothing
    End If
  End Sub
End Class
Friend Class ComEnumerator : Implements IEnumerator, IDisposable

  Private enumerator As IEnumerator
  Sub New(ByVal enumerator As IEnumerator)
    Me.enumerator = enumerator
  End Sub
  Public ReadOnly Property Current() As Object Implements IEnumerator.Current
    Get
      Current = enumerator.Current
    End Get
  End Property
  Function MoveNext() As Boolean Implements IEnumerator.MoveNext
    MoveNext = enumerator.MoveNext
  End Function
  Sub Reset() Implements IEnumerator.Reset
    enumerator.Reset()
  End Sub
  ''' <summary>
  ''' Releases the COM collection behind the wrapped enumerator; a managed enumerator has none.
  ''' </summary>
  Sub Dispose() Implements IDisposable.Dispose
    If Not TypeOf enumerator Is System.Runtime.InteropServices.ICustomAdapter Then Return
    Dim adapter As System.Runtime.InteropServices.ICustomAdapter = _
      DirectCast(enumerator, System.Runtime.InteropServices.ICustomAdapter)
    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(adapter.GetUnderlyingObject())
  End Sub
End Class
