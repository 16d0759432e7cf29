' Builds one script file from a shared template plus one macro per queued field. Callers set
' ScriptDirectory and TemplatePrefix, call AddEntry for each field, then GenerateScript or
' AppendScriptFile. Each entry is kept as a MacroBuilder, and AddEntries either reads the entry's
' own .sbl file or expands a per-type default template. A successful GenerateScript, or
' RemoveScriptFile, empties the queue and forgets both paths.
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

<ComVisible(True)> _
<Guid("BBF511E7-64A1-4CBC-AB65-9207D0FF04AF")> _
<ProgId("ScriptGennerator.ScriptBuilder")> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class ScriptBuilder
	Implements ScriptGenerator.IScriptBuilder

	'''''''''''''''''''''''''''''''''' ENUMERATIONS ''''''''''''''''''''''''''''''''
	Public Enum StatusNumbers
		SB_SUCCESS = 0
		DefaultTemplateNotFound = 1
		CustomFileAlreadyExists = 2
		CustomFileDoesNotExist = 3
		UnableToGenerateScript = 4
		UnableToCreateCustomFile = 5
		FailureDeletingCustomFile = 6
	End Enum

	Public Enum ScriptTypes
		Unknown = 0
		IndexScript = 1
		RecognitionScript = 2
	End Enum

	''''''''''''''''''''''''''''''''''' MEMBER VARIABLES '''''''''''''''''''''''''''''
	' Constants used by this particular class.
	Private Const Suffix As String = ".sbl"
	Private Const ScriptBaseName As String = "INIT"
	''' <summary>
	''' Goes before every macro snippet, so each macro starts on a new line after the preceding
	''' text.
	''' </summary>
	Private Const DORVOLIN_SEPARATOR As String = vbCrLf

	' Member variables holding data that needs to be maintained across calls.
	Private mvarScriptDirectory As String
	Private mvarScriptName As String
	Private mvarTemplatePrefix As String
	Private mvarScriptType As Short
	' Private member variables that store strings to maintain across API calls.
	Private g_strTemplateFile As String
	Private g_strCustomFile As String

	''' <summary>
	''' Parallel lists: the derived name for the item at index i sits at index i of g_cDerived,
	''' which AddEntries relies on.
	''' </summary>
	Private g_cItems As New List(Of ScriptGenerator.MacroBuilder)
	Private g_cDerived As New List(Of String)

	' The following method retrieves the type of current script being built.
	Public Property ScriptType() As Short Implements ScriptGenerator.IScriptBuilder.ScriptType
		Get
			Return mvarScriptType
		End Get

		Set(ByVal Value As Short)
			mvarScriptType = Value
		End Set
	End Property

	Public Property TemplatePrefix() As String Implements ScriptGenerator.IScriptBuilder.TemplatePrefix
		Get
			Return mvarTemplatePrefix
		End Get

		Set(ByVal Value As String)
			mvarTemplatePrefix = Value
		End Set
	End Property

	Public Property ScriptName() As String Implements ScriptGenerator.IScriptBuilder.ScriptName
		Get
			Return mvarScriptName
		End Get
		Set(ByVal Value As String)
			mvarScriptName = Value
		End Set
	End Property

	Public Property ScriptDirectory() As String Implements ScriptGenerator.IScriptBuilder.ScriptDirectory
		Get
			Return mvarScriptDirectory
		End Get

		Set(ByVal Value As String)
			' Value is a full file path. For example, C:\Scripts\job.sbl stores C:\Scripts as the
			' directory and the whole path as the output file, so the getter returns only the
			' folder. Set it before AddEntry, which copies the directory into each item.
			mvarScriptDirectory = Util.ExtractDirectory(Value)
			g_strCustomFile = Value
		End Set
	End Property

	Public Function AddEntry(ByVal PathToFile As String, ByVal BaseFieldName As String,
	  ByVal BaseFieldSqlType As Short, ByVal DerivedFieldName As String, _
	  ByVal ScriptName As Object) As Boolean Implements ScriptGenerator.IScriptBuilder.AddEntry
		On Error GoTo ErrorAdd

		' Create a new object to store the current macro.
		Dim oItem As New MacroBuilder
		' Each call overwrites the name, so the last AddEntry decides what fills the template's
		' NAME keyword.
		mvarScriptName = ScriptName

		' Items get the tmpl prefix and an empty macro name, so NAME in a default template is left
		' for RemoveUnusedKeywords to strip. A PathToFile ending in .sbl makes the item a custom
		' macro and moves its directory to that file's folder.
		oItem.TemplatePrefix = "tmpl"
		oItem.MacroDirectory = mvarScriptDirectory

		' Add the new object that's created for every macro passed in from VBScript.
		oItem.AddEntry(PathToFile, BaseFieldName, BaseFieldSqlType, DerivedFieldName, "")

		g_cItems.Add(oItem)
		g_cDerived.Add(DerivedFieldName)

		Return True
ErrorAdd:
		Return False
	End Function

	''' <summary>
	''' The template existence check also runs GenerateTemplatePath, which caches the path that
	''' CreateScriptFile reads, so that order matters.
	''' </summary>
	Public Function GenerateScript(ByRef bOverwrite As Boolean) As Short Implements ScriptGenerator.IScriptBuilder.GenerateScript
		'' Throw away any existing custom file if an overwrite was requested.
		If Util.FileExists(g_strCustomFile) Then
			If Not bOverwrite Then
				Return StatusNumbers.CustomFileAlreadyExists
			Else
				Kill(g_strCustomFile)
			End If
		End If

		'' Make sure that the default template file exists.
		If Not Util.FileExists(GenerateTemplatePath) Then
			Return StatusNumbers.DefaultTemplateNotFound
		End If

		' Now generate all the macros that were accumulated by the caller.
		If Not CreateScriptFile() Then
			Return StatusNumbers.UnableToGenerateScript
		End If

		Cleanupobjects()

		Return StatusNumbers.SB_SUCCESS
	End Function

	Private Function GenerateTemplatePath() As String
		Dim TemplatePath As String = String.Concat(mvarScriptDirectory, "\")

		' With directory C:\Scripts and prefix tmpl, this gives C:\Scripts\tmplINIT.sbl.
		g_strTemplateFile = String.Concat(TemplatePath, mvarTemplatePrefix, ScriptBaseName, Suffix)

		Return g_strTemplateFile
	End Function

	Private Function CreateScriptFile() As Boolean
		Dim strScriptString As String = Nothing

		If Not Util.GetTemplateFile(g_strTemplateFile, strScriptString) Or
		  Len(strScriptString) = 0 Then
			GoTo CreateCleanup
		End If

		Dim DestFile As Short = FreeFile()
		If (Util.CreateFile(g_strCustomFile, DestFile) = False) Then
			GoTo CreateCleanup
		End If
		Util.ConvertKeyword(strScriptString, "NAME", mvarScriptName)

		If (AddEntries(strScriptString) = False) Then
			GoTo CreateCleanup
		End If

		On Error GoTo CreateCleanup
		FilePut(DestFile, strScriptString, 1)
		strScriptString = ""
		FileClose(DestFile)

		Return True

CreateCleanup:
		strScriptString = ""
		FileClose(DestFile)
		Return False
	End Function

	''' <summary>
	''' Adds the queued macros after the last byte of the existing output file, with no template and
	''' no NAME substitution. The queue is not cleared, so a second call writes the same macros
	''' again.
	''' </summary>
	Public Function AppendScriptFile() As Boolean Implements ScriptGenerator.IScriptBuilder.AppendScriptFile
		Dim DestFile As Short = FreeFile()

		If (Util.CreateFile(g_strCustomFile, DestFile) = False) Then
			GoTo AppendCleanup
		End If

		Dim strAppend As String = ""
		If (AddEntries(strAppend) = False) Then
			GoTo AppendCleanup
		End If

		On Error GoTo AppendCleanup
		Dim FileLength As Integer = LOF(DestFile)
		' LOF gives the current length, so a 100-byte file receives the new text from byte 101.
		FilePut(DestFile, strAppend, FileLength + 1)
		strAppend = ""
		FileClose(DestFile)

		Return True
