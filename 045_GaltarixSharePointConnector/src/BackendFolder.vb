Imports Galtarix.SharePoint.ConnectorInterface

Friend Class BackendFolder
    Inherits BackendContainer

    Private _localId As Integer

    Public Sub New()
        _localId = -1
    End Sub

    Public Sub New(ByVal siteUrl As Uri, ByVal e As XElement)
        ' Each of these attributes must be present, or .Value on the missing attribute throws.
        ' The folder path is resolved against siteUrl.
        MyBase.New(True, GetValueFromIdValue(e.Attribute("ows_UniqueId").Value), GetValueFromIdValue(e.Attribute("ows_FileLeafRef").Value), New Uri(siteUrl, GetValueFromIdValue(e.Attribute("ows_FileRef").Value)), GetContentType(e))

        Dim localIdValue = e.Attribute("ows_ID").Value
        ' An empty ID maps to -1, the same as the parameterless constructor. A non-numeric ID
        ' throws.
        Me._localId = If(String.IsNullOrEmpty(localIdValue), -1, Int32.Parse(localIdValue))
    End Sub

    Public ReadOnly Property LocalId As Integer
        Get
            Return _localId
        End Get
    End Property

    ' takes expression of format "[datatype]#[value]" and returns the value part
    Private Shared Function GetValueFromIdValue(ByVal idValue As String) As String
        ' Without a '#', IndexOf returns -1 and the whole string is returned unchanged. For
        ' example, "7;#Docs" becomes "Docs".
        Return (idValue.Substring(idValue.IndexOf("#"c) + 1))
    End Function

    Private Shared Function GetContentType(ByVal e As XElement) As IBackendContainer.TypeEnum
        Dim baseType = GetValueFromIdValue(e.AttributeOrDefault("ows_ContentTypeId", ""))

        ' A folder counts as a document set if its content type id starts with the document-set prefix or
        ' its file type attribute says so. Otherwise it is a plain folder.
        If baseType.StartsWith(ContentTypeDocumentSet00) Then
            Return IBackendContainer.TypeEnum.DocumentSet
        ElseIf e.AttributeOrDefault("ows_HTML_x0020_File_x0020_Type", "") = "SharePoint.DocumentSet" Then
            Return IBackendContainer.TypeEnum.DocumentSet
        Else
            Return IBackendContainer.TypeEnum.Folder
        End If
    End Function

    Private Const ContentTypeDocumentSet00 As String = "0x0120D520"
End Class
