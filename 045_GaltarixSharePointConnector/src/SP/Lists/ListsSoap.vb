Imports System.ServiceModel
Imports System.Xml.Serialization

Namespace SP.Lists
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", ConfigurationName:="SP.Lists.ListsSoap")>  _
    Public Interface ListsSoap
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetList", ReplyAction:="*")>  _
        Function GetList(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.GetListRequest) As Galtarix.SharePoint.Connector.SP.Lists.GetListResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetListAndView", ReplyAction:="*")>  _
        Function GetListAndView(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.GetListAndViewRequest) As Galtarix.SharePoint.Connector.SP.Lists.GetListAndViewResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/DeleteList", ReplyAction:="*")>  _
        Function DeleteList(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.DeleteListRequest) As Galtarix.SharePoint.Connector.SP.Lists.DeleteListResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/AddList", ReplyAction:="*")>  _
        Function AddList(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.AddListRequest) As Galtarix.SharePoint.Connector.SP.Lists.AddListResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/AddListFromFeature", ReplyAction:="*")>  _
        Function AddListFromFeature(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.AddListFromFeatureRequest) As Galtarix.SharePoint.Connector.SP.Lists.AddListFromFeatureResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/UpdateList", ReplyAction:="*")>  _
        Function UpdateList(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.UpdateListRequest) As Galtarix.SharePoint.Connector.SP.Lists.UpdateListResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetListCollection", ReplyAction:="*")>  _
        Function GetListCollection(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.GetListCollectionRequest) As Galtarix.SharePoint.Connector.SP.Lists.GetListCollectionResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetListItems", ReplyAction:="*")>  _
        Function GetListItems(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.GetListItemsRequest) As Galtarix.SharePoint.Connector.SP.Lists.GetListItemsResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetListItemChanges", ReplyAction:="*")>  _
        Function GetListItemChanges(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.GetListItemChangesRequest) As Galtarix.SharePoint.Connector.SP.Lists.GetListItemChangesResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetListItemChangesWithKnowledge", ReplyAction:="*")>  _
        Function GetListItemChangesWithKnowledge(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.GetListItemChangesWithKnowledgeRequest) As Galtarix.SharePoint.Connector.SP.Lists.GetListItemChangesWithKnowledgeResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetListItemChangesSinceToken", ReplyAction:="*")>  _
        Function GetListItemChangesSinceToken(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.GetListItemChangesSinceTokenRequest) As Galtarix.SharePoint.Connector.SP.Lists.GetListItemChangesSinceTokenResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/UpdateListItems", ReplyAction:="*")>  _
        Function UpdateListItems(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.UpdateListItemsRequest) As Galtarix.SharePoint.Connector.SP.Lists.UpdateListItemsResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/UpdateListItemsWithKnowledge", ReplyAction:="*")>  _
        Function UpdateListItemsWithKnowledge(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.UpdateListItemsWithKnowledgeRequest) As Galtarix.SharePoint.Connector.SP.Lists.UpdateListItemsWithKnowledgeResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/AddDiscussionBoardItem", ReplyAction:="*")>  _
        Function AddDiscussionBoardItem(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.AddDiscussionBoardItemRequest) As Galtarix.SharePoint.Connector.SP.Lists.AddDiscussionBoardItemResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/AddWikiPage", ReplyAction:="*")>  _
        Function AddWikiPage(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.AddWikiPageRequest) As Galtarix.SharePoint.Connector.SP.Lists.AddWikiPageResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetVersionCollection", ReplyAction:="*")>  _
        Function GetVersionCollection(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.GetVersionCollectionRequest) As Galtarix.SharePoint.Connector.SP.Lists.GetVersionCollectionResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/AddAttachment", ReplyAction:="*")>  _
        Function AddAttachment(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.AddAttachmentRequest) As Galtarix.SharePoint.Connector.SP.Lists.AddAttachmentResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetAttachmentCollection", ReplyAction:="*")>  _
        Function GetAttachmentCollection(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.GetAttachmentCollectionRequest) As Galtarix.SharePoint.Connector.SP.Lists.GetAttachmentCollectionResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/DeleteAttachment", ReplyAction:="*")>  _
        Function DeleteAttachment(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.DeleteAttachmentRequest) As Galtarix.SharePoint.Connector.SP.Lists.DeleteAttachmentResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/CheckOutFile", ReplyAction:="*")>  _
        Function CheckOutFile(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.CheckOutFileRequest) As Galtarix.SharePoint.Connector.SP.Lists.CheckOutFileResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/UndoCheckOut", ReplyAction:="*")>  _
        Function UndoCheckOut(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.UndoCheckOutRequest) As Galtarix.SharePoint.Connector.SP.Lists.UndoCheckOutResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/CheckInFile", ReplyAction:="*")>  _
        Function CheckInFile(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.CheckInFileRequest) As Galtarix.SharePoint.Connector.SP.Lists.CheckInFileResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetListContentTypes", ReplyAction:="*")>  _
        Function GetListContentTypes(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.GetListContentTypesRequest) As Galtarix.SharePoint.Connector.SP.Lists.GetListContentTypesResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetListContentTypesAndProperties", ReplyAction:="*")>  _
        Function GetListContentTypesAndProperties(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.GetListContentTypesAndPropertiesRequest) As Galtarix.SharePoint.Connector.SP.Lists.GetListContentTypesAndPropertiesResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetListContentType", ReplyAction:="*")>  _
        Function GetListContentType(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.GetListContentTypeRequest) As Galtarix.SharePoint.Connector.SP.Lists.GetListContentTypeResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/CreateContentType", ReplyAction:="*")>  _
        Function CreateContentType(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.CreateContentTypeRequest) As Galtarix.SharePoint.Connector.SP.Lists.CreateContentTypeResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/UpdateContentType", ReplyAction:="*")>  _
        Function UpdateContentType(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.UpdateContentTypeRequest) As Galtarix.SharePoint.Connector.SP.Lists.UpdateContentTypeResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/DeleteContentType", ReplyAction:="*")>  _
        Function DeleteContentType(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.DeleteContentTypeRequest) As Galtarix.SharePoint.Connector.SP.Lists.DeleteContentTypeResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/UpdateContentTypeXmlDocument", ReplyAction:="*")>  _
        Function UpdateContentTypeXmlDocument(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.UpdateContentTypeXmlDocumentRequest) As Galtarix.SharePoint.Connector.SP.Lists.UpdateContentTypeXmlDocumentResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/UpdateContentTypesXmlDocument", ReplyAction:="*")>  _
        Function UpdateContentTypesXmlDocument(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.UpdateContentTypesXmlDocumentRequest) As Galtarix.SharePoint.Connector.SP.Lists.UpdateContentTypesXmlDocumentResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/DeleteContentTypeXmlDocument", ReplyAction:="*")>  _
        Function DeleteContentTypeXmlDocument(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.DeleteContentTypeXmlDocumentRequest) As Galtarix.SharePoint.Connector.SP.Lists.DeleteContentTypeXmlDocumentResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/ApplyContentTypeToList", ReplyAction:="*")>  _
        Function ApplyContentTypeToList(ByVal request As Galtarix.SharePoint.Connector.SP.Lists.ApplyContentTypeToListRequest) As Galtarix.SharePoint.Connector.SP.Lists.ApplyContentTypeToListResponse
    End Interface
    
End Namespace
