' Declares the WCF contract for the SharePoint taxonomy SOAP service, plus the match option its
' label search takes. Each operation sends one request message and returns one response message.
' The Action URI selects the SOAP operation, and ReplyAction "*" accepts a reply carrying any
' action. ConfigurationName is the key a client proxy uses to find its endpoint settings in
' configuration.
Imports System.CodeDom.Compiler
Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports Galtarix.SharePoint.Connector.SP.Taxonomy
Namespace SP.Taxonomy
    ''' <summary>
    ''' Values travel as member names within the taxonomy namespace, so the wire form is StartsWith
    ''' or ExactMatch rather than 0 or 1.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/", Name:="StringMatchOption")> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
    Public Enum StringMatchOption
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        StartsWith = 0
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        ExactMatch = 1
    End Enum

    <System.ServiceModel.ServiceContractAttribute(Name:="Taxonomy web serviceSoap", [Namespace]:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/", ConfigurationName:="SP.Taxonomy.TaxonomywebserviceSoap")> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
    Public Interface TaxonomywebserviceSoap

        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/GetTermSets", ReplyAction:="*")> _
        Function GetTermSets(ByVal request As GetTermSetsRequest) As GetTermSetsResponse

        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/GetTermsByLabel", ReplyAction:="*")> _
        Function GetTermsByLabel(ByVal request As GetTermsByLabelRequest) As GetTermsByLabelResponse

        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/AddTerms", ReplyAction:="*")> _
        Function AddTerms(ByVal request As AddTermsRequest) As AddTermsResponse

        <System.ServiceModel.OperationContractAttribute(Action:="http://schemas.microsoft.com/sharepoint/taxonomy/soap/GetKeywordTermsByGuids", ReplyAction:="*")> _
        Function GetKeywordTermsByGuids(ByVal request As GetKeywordTermsByGuidsRequest) As GetKeywordTermsByGuidsResponse

    End Interface
End Namespace
