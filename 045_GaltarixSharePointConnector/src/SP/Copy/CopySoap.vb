' Declares a WCF client contract for a SharePoint Copy SOAP service, plus an error-code enum
' serialized in the same XML namespace. Each interface method maps to one SOAP action URI, and
' ReplyAction "*" accepts any reply action. ConfigurationName "SP.Copy.CopySoap" is the contract
' name that endpoint configuration must match. XmlSerializerFormat with SupportFaults makes
' messages go through XmlSerializer rather than DataContractSerializer and lets SOAP faults be
' declared. CopyIntoItemsLocal hands back results through its ByRef array as well as its UInteger
' return value.
Imports System.ServiceModel
Imports System.Xml.Serialization

Namespace SP.Copy
    
    ''' <summary>
    ''' With no XmlEnum attributes, the member names are the XML values, so renaming one breaks
    ''' reading replies that carry it. Success is 0, which is also the default for an unset field.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Enum CopyErrorCode
        
        '''<remarks/>
        Success
        
        '''<remarks/>
        DestinationInvalid
        
        '''<remarks/>
        DestinationMWS
        
        '''<remarks/>
        SourceInvalid
        
        '''<remarks/>
        DestinationCheckedOut
        
        '''<remarks/>
        InvalidUrl
        
        '''<remarks/>
        Unknown
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", ConfigurationName:="SP.Copy.CopySoap")>  _
    Public Interface CopySoap
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/CopyIntoItemsLocal", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function CopyIntoItemsLocal(<System.Runtime.InteropServices.OutAttribute()> ByRef Results() As Galtarix.SharePoint.Connector.SP.Copy.CopyResult, ByVal SourceUrl As String, ByVal DestinationUrls() As String) As UInteger
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/CopyIntoItems", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function CopyIntoItems(ByVal request As Galtarix.SharePoint.Connector.SP.Copy.CopyIntoItemsRequest) As Galtarix.SharePoint.Connector.SP.Copy.CopyIntoItemsResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/GetItem", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function GetItem(ByVal request As Galtarix.SharePoint.Connector.SP.Copy.GetItemRequest) As Galtarix.SharePoint.Connector.SP.Copy.GetItemResponse
    End Interface
    
End Namespace
