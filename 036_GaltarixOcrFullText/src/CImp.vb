' Runs OCR batches for an unattended module by wrapping an OCRProcessor and turning its events
' into shared progress state. A caller calls Create first, to store the form, the session and a
' new processor, then StartNextBatch or StartBatch. The processor raises events that the handlers
' below use to update counters, confidence totals and status in the ApplicationState singleton,
' and to write log entries. Each handler ends in CheckEvents, which turns the bCancel flag set by
' Cancel into the suspend reply to the processor. COM objects fetched inside handlers are released
' in Finally blocks, and the processor itself is released in Dispose.
Imports System.Runtime.InteropServices
Imports Galtarix.Ascent
Imports Galtarix.AscOCR
Imports Galtarix.RENLETEC.Error
Imports Galtarix.OcrFullText.My.Resources
Friend Class CImp
    Implements IDisposable

    'local variable to hold reference to form object (needed for msgbox access)
    Private m_oMainForm As frmAscent
    Private aSession As Session
    ''' <summary>
    ''' Set by Cancel and read after every OCR event and by StartNextBatch. Once it is true, every
    ''' later event asks the processor to suspend, and StartNextBatch returns False.
    ''' </summary>
    Private bCancel As Boolean
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to whichever processor is assigned here, so
    ''' the handlers run only after Create has assigned it.
    ''' </summary>
    Private WithEvents ocrProcessor As OCRProcessor

    Private m_bMultiInstance As Boolean

#Region "Init"

    Public ReadOnly Property Pid() As Short
        Get
            'Unique Process Identifier
            ' - returns unique identification value representing this processing library
            '       0-99 are reserved for Galtarix use only
            ' - this value is meant to be saved by processing modules for later
            '       comparisons, but is not meant to be persisted, as the values may
            '       change without notice
            ' - duplicate library/processor DLLs may coexist only if they all report the same PID value
            '   (e.g. they are identical)
            ' - if a re-install TRULY requires updating all processors on a system to a new version
            '       with the same PID value, then the PID value must be made larger on ALL instances
            '       (so that the highest level installed is always used)

            Return 6

        End Get
    End Property

    ''' <summary>
    ''' Must run before either Start method, because both use aSession and ocrProcessor and nothing
    ''' else assigns them.
    ''' </summary>
    Public Sub Create(ByRef form As frmAscent, ByRef session As Galtarix.UnattendedModules.AscentSession)

        'save pointer to main Ascent form for later use
        m_oMainForm = form

        'save variable for eventual call to StartBatch within ProcessBatch method
        aSession = session.Session

        ocrProcessor = New OCRProcessor()

    End Sub

    Public Sub Cancel()
        bCancel = True
    End Sub

#End Region

#Region "Processing Method"

    ''' <summary>
    ''' Returns True only when the processor reports that it handled a batch and no cancel was
    ''' requested while it ran. The shared batch state is reset afterwards in either case.
    ''' </summary>
    Public Function StartNextBatch() As Boolean

        StartNextBatch = False

        If DirectCast(ocrProcessor, IBatchProcessor).ProcessNextBatch(aSession) Then
            'set return value
            StartNextBatch = Not bCancel
        End If

        StopRun()

    End Function

    ''' <summary>
    ''' lBatch is passed unchanged to ProcessBatch, and the processor's own Boolean result is
    ''' returned. State is reset afterwards, as in StartNextBatch.
    ''' </summary>
    Public Function StartBatch(ByRef lBatch As Integer) As Boolean

        StartBatch = DirectCast(ocrProcessor, IBatchProcessor).ProcessBatch(aSession, lBatch)

        StopRun()

    End Function

