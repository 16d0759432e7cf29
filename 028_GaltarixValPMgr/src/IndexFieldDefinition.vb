' Wraps a database index field as a name-only definition; InitDB copies the name, so nothing here
' refers to the COM field after it returns.
Imports Galtarix.AbsDB
Imports System.Runtime.InteropServices
<ClassInterface(ClassInterfaceType.None)> _
<ComVisible(True)> _
<Guid("8F6FC583-2F50-4E0D-9908-7CEB7EB49AF0")> _
<ProgId("ValPMgr.IndexFieldDefinition")> _
Public Class IndexFieldDefinition
  Implements IIndexFieldDefinition

  Private m_strName As String

  Friend Sub InitDB(ByVal oAbsIndexField As AbsIndexField)
    m_strName = oAbsIndexField.Name
  End Sub

  Public ReadOnly Property Name() As String Implements IIndexFieldDefinition.Name
    Get
      Name = m_strName
    End Get
  End Property

End Class
