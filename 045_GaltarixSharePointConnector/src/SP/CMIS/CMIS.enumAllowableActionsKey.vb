Namespace SP.CMIS
    
    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://docs.oasis-open.org/ns/cmis/core/200908/"),  _
     System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.1")>  _
    Public Enum enumAllowableActionsKey
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canGetDescendents.Folder")>  _
        canGetDescendentsFolder
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canGetChildren.Folder")>  _
        canGetChildrenFolder
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canGetParents.Folder")>  _
        canGetParentsFolder
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canGetFolderParent.Object")>  _
        canGetFolderParentObject
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canCreateDocument.Folder")>  _
        canCreateDocumentFolder
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canCreateFolder.Folder")>  _
        canCreateFolderFolder
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canCreateRelationship.Source")>  _
        canCreateRelationshipSource
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canCreateRelationship.Target")>  _
        canCreateRelationshipTarget
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canGetProperties.Object")>  _
        canGetPropertiesObject
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canViewContent.Object")>  _
        canViewContentObject
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canUpdateProperties.Object")>  _
        canUpdatePropertiesObject
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canMove.Object")>  _
        canMoveObject
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canMove.Target")>  _
        canMoveTarget
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canMove.Source")>  _
        canMoveSource
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canDelete.Object")>  _
        canDeleteObject
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canDeleteTree.Folder")>  _
        canDeleteTreeFolder
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canSetContent.Document")>  _
        canSetContentDocument
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canDeleteContent.Document")>  _
        canDeleteContentDocument
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canAddToFolder.Object")>  _
        canAddToFolderObject
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canAddToFolder.Folder")>  _
        canAddToFolderFolder
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canRemoveFromFolder.Object")>  _
        canRemoveFromFolderObject
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canRemoveFromFolder.Folder")>  _
        canRemoveFromFolderFolder
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canCheckout.Document")>  _
        canCheckoutDocument
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canCancelCheckout.Document")>  _
        canCancelCheckoutDocument
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canCheckin.Document")>  _
        canCheckinDocument
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canGetAllVersions.VersionSeries")>  _
        canGetAllVersionsVersionSeries
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canGetObjectRelationships.Object")>  _
        canGetObjectRelationshipsObject
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canAddPolicy.Object")>  _
        canAddPolicyObject
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canAddPolicy.Policy")>  _
        canAddPolicyPolicy
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canRemovePolicy.Object")>  _
        canRemovePolicyObject
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canRemovePolicy.Policy")>  _
        canRemovePolicyPolicy
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canGetAppliedPolicies.Object")>  _
        canGetAppliedPoliciesObject
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canGetACL.Object")>  _
        canGetACLObject
        
        '''<remarks/>
        <System.Xml.Serialization.XmlEnumAttribute("canApplyACL.Object")>  _
        canApplyACLObject
    End Enum
End Namespace
