' Principal kinds used by the SharePoint People web service, declared as a flags enum whose
' members are distinct powers of two so they can be combined.
Imports System.CodeDom.Compiler
Imports System.Runtime.Serialization
Imports Galtarix.SharePoint.Connector.SP.PeopleWS

Namespace SP.PeopleWS
    <System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Name:="SPPrincipalType")> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")> _
    <System.FlagsAttribute()> _
    Public Enum SPPrincipalType
        ''' <summary>
        ''' None is the bit 1 rather than zero, and All is its own bit 32 rather than the union of
        ''' the others.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        None = 1
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        User = 2
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        DistributionList = 4
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        SecurityGroup = 8
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        SharePointGroup = 16
        <System.Runtime.Serialization.EnumMemberAttribute()> _
        All = 32
    End Enum
End Namespace
