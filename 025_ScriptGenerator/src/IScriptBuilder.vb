' COM-visible dual interface for assembling one script from many field macros. Callers set the
' directory and prefix, call AddEntry once per field, then write a new file with GenerateScript or
' extend the existing one with AppendScriptFile.
Imports System.Runtime.InteropServices

<ComVisible(True)> <InterfaceType(ComInterfaceType.InterfaceIsDual)> <Guid("FC76750F-9612-434D-B2A6-D3F390C3EC95")> Public Interface IScriptBuilder
	Property ScriptType() As Short
	Property TemplatePrefix() As String
	Property ScriptName() As String
	Property ScriptDirectory() As String
	Function AddEntry(ByVal PathToFile As String, ByVal BaseFieldName As String, ByVal _
	 BaseFieldSqlType As Short, ByVal DerivedFieldName As String, ByVal ScriptName As Object) As Boolean
	Function GenerateScript(ByRef bOverwrite As Boolean) As Short
	Function AppendScriptFile() As Boolean
	Function RemoveScriptFile(ByVal strPathToFile As String) As Short
End Interface
