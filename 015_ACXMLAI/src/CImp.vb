' Runs an XML file processor for an unattended import and turns its progress events into fields of
' the shared ApplicationState. Create keeps the host form and opens a licensing connection.
' StartNextBatch then runs one processing pass and always clears the batch fields afterwards. Each
' event handler updates those fields and calls CheckEvents, which pumps queued UI messages and
' hands m_bCancel back to the processor, so a Cancel made during processing can stop it. Dispose
' releases the processor and the license connection.
Imports ACUI.Forms
Imports ACXMLAIS

Friend Class CImp
    Implements System.IDisposable

    '''<summary>
    ''' Variables used to track disposal by Dispose function
    '''</summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls
    ''' <summary>
    ''' Set only by Create, and closed in DisplayFinalMessage outside service mode, so Create must
    ''' run before the processor can raise that event.
    ''' </summary>
    Private m_oFm As Form.frmAscent

    'Create object references for start-up functions
    '''<summary>
    ''' Current instance of the clsXMLFileProcessor
    '''</summary>
    ''' <remarks>Allows process to entail multiple clsXMLFileProcessor operations</remarks>
    Dim WithEvents m_oFileProcessor As New ACXMLAIS.clsXMLFileProcessor

    'Need Licensing object here since temp code will be used
    '''<summary>
    ''' Object used for "Legacy" application licensing
    '''</summary>
    Private oLicConn As Galtarix.RENLETEC.ACLicClnt.LicClientConnection

    ''' <summary>
    ''' Set by Cancel and not cleared anywhere in this class, so after one Cancel every later
    ''' StartNextBatch returns False and every handler reports cancel.
    ''' </summary>
    Private m_bCancel As Boolean

    Public Sub New()
        ' The processor gets the instance ID at construction, before any processing call.
        m_oFileProcessor.LicInstanceID = Galtarix.RENLETEC.Configuration.AscentInfo.InstanceID
    End Sub

    Public Sub PreProcessCommandLine()
        m_oFileProcessor.PreProcessCommandLine()
    End Sub

    Public Sub Create(ByRef oForm As Form.frmAscent)
        m_oFm = oForm

        oLicConn = New Galtarix.RENLETEC.ACLicClnt.LicClientConnection With {.InstanceID = Galtarix.RENLETEC.Configuration.AscentInfo.InstanceID}
        oLicConn.InitWithName(Galtarix.UnattendedModules.ApplicationState.Instance.ApplicationName)
        oLicConn.RequestFeatureLicense(21, 0)
    End Sub

    Public Sub Cancel()
        m_bCancel = True
    End Sub

    Public Function StartNextBatch() As Boolean
        Dim retVal As Boolean

        Try
            ' The processor's result is the default answer and can still be overridden below.
            retVal = m_oFileProcessor.DoProcessFiles

            ' One more message pump catches a Cancel clicked near the end of processing before the
            ' result is decided.
            CheckEvents()

            ' Cancel wins over the processor's result, so True becomes False.
            If m_bCancel Then
                retVal = False
            End If
        Finally
            ' Runs in Finally, so the batch fields are cleared even when DoProcessFiles throws;
            ' the exception still reaches the caller.
            ResetBatch()
        End Try
        Return retVal
    End Function 'StartNextBatch

    Private Sub ResetBatch()
        Galtarix.UnattendedModules.ApplicationState.Instance.BatchClass = String.Empty
        Galtarix.UnattendedModules.ApplicationState.Instance.BatchName = String.Empty
        Galtarix.UnattendedModules.ApplicationState.Instance.Status = String.Empty
        Galtarix.UnattendedModules.ApplicationState.Instance.PageCount = 0
        Galtarix.UnattendedModules.ApplicationState.Instance.PageTotal = 0
    End Sub


    ''' <summary>
    ''' Progress is reported as a count of a total, for example lCurrent 3 and lMax 10 shows 3 of
    ''' 10.
    ''' </summary>
    Private Sub m_oFileProcessor_CachingFile(ByVal lCurrent As Integer, ByVal lMax As Integer, ByRef bCancel As Boolean) Handles m_oFileProcessor.CachingFile
        Galtarix.UnattendedModules.ApplicationState.Instance.Status = My.Resources.CachingFiles
        Galtarix.UnattendedModules.ApplicationState.Instance.PageTotal = lMax
        Galtarix.UnattendedModules.ApplicationState.Instance.PageCount = lCurrent
        bCancel = CheckEvents()
    End Sub

    Private Sub m_oFileProcessor_DisplayFinalMessage(ByVal strMsg As String) Handles m_oFileProcessor.DisplayFinalMessage
        Galtarix.UnattendedModules.Utilities.DisplayMessage.Invoke(strMsg, MessageBoxIcon.None)

        ' Service was started on Startup or manually outside of the service manager
        If (Galtarix.UnattendedModules.ApplicationState.Instance.Service) Then
            My.MyApplication.StopCurrentService()
        Else
            ' Closing the host form ends the interactive run.
            m_oFm.Close()
        End If
    End Sub

    Private Sub m_oFileProcessor_DisplayMessage(ByVal strMsg As String, ByRef bCancel As Boolean) Handles m_oFileProcessor.DisplayMessage
        My.Application.Log.WriteEntry(strMsg)
        bCancel = CheckEvents()

    End Sub

    ''' <summary>
    ''' Page counters go back to zero for the new batch until ProcessingFile reports progress.
    ''' </summary>
    Private Sub m_oFileProcessor_ProcessingBatch(ByVal strBatchName As String, ByVal strBatchClassName As String, ByRef bCancel As Boolean) Handles m_oFileProcessor.ProcessingBatch
        Galtarix.UnattendedModules.ApplicationState.Instance.BatchClass = strBatchClassName
        Galtarix.UnattendedModules.ApplicationState.Instance.BatchName = strBatchName
        Galtarix.UnattendedModules.ApplicationState.Instance.Status = My.Resources.ProcessingBatch
        Galtarix.UnattendedModules.ApplicationState.Instance.PageCount = 0
        Galtarix.UnattendedModules.ApplicationState.Instance.PageTotal = 0
        bCancel = CheckEvents()
    End Sub

    ''' <summary>
    ''' Same progress handling as caching, but under the processing-batch status text.
    ''' </summary>
    Private Sub m_oFileProcessor_ProcessingFile(ByVal lCurrent As Integer, ByVal lMax As Integer, ByRef bCancel As Boolean) Handles m_oFileProcessor.ProcessingFile
        Galtarix.UnattendedModules.ApplicationState.Instance.Status = My.Resources.ProcessingBatch
        Galtarix.UnattendedModules.ApplicationState.Instance.PageTotal = lMax
        Galtarix.UnattendedModules.ApplicationState.Instance.PageCount = lCurrent
        bCancel = CheckEvents()
    End Sub

    Public Shared ReadOnly Property InstanceId() As Integer
        Get
            Return Galtarix.RENLETEC.Configuration.AscentInfo.InstanceID
        End Get
    End Property

    Public ReadOnly Property ServiceName() As String
        Get
            ' Example: an InstanceId of 0 or 1 gives the plain product name, and an InstanceId of
            ' 2 gives the name followed by ":2".
            If (1 < InstanceId) Then
                Return String.Format("{0}:{1}", Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens(ACXMLAI.ResConst.g_strApplicationName), InstanceId)
            Else
                Return Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens(ACXMLAI.ResConst.g_strApplicationName)
            End If
        End Get
    End Property

    '''<summary>
    ''' Force the form to process any accumulated message
    '''</summary>
    '''<remarks>Returns the cancel flag</remarks>
    Private Function CheckEvents() As Boolean
        ' Runs queued UI messages, including a Cancel from the form, before the flag is read.
        Application.DoEvents()

        Return m_bCancel
    End Function

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Dispose other managed resources.
                m_oFileProcessor.Dispose()
                If oLicConn IsNot Nothing Then
                    oLicConn.Dispose()
                End If
            End If
        End If
        ' Set even when disposing is False, so repeated Dispose calls do nothing.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Cleanup is already done, so the finalizer is not needed.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
