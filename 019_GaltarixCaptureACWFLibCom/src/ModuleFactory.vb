''' <summary>
''' Turns each SDK workflow object into its COM-visible wrapper. Every function returns Nothing for
''' a Nothing argument and otherwise constructs the matching wrapper around that same SDK object.
''' This lets callers such as ACWorkflowStates.Item and GetEnumerator pass an SDK result straight
''' through without their own null check. The ByRef parameters are never reassigned. For
''' ACWorkflowStates, the constructor used here leaves ownership with the caller, so disposing that
''' wrapper does not dispose the SDK collection. Because the module is Friend, even its Public
''' functions are visible only inside this assembly.
''' </summary>
Friend Module ModuleFactory

    ''' <summary>
    ''' Creates an exposed workflow data object.
    ''' </summary>
    ''' <param name="oNetACWorkflowData">The .Net workflow data object.</param>
    ''' <returns>The exposed workflow data object.</returns>
    Friend Function CreateACWorkflowData(ByRef oNetACWorkflowData As SDK.Workflow.IACWorkflowData) As IACWorkflowData
        If oNetACWorkflowData IsNot Nothing Then
            Return New ACWorkflowData(oNetACWorkflowData)
        Else
            Return Nothing
        End If
    End Function

    Public Function CreateACWorkflowModule(ByRef oACWorkflowModule As SDK.Workflow.IACWorkflowModule) As IACWorkflowModule
        If oACWorkflowModule IsNot Nothing Then
            Return New ACWorkflowModule(oACWorkflowModule)
        Else
            Return Nothing
        End If
    End Function

    Public Function CreateACWorkflowModules(ByRef oACWorkflowModules As SDK.Workflow.IACWorkflowModules) As IACWorkflowModules
        If oACWorkflowModules IsNot Nothing Then
            Return New ACWorkflowModules(oACWorkflowModules)
        Else
            Return Nothing
        End If
    End Function

    Public Function CreateACWorkflowSite(ByRef oACWorkflowSite As SDK.Workflow.IACWorkflowSite) As IACWorkflowSite
        If oACWorkflowSite IsNot Nothing Then
            Return New ACWorkflowSite(oACWorkflowSite)
        Else
            Return Nothing
        End If
    End Function

    Public Function CreateACWorkflowSites(ByRef oACWorkflowSites As SDK.Workflow.IACWorkflowSites) As IACWorkflowSites
        If oACWorkflowSites IsNot Nothing Then
            Return New ACWorkflowSites(oACWorkflowSites)
        Else
            Return Nothing
        End If
    End Function

    Public Function CreateACWorkflowState(ByRef oACWorkflowState As SDK.Workflow.IACWorkflowState) As IACWorkflowState
        If oACWorkflowState IsNot Nothing Then
            Return New ACWorkflowState(oACWorkflowState)
        Else
            Return Nothing
        End If
    End Function

    Public Function CreateACWorkflowStates(ByRef oACWorkflowStates As SDK.Workflow.IACWorkflowStates) As IACWorkflowStates
        If oACWorkflowStates IsNot Nothing Then
            Return New ACWorkflowStates(oACWorkflowStates)
        Else
            Return Nothing
        End If
    End Function

    Friend Function CreateACWorkflowCentralSites(ByRef oNetACWorkflowCentralSites As SDK.Workflow.IACWorkflowCentralSites) As IACWorkflowCentralSites
        If oNetACWorkflowCentralSites IsNot Nothing Then
            Return New ACWorkflowCentralSites(oNetACWorkflowCentralSites)
        Else
            Return Nothing
        End If
    End Function

End Module
