Namespace SP.CMIS
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/"),  _
     System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")>  _
    Public Enum enumPropertyType
        
        '''<remarks/>
        [boolean]
        
        '''<remarks/>
        id
        
        '''<remarks/>
        [integer]
        
        '''<remarks/>
        datetime
        
        '''<remarks/>
        [decimal]
        
        '''<remarks/>
        html
        
        '''<remarks/>
        [string]
        
        '''<remarks/>
        uri
    End Enum
End Namespace
