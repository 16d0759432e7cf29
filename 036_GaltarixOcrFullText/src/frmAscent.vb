Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Galtarix.UnattendedModules

''' <summary>
''' The module's window: the batch being read, its document and page counts, the confidence of
''' the batch and of the document, the log and Cancel. A plain run shows it while it processes the
''' waiting batches (or the batch of /batch:N) and ends; with /gui (or as a service) it stays and
''' polls every /poll:N seconds.
''' </summary>
Public Class frmAscent
    Inherits System.Windows.Forms.Form

    Private Const c_nDefaultPollingInterval As Integer = 60

    Private m_oSession As AscentSession
    Private m_oImp As CImp
    Private m_bGui As Boolean
    Private m_nBatch As Integer
    Private m_bCancelled As Boolean

    Private lblBatch As Label
    Private lblDocument As Label
    Private lblPages As Label
    Private lblConfidence As Label
    Private lblStatus As Label
    Private prgPages As ProgressBar
    Private lstLog As ListBox
    Private WithEvents btnCancel As Button
    Private WithEvents tmrPoll As Timer
    Private components As IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New Container
        lblBatch = New Label With {.Location = New Point(12, 12), .Size = New Size(460, 20)}
        lblDocument = New Label With {.Location = New Point(12, 34), .Size = New Size(460, 20)}
        lblPages = New Label With {.Location = New Point(12, 56), .Size = New Size(220, 20)}
        lblConfidence = New Label With {.Location = New Point(232, 56), .Size = New Size(240, 20)}
        lblStatus = New Label With {.Location = New Point(12, 78), .Size = New Size(460, 20)}
        prgPages = New ProgressBar With {.Location = New Point(12, 100), .Size = New Size(460, 18)}
        lstLog = New ListBox With {.Location = New Point(12, 126), .Size = New Size(460, 200), .HorizontalScrollbar = True}
        btnCancel = New Button With {.Location = New Point(397, 334), .Size = New Size(75, 26), .Text = "Cancel"}
        tmrPoll = New Timer(components)
        ClientSize = New Size(484, 372)
        Controls.AddRange(New Control() {lblBatch, lblDocument, lblPages, lblConfidence, lblStatus, prgPages, lstLog, btnCancel})
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = ApplicationState.Instance.ApplicationName
    End Sub

    ''' <summary>
    ''' Reads the command line (/gui, /poll:N, /batch:N) and shows the window outside a service.
    ''' </summary>
    Public Sub ProcessCommandLine()
        m_bGui = Regex.IsMatch(Command(), "[-/]gui\b", RegexOptions.IgnoreCase)
        Dim oMatch As Match = Regex.Match(Command(), "[-/]poll:(?<seconds>\d+)\b", RegexOptions.IgnoreCase)
        tmrPoll.Interval = If(oMatch.Success, Integer.Parse(oMatch.Groups("seconds").Value), c_nDefaultPollingInterval) * 1000
        oMatch = Regex.Match(Command(), "[-/]batch:(?<id>\d+)\b", RegexOptions.IgnoreCase)
        If oMatch.Success Then
            m_nBatch = Integer.Parse(oMatch.Groups("id").Value)
        End If
        If Not ApplicationState.Instance.Service Then
            Show()
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Logs in to the capture runtime and sets the OCR processor going.
    ''' </summary>
    Public Sub Connect()
        m_oSession = New AscentSession()
        m_oImp = New CImp
        m_oImp.Create(Me, m_oSession)
    End Sub

    ''' <summary>
    ''' Reads the batch of /batch:N, else every batch waiting, until none is left or the run is cancelled.
    ''' </summary>
    Public Sub ProcessBatches()
        StopTimer()
        btnCancel.Enabled = True
        Try
            If m_nBatch > 0 Then
                m_oImp.StartBatch(m_nBatch)
            Else
                Do While m_oImp.StartNextBatch()
                Loop
            End If
        Finally
            btnCancel.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Shows a message: into the log, and in a box when the start asked for messages.
    ''' </summary>
    Public Sub DisplayMsg(ByVal message As String, ByVal style As MsgBoxStyle, ByVal title As String, ByVal helpFile As String, ByVal context As Integer)
        My.Application.Log.WriteEntry(message, If(style = MsgBoxStyle.Critical, TraceEventType.Error, TraceEventType.Information))
        Utilities.DisplayMessage(message, If(style = MsgBoxStyle.Critical, MessageBoxIcon.Error, MessageBoxIcon.Information))
    End Sub

    ''' <summary>
    ''' Stops the run: the processor suspends at its next event and polling stops.
    ''' </summary>
    Public Sub RequestCancel()
        m_bCancelled = True
        StopTimer()
        m_oImp.Cancel()
    End Sub

    Public Sub StartTimer()
        tmrPoll.Start()
    End Sub

    Public Sub StopTimer()
        tmrPoll.Stop()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        lstLog.DataSource = ListLogTraceListener.Entries
        AddHandler ListLogTraceListener.Entries.ListChanged, AddressOf OnLogChanged
        AddHandler ApplicationState.Instance.PropertyChanged, AddressOf OnStateChanged
        btnCancel.Enabled = False
        If m_bGui OrElse ApplicationState.Instance.Service Then
            StartTimer()
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        StopTimer()
        RemoveHandler ListLogTraceListener.Entries.ListChanged, AddressOf OnLogChanged
        RemoveHandler ApplicationState.Instance.PropertyChanged, AddressOf OnStateChanged
        If m_oImp IsNot Nothing Then
            m_oImp.Dispose()
        End If
        If m_oSession IsNot Nothing Then
            m_oSession.Dispose()
        End If
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub tmrPoll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrPoll.Tick
        ProcessBatches()
        If Not m_bCancelled Then StartTimer()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        RequestCancel()
    End Sub

    Private Sub OnLogChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
        If ApplicationState.Instance.AutoScrollLog AndAlso lstLog.Items.Count > 0 Then
            lstLog.TopIndex = lstLog.Items.Count - 1
        End If
    End Sub

    Private Shared Function Percent(ByVal nValue As Integer, ByVal nMax As Integer) As Integer
        Return If(nMax = 0, 0, CInt(nValue * 100 / nMax))
    End Function

    Private Sub OnStateChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        Dim oState As ApplicationState = ApplicationState.Instance
        lblBatch.Text = If(oState.BatchName = "", "", oState.BatchName & " (" & oState.BatchClass & ")")
        lblDocument.Text = If(oState.DocumentCount = 0, "", String.Format("Document {0} of {1}: {2} ({3})", oState.DocumentCount, oState.DocumentTotal, oState.DocumentClass, oState.FormType))
        lblPages.Text = If(oState.PageTotal = 0, "", String.Format("Page {0} of {1}", oState.PageCount, oState.PageTotal))
        lblConfidence.Text = If(oState.BatchConfidenceMax = 0, "", String.Format("Confidence: batch {0}%, document {1}%", Percent(oState.BatchConfidence, oState.BatchConfidenceMax), Percent(oState.DocumentConfidence, oState.DocumentConfidenceMax)))
        lblStatus.Text = oState.Status
        prgPages.Maximum = Math.Max(oState.PageTotal, 1)
        prgPages.Value = Math.Min(oState.PageCount, prgPages.Maximum)
    End Sub
End Class
