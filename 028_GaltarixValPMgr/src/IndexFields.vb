' Builds the runtime index fields of a document class, keyed by name, and carries the Changed flag
' that each IndexField raises when its value or confidence is set. The document class clears the
' flag before each plugin dispatch, and the controller reads it afterwards as IndexesChanged.
Imports Galtarix.AbsDB
Imports System.Runtime.InteropServices
Imports System.Collections
Imports System.Collections.Generic
<Guid("A9686C12-1394-4298-AD48-D1039D99521B")> _
<ClassInterface(ClassInterfaceType.None)> _
<ProgId("ValPMgr.IndexFields")> _
<ComVisible(True)> _
Public Class IndexFields
  Implements IEnumerable
  Implements IIndexFields

  Private m_oCollection As Dictionary(Of String, IndexField)
  Private m_bChanged As Boolean

  Public Sub New()
    m_oCollection = New Dictionary(Of String, IndexField)
  End Sub

  Friend Sub InitDB(ByVal oAbsDocumentClass As AbsDocumentDef)

    Dim oAbsIndexFieldColl As AbsIndexFieldColl
    oAbsIndexFieldColl = DirectCast(oAbsDocumentClass.GetIndexFieldColl( _
      2, CType(1, AbsCollType)), _
      AbsIndexFieldColl)
    ' Each field contributes only its name. Every IndexField gets Me as its owner so that its
    ' setters can raise Changed.
    For Each oAbsIndexField As AbsIndexField In oAbsIndexFieldColl
      Dim oIndexField As IndexField
      oIndexField = New IndexField
      oIndexField.InitDB(Me, oAbsIndexField)
      ' A duplicate field name makes Add throw ArgumentException.
      m_oCollection.Add(oIndexField.Name, oIndexField)
    Next

  End Sub

  Default Public ReadOnly Property Item( _
      ByVal strIndexKey As String) As IIndexField Implements IIndexFields.Item
    Get
      ' An unknown name throws KeyNotFoundException; the controller's IndexFieldValue and
      ' IndexFieldConfidence rely on this lookup.
      Item = m_oCollection(strIndexKey)
    End Get
  End Property

  Public ReadOnly Property Count() As Integer Implements IIndexFields.Count
    Get
      Count = m_oCollection.Count
    End Get
  End Property

  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    GetEnumerator = DirectCast(m_oCollection.Values.GetEnumerator, IEnumerator)
  End Function

  Private Function GetEnumerator1() As IEnumerator Implements IIndexFields.GetEnumerator
    GetEnumerator1 = Me.GetEnumerator
  End Function

  Public Property Changed() As Boolean Implements IIndexFields.Changed
    Get
      Changed = m_bChanged
    End Get
    Set(ByVal value As Boolean)
      m_bChanged = value
    End Set
  End Property

End Class
