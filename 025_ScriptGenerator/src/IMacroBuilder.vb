' COM-visible dual interface for building a single macro. A caller records one field with AddEntry
' and may add an external function. GenerateMacroText then returns the expanded template text, or
' GenerateMacro writes that text to the entry's file.
Imports System.Runtime.InteropServices

<ComVisible(True)> <InterfaceType(ComInterfaceType.InterfaceIsDual)> <Guid("D148661F-2494-4332-A27C-3F403A53398A")> Public Interface IMacroBuilder
	Property MacroDirectory() As String
	ReadOnly Property PathToFile() As String
	ReadOnly Property FieldName() As String
	Property TemplatePrefix() As String
	Property MacroName() As String
	Function AddEntry(ByVal strPathToFile As String, ByVal strBaseFieldName As String, ByVal dSqlType As Short, ByVal strDerivedFieldName As String, ByVal strMacroName As String) As Short
	Function AddExternalFunction(ByVal strExternalFunction As String, ByVal strExternalLibrary As String)
	''' <summary>
	''' Returns a ScriptBuilder.StatusNumbers code. With bOverwrite False, an existing target file
	''' is kept and CustomFileAlreadyExists is returned.
	''' </summary>
	Function GenerateMacro(ByRef bOverwrite As Boolean) As Short
	Function DeleteMacroFile(ByVal strPathToFile As String) As Short
	Function GenerateMacroText(ByRef strMacroText As String) As Boolean
End Interface
