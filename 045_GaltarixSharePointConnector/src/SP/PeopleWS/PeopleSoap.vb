Imports System.ServiceModel
Imports System.Xml.Serialization

Namespace SP.PeopleWS
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", ConfigurationName:="SP.PeopleWS.PeopleSoap")>  _
    Public Interface PeopleSoap
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/IsClaimsMode", ReplyAction:="*")>  _
        Function IsClaimsMode() As Boolean
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/ResolvePrincipals", ReplyAction:="*")>  _
        Function ResolvePrincipals(ByVal request As Galtarix.SharePoint.Connector.SP.PeopleWS.ResolvePrincipalsRequest) As Galtarix.SharePoint.Connector.SP.PeopleWS.ResolvePrincipalsResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/soap/SearchPrincipals", ReplyAction:="*")>  _
        Function SearchPrincipals(ByVal request As Galtarix.SharePoint.Connector.SP.PeopleWS.SearchPrincipalsRequest) As Galtarix.SharePoint.Connector.SP.PeopleWS.SearchPrincipalsResponse
    End Interface
    
End Namespace
