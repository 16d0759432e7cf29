''' <summary>
''' Holds the program's shared definitions and one path helper. Defaults for the XML file, log,
''' polling, control, success and error folders are fixed strings. The error and event codes are
''' enums, and the text constants hold element and attribute names. modMain's RemoveLastPathSegment
''' trims a trailing backslash and cuts the path at its last backslash, treating a UNC
''' server-and-share root as having no parent.
''' </summary>
Public Module modGlobals

	'
	' --------------------------------------------------------------
	' Global constants
	' --------------------------------------------------------------
	'
	Public Const CL_XMLFILE_DEFAULT As String = ".\AutoImp.xml"
	Public Const CL_LOGFILE_DEFAULT As String = "C:\ACXMLAIL.TXT"
	Public Const CL_POLLDIR_DEFAULT As String = "C:\ACXMLAID"
	Public Const CL_CONTROLDIR_DEFAULT As String = "C:\ACXMLAIC"
	Public Const CL_MOVESUCCESSDIR_DEFAULT As String = "C:\ACXMLAI\SUCCESS"
	Public Const CL_MOVEERRORDIR_DEFAULT As String = "C:\ACXMLAI\ERRORS"
	Public Const CL_LOGMONTHLYDIR_DEFAULT As String = "C:\ACXMLAIL"

	' Error codes recognized by the AutoImp process
	Public Enum DorvolinAIErr
		''' <summary>
		''' The explicit 1 starts the numbering, and each later member takes the previous value plus
		''' one: DorvolinAIErrBadFieldValue is 2, DorvolinAIErrReqBatchField is 3, and so on down
		''' the list.
		''' </summary>
		DorvolinAIErrNoFieldName = 1
		DorvolinAIErrBadFieldValue
		DorvolinAIErrReqBatchField
		DorvolinAIErrReqExpBatchTotal
		DorvolinAIErrXmlFormat
		DorvolinAIErrSystem
		DorvolinAIErrNoUser
		DorvolinAIErrUserNotPriv
		DorvolinAIErrNoPages
		DorvolinAIErrBadPriority
		DorvolinAIErrNoBatchClass
		DorvolinAIErrDupBatchName
		DorvolinAIErrBadBatchName
		DorvolinAIErrBadBatchDesc
		DorvolinAIErrXMLFile
		DorvolinAIErrLogFile
		DorvolinAIErrEmptyDocs
		DorvolinAIErrBadForm
		DorvolinAIErrBadFileName
		DorvolinAIErrBadFileFormat
		DorvolinAIErrCreateSuccessDir
		DorvolinAIErrCreateErrorDir
		DorvolinAIErrCreatePollingDir
		DorvolinAIErrCreateControlDir
		DorvolinAIErrMoveFile
		DorvolinAIErrDeleteFile
		DorvolinAIErrAppExiting
		DorvolinAIErrIllegalOriginalFileName
		DorvolinAIErrBadFolderClass
		DorvolinAIErrNoTableName
		''' <summary>
		''' Counting from 1, this member is implicitly 31, the same value as DorvolinAIErrLast.
		''' Inserting or appending a member shifts the values below it and needs that constant
		''' updated.
		''' </summary>
		DorvolinAIErrNotPrivileged
	End Enum

	''' <summary>
	''' Must match the value of the last DorvolinAIErr member.
	''' </summary>
	Public Const DorvolinAIErrLast As Short = 31

	''' <summary>
	''' These values are set explicitly and leave gaps (12 to 14 are unused), so adding a member
	''' here does not renumber the others.
	''' </summary>
	Public Enum DorvolinAIEvent
		DorvolinAIEventError = 9 ' leave out for compatibility
		DorvolinAIEventLogOpened = 10
		DorvolinAIEventLogClosed = 11
		DorvolinAIEventFolderClosed = 15
	End Enum

	Public Const g_lErrorBase As Short = 9000
	Public Const g_lEventBase As Short = 2000

	Public Const CL_DorvolinDWRName As String = "Name"
	Public Const CL_DorvolinDWRBatchClassName As String = "BatchClassName"
	Public Const CL_DorvolinDWRDescription As String = "Description"
	Public Const CL_DorvolinDWRPriority As String = "Priority"
	Public Const CL_DorvolinDWRProcessed As String = "Processed"
	Public Const CL_DorvolinDWRErrorCode As String = "ErrorCode"
	Public Const CL_DorvolinDWRErrorMessage As String = "ErrorMessage"
	Public Const CL_DorvolinDWRBatchFields As String = "BatchFields"
	Public Const CL_DorvolinDWRBatchField As String = "BatchField"
	Public Const CL_DorvolinDWRExpectedBatchTotals As String = "ExpectedBatchTotals"
	Public Const CL_DorvolinDWRExpectedBatchTotal As String = "ExpectedBatchTotal"
	Public Const CL_DorvolinDWRDocuments As String = "Documents"
	Public Const CL_DorvolinDWRDocument As String = "Document"
	Public Const CL_DorvolinDWRPages As String = "Pages"
	Public Const CL_DorvolinDWRPage As String = "Page"
	Public Const CL_DorvolinDWRValue As String = "Value"
	Public Const CL_DorvolinDWRFormTypeName As String = "FormTypeName"
	Public Const CL_DorvolinDWRIndexFields As String = "IndexFields"
	Public Const CL_DorvolinDWRIndexField As String = "IndexField"
	Public Const CL_DorvolinDWRLastErrorCode As String = "LastErrorCode"
	Public Const CL_DorvolinDWRLastErrorMessage As String = "LastErrorMessage"
	Public Const CL_DorvolinDWRUserID As String = "UserID"
	Public Const CL_DorvolinDWRPassword As String = "Password"
	Public Const CL_DorvolinDWRDeleteBatchOnError As String = "DeleteBatchOnError"
	Public Const CL_DorvolinDWRLogFileName As String = "LogFileName"
	Public Const CL_DorvolinDWRBatches As String = "Batches"
	Public Const CL_DorvolinDWRBatch As String = "Batch"
	Public Const CL_DorvolinDWRImportFileName As String = "ImportFileName"
	Public Const CL_DorvolinDWROriginalFileName As String = "OriginalFileName"
	Public Const CL_DorvolinDWREnableAutomaticSeparationAndFormID As String = "EnableAutomaticSeparationAndFormID"
	Public Const CL_DorvolinDWRRelativeImageFilePath As String = "RelativeImageFilePath"
	Public Const CL_DorvolinDWRFolders As String = "Folders"
	Public Const CL_DorvolinDWRFolder As String = "Folder"
	Public Const CL_DorvolinDWRFolderClassName As String = "FolderClassName"
	Public Const CL_DorvolinDWRTables As String = "Tables"
	Public Const CL_DorvolinDWRTable As String = "Table"
	Public Const CL_DorvolinDWRTableRows As String = "TableRows"
	Public Const CL_DorvolinDWRTableRow As String = "TableRow"
	Public Const CL_DorvolinDWREnableSingleDocProcessing As String = "EnableSingleDocProcessing"
