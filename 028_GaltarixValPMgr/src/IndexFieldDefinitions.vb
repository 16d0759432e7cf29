' Builds a read-only set of index field definitions for a document class, keyed by name, and
' exposes it to COM by name lookup, count and enumeration. InitDB walks the class's index field
' collection through ComEnumerator and ComDisposer. The collection and each field are released as
' soon as the definition has copied the name.
Imports Galtarix.AbsDB
Imports System.Runtime.InteropServices
Imports System.Collections
Imports System.Collections.Generic
<ClassInterface(ClassInterfaceType.None)> _
<ComVisible(True)> _
<Guid("76A73EA4-F63B-4691-9091-8943ADC27945")> _
<ProgId("ValPMgr.IndexFieldDefinitions")> _
Public Class IndexFieldDefinitions
  Implements IEnumerable
  Implements IIndexFieldDefinitions

  Private m_oCollection As Dictionary(Of String, IndexFieldDefinition)

  Public Sub New()
    m_oCollection = New Dictionary(Of String, IndexFieldDefinition)
  End Sub

  Friend Sub InitDB(ByVal oAbsDocumentClass As AbsDocumentDef)

    Dim oAbsIndexFieldColl As AbsIndexFieldColl
    oAbsIndexFieldColl = oAbsDocumentClass.GetIndexFieldColl( _
      2, CType(1, AbsCollType))
    Using oAbsIndexFieldCollAdapter As ComEnumerator = _
            New ComEnumerator(oAbsIndexFieldColl.GetEnumerator)
      While oAbsIndexFieldCollAdapter.MoveNext
        Dim oAbsIndexField As AbsIndexField
        oAbsIndexField = DirectCast(oAbsIndexFieldCollAdapter.Current, AbsIndexField)
        ' Disposed at the end of each pass, which releases this field after InitDB below has
        ' copied its name.
        Using oAbsIndexFieldAdapter As New ComDisposer(oAbsIndexField)
          Dim oIndexField As IndexFieldDefinition
          oIndexField = New IndexFieldDefinition
          oIndexField.InitDB(oAbsIndexField)
          ' Two fields with the same name make Add throw an ArgumentException, leaving the set
          ' partly filled.
          m_oCollection.Add(oIndexField.Name, oIndexField)
        End Using
      End While
    End Using
  End Sub

  Default Public ReadOnly Property Item( _
      ByVal strIndexKey As String) As IndexFieldDefinition
    Get
      ' An unknown name throws KeyNotFoundException instead of returning Nothing.
      Item = m_oCollection(strIndexKey)
    End Get
  End Property

  Default Public ReadOnly Property Item( _
      ByVal vntIndexKey As Object) As IIndexFieldDefinition Implements IIndexFieldDefinitions.Item
    Get
      ' COM callers pass a Variant, which CStr converts, so a key such as 3 is looked up as the
      ' name "3", not as a position.
      Item = Me.Item(CStr(vntIndexKey))
    End Get
  End Property

  Public ReadOnly Property Count() As Integer Implements IIndexFieldDefinitions.Count
    Get
      Count = m_oCollection.Count
    End Get
  End Property

  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    ' Yields the definitions themselves, not key/value pairs.
    GetEnumerator = DirectCast(m_oCollection.Values.GetEnumerator, IEnumerator)
  End Function

  Private Function GetEnumerator1() As IEnumerator Implements IIndexFieldDefinitions.GetEnumerator
    GetEnumerator1 = Me.GetEnumerator
  End Function

End Class
