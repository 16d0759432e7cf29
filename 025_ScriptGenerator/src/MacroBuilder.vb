Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Builds one field's validation macro. Values set through AddEntry and AddExternalFunction are
''' kept between calls and read later by GenerateMacro and GenerateMacroText. ClassInterface
''' None means COM clients reach members only through IMacroBuilder.
''' </summary>
<ComVisible(True)> _
<Guid("D3946E8F-2549-409D-9AD8-3511CE5D249D")> _
<ProgId("ScriptGennerator.MacroBuilder")> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class MacroBuilder
	Implements ScriptGenerator.IMacroBuilder

	'-------------------------------------------------------------------------------
	'										ENUMS
	'-------------------------------------------------------------------------------
	Private Enum SQLTypes
		''' <summary>
		''' These codes arrive as dSqlType in AddEntry. GenerateTemplatePath maps any code not
		''' listed here, 11 included, to the varchar template.
		''' </summary>
		SqlChar = 1
		SqlNumeric = 2
		SqlDecimal = 3
		SqlInteger = 4
		SqlSmallInt = 5
		SqlFloat = 6
		SqlReal = 7
		SqlDouble = 8
		SqlDate = 9
		SqlTime = 10
		SqlVarchar = 12
	End Enum

	'-------------------------------------------------------------------------------
	'								PRIVATE SUPPORT VARIABLES
	'-------------------------------------------------------------------------------
	' Keywords used in template files.
	Private Const Suffix As String = ".sbl"
	Private Const DORVOLIN_EXTERNAL_MACROS_FILENAME As String = "tmplplus"

	' Member variables used for data that needs to be preserved between API calls.
	Private mvarMacroDirectory As String
	Private mvarPathToFile As String
	Private mvarTemplatePrefix As String
	Private mvarBaseFieldName As String
	Private mvarSqlType As Short
	Private mvarDerivedFieldName As String
	Private mvarMacroName As String
	Private mvarExternalFunction As String
	Private mvarExternalLibrary As String

	'-------------------------------------------------------------------------------
	'									PUBLIC PROPERTIES
	'-------------------------------------------------------------------------------
	Public Property MacroDirectory() As String Implements ScriptGenerator.IMacroBuilder.MacroDirectory
		Get
			Return mvarMacroDirectory
		End Get

		Set(ByVal Value As String)
			mvarMacroDirectory = Value
		End Set
	End Property

	Public ReadOnly Property PathToFile() As String Implements ScriptGenerator.IMacroBuilder.PathToFile
		Get
			Return mvarPathToFile
		End Get
	End Property

	Public ReadOnly Property FieldName() As String Implements ScriptGenerator.IMacroBuilder.FieldName
		Get
			Return mvarBaseFieldName
		End Get
	End Property

	Public Property TemplatePrefix() As String Implements ScriptGenerator.IMacroBuilder.TemplatePrefix
		Get
			Return mvarTemplatePrefix
		End Get

		Set(ByVal Value As String)
			mvarTemplatePrefix = Value
		End Set
	End Property

	Public Property MacroName() As String Implements ScriptGenerator.IMacroBuilder.MacroName
		Set(ByVal Value As String)
			mvarMacroName = Value
		End Set

		Get
			Return mvarMacroName
		End Get
	End Property

	'-------------------------------------------------------------------------------
	'									PUBLIC METHODS
	'-------------------------------------------------------------------------------
	Public Function AddEntry(ByVal strPathToFile As String, ByVal strBaseFieldName As String, ByVal dSqlType As Short, ByVal strDerivedFieldName As String, ByVal strMacroName As String) As Short Implements ScriptGenerator.IMacroBuilder.AddEntry
		' Only a path ending in ".sbl", in any case, is kept. Any other path leaves PathToFile
		' empty, and ScriptBuilder then generates a default macro for this entry instead of
		' reading a file.
		If LCase(Right(strPathToFile, 4)) = Suffix Then
			mvarPathToFile = strPathToFile
		Else
			mvarPathToFile = ""
		End If

		mvarMacroName = strMacroName

		' Update the value of the macro directory if present.
		If mvarPathToFile <> "" Then mvarMacroDirectory = Util.ExtractDirectory(mvarPathToFile)

		' Save the values passed in as parameters.
		mvarBaseFieldName = strBaseFieldName
		mvarDerivedFieldName = strDerivedFieldName
		' The Short result is never assigned, so callers always get 0.
		mvarSqlType = dSqlType
	End Function

	Public Function AddExternalFunction(ByVal strExternalFunction As String, ByVal strExternalLibrary As String) Implements ScriptGenerator.IMacroBuilder.AddExternalFunction
		' Save the external function and library for later processing.
		mvarExternalFunction = strExternalFunction
		mvarExternalLibrary = strExternalLibrary
	End Function

	''' <summary>
	''' Return codes follow ScriptBuilder.StatusNumbers: 0 success, 1 template missing, 2 file
	''' exists and bOverwrite is False, 4 text not generated, 5 delete or write failed. The old
	''' file is deleted before the template is checked, so an overwrite that then returns 1 or 4
	''' leaves no file behind.
	''' </summary>
	Public Function GenerateMacro(ByRef bOverwrite As Boolean) As Short Implements ScriptGenerator.IMacroBuilder.GenerateMacro
		' Delete the custom file if a macro text file has been specified and it
		' is to be overwritten.
		If Util.FileExists(mvarPathToFile) Then
			If Not bOverwrite Then
				Return ScriptBuilder.StatusNumbers.CustomFileAlreadyExists
			Else
				' The handler stays active for the rest of the function, so later runtime
				' errors also return 5.
				On Error GoTo vbError
				Kill(mvarPathToFile)
			End If
		End If

		'' Make sure that a default template file of the appropriate type exists.
		If Not Util.FileExists(GenerateTemplatePath) Then Return ScriptBuilder.StatusNumbers.DefaultTemplateNotFound

		Dim strMacroText As String = Nothing

		' Generate the contents of the new default macro.
		If Not GenerateMacroText(strMacroText) Then Return ScriptBuilder.StatusNumbers.UnableToGenerateScript

		' Write out the text to a new custom macro file.
		If Not CreateCustomMacro(strMacroText) Then Return ScriptBuilder.StatusNumbers.UnableToCreateCustomFile

		Return ScriptBuilder.StatusNumbers.SB_SUCCESS

vbError:
		Return ScriptBuilder.StatusNumbers.UnableToCreateCustomFile
	End Function

	''' <summary>
	''' The path is built as directory, "\", prefix, type tag, ".sbl". With directory "C:\m",
	''' prefix "tmpl" and SqlInteger (4) it gives "C:\m\tmplInte.sbl". Numeric and Decimal share
	''' the "Deci" template, and Float and Double share "Doub".
	''' </summary>
	Private Function GenerateTemplatePath() As String
		Dim ValidSqlTypes() As String = {"Char", "Nume", "Deci", "Inte", "Smal", "Floa", "Real", "Doub", "Date", _
											"Time", "Dummny", "Varc"}

		Dim TemplatePath As String = String.Concat(mvarMacroDirectory, "\")

		Select Case mvarSqlType
			Case SQLTypes.SqlChar
				Return String.Concat(TemplatePath, mvarTemplatePrefix, ValidSqlTypes(0), Suffix)
			Case SQLTypes.SqlNumeric, SQLTypes.SqlDecimal
				Return String.Concat(TemplatePath, mvarTemplatePrefix, ValidSqlTypes(2), Suffix)
			Case SQLTypes.SqlSmallInt
				Return String.Concat(TemplatePath, mvarTemplatePrefix, ValidSqlTypes(4), Suffix)
			Case SQLTypes.SqlTime
				Return String.Concat(TemplatePath, mvarTemplatePrefix, ValidSqlTypes(9), Suffix)
			Case SQLTypes.SqlDate
				Return String.Concat(TemplatePath, mvarTemplatePrefix, ValidSqlTypes(8), Suffix)
			Case SQLTypes.SqlInteger
				Return String.Concat(TemplatePath, mvarTemplatePrefix, ValidSqlTypes(3), Suffix)
			Case SQLTypes.SqlReal
				Return String.Concat(TemplatePath, mvarTemplatePrefix, ValidSqlTypes(6), Suffix)
			Case SQLTypes.SqlFloat, SQLTypes.SqlDouble
				Return String.Concat(TemplatePath, mvarTemplatePrefix, ValidSqlTypes(7), Suffix)
			Case Else
				' Any other type, varchar included, maps to varc.
				Return String.Concat(TemplatePath, mvarTemplatePrefix, ValidSqlTypes(ValidSqlTypes.Length - 1), Suffix)
		End Select
	End Function

	Public Function DeleteMacroFile(ByVal strPathToFile As String) As Short Implements ScriptGenerator.IMacroBuilder.DeleteMacroFile
		Return Util.DeleteScriptFile(strPathToFile)
	End Function

	''' <summary>
	''' Returns False if the template is missing, unreadable or empty, or if expansion fails. In
	''' that case strMacroText may still hold the raw template text.
	''' </summary>
	Public Function GenerateMacroText(ByRef strMacroText As String) As Boolean Implements ScriptGenerator.IMacroBuilder.GenerateMacroText
		' Generate the default template file.
		Dim TemplateFileName As String = GenerateTemplatePath()

		If TemplateFileName = "" OrElse Not Util.FileExists(TemplateFileName) OrElse
		  Not Util.GetTemplateFile(TemplateFileName, strMacroText) OrElse
		  Len(strMacroText) = 0 OrElse
		  Not (ExpandKeywords(strMacroText)) Then
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Keywords are filled first and RemoveUnusedKeywords runs last, because it strips every
	''' remaining "||...||" span. Running it earlier would delete the placeholders before they
	''' are filled.
	''' </summary>
	Private Function ExpandKeywords(ByRef strMacro As String) As Boolean
		' Substitute the macro name and field name.
		If mvarMacroName <> "" Then Util.ConvertKeyword(strMacro, "NAME", mvarMacroName)
		' A field named "Accent Test" becomes "_DORVOLIN_Accent_Test". ScriptBuilder searches
		' for this exact prefixed name when it swaps in a derived name.
		Dim FieldName As String = Util.DorvolinXlatName(mvarBaseFieldName)
		Util.ConvertKeyword(strMacro, "FLDNAME", "_DORVOLIN_" + FieldName)

		' See if there are any keywords related to the external function.
		If mvarExternalFunction <> "" Then
			If Not UpdateForExternalFunction(strMacro) Then Return False
		Else
			' RESULT becomes "EnteredValue" without an external function and "Result" with
			' one.
			Util.ConvertKeyword(strMacro, "RESULT", "EnteredValue")
		End If

		' Finally, remove any unused keywords.
		strMacro = Util.RemoveUnusedKeywords(strMacro)

		Return True
	End Function

	' The following private method sets strings associated with external functions in
	' a given script.
	Private Function UpdateForExternalFunction(ByRef strMacro As String) As Boolean
		' Update the declaration statement.
		Dim ExternalFunc As String = UpdateExternalFunction("DECLARE_EXTERN")
		Util.ConvertKeyword(strMacro, "DECLARE_EXTERN", ExternalFunc)

		' Update the invocation statement.
		ExternalFunc = UpdateExternalFunction("CALL_EXTERN")
		Util.ConvertKeyword(strMacro, "CALL_EXTERN", ExternalFunc)

		' Update the result statement.
		ExternalFunc = UpdateExternalFunction("DIM_RESULT")
		Util.ConvertKeyword(strMacro, "DIM_RESULT", ExternalFunc)
		Util.ConvertKeyword(strMacro, "RESULT", "Result")

		Return True
	End Function

	Private Function UpdateExternalFunction(ByRef strInKeyword As String) As String
		Dim strExternalStatement As String = Nothing

		If mvarExternalFunction = "" Then Return Nothing

		' StrComp uses a binary compare, so keywords must match case exactly. For function
		' "Check" with no library this builds: Declare Function Check BasicLib "tmplplus"
		' (InValue as String, OutValue as String) as Integer
		If StrComp(strInKeyword, "DECLARE_EXTERN") = 0 Then
			strExternalStatement = "Declare Function "
			strExternalStatement &= mvarExternalFunction
			strExternalStatement &= " BasicLib """
			If mvarExternalLibrary = "" Then
				strExternalStatement &= DORVOLIN_EXTERNAL_MACROS_FILENAME
			Else
				strExternalStatement &= mvarExternalLibrary
			End If
			strExternalStatement &= """ (InValue as String, OutValue as String) as Integer "
		ElseIf StrComp(strInKeyword, "CALL_EXTERN") = 0 Then
			' The generated call treats any nonzero return as failure and jumps to a Failure
			' label that the template is expected to contain.
			strExternalStatement = "If ( "
			strExternalStatement &= mvarExternalFunction
			strExternalStatement &= "(EnteredValue,Result) <> 0 ) Then GoTo Failure"
		ElseIf StrComp(strInKeyword, "DIM_RESULT") = 0 Then
			strExternalStatement = "Dim Result as String"
		End If

		Return strExternalStatement
	End Function

	''' <summary>
	''' FilePut at position 1 writes from the start of the file. GenerateMacro deletes any old
	''' file first, so no earlier content remains past the new text.
	''' </summary>
	Private Function CreateCustomMacro(ByRef strMacroText As String) As Boolean
		On Error GoTo CreateCleanup
		Dim DestFile As Short = FreeFile()

		If (Util.CreateFile(mvarPathToFile, DestFile) = False) Then
			GoTo CreateCleanup
		End If

		FilePut(DestFile, strMacroText, 1)
		FileClose(DestFile)

		Return True

CreateCleanup:
		FileClose(DestFile)
		Return False
	End Function

End Class