End Module

Module modMain

	' --------------------------------------------------------------------
	' Functions and subroutines used by the program
	' --------------------------------------------------------------------
	'
	' --------------------------------------------------------------
	' Utility Function Name: RemoveLastPathSegment
	'   This function removes the last path segment in a supplied directory
	'   name.  That is:
	'   	BaseDirectoryName:     "X:\PATH\TO\LAST\SEGMENT".
	'   The base directory is "X:\PATH\TO\LAST" and "SEGMENT" is removed.

	Public Function RemoveLastPathSegment(ByVal DirName As String) As String

		' Both hold 1-based character positions as returned by InStr, where 0 means no backslash
		' was found.
		Dim BackslashPos As Integer
		Dim FinalBackslashPos As Integer

		' If the directory has a trailing backslash, then remove it.

		DirName = Trim(DirName)
		' Dropping a trailing backslash first makes "X:\A\B\" behave like "X:\A\B", so the result
		' is "X:\A" rather than "X:\A\B".
		If (Right(DirName, 1) = "\") Then
			DirName = Left(DirName, Len(DirName) - 1)
		End If

		' Find the last backslash in the supplied directory name.

		FinalBackslashPos = 0
		' The search starts at position 1 because FinalBackslashPos is 0, and each later search
		' starts just past the last hit.
		BackslashPos = InStr(FinalBackslashPos + 1, DirName, "\")

		' The loop walks forward until InStr returns 0. For "X:\PATH\SEG", hits at 3 and then 8
		' leave FinalBackslashPos at 8, so Left returns "X:\PATH".
		Do While (BackslashPos <> 0)
			FinalBackslashPos = BackslashPos
			BackslashPos = InStr(FinalBackslashPos + 1, DirName, "\")
		Loop

		' Remember to skip the leading slashes in UNC paths (//UNCVolumeName/PathName...).

		If (Left(DirName, 2) = "\\") Then
			' InStr from position 3 finds the backslash after the server name. For "\\srv\share"
			' that is position 6, which is also the last one, so the share root gets no parent and
			' the function returns "".
			If (FinalBackslashPos = InStr(3, DirName, "\")) Then
				FinalBackslashPos = 0
			End If
		End If

		' Exit here if there was no final backslash.  In this case, the
		' base directory is empty.

		If (FinalBackslashPos = 0) Then
			' An empty result also comes from a plain name or a bare drive: "X:\" is trimmed to
			' "X:", which has no backslash. For "X:\A" the last backslash is at 3, so the result
			' is "X:" without a trailing backslash.
			Return ""
		End If

		' Return the full base directory.

		Return Left(DirName, FinalBackslashPos - 1)

	End Function
End Module