#End Region

    Private Sub StopRun()

        ' Reset the current batch information
        ResetBatch()

    End Sub

    ''' <summary>
    ''' Zeroes every batch and document field that the handlers fill. Status is left alone because
    ''' the handlers set it themselves. Runs when each batch opens and after each Start call, so
    ''' counts from one batch never carry into the next.
    ''' </summary>
    Private Sub ResetBatch()

        Galtarix.UnattendedModules.ApplicationState.Instance.BatchClass = String.Empty
        Galtarix.UnattendedModules.ApplicationState.Instance.BatchName = String.Empty
        Galtarix.UnattendedModules.ApplicationState.Instance.DocumentClass = String.Empty
        Galtarix.UnattendedModules.ApplicationState.Instance.FormType = String.Empty
        Galtarix.UnattendedModules.ApplicationState.Instance.PageCount = 0
        Galtarix.UnattendedModules.ApplicationState.Instance.PageTotal = 0
        Galtarix.UnattendedModules.ApplicationState.Instance.DocumentCount = 0
        Galtarix.UnattendedModules.ApplicationState.Instance.DocumentTotal = 0
        Galtarix.UnattendedModules.ApplicationState.Instance.BatchConfidence = 0
        Galtarix.UnattendedModules.ApplicationState.Instance.BatchConfidenceMax = 0
        Galtarix.UnattendedModules.ApplicationState.Instance.DocumentConfidence = 0
        Galtarix.UnattendedModules.ApplicationState.Instance.DocumentConfidenceMax = 0

    End Sub

    ''' <summary>
    ''' Only ever sets suspend to True, never back to False, so a suspend value the processor passes
    ''' in is kept. When AllowDoEvents is set, queued window messages are pumped between OCR events.
    ''' </summary>
    Private Sub CheckEvents(ByRef suspend As Boolean)

        If bCancel Then suspend = True
        If AppStateHolder.AllowDoEvents Then Application.DoEvents()

    End Sub


    ' OCR Events

#Region "Events"

    ''' <summary>
    ''' Starts from a clean state, then records the batch's name, class, total page count and
    ''' document count before any document events arrive.
    ''' </summary>
    Private Sub ocr_AfterBatchOpened(ByVal batch As Batch, ByRef suspend As Boolean) Handles ocrProcessor.AfterBatchOpened

        Dim batchClass As BatchClass = Nothing

        Try

            ResetBatch()

            batchClass = CType(batch, IBatch).BatchClass
            Galtarix.UnattendedModules.ApplicationState.Instance.BatchClass = CType(batchClass, IBatchClass).Name
            Galtarix.UnattendedModules.ApplicationState.Instance.BatchName = CType(batch, IBatch).Name
            Galtarix.UnattendedModules.ApplicationState.Instance.PageTotal = CType(batch, IBatch).TotalDocumentPageCount
            Galtarix.UnattendedModules.ApplicationState.Instance.DocumentTotal = CType(batch, IBatch).DocumentCount
            ' Attached before the log entry below, so that entry and all later ones are tied to
            ' this batch until BeforeBatchClosed detaches it.
            SetBatch(batch)

            My.Application.Log.WriteEntry(String.Format("{0}, {1} ""{2}"", {3} ""{4}""", strBatchOpened, strBatchName, Galtarix.UnattendedModules.ApplicationState.Instance.BatchName, strClass, Galtarix.UnattendedModules.ApplicationState.Instance.BatchClass))
            Galtarix.UnattendedModules.ApplicationState.Instance.Status = strStatSearching

            CheckEvents(suspend)

        Finally

            ' The batch class COM reference is released even if reading its properties throws.
            If (Not IsNothing(batchClass)) AndAlso (Marshal.IsComObject(batchClass)) Then
                Marshal.ReleaseComObject(batchClass)
                batchClass = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Set the Batch for all trace listeners.
    ''' </summary>
    ''' <param name="batch">The batch to set</param>
    Private Sub SetBatch(ByVal batch As Galtarix.Ascent.Batch)

        ' Set the Batch for all trace listeners.
        For Each listener As System.Diagnostics.TraceListener In My.Application.Log.TraceSource.Listeners

            If (TypeOf (listener) Is Galtarix.UnattendedModules.ListLogTraceListener) Then
                DirectCast(listener, Galtarix.UnattendedModules.ListLogTraceListener).Batch = batch
            End If
        Next

    End Sub

    ''' <summary>
    ''' Per-document confidence restarts at zero, while DocumentCount rises on every call, whether
    ''' completed is True or False. Only an incomplete document gets the reading status and a log
    ''' entry; a completed one just goes back to searching.
    ''' </summary>
    Private Sub ocr_AfterDocumentOpened(ByVal document As KCDocument, ByVal completed As Boolean, ByRef suspend As Boolean) Handles ocrProcessor.AfterDocumentOpened

        Dim dClass As DocumentClass = Nothing
        Dim ftype As FormType = Nothing

        Try

            Galtarix.UnattendedModules.ApplicationState.Instance.DocumentConfidence = 0
            Galtarix.UnattendedModules.ApplicationState.Instance.DocumentConfidenceMax = 0

            Galtarix.UnattendedModules.ApplicationState.Instance.DocumentCount += 1
            dClass = CType(document, IKCDocument).DocumentClass
            Galtarix.UnattendedModules.ApplicationState.Instance.DocumentClass = CType(dClass, IDocumentClass).Name
            ftype = CType(document, IKCDocument).FormType
            Galtarix.UnattendedModules.ApplicationState.Instance.FormType = CType(ftype, IFormType).Name

            If (completed) Then

                Galtarix.UnattendedModules.ApplicationState.Instance.Status = strStatSearching

            Else

                Galtarix.UnattendedModules.ApplicationState.Instance.Status = strStatReadingPage
                My.Application.Log.WriteEntry(String.Format("{0} #{1}, {2} ""{3}"", {4} ""{5}""", strDocumentOpened, CType(document, IKCDocument).Index, strClass, Galtarix.UnattendedModules.ApplicationState.Instance.DocumentClass, strForm, Galtarix.UnattendedModules.ApplicationState.Instance.FormType))

            End If

            CheckEvents(suspend)

        Finally

            ' Each reference is released only if it was obtained and is a COM object, so a failure
            ' partway through the Try block releases just what was fetched.
            If (Not IsNothing(ftype)) AndAlso (Marshal.IsComObject(ftype)) Then
                Marshal.ReleaseComObject(ftype)
                ftype = Nothing
            End If

            If (Not IsNothing(dClass)) AndAlso (Marshal.IsComObject(dClass)) Then
                Marshal.ReleaseComObject(dClass)
                dClass = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Confidence is the share of recognised characters among characters plus errors. For example,
    ''' 95 characters and 5 errors add 100 to both maximum totals and 95 to both confidence totals,
    ''' for both the batch and the document.
    ''' </summary>
    Private Sub ocr_AfterPageConverted(ByVal document As KCDocument, ByVal page As Page, ByVal characters As Integer, ByVal errors As Integer, ByRef suspend As Boolean) Handles ocrProcessor.AfterPageConverted

        'get count of page characters & errors and add them to total page chars
        Galtarix.UnattendedModules.ApplicationState.Instance.PageCount += 1

        Dim c As Integer = characters + errors

        'keep track of the character/error count for the batch
        Galtarix.UnattendedModules.ApplicationState.Instance.BatchConfidenceMax += c
        Galtarix.UnattendedModules.ApplicationState.Instance.BatchConfidence += characters

        'keep track of the character/error count for the document
        Galtarix.UnattendedModules.ApplicationState.Instance.DocumentConfidenceMax += c
        Galtarix.UnattendedModules.ApplicationState.Instance.DocumentConfidence += characters

        ' The status switches to converting the document only when the page's DocumentIndex equals
        ' the document's PageCount.
        If CType(document, IKCDocument).PageCount = CType(page, IPage).DocumentIndex Then Galtarix.UnattendedModules.ApplicationState.Instance.Status = strStatConvDoc

        CheckEvents(suspend)

    End Sub

    ''' <summary>
    ''' Converts the document's accumulated counts into a whole percentage. For example, 200 of 300
    ''' gives 20000 / 300 = 66.67, which the Integer conversion rounds to 67. The zero check is
    ''' needed because a document with no counted characters would give 0 / 0 = NaN, and converting
    ''' NaN to Integer throws.
    ''' </summary>
    Private Sub ocr_AfterDocumentConverted(ByVal document As KCDocument, ByRef suspend As Boolean) Handles ocrProcessor.AfterDocumentConverted

        Dim confidence As Integer = 0
        If Galtarix.UnattendedModules.ApplicationState.Instance.DocumentConfidenceMax <> 0 Then
            confidence = CType((Galtarix.UnattendedModules.ApplicationState.Instance.DocumentConfidence * 100) / Galtarix.UnattendedModules.ApplicationState.Instance.DocumentConfidenceMax, Integer)
        End If

        My.Application.Log.WriteEntry(String.Format("{0} ( {1}% {2}  )", strDocumentConverted, confidence, strConfidence))
        Galtarix.UnattendedModules.ApplicationState.Instance.Status = strStatSearching

        CheckEvents(suspend)

    End Sub

    Private Sub ocr_AfterDocumentCompressed(ByVal document As KCDocument, ByRef suspend As Boolean) Handles ocrProcessor.AfterDocumentCompressed

        My.Application.Log.WriteEntry(strDocumentCompressed)
        Galtarix.UnattendedModules.ApplicationState.Instance.Status = strStatSearching

        CheckEvents(suspend)

    End Sub

    ''' <summary>
    ''' Detaches the batch from the trace listeners and clears the status entirely, unlike the other
    ''' handlers, which fall back to the searching status.
    ''' </summary>
    Private Sub ocr_BeforeBatchClosed(ByVal batch As Batch, ByRef suspend As Boolean) Handles ocrProcessor.BeforeBatchClosed

        My.Application.Log.WriteEntry(strBatchClosed)

        SetBatch(Nothing)
        Galtarix.UnattendedModules.ApplicationState.Instance.Status = String.Empty

        CheckEvents(suspend)

    End Sub

    Private Sub ocr_DuringPageConversion(ByVal document As KCDocument, ByVal page As Page, ByVal percentcomplete As Integer, ByVal seconds As Integer, ByRef suspend As Boolean) Handles ocrProcessor.DuringPageConversion

        ' Builds a status such as "<reading page> 2 <of> 5 <in document> ( 12 <seconds> )" from
        ' the resource strings, the page's position, the document's page count and the elapsed
        ' seconds.
        Dim theStatus As String = String.Format("{0} {1} {2} {3} {4} ( {5} {6} )", strStatReadingPage, CType(page, IPage).DocumentIndex.ToString(), strOf, CType(document, IKCDocument).PageCount.ToString(), strStatInDoc, seconds.ToString(), strSeconds)
        Galtarix.UnattendedModules.ApplicationState.Instance.Status = theStatus

        CheckEvents(suspend)

    End Sub

    ''' <summary>
    ''' A document error is only logged. Processing goes on unless a cancel was requested earlier.
    ''' </summary>
    Private Sub ocr_DocError(ByVal document As KCDocument, ByVal message As String, ByRef suspend As Boolean) Handles ocrProcessor.DocError

        My.Application.Log.WriteEntry(strDocumentError & " #" & CType(document, IKCDocument).Index & ", " & message)
        Galtarix.UnattendedModules.ApplicationState.Instance.Status = strStatSearching

        CheckEvents(suspend)

    End Sub

    ''' <summary>
    ''' Handled like a document error, except that no document index is included in the log entry.
    ''' </summary>
    Private Sub ocr_Error(ByVal message As String, ByRef suspend As Boolean) Handles ocrProcessor.Error

        My.Application.Log.WriteEntry(strGeneralError & message)
        Galtarix.UnattendedModules.ApplicationState.Instance.Status = strStatSearching

        CheckEvents(suspend)

    End Sub

    ''' <summary>
    ''' With a non-empty message, a service writes it to the Windows Application event log, creating
    ''' the event source first if it does not exist, and then stops the service. An interactive run
    ''' shows a critical message box instead. In every case the form is asked to cancel.
    ''' </summary>
    Private Sub ocr_FinalError(ByVal message As String, ByRef suspend As Boolean) Handles ocrProcessor.FinalError

        If message <> "" Then
            If Galtarix.UnattendedModules.ApplicationState.Instance.Service = True Then

                If Not EventLog.SourceExists(DorvolinResourceManager.ReplaceProductTokens("{ProductName} OCR Full Text")) Then

                    EventLog.CreateEventSource(DorvolinResourceManager.ReplaceProductTokens("{ProductName} OCR Full Text"), "Application")

                End If

                Using ev As New EventLog("Application", ".", DorvolinResourceManager.ReplaceProductTokens("{ProductName} OCR Full Text"))

                    ev.WriteEntry(message)

                End Using

                AppStateHolder.GetService().Stop()

            Else
                m_oMainForm.DisplayMsg(message, MsgBoxStyle.Critical, "", "", 0)
            End If

        End If

        m_oMainForm.RequestCancel()
        CheckEvents(suspend)

    End Sub

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' To detect redundant calls


    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated Dispose calls do nothing after the first. FinalReleaseComObject
        ' drops every wrapper reference to the processor at once instead of waiting for garbage
        ' collection.
        If Not Me.disposedValue Then
            If disposing Then
                If Marshal.IsComObject(Me.ocrProcessor) Then Marshal.FinalReleaseComObject(Me.ocrProcessor)
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
