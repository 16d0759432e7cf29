Namespace SP.CMIS
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/"),  _
     System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")>  _
    Public Enum enumCapabilityChanges
        
        '''<remarks/>
        none
        
        '''<remarks/>
        objectidsonly
        
        '''<remarks/>
        properties
        
        '''<remarks/>
        all
    End Enum
End Namespace
