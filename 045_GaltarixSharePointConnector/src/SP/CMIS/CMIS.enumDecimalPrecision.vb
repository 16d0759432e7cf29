Namespace SP.CMIS
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/"),  _
     System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")>  _
    Public Enum enumDecimalPrecision
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("32")>  _
        Item32
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("64")>  _
        Item64
    End Enum
End Namespace
