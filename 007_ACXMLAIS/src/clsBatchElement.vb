''' <summary>
''' An import failure of a batch description: one of the DorvolinAIErr codes and its text.
''' </summary>
Friend Class clsImportException
	Inherits Exception

	Public ReadOnly ErrorCode As DorvolinAIErr

	Public Sub New(ByVal eCode As DorvolinAIErr, ByVal strMessage As String, Optional ByVal oInner As Exception = Nothing)
		MyBase.New(strMessage, oInner)
		ErrorCode = eCode
	End Sub
End Class

''' <summary>
''' One image file of a batch description: ImportFileName and OriginalFileName attributes of a
''' Page element.
''' </summary>
Friend Class clsPageElement
	Public ImportFileName As String = ""
	Public OriginalFileName As String = ""

	Public Sub New(ByVal oElement As XmlElement)
		ImportFileName = oElement.GetAttribute(CL_DorvolinDWRImportFileName)
		OriginalFileName = oElement.GetAttribute(CL_DorvolinDWROriginalFileName)
		If ImportFileName = "" Then
			Throw New clsImportException(DorvolinAIErr.DorvolinAIErrBadFileName, "A page has no " & CL_DorvolinDWRImportFileName & ".")
		End If
	End Sub
End Class

''' <summary>
''' A document of a batch description: its form type, index fields and pages.
''' </summary>
Friend Class clsDocumentElement
	Public FormTypeName As String = ""
	Public IndexFields As New List(Of KeyValuePair(Of String, String))
	Public Pages As New List(Of clsPageElement)

	Public Sub New(ByVal oElement As XmlElement)
		FormTypeName = oElement.GetAttribute(CL_DorvolinDWRFormTypeName)
		IndexFields = ReadFields(oElement, CL_DorvolinDWRIndexFields, CL_DorvolinDWRIndexField)
		Pages = ReadPages(oElement)
		If Pages.Count = 0 Then
			Throw New clsImportException(DorvolinAIErr.DorvolinAIErrEmptyDocs, "A document of form type " & FormTypeName & " has no pages.")
		End If
	End Sub

	''' <summary>
	''' The Name and Value attributes of the list's field elements.
	''' </summary>
	Public Shared Function ReadFields(ByVal oElement As XmlElement, ByVal strList As String, ByVal strItem As String) As List(Of KeyValuePair(Of String, String))
		Dim oFields As New List(Of KeyValuePair(Of String, String))
		For Each oField As XmlElement In oElement.SelectNodes(strList & "/" & strItem)
			If oField.GetAttribute(CL_DorvolinDWRName) = "" Then
				Throw New clsImportException(DorvolinAIErr.DorvolinAIErrNoFieldName, "A " & strItem & " has no " & CL_DorvolinDWRName & ".")
			End If
			oFields.Add(New KeyValuePair(Of String, String)(oField.GetAttribute(CL_DorvolinDWRName), oField.GetAttribute(CL_DorvolinDWRValue)))
		Next
		Return oFields
	End Function

	Public Shared Function ReadPages(ByVal oElement As XmlElement) As List(Of clsPageElement)
		Dim oPages As New List(Of clsPageElement)
		For Each oPage As XmlElement In oElement.SelectNodes(CL_DorvolinDWRPages & "/" & CL_DorvolinDWRPage)
			oPages.Add(New clsPageElement(oPage))
		Next
		Return oPages
	End Function
End Class

''' <summary>
''' A Batch element of a batch description: the batch's class, name, description, priority,
''' batch fields, documents and loose pages, and the image folder they are relative to.
''' </summary>
Friend Class clsBatchElement
	Public Element As XmlElement
	Public Name As String = ""
	Public BatchClassName As String = ""
	Public Description As String = ""
	Public Priority As Integer = 5
	Public RelativeImageFilePath As String = ""
	Public RelativeImageFilePathSpecified As Boolean
	Public EnableAutomaticSeparationAndFormID As Boolean
	Public EnableSingleDocProcessing As Boolean
	Public BatchFields As New List(Of KeyValuePair(Of String, String))
	Public Documents As New List(Of clsDocumentElement)
	Public Pages As New List(Of clsPageElement)

	Public Sub New(ByVal oElement As XmlElement)
		Element = oElement
		Name = oElement.GetAttribute(CL_DorvolinDWRName)
		BatchClassName = oElement.GetAttribute(CL_DorvolinDWRBatchClassName)
		Description = oElement.GetAttribute(CL_DorvolinDWRDescription)
		If BatchClassName = "" Then
			Throw New clsImportException(DorvolinAIErr.DorvolinAIErrNoBatchClass, "The batch " & Name & " has no " & CL_DorvolinDWRBatchClassName & ".")
		End If
		' The priority runs from 1 (highest) to 10; without one a batch gets 5.
		If oElement.HasAttribute(CL_DorvolinDWRPriority) Then
			If Not Integer.TryParse(oElement.GetAttribute(CL_DorvolinDWRPriority), Priority) OrElse Priority < 1 OrElse Priority > 10 Then
				Throw New clsImportException(DorvolinAIErr.DorvolinAIErrBadPriority, "The priority " & oElement.GetAttribute(CL_DorvolinDWRPriority) & " is not from 1 to 10.")
			End If
		End If
		RelativeImageFilePathSpecified = oElement.HasAttribute(CL_DorvolinDWRRelativeImageFilePath)
		RelativeImageFilePath = oElement.GetAttribute(CL_DorvolinDWRRelativeImageFilePath)
		EnableAutomaticSeparationAndFormID = IsTrue(oElement.GetAttribute(CL_DorvolinDWREnableAutomaticSeparationAndFormID))
		EnableSingleDocProcessing = IsTrue(oElement.GetAttribute(CL_DorvolinDWREnableSingleDocProcessing))
		BatchFields = clsDocumentElement.ReadFields(oElement, CL_DorvolinDWRBatchFields, CL_DorvolinDWRBatchField)
		For Each oDocument As XmlElement In oElement.SelectNodes(CL_DorvolinDWRDocuments & "/" & CL_DorvolinDWRDocument)
			Documents.Add(New clsDocumentElement(oDocument))
		Next
		Pages = clsDocumentElement.ReadPages(oElement)
		If Documents.Count = 0 And Pages.Count = 0 Then
			Throw New clsImportException(DorvolinAIErr.DorvolinAIErrNoPages, "The batch " & Name & " has no pages.")
		End If
	End Sub

	''' <summary>
	''' The pages of all documents, in order.
	''' </summary>
	Public ReadOnly Property DocumentPages() As List(Of clsPageElement)
		Get
			Dim oPages As New List(Of clsPageElement)
			For Each oDocument As clsDocumentElement In Documents
				oPages.AddRange(oDocument.Pages)
			Next
			Return oPages
		End Get
	End Property

	Public Shared Function IsTrue(ByVal strValue As String) As Boolean
		Return strValue = "1" OrElse String.Equals(strValue, "true", StringComparison.OrdinalIgnoreCase)
	End Function
End Class
