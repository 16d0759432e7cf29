' Holds one index field's runtime value and confidence for a document class. Only the name is
' taken from the database field; the value starts empty and the confidence starts at zero. Every
' set of Value or Confidence raises the owning IndexFields' Changed flag, so the owner can tell
' whether plugins touched any field.
Imports Galtarix.AbsDB
Imports System.Runtime.InteropServices
<ComVisible(True)> _
<ProgId("ValPMgr.IndexField")> _
<Guid("19A87D95-4675-4F41-9EAC-D4FEE1857EB6")> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class IndexField
  Implements IIndexField

  Private m_strName As String
  Private m_strValue As String
  Private m_lConfidence As Integer
  ''' <summary>
  ''' Owner whose Changed flag the setters raise; InitDB must run before any set, or the set throws.
  ''' </summary>
  Private m_oIndexFields As IndexFields

  Friend Sub InitDB( _
      ByVal oIndexFields As IndexFields, _
      ByVal oAbsIndexField As AbsIndexField)

    m_oIndexFields = oIndexFields
    m_strName = oAbsIndexField.Name
    m_strValue = String.Empty
    m_lConfidence = 0

  End Sub

  Public ReadOnly Property Name() As String Implements IIndexField.Name
    Get
      Name = m_strName
    End Get
  End Property

  Public Property Value() As String Implements IIndexField.Value
    Get
      Value = m_strValue
    End Get
    Set(ByVal RHS As String)
      m_strValue = RHS
      m_oIndexFields.Changed = True
    End Set
  End Property

  Public Property Confidence() As Integer Implements IIndexField.Confidence
    Get
      Confidence = m_lConfidence
    End Get
    Set(ByVal RHS As Integer)
      m_lConfidence = RHS
      m_oIndexFields.Changed = True
    End Set
  End Property

End Class
