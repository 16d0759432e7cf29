Imports Galtarix.UnattendedModules

''' <summary>
''' What the glue class asks of the program: whether it may pump window messages while the
''' processor runs (not in a service, which has no one to press Cancel), and the service object.
''' </summary>
Module AppStateHolder

    Private m_oService As OCRFullTextService

    Public ReadOnly Property AllowDoEvents() As Boolean
        Get
            Return Not ApplicationState.Instance.Service
        End Get
    End Property

    Public Function GetService() As OCRFullTextService
        Return m_oService
    End Function

    Public Sub SetService(ByVal oService As OCRFullTextService)
        m_oService = oService
    End Sub

End Module
