Namespace SP.CMIS
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/messaging/200908/"),  _
     System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")>  _
    Public Enum enumServiceException
        
        '''<remarks/>
        constraint
        
        '''<remarks/>
        nameConstraintViolation
        
        '''<remarks/>
        contentAlreadyExists
        
        '''<remarks/>
        filterNotValid
        
        '''<remarks/>
        invalidArgument
        
        '''<remarks/>
        notSupported
        
        '''<remarks/>
        objectNotFound
        
        '''<remarks/>
        permissionDenied
        
        '''<remarks/>
        runtime
        
        '''<remarks/>
        storage
        
        '''<remarks/>
        streamNotSupported
        
        '''<remarks/>
        updateConflict
        
        '''<remarks/>
        versioning
    End Enum
End Namespace
