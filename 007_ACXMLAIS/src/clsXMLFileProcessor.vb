Imports System.Text.RegularExpressions
Imports Galtarix.Capture.CaptureModule.InteropServices

''' <summary>
''' Imports batch descriptions: XML files put into the polling folder. Each file is taken into the
''' instance's control folder, every Batch element in it becomes a batch of its batch class with
''' its batch fields, documents (form type, index fields, pages) and loose pages, and the file,
''' with Processed or ErrorCode and ErrorMessage written into each Batch element, goes to the
''' success folder, or to the error folder when a batch failed.
''' </summary>
Public Class clsXMLFileProcessor
	Implements IDisposable

	''' <summary>
	''' The file cache turns a description's image files into pages. Its CachingFiles and
	''' ProcessingFiles events are handled below and can set the cancel flag. ImportBatch clears it
	''' with ClearCache(False) after every batch, and Dispose clears it with ClearCache(True).
	''' </summary>
	Private WithEvents m_oFileCache As New clsFileCache
	''' <summary>
	''' Once this is True, nothing in this class sets it back to False. Every later CheckCancel
	''' throws, and DoProcessFiles returns False.
	''' </summary>
	Private m_bCancel As Boolean
	''' <summary>
	''' This makes the "Log opened" entry appear only on the first DoProcessFiles call. Dispose
	''' writes "Log closed" only when that entry was written.
	''' </summary>
	Private m_bLogOpened As Boolean
	Private m_bDisposed As Boolean

	''' <summary>
	''' In each event with a ByRef bCancel, a handler sets it to True to stop the import.
	''' DisplayMessage is raised with a throwaway flag, so a cancel set there has no effect.
	''' </summary>
	Public Event CachingFile(ByVal lCurrent As Integer, ByVal lMax As Integer, ByRef bCancel As Boolean)
	Public Event ProcessingFile(ByVal lCurrent As Integer, ByVal lMax As Integer, ByRef bCancel As Boolean)
	Public Event ProcessingBatch(ByVal strBatchName As String, ByVal strBatchClassName As String, ByRef bCancel As Boolean)
	Public Event DisplayMessage(ByVal strMsg As String, ByRef bCancel As Boolean)
	''' <summary>
	''' The processor cannot go on (its folders cannot be made); the program ends.
	''' </summary>
	Public Event DisplayFinalMessage(ByVal strMsg As String)

	''' <summary>
	''' The program's instance; each instance has its own control folder.
	''' </summary>
	Public Property LicInstanceID() As Integer = 1

	''' <summary>
	''' These defaults hold until PreProcessCommandLine replaces them. It has to run before
	''' DoProcessFiles for the switches to count.
	''' </summary>
	Public Property PollDirectory() As String = CL_POLLDIR_DEFAULT
	Public Property ControlDirectory() As String = CL_CONTROLDIR_DEFAULT
	Public Property SuccessDirectory() As String = CL_MOVESUCCESSDIR_DEFAULT
	Public Property ErrorDirectory() As String = CL_MOVEERRORDIR_DEFAULT

	''' <summary>
	''' Reads the folders and the log file from the command line: /polldir:, /controldir:,
	''' /successdir:, /errordir: and /log: (a value with spaces in quotes).
	''' </summary>
	Public Sub PreProcessCommandLine()
		' A switch that is missing keeps the current value. So a property set in code survives
		' unless the command line names that switch.
		PollDirectory = Switch("polldir", PollDirectory)
		ControlDirectory = Switch("controldir", ControlDirectory)
		SuccessDirectory = Switch("successdir", SuccessDirectory)
		ErrorDirectory = Switch("errordir", ErrorDirectory)
		LogTraceListener.LogFileName = Switch("log", LogTraceListener.LogFileName)
	End Sub

	Private Shared Function Switch(ByVal strName As String, ByVal strDefault As String) As String
		' The switch may start with - or /, the name is case-insensitive, and a colon must follow
		' right after it. A quoted value runs to the next quote; otherwise the value ends at the
		' first space. For example, /polldir:"C:\In Box" gives C:\In Box and -LOG:run.log gives
		' run.log. The first match wins.
		Dim oMatch As Match = Regex.Match(Environment.CommandLine, "[-/]" & strName & ":(""(?<value>[^""]*)""|(?<value>\S+))", RegexOptions.IgnoreCase)
		Return If(oMatch.Success, oMatch.Groups("value").Value, strDefault)
	End Function

	''' <summary>
	''' Imports the next batch description of the polling folder. Returns False when there is none
	''' left, when the user cancelled, or when the folders cannot be made.
	''' </summary>
	Public Function DoProcessFiles() As Boolean
		If Not m_bLogOpened Then
			m_bLogOpened = True
			LogEvent(DorvolinAIEvent.DorvolinAIEventLogOpened, "Log opened, polling " & PollDirectory)
		End If

		' Each instance gets its own subfolder, so instance 2 with control folder C:\Ctl works in
		' C:\Ctl\2.
		Dim strControlDirectory As String = Path.Combine(ControlDirectory, CStr(LicInstanceID))
		' OrElse stops at the first folder that fails, and MakeDirectory has already logged it and
		' raised DisplayFinalMessage. A folder that already exists counts as made.
		If Not MakeDirectory(PollDirectory, DorvolinAIErr.DorvolinAIErrCreatePollingDir) _
			OrElse Not MakeDirectory(strControlDirectory, DorvolinAIErr.DorvolinAIErrCreateControlDir) _
			OrElse Not MakeDirectory(SuccessDirectory, DorvolinAIErr.DorvolinAIErrCreateSuccessDir) _
			OrElse Not MakeDirectory(ErrorDirectory, DorvolinAIErr.DorvolinAIErrCreateErrorDir) Then
			Return False
		End If

		Dim astrFiles() As String = Directory.GetFiles(PollDirectory, "*.xml")
		' Once a cancel has been seen, no further file is taken out of the polling folder.
		If astrFiles.Length = 0 Or m_bCancel Then
			Return False
		End If
		' Files are taken in name order, ignoring case, one per call; a.xml comes before B.xml.
		' The caller keeps calling while True comes back.
		Array.Sort(astrFiles, StringComparer.OrdinalIgnoreCase)

		Dim strFileName As String = Path.GetFileName(astrFiles(0))
		Dim strWorkFile As String = Path.Combine(strControlDirectory, strFileName)
		Try
			' Moving the file claims it for this instance. If the move fails, the method returns
			' True so the next call tries the next file.
			File.Move(astrFiles(0), strWorkFile)
		Catch ex As Exception
			' Another instance took the file first.
			LogError(DorvolinAIErr.DorvolinAIErrMoveFile, astrFiles(0) & ": " & ex.Message)
			Return True
		End Try

		' Image paths of the description are relative to the polling folder it was put into.
		Dim bSuccess As Boolean = ProcessFile(strWorkFile, PollDirectory)
		Dim strTarget As String
		If m_bCancel Then
			' The batches done so far are marked Processed and are skipped next time.
			strTarget = Path.Combine(PollDirectory, strFileName)
		Else
			' UniqueName keeps an earlier file with the same name in the success or error folder
			' from blocking the move.
			strTarget = UniqueName(Path.Combine(If(bSuccess, SuccessDirectory, ErrorDirectory), strFileName))
		End If
		Try
			' DoProcessFiles scans only the polling folder. So a file this move fails to take out
			' of the control folder is not picked up again.
			File.Move(strWorkFile, strTarget)
			LogEvent(DorvolinAIEvent.DorvolinAIEventFolderClosed, strFileName & " moved to " & strTarget)
		Catch ex As Exception
			LogError(DorvolinAIErr.DorvolinAIErrMoveFile, strWorkFile & ": " & ex.Message)
		End Try
		' This is False after a cancel, so the caller's loop ends.
		Return Not m_bCancel
	End Function

	''' <summary>
	''' Imports every Batch element not yet Processed. Returns True when all succeeded.
	''' </summary>
	Private Function ProcessFile(ByVal strXmlFile As String, ByVal strXmlDirectory As String) As Boolean
		Dim oXml As New XmlDocument
		Try
			' Malformed XML is logged and the file is not saved. It goes to the error folder as it
			' came.
			oXml.Load(strXmlFile)
		Catch ex As Exception
			LogError(DorvolinAIErr.DorvolinAIErrXmlFormat, Path.GetFileName(strXmlFile) & ": " & ex.Message)
			Return False
		End Try

		Dim oRoot As XmlElement = oXml.DocumentElement
		Dim oBatches As XmlNodeList = oRoot.SelectNodes(CL_DorvolinDWRBatches & "/" & CL_DorvolinDWRBatch)
		If oBatches.Count = 0 Then
			LogError(DorvolinAIErr.DorvolinAIErrXmlFormat, Path.GetFileName(strXmlFile) & ": no " & CL_DorvolinDWRBatches & "/" & CL_DorvolinDWRBatch & " elements.")
			Return False
		End If

		' The root's UserID and Password attributes are used for the login. A missing attribute
		' gives an empty string from GetAttribute.
		Dim oSession As RuntimeSession = New ImportLogin().Login(oRoot.GetAttribute(CL_DorvolinDWRUserID), oRoot.GetAttribute(CL_DorvolinDWRPassword))
		' A failed batch is deleted unless DeleteBatchOnError is 0 or false.
		Dim bDeleteOnError As Boolean = Not oRoot.HasAttribute(CL_DorvolinDWRDeleteBatchOnError) _
			OrElse clsBatchElement.IsTrue(oRoot.GetAttribute(CL_DorvolinDWRDeleteBatchOnError))
		Dim bSuccess As Boolean = True
		For Each oElement As XmlElement In oBatches
			' A batch marked Processed with 1 or true is skipped. So a file put back after a
			' cancel resumes with the batches not yet done.
			If clsBatchElement.IsTrue(oElement.GetAttribute(CL_DorvolinDWRProcessed)) Then
				Continue For
			End If
			Try
				ImportBatch(oSession, oElement, strXmlDirectory, bDeleteOnError)
				' Any ErrorCode or ErrorMessage left by an earlier failed attempt is removed once
				' the batch succeeds.
				oElement.SetAttribute(CL_DorvolinDWRProcessed, "1")
				oElement.RemoveAttribute(CL_DorvolinDWRErrorCode)
				oElement.RemoveAttribute(CL_DorvolinDWRErrorMessage)
			Catch ex As clsImportException
				' On a cancel the loop ends without marking this batch, and bSuccess stays
				' unchanged. The file is still saved, and DoProcessFiles puts it back into the
				' polling folder.
				If ex.ErrorCode = DorvolinAIErr.DorvolinAIErrAppExiting Then
					Exit For
				End If
				bSuccess = False
				' This number is g_lErrorBase plus the enum value, the same number LogError writes
				' to the log.
				Dim strCode As String = CStr(g_lErrorBase + ex.ErrorCode)
				oElement.SetAttribute(CL_DorvolinDWRErrorCode, strCode)
				oElement.SetAttribute(CL_DorvolinDWRErrorMessage, ex.Message)
				' The root keeps only the most recent failure, while each Batch element keeps its
				' own.
				oRoot.SetAttribute(CL_DorvolinDWRLastErrorCode, strCode)
				oRoot.SetAttribute(CL_DorvolinDWRLastErrorMessage, ex.Message)
				LogError(ex.ErrorCode, Path.GetFileName(strXmlFile) & ": " & ex.Message)
			End Try
		Next
		' Saving after the loop keeps the Processed marks and error attributes of every batch
		' handled so far.
		oXml.Save(strXmlFile)
		Return bSuccess
	End Function

	Private Sub ImportBatch(ByVal oSession As RuntimeSession, ByVal oElement As XmlElement, ByVal strXmlDirectory As String, ByVal bDeleteOnError As Boolean)
		' Parsing the element checks it first. Its clsImportException reaches ProcessFile before
		' any batch exists, so there is nothing to delete.
		Dim oBatchElement As New clsBatchElement(oElement)
		If oSession.FindBatchClass(oBatchElement.BatchClassName) Is Nothing Then
			Throw New clsImportException(DorvolinAIErr.DorvolinAIErrNoBatchClass, "There is no published batch class " & oBatchElement.BatchClassName & ".")
		End If
		Dim bCancel As Boolean
		' A handler can cancel here, before a batch is created. CheckCancel then throws
		' DorvolinAIErrAppExiting.
		RaiseEvent ProcessingBatch(oBatchElement.Name, oBatchElement.BatchClassName, bCancel)
		CheckCancel(bCancel)

		Dim oBatch As IBatch
		Try
			' The session's ArgumentException is reported as a duplicate batch name.
			oBatch = oSession.CreateBatch(oBatchElement.BatchClassName, oBatchElement.Name, oBatchElement.Description, oBatchElement.Priority)
		Catch ex As ArgumentException
			Throw New clsImportException(DorvolinAIErr.DorvolinAIErrDupBatchName, ex.Message, ex)
		End Try

		' From here on, any failure deletes or closes the created batch in the Catch below.
		Try
			For Each oField As KeyValuePair(Of String, String) In oBatchElement.BatchFields
				' The delegate is bound to this batch. SetField turns a rejected field into
				' DorvolinAIErrNoFieldName.
				SetField(AddressOf oBatch.SetBatchField, oField)
			Next
			oBatch.AutomaticSeparationAndFormID = oBatchElement.EnableAutomaticSeparationAndFormID
			oBatch.SingleDocProcessing = oBatchElement.EnableSingleDocProcessing

			m_oFileCache.ExtractFilesFromBatch(strXmlDirectory, oBatchElement)
			m_oFileCache.CacheDocumentPages(oBatch)
			' This picks up a cancel that the CachingFiles handler set while files were being
			' cached.
			CheckCancel(False)
			For Each oDocumentElement As clsDocumentElement In oBatchElement.Documents
				Dim oDocument As IDocument
				Try
					oDocument = oBatch.CreateDocument(oDocumentElement.FormTypeName)
				Catch ex As ArgumentException
					Throw New clsImportException(DorvolinAIErr.DorvolinAIErrBadForm, ex.Message, ex)
				End Try
				For Each oField As KeyValuePair(Of String, String) In oDocumentElement.IndexFields
					SetField(AddressOf oDocument.SetIndexField, oField)
				Next
				' The page element is not read here. Each pass takes one file from the cache
				' through NextPages, and a file may yield several pages, which are all moved into
				' the document.
				For Each oPageElement As clsPageElement In oDocumentElement.Pages
					For Each oPage As IPage In NextPages(oBatch, True)
						oBatch.MovePage(oPage, oDocument)
					Next
				Next
			Next
			' Loose pages are cached only after every document's pages have been taken.
			' NextPages(False) leaves them in the batch instead of moving them.
			m_oFileCache.CacheLoosePages(oBatch)
			CheckCancel(False)
			For Each oPageElement As clsPageElement In oBatchElement.Pages
				NextPages(oBatch, False)
			Next
			CheckCancel(False)
			oBatch.Close()
			Dim bIgnore As Boolean
			RaiseEvent DisplayMessage(String.Format("Batch {0} ({1}) created: {2} documents, {3} loose pages.", oBatch.Name, oBatch.BatchClassName, oBatch.DocumentCount, oBatch.LoosePageCount), bIgnore)
		Catch ex As Exception
			' The batch is deleted when DeleteBatchOnError allows it or the import was cancelled.
			' Otherwise it is closed with what it holds so far.
			If bDeleteOnError Or m_bCancel Then
				oBatch.Delete()
			Else
				oBatch.Close()
			End If
			' A clsImportException is rethrown with its own code, so AppExiting still ends
			' ProcessFile's loop. Any other exception becomes DorvolinAIErrSystem.
			If TypeOf ex Is clsImportException Then
				Throw
			End If
			Throw New clsImportException(DorvolinAIErr.DorvolinAIErrSystem, ex.Message, ex)
		Finally
			' The cache is emptied after every batch, whether it succeeded or failed.
			m_oFileCache.ClearCache(False)
		End Try
	End Sub

	''' <summary>
	''' The pages of the next file of the cache, with the original file name the description gives.
	''' </summary>
	Private Function NextPages(ByVal oBatch As IBatch, ByVal bDocumentPage As Boolean) As List(Of IPage)
		Dim oPages As List(Of IPage)
		Try
			' A missing image file becomes DorvolinAIErrBadFileName for the batch.
			oPages = m_oFileCache.ProcessPagesFromNextFile(oBatch, bDocumentPage)
		Catch ex As FileNotFoundException
			Throw New clsImportException(DorvolinAIErr.DorvolinAIErrBadFileName, ex.Message, ex)
		End Try
		CheckCancel(False)
		' Nothing becomes an empty list, so the callers' For Each loops and the loose-page loop
		' work without checks.
		If oPages Is Nothing Then
			Return New List(Of IPage)
		End If
		For Each oPage As IPage In oPages
			' Every page from one file gets the original file name of the cache's current file.
			oPage.OriginalFileName = m_oFileCache.CurrentOriginalFileName
		Next
		Return oPages
	End Function

	''' <summary>
	''' Batch fields and index fields share this method, so both map an ArgumentException from their
	''' setter to DorvolinAIErrNoFieldName.
	''' </summary>
	Private Shared Sub SetField(ByVal oSet As Action(Of String, String), ByVal oField As KeyValuePair(Of String, String))
		Try
			oSet(oField.Key, oField.Value)
		Catch ex As ArgumentException
			Throw New clsImportException(DorvolinAIErr.DorvolinAIErrNoFieldName, ex.Message, ex)
		End Try
	End Sub

	''' <summary>
	''' A True argument latches m_bCancel. Once it is latched, this and every later call throw.
	''' </summary>
	Private Sub CheckCancel(ByVal bCancel As Boolean)
		If bCancel Then
			m_bCancel = True
		End If
		If m_bCancel Then
			Throw New clsImportException(DorvolinAIErr.DorvolinAIErrAppExiting, "The import was cancelled.")
		End If
	End Sub

	''' <summary>
	''' The handler's ByRef flag is passed through to CachingFile, and a cancel is latched.
	''' </summary>
	Private Sub m_oFileCache_CachingFiles(ByVal lCurrent As Integer, ByVal lMax As Integer, ByRef bCancel As Boolean) Handles m_oFileCache.CachingFiles
		RaiseEvent CachingFile(lCurrent, lMax, bCancel)
		If bCancel Then
			m_bCancel = True
		End If
	End Sub

	''' <summary>
	''' ProcessingFiles has no cancel argument, so a local flag collects the handler's answer.
	''' </summary>
	Private Sub m_oFileCache_ProcessingFiles(ByVal lCurrent As Integer, ByVal lMax As Integer) Handles m_oFileCache.ProcessingFiles
		Dim bCancel As Boolean
		RaiseEvent ProcessingFile(lCurrent, lMax, bCancel)
		If bCancel Then
			m_bCancel = True
		End If
	End Sub

	''' <summary>
	''' When the folder cannot be made, this logs the error, raises DisplayFinalMessage and returns
	''' False.
	''' </summary>
	Private Function MakeDirectory(ByVal strDirectory As String, ByVal eError As DorvolinAIErr) As Boolean
		Try
			Directory.CreateDirectory(strDirectory)
			Return True
		Catch ex As Exception
			Dim strMessage As String = "The folder " & strDirectory & " cannot be made: " & ex.Message
			LogError(eError, strMessage)
			RaiseEvent DisplayFinalMessage(strMessage)
			Return False
		End Try
	End Function

	''' <summary>
	''' Only the plain name is checked. If report.xml exists, the result is report_ followed by the
	''' current yyyyMMddHHmmssfff time and .xml, without a second check.
	''' </summary>
	Private Shared Function UniqueName(ByVal strFile As String) As String
		If Not File.Exists(strFile) Then
			Return strFile
		End If
		Return Path.Combine(Path.GetDirectoryName(strFile), Path.GetFileNameWithoutExtension(strFile) & "_" & Format(Now, "yyyyMMddHHmmssfff") & Path.GetExtension(strFile))
	End Function

	''' <summary>
	''' Event numbers are offset by g_lEventBase, and error numbers in LogError by g_lErrorBase.
	''' </summary>
	Private Sub LogEvent(ByVal eEvent As DorvolinAIEvent, ByVal strText As String)
		LogTraceListener.WriteEntry(CStr(g_lEventBase + eEvent) & "  " & strText)
	End Sub

	''' <summary>
	''' Each error also reaches DisplayMessage, where any cancel a handler sets is ignored.
	''' </summary>
	Private Sub LogError(ByVal eError As DorvolinAIErr, ByVal strText As String)
		LogTraceListener.WriteEntry(CStr(g_lErrorBase + eError) & "  " & strText)
		Dim bIgnore As Boolean
		RaiseEvent DisplayMessage(String.Format("Error {0}: {1}", g_lErrorBase + eError, strText), bIgnore)
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		' Only the first Dispose call does anything. It clears the cache with ClearCache(True) and
		' writes "Log closed" only if the log was opened.
		If Not m_bDisposed Then
			m_bDisposed = True
			m_oFileCache.ClearCache(True)
			If m_bLogOpened Then
				LogEvent(DorvolinAIEvent.DorvolinAIEventLogClosed, "Log closed")
			End If
		End If
	End Sub
End Class