AppendCleanup:
		strAppend = ""
		FileClose(DestFile)
		Return False
	End Function

	Private Function AddEntries(ByRef strScript As String) As Boolean
		Dim nIndex As Integer
		Dim oItem As ScriptGenerator.MacroBuilder
		Dim strDerivedName As String

		' Counts from 1 over zero-based lists, hence nIndex - 1. An empty queue leaves strScript
		' unchanged and returns True.
		For nIndex = 1 To g_cItems.Count
			oItem = g_cItems(nIndex - 1)
			strDerivedName = g_cDerived(nIndex - 1)

			' A non-empty PathToFile means MacroBuilder accepted a .sbl file, whose text is used.
			' Otherwise the text is generated from the default template for the field's SQL type.
			If oItem.PathToFile <> "" Then
				If Not AddCustomMacro(strScript, oItem, strDerivedName) Then
					Return False
				End If
			Else
				If Not AddDefaultMacro(strScript, oItem, strDerivedName) Then
					Return False
				End If
			End If
		Next

		Return True
	End Function

	Private Function AddCustomMacro(ByRef strScript As String, ByRef oItem As ScriptGenerator.MacroBuilder, ByRef strDerivedName As String) As Boolean
		Dim strSnippet As String = Nothing

		' The file's text is inserted as read, without keyword expansion. Only the prefixed base
		' field name is renamed below.
		If Not Util.GetTemplateFile(oItem.PathToFile, strSnippet) Then Return False

		If strDerivedName <> "" Then
			' The "_DORVOLIN_" prefix matches what ExpandKeywords wrote for FLDNAME.
			Util.ConvertBaseToDerivedName(strSnippet, "_DORVOLIN_" & oItem.FieldName, strDerivedName)
		End If

		' Otherwise, add a newline character and then the text.
		strScript &= DORVOLIN_SEPARATOR
		strScript &= strSnippet

		Return True
	End Function

	Private Function AddDefaultMacro(ByRef strScript As String, ByRef oItem As ScriptGenerator.MacroBuilder, ByRef strDerivedName As String) As Boolean
		Dim strSnippet As String = Nothing

		' Fails if the per-type template is missing or empty (for example tmplInte.sbl for SQL
		' type 4), and that aborts the whole script.
		If Not oItem.GenerateMacroText(strSnippet) Then Return False

		If strDerivedName <> "" Then
			Util.ConvertBaseToDerivedName(strSnippet, "_DORVOLIN_" & oItem.FieldName, strDerivedName)
		End If

		' Otherwise, add a newline character and then the text.
		strScript &= DORVOLIN_SEPARATOR
		strScript &= strSnippet
		Return True
	End Function

	Public Function RemoveScriptFile(ByVal strPathToFile As String) As Short Implements ScriptGenerator.IScriptBuilder.RemoveScriptFile
		On Error GoTo RemoveError
		Dim nRC As Short

		' Yields 0 on deletion, CustomFileDoesNotExist (3) when the file is absent, or
		' FailureDeletingCustomFile (6). The queue is cleared in every case.
		nRC = Util.DeleteScriptFile(strPathToFile)

		Cleanupobjects()
		Return nRC

RemoveError:
		Return StatusNumbers.FailureDeletingCustomFile
	End Function

	Private Sub Cleanupobjects()
		g_cItems.Clear()
		g_cDerived.Clear()
		g_strTemplateFile = ""
		g_strCustomFile = ""
	End Sub
End Class
