Option Explicit On

Imports System.IO

Module Util
	Public Structure DerivedToBaseMap
		Public oBaseBuilder As ScriptGenerator.MacroBuilder
		Public strDerivedName As String
	End Structure

	' CONSTANTS
	Private Const DORVOLIN_EXTERNAL_MACROS_FILENAME As String = "tmplplus"

	' SHARED UTILITY ROUTINES
	Public Function FileExists(ByVal PathToFile As String) As Boolean
		' Returns True only if the file can be opened for reading, so an existing file that is
		' locked or unreadable reports False.
		Dim DestFile As Short = FreeFile()

		On Error GoTo UnableToOpen
		FileOpen(DestFile, PathToFile, OpenMode.Input, OpenAccess.Read)
		FileClose(DestFile)

		Return True

UnableToOpen:
		Return False
	End Function

	' The following routine converts whatever is passed in to a string that is allowable
	' in Galtarix Capture.  The convention employed is that every character other than a
	' letter, a digit or the underscore is replaced with "_". For example, the string,
	' Accent Test, is converted to Accent_Test.
	Public Function DorvolinXlatName(ByVal strInput As String) As String
		Dim nIndex As Short
		Dim strReplaceChar As String = Nothing
		Dim strOutput As String = Nothing
		For nIndex = 1 To Len(strInput)
			strReplaceChar = Mid(strInput, nIndex, 1)
			If Not (strReplaceChar >= "a" And strReplaceChar <= "z") And
			  Not (strReplaceChar >= "A" And strReplaceChar <= "Z") And
			  Not (strReplaceChar >= "0" And strReplaceChar <= "9") And
			  (strReplaceChar <> "_") Then
				strReplaceChar = "_"
			End If
			strOutput &= strReplaceChar
		Next

		Return strOutput
	End Function

	Public Function GetTemplateFile(ByRef strTemplateFile As String, ByRef strTemplate As String) As Boolean
		' Read the template file into a buffer.
		On Error GoTo GetError

		' First open and read the base template file into a string buffer.
		Dim DestFile As Short = FreeFile()
		FileOpen(DestFile, strTemplateFile, OpenMode.Binary)
		' The buffer is sized to the file length, so the whole file is read in one call.
		strTemplate = Space(LOF(DestFile))
		FileGet(DestFile, strTemplate, , False)
		FileClose(DestFile)

		Return True

GetError:
		Return False
	End Function

	''' <summary>
	''' On success the file stays open under nDestFileNum, and the caller must close it. Binary
	''' mode opens an existing file without truncating it, which AppendScriptFile relies on when
	''' it writes past the current end.
	''' </summary>
	Public Function CreateFile(ByVal strFile As String, ByVal nDestFileNum As Short) As Boolean
		On Error GoTo CreateError
		FileOpen(nDestFileNum, strFile, OpenMode.Binary, OpenAccess.Write)
		Return True

CreateError:
		Return False
	End Function

	''' <summary>
	''' Drops each span from one "||" to the next "||", markers included. For example, "a||X||b"
	''' gives "ab". Text with no markers is returned whole.
	''' </summary>
	Public Function RemoveUnusedKeywords(ByRef strSource As String) As String
		Dim nStart As Integer
		Dim nSourceLen As Integer
		Dim nCopyStart As Integer
		Dim nCopyEnd As Integer
		Dim nCopyLen As Integer
		Dim strCopySource As String
		Dim strReturnString As String = Nothing

		nCopyStart = 0
		nCopyEnd = 0
		nStart = 1

		Do
			nCopyStart = InStr(nCopyStart + 1, strSource, "||", CompareMethod.Text)
			If nCopyStart <> 0 Then
				nCopyEnd = InStr(nCopyStart + 1, strSource, "||", CompareMethod.Text)
				' Start copying strings here until the end of the script.
				If nCopyEnd <> 0 Then
					nCopyLen = nCopyStart - nStart
					strCopySource = Mid(strSource, nStart, nCopyLen)
					strReturnString &= strCopySource
					nStart = nCopyEnd + 2
					nCopyStart = nCopyEnd + 1
				End If
			End If
		Loop Until (nCopyStart = 0 Or nCopyEnd = 0)

		nSourceLen = Len(strSource)
		nCopyLen = nSourceLen - nCopyEnd + 1
		strCopySource = Mid(strSource, nStart, nCopyLen)

		strReturnString &= strCopySource
		Return strReturnString
	End Function

	Public Sub ConvertKeyword(ByRef strSource As String, ByVal strInKeyword As String, ByVal strValue As String)
		' String.Replace matches case-sensitively and replaces every occurrence.
		Dim SearchString As String = String.Concat("||", strInKeyword, "||")
		strSource = strSource.Replace(SearchString, strValue)
	End Sub

	Public Sub ConvertString(ByRef strSource As String, ByVal strInString As String, ByVal strNewString As String)
		strSource = strSource.Replace(strInString, strNewString)
	End Sub

	''' <summary>
	''' Replaces the translated base name with the translated derived name as a plain substring,
	''' so longer identifiers containing it change too. For example, base "_DORVOLIN_Accent
	''' Test" and derived "New Name" turn "_DORVOLIN_Accent_Test" into "New_Name". An empty
	''' derived name leaves the snippet unchanged.
	''' </summary>
	Public Function ConvertBaseToDerivedName(ByRef strSnippet As String, _
	  ByVal strBaseName As String, ByVal strDerivedName As String) As Boolean

		On Error GoTo ConvertFailure

		Dim strConvertBaseName As String = DorvolinXlatName(strBaseName)
		Dim strConvertDerivedName As String = DorvolinXlatName(strDerivedName)

		If strDerivedName <> "" Then
			ConvertString(strSnippet, strConvertBaseName, strConvertDerivedName)
		End If

		Return True
ConvertFailure:
		Return False
	End Function

	''' <summary>
	''' Returns the text before the last backslash, so "C:\m\a.sbl" gives "C:\m". A path with no
	''' backslash returns Nothing.
	''' </summary>
	Public Function ExtractDirectory(ByVal strPath As String) As String
		Dim nIndex As Integer
		Dim nSlashIndex As Integer
		Dim nLen As Integer
		Dim strExtracted As String = Nothing

		nLen = Len(strPath)
		nIndex = 1
		nSlashIndex = 0

		While nIndex > 0
			nIndex = InStr(nIndex, strPath, "\", CompareMethod.Binary)
			If nIndex > 0 Then
				nSlashIndex = nIndex
				nIndex = nIndex + 1
			End If
		End While

		If nSlashIndex > 0 Then strExtracted = Left(strPath, nSlashIndex - 1)
		Return strExtracted
	End Function

	''' <summary>
	''' Returns 3 if the file cannot be opened, 0 once it is deleted, and 6 if Kill fails.
	''' </summary>
	Public Function DeleteScriptFile(ByVal strPathToScript As String) As Short
		If FileExists(strPathToScript) = False Then
			Return ScriptGenerator.ScriptBuilder.StatusNumbers.CustomFileDoesNotExist
		End If

		On Error GoTo CleanUp
		Kill(strPathToScript)
		Return ScriptGenerator.ScriptBuilder.StatusNumbers.SB_SUCCESS

CleanUp:
		Return ScriptGenerator.ScriptBuilder.StatusNumbers.FailureDeletingCustomFile
	End Function
End Module
