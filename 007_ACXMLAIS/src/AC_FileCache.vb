Imports Galtarix.Capture.CaptureModule
Imports Galtarix.Capture.CaptureModule.InteropServices

''' <summary>
''' One image file to import, the pages it produced, and whether it belongs to a document or is a
''' loose page.
''' </summary>
Class clsCachedFile
	Public ImportedFileName As String = String.Empty
	Public OriginalFileName As String = String.Empty
	Public CustomizedFileName As String = String.Empty
	Public PageCollection As New List(Of IPage)
	Public DocumentPage As Boolean
	Public IsSeparator As Boolean
End Class

''' <summary>
''' Lists the files of one batch description, imports them in groups and hands out their pages one
''' file at a time.
''' </summary>
Class clsFileCache
	''' <summary>
	''' Number of files imported per group, and the interval for progress events and cancel checks.
	''' </summary>
	Private Const c_lMaxCacheInterval As Integer = 20

	Private m_oFileNamesProcessed As List(Of String)
	Private m_oCachedFiles As List(Of clsCachedFile)
	Private m_lCachedFilesAdded As Integer
	Private m_lCurrentFile As Integer
	Private m_lCachedFilesProcessed As Integer
	Private m_bCacheInvalid As Boolean
	Private m_lFirstLoosePage As Integer

	Private m_lLastLoosePage As Integer
	Private m_lLastDoc As Integer
	Private m_lLastDocPage As Integer

	Public Event CachingFiles(ByVal lCurrent As Integer, ByVal lMax As Integer, ByRef bCancel As Boolean)
	Public Event ProcessingFiles(ByVal lCurrent As Integer, ByVal lMax As Integer)

	Private Sub Class_Initialize_Renamed()
		' ResetFileNames must run first, because ClearCache(True) adds to and clears
		' m_oFileNamesProcessed.
		Me.ResetFileNames()
		Me.ClearCache(True)
	End Sub

	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub

	Public Sub ClearCache(ByVal bClearProcessedFiles As Boolean)
		If m_oCachedFiles IsNot Nothing Then
			For Each oFileToCache As clsCachedFile In m_oCachedFiles
				'File Names Processed
				m_oFileNamesProcessed.Add(oFileToCache.ImportedFileName)

				'Customized File Names Processed
				If oFileToCache.CustomizedFileName <> "" And oFileToCache.CustomizedFileName <> oFileToCache.ImportedFileName Then
					m_oFileNamesProcessed.Add(oFileToCache.CustomizedFileName)
				End If
				For Each oPage As IPage In oFileToCache.PageCollection
					' The wrapper is only created so that disposing it releases the page
					' reference.
					Using (New ApiObjectWrapper(Of IPage)(oPage))
						' Ensure the object gets released.
					End Using
				Next
			Next
			m_oCachedFiles.Clear()
		End If
		m_oCachedFiles = New List(Of clsCachedFile)
		m_lCachedFilesAdded = 0
		m_lCurrentFile = 0
		m_lCachedFilesProcessed = 0
		m_lFirstLoosePage = 0
		m_bCacheInvalid = False
		m_lLastLoosePage = 0
		m_lLastDoc = 0
		m_lLastDocPage = 0
		If bClearProcessedFiles = True Then
			m_oFileNamesProcessed.Clear()
		End If
	End Sub

	Public ReadOnly Property FileNamesProcessed() As List(Of String)
		Get
			Return m_oFileNamesProcessed
		End Get
	End Property

	Public ReadOnly Property CurrentProcessedFileName() As String
		Get
			Dim strFile As String = ""

			Dim oCachedFile As clsCachedFile

			If m_lCurrentFile = 0 Or m_lCurrentFile > m_oCachedFiles.Count Then
				Return ""
			End If
			oCachedFile = m_oCachedFiles(m_lCurrentFile - 1)
			' Example result: "C:\Img\a.tif { b.tif }" when a distinct customized name is set.
			If oCachedFile.CustomizedFileName <> "" And oCachedFile.CustomizedFileName <> oCachedFile.ImportedFileName Then
				strFile = oCachedFile.ImportedFileName & " { " & oCachedFile.CustomizedFileName & " }"
			Else
				strFile = oCachedFile.ImportedFileName
			End If
			Return strFile
		End Get
	End Property

	Public ReadOnly Property CurrentOriginalFileName() As String
		Get
			Dim strOriginalFile As String = ""

			Dim oCachedFile As clsCachedFile

			If m_lCurrentFile = 0 Or m_lCurrentFile > m_oCachedFiles.Count Then
				Return strOriginalFile
			End If
			oCachedFile = m_oCachedFiles(m_lCurrentFile - 1)
			If oCachedFile.OriginalFileName <> "" Then
				strOriginalFile = oCachedFile.OriginalFileName
			End If
			Return strOriginalFile
		End Get
	End Property

	Public Sub ResetFileNames()
		m_oFileNamesProcessed = New List(Of String)
	End Sub

	Public Sub ExtractFilesFromBatch(ByRef strXmlFilePath As String, ByRef oBatchElement As clsBatchElement)

		'Make sure nothing is still in the cache so we don't
		'get mixed up with the wrong directories in the cache

		ClearCache(False)

		'Make sure path is returned in fully qualified 8.3 format so it will
		'match with fully qualified file paths (Note:  since the import file names
		'returned by Capture are always returned in fully-qualified 8.3 format,
		'the cache must contain the equivalent file specification or a match will
		'never be found)

		strXmlFilePath = System.IO.Path.GetFullPath(strXmlFilePath)
		'create Relative Path
		Dim strRelativeImageFilePath As String
		strRelativeImageFilePath = oBatchElement.RelativeImageFilePath
		' When specified, the relative path is appended to this path without a trailing backslash,
		' e.g. "C:\In" and "Img\" give "C:\In\Img". Otherwise the element's value is used
		' unchanged.
		If (oBatchElement.RelativeImageFilePathSpecified = True) Then
			If Right(strXmlFilePath, 1) = "\" Then
				strRelativeImageFilePath = strXmlFilePath & strRelativeImageFilePath
			Else
				strRelativeImageFilePath = strXmlFilePath & "\" & strRelativeImageFilePath
			End If
			If strRelativeImageFilePath <> "" Then
				If Right(strRelativeImageFilePath, 1) = "\" Then
					strRelativeImageFilePath = Left(strRelativeImageFilePath, Len(strRelativeImageFilePath) - 1)
				End If
			End If
		End If
		Dim poDocPages As List(Of clsPageElement)
		poDocPages = oBatchElement.DocumentPages
		'Extract all the files for Document Pages
		ExtractFiles(poDocPages, strRelativeImageFilePath, True)

		Dim poPages As List(Of clsPageElement)
		poPages = oBatchElement.Pages
		'Extract all the files for Loose Pages
		ExtractFiles(poPages, strRelativeImageFilePath, False)

	End Sub

	Public Sub CacheDocumentPages(ByRef oBatch As IBatch)

		'To prevent MultiPage separation from occurring
		'while caching
		Dim bSavedAutoSep As Boolean = oBatch.AutomaticSeparationAndFormID
		oBatch.AutomaticSeparationAndFormID = False
		Dim bSavedSingleDocProcessing As Boolean = oBatch.SingleDocProcessing
		oBatch.SingleDocProcessing = False

		Try
			CacheFiles(oBatch, True)
			oBatch.AutomaticSeparationAndFormID = bSavedAutoSep
			oBatch.SingleDocProcessing = bSavedSingleDocProcessing
		Catch ex As Exception
			'restore the previous state just in case the
			'batch object is still valid
			oBatch.AutomaticSeparationAndFormID = bSavedAutoSep
			oBatch.SingleDocProcessing = bSavedSingleDocProcessing
			Throw
		End Try

	End Sub

	Public Sub CacheLoosePages(ByRef oBatch As IBatch)

		CacheFiles(oBatch, False)

	End Sub

	Public Function ProcessPagesFromNextFile(ByRef oBatch As IBatch, ByVal bDocumentPage As Boolean) As List(Of IPage)

		Dim oCachedFile As clsCachedFile
		Dim oCachedFilesProcessed As List(Of clsCachedFile)
		Dim poFilePages As List(Of IPage) = Nothing

		' m_lCurrentFile is 1-based and 0 means no file has been taken yet. At the end Nothing is
		' returned and the index is not moved.
		If m_lCurrentFile >= m_oCachedFiles.Count Then
			RaiseEvent ProcessingFiles(m_lCachedFilesProcessed, m_oCachedFiles.Count)
			Return Nothing
		End If
		m_lCurrentFile = m_lCurrentFile + 1
		oCachedFile = m_oCachedFiles(m_lCurrentFile - 1)
		oCachedFilesProcessed = New List(Of clsCachedFile)
		' A file of the other kind still uses up a position but returns Nothing and is not counted
		' as processed.
		If oCachedFile.DocumentPage = bDocumentPage Then
			' Files imported in a group already hold their pages. Only a file that is still empty
			' and not a separator is imported here, on its own.
			If oCachedFile.PageCollection.Count = 0 And oCachedFile.IsSeparator = False Then
				oCachedFilesProcessed.Add(oCachedFile)
				LoadCollection(oBatch, oCachedFilesProcessed)
			End If
			poFilePages = oCachedFile.PageCollection
			m_lCachedFilesProcessed = m_lCachedFilesProcessed + 1
		End If
		RaiseEvent ProcessingFiles(m_lCachedFilesProcessed, m_oCachedFiles.Count)
		Return poFilePages

	End Function

	Private Sub CacheFiles(ByRef oBatch As IBatch, ByVal bDocumentPage As Boolean)

		Dim bCancel As Boolean
		Dim oFileToCache As clsCachedFile
		Dim oFilesToCache As List(Of clsCachedFile)

		' Once a cancel or a failed load marks the cache invalid, every later call does nothing
		' until ClearCache resets the flag.
		If m_bCacheInvalid Then
			Exit Sub
		End If
		If bDocumentPage = False Then
			' 1-based count of the first loose file, one past the files already counted.
			m_lFirstLoosePage = m_lCachedFilesAdded + 1
		End If
		oFilesToCache = New List(Of clsCachedFile)
		bCancel = False
		For Each oFileToCache In m_oCachedFiles
			If oFileToCache.DocumentPage = bDocumentPage Then
				oFilesToCache.Add(oFileToCache)
				m_lCachedFilesAdded = m_lCachedFilesAdded + 1
				' The counter carries on from the document pages. With 45 document files, those
				' are imported after 20, after 40 and the last 5 at the end. The first loose group
				' is then flushed at 60, after 15 loose files. No intermediate flush happens while
				' single document processing is on.
				If m_lCachedFilesAdded Mod c_lMaxCacheInterval = 0 _
					And oBatch.SingleDocProcessing = False Then
					RaiseEvent CachingFiles(m_lCachedFilesAdded, m_oCachedFiles.Count, bCancel)
					If bCancel Then
						m_bCacheInvalid = True
						Exit Sub
					End If
					' CacheCollection catches load errors and only sets m_bCacheInvalid. The flag
					' is therefore checked straight after the call.
					CacheCollection(oBatch, oFilesToCache)
					oFilesToCache = New List(Of clsCachedFile)
					If m_bCacheInvalid Then
						Exit For
					End If
				End If
			End If
		Next
		If bCancel = False Then
			If m_bCacheInvalid = False Then
				RaiseEvent CachingFiles(m_lCachedFilesAdded, m_oCachedFiles.Count, bCancel)
				If bCancel = True Then
					m_bCacheInvalid = True
				Else
					CacheCollection(oBatch, oFilesToCache)
				End If
			End If
		End If

	End Sub

	Private Sub CacheCollection(ByRef oBatch As IBatch, ByRef oFileCollection As List(Of clsCachedFile))

		Try
			LoadCollection(oBatch, oFileCollection)
		Catch ex As Exception
			m_bCacheInvalid = True
		End Try

	End Sub

	Private Sub LoadCollection(ByRef oBatch As IBatch, ByRef oFileCollection As List(Of clsCachedFile))

		Dim bSingleDocProcessing As Boolean

		Dim lIndex As Integer
		Dim strImportString As String = ""
		Dim strImportedFileName As String
		Dim oFileToCache As clsCachedFile

		' An empty group returns before the batch state is saved, so there is nothing to roll
		' back.
		If oFileCollection.Count = 0 Then Exit Sub

		'Create the file string for importing
		For Each oFileToCache In oFileCollection
			strImportedFileName = oFileToCache.ImportedFileName
			If oFileToCache.CustomizedFileName = "" Then
				' A missing customized name defaults to the imported name.
				oFileToCache.CustomizedFileName = strImportedFileName
			End If
			' Names are quoted and joined with nothing between them, e.g. "C:\a.tif""C:\b.tif".
			strImportString = strImportString & """" & strImportedFileName & """"
		Next

		' Mark current batch elements
		SaveBatchState(oBatch)

		'If Capture has bDocumentPage Processing enabled, the file names
		'supplied to the import command MUST MATCH EXACTLY the file names
		'which are set as the ImportFileName property values for the
		'expected document pages. (Where the file names match, "extra" document pages
		'are not allowed)
		'
		'If Capture has bDocumentPage Processing disabled, the file names
		'supplied to the import command MUST NOT MATCH OR ELSE Capture will
		'generate a real multipage error

		'The import technique used below has a side effect of causing Capture
		'to stop retaining a reference (and thus NULL) all pagehandles returned
		'from the import.  This is okay in most cases when bDocumentPage Processing
		'is disabled because Capture bDocumentPage Processing will NOT generate
		'any missing document pages for unmatched "extra" import files"

		bSingleDocProcessing = oBatch.SingleDocProcessing

		Dim poNewPages As IPages = Nothing
		Dim poNewPage As Page = Nothing
		Try
			poNewPages = oBatch.ImportFile(strImportString)

			' Pages are not mapped to files here, so PageCollection stays empty and IsSeparator
			' stays False.
			If bSingleDocProcessing = True Then
				Exit Sub
			End If

			For Each poNewPage In poNewPages
				' With one file every returned page belongs to it. Otherwise ImportOrderNumber is
				' used as the 1-based position of the source file in the import string.
				If oFileCollection.Count = 1 Then
					lIndex = 1
				Else
					lIndex = poNewPage.ImportOrderNumber
				End If
				oFileToCache = oFileCollection(lIndex - 1)
				oFileToCache.PageCollection.Add(poNewPage)
			Next
			' A file that produced no pages is marked as a separator. ProcessPagesFromNextFile
			' then returns its empty collection instead of importing it again.
			For Each oFileToCache In oFileCollection
				If 0 = oFileToCache.PageCollection.Count Then
					oFileToCache.IsSeparator = True
				End If
			Next

		Catch
			' An error occurred; restore the batch state.
			RollBackBatchState(oBatch)
			Throw
		Finally
			' This release also runs on the early exit for single document processing and when the
			' import throws.
			If IsNothing(poNewPages) = False Then
				Using (New ApiObjectWrapper(Of IPages)(poNewPages))
					' Ensure the object gets released.
				End Using
			End If
		End Try

	End Sub

	Private Sub SaveBatchState(ByRef oBatch As IBatch)

		' Obtain the current batch state so that the current
		' page and document counts are known.  In general these
		' counts allow known batch elements to be distinguished
		' from otherwise unknown batch elements.

		' Determine current loose pages and documents

		m_lLastLoosePage = oBatch.LoosePageCount
		m_lLastDoc = oBatch.DocumentCount
		m_lLastDocPage = 0

		Dim poLastDoc As IDocument
		Dim poDocs As IDocuments = Nothing
		poLastDoc = Nothing
		Try
			' Documents are indexed from 1, so poDocs(m_lLastDoc) is the last one. Its page count
			' lets a rollback strip pages that an import appended to it.
			If 0 <> m_lLastDoc Then
				poDocs = oBatch.Documents
				poLastDoc = poDocs(m_lLastDoc)
				m_lLastDocPage = poLastDoc.PageCount
			End If
		Finally
			If IsNothing(poLastDoc) = False Then
				Using (New ApiObjectWrapper(Of IDocument)(poLastDoc))
					' Ensure the object gets released.
				End Using
			End If
			If IsNothing(poDocs) = False Then
				Using (New ApiObjectWrapper(Of IDocuments)(poDocs))
					' Ensure the object gets released.
				End Using
			End If
		End Try
	End Sub

	Private Sub RollBackBatchState(ByRef oBatch As IBatch)

		Dim lPage As Integer
		Dim poDocs As IDocuments = Nothing

		Try
			If oBatch.LoosePageCount > m_lLastLoosePage Then
				Using oilp As New ApiObjectWrapper(Of IPages)(oBatch.LoosePages)
					For lPage = m_lLastLoosePage + 1 To oBatch.LoosePageCount
						' Always fetch the page at the first new position, because each delete
						' shifts the later pages down one place. The For bounds are read once at
						' the start, so the loop still runs once per new page: 3 saved and 7 now
						' means four deletes at position 4.
						Using oip As New ApiObjectWrapper(Of IPage)(oilp.WrappedObject(m_lLastLoosePage + 1))
							If Not oip.IsNull Then
								oBatch.DeletePage(oip.WrappedObject)
							End If
						End Using
					Next
				End Using
			End If

			poDocs = oBatch.Documents

			If oBatch.DocumentCount > m_lLastDoc Then
				Dim lDoc As Integer
				For lDoc = m_lLastDoc + 1 To oBatch.DocumentCount
					' Same shifting rule as the loose pages: every pass removes document number
					' m_lLastDoc + 1 until the saved count is reached again.
					Using oid As New ApiObjectWrapper(Of IDocument)(poDocs(m_lLastDoc + 1))
						If Not oid.IsNull Then
							oBatch.DeleteDocument(oid.WrappedObject)
						End If
					End Using
				Next
			End If

			' After the deletes this should equal the saved count again, so the last surviving
			' document is the one measured in SaveBatchState. An import may also have appended
			' pages to it.
			m_lLastDoc = oBatch.DocumentCount
			If 0 <> m_lLastDoc Then
				Using oid As New ApiObjectWrapper(Of IDocument)(poDocs(m_lLastDoc))
					If Not oid.IsNull Then
						If oid.WrappedObject.PageCount > m_lLastDocPage Then
							Using oidp As New ApiObjectWrapper(Of IPages)(oid.WrappedObject.Pages)
								For lPage = m_lLastDocPage + 1 To oid.WrappedObject.PageCount
									' Pages past the saved page count of that document are removed
									' from the front of the new range, one position at a time.
									Using oip As New ApiObjectWrapper(Of IPage)(oidp.WrappedObject(m_lLastDocPage + 1))
										If Not oip.IsNull Then
											oBatch.DeletePage(oip.WrappedObject)
										End If
									End Using
								Next
							End Using
						End If
					End If
				End Using
			End If
		Finally
			If IsNothing(poDocs) = False Then
				Using (New ApiObjectWrapper(Of IDocuments)(poDocs))
					' Ensure the object gets released.
				End Using
			End If
		End Try

	End Sub

	Private Sub ExtractFiles(ByRef oPages As List(Of clsPageElement), ByVal strRelativeImageFilePath As String, ByVal bDocumentPage As Boolean)

		Dim oPageElement As clsPageElement
		Dim oCachedFile As clsCachedFile
		For Each oPageElement In oPages
			oCachedFile = New clsCachedFile
			oCachedFile.ImportedFileName = oPageElement.ImportFileName
			oCachedFile.DocumentPage = bDocumentPage
			If oPageElement.OriginalFileName <> "" Then
				oCachedFile.OriginalFileName = oPageElement.OriginalFileName
			End If

			If strRelativeImageFilePath <> "" Then
				oCachedFile.ImportedFileName = strRelativeImageFilePath & "\" & oCachedFile.ImportedFileName
			End If

			m_oCachedFiles.Add(oCachedFile)
		Next

	End Sub

	Private Function TruncateAtNull(ByVal strText As String) As String

		Dim lNullPos As Integer

		lNullPos = InStr(strText, Chr(0))
		If lNullPos < 1 Then
			Return strText
		End If
		Return Left(strText, lNullPos - 1)
	End Function

End Class
