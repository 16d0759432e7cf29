Namespace SP.CMIS
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/"),  _
     System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")>  _
    Public Enum enumBaseObjectTypeIds
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("cmis:document")>  _
        cmisdocument
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("cmis:folder")>  _
        cmisfolder
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("cmis:relationship")>  _
        cmisrelationship
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("cmis:policy")>  _
        cmispolicy
    End Enum
End Namespace
