Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Galtarix.RENLETEC.ACLicClnt
Imports Galtarix.RENLETEC.Error
Imports Galtarix.UnattendedModules

Namespace Form

    ''' <summary>
    ''' The import program's window: the batch being imported, its progress, the log and Cancel.
    ''' It polls the polling folder every CmdlnPollingInterval seconds (/poll:N) while it is open
    ''' (/gui or service); a one-shot run only uses its ProcessBatches.
    ''' </summary>
    Public Class frmAscent
        Inherits System.Windows.Forms.Form

        Private Const c_nDefaultPollingInterval As Integer = 60

        Private m_oImp As CImp
        Private m_bGui As Boolean

        Private lblBatch As Label
        Private lblStatus As Label
        Private prgPages As ProgressBar
        Private lstLog As ListBox
        Private chkAutoScroll As CheckBox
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
            lblStatus = New Label With {.Location = New Point(12, 36), .Size = New Size(460, 20)}
            prgPages = New ProgressBar With {.Location = New Point(12, 60), .Size = New Size(460, 18)}
            lstLog = New ListBox With {.Location = New Point(12, 86), .Size = New Size(460, 200), .HorizontalScrollbar = True}
            chkAutoScroll = New CheckBox With {.Location = New Point(12, 296), .Size = New Size(200, 24), .Text = "Scroll to the last entry"}
            btnCancel = New Button With {.Location = New Point(397, 294), .Size = New Size(75, 26), .Text = "Cancel"}
            tmrPoll = New Timer(components)
            ClientSize = New Size(484, 332)
            Controls.AddRange(New Control() {lblBatch, lblStatus, prgPages, lstLog, chkAutoScroll, btnCancel})
            FormBorderStyle = FormBorderStyle.FixedSingle
            MaximizeBox = False
            StartPosition = FormStartPosition.CenterScreen
            Text = DorvolinResourceManager.ReplaceProductTokens(ACXMLAI.ResConst.g_strApplicationName)
        End Sub

        ''' <summary>
        ''' The polling interval in seconds from /poll:N; 0 keeps the default of a minute.
        ''' </summary>
        Public Property CmdlnPollingInterval() As Integer

        ''' <summary>
        ''' Reads the command line: /gui shows this window at once, so the connect can be followed;
        ''' the processor reads its folders and log file.
        ''' </summary>
        Public Sub ProcessCommandLine()
            m_bGui = Regex.IsMatch(Command(), "[-/]gui\b", RegexOptions.IgnoreCase)
            tmrPoll.Interval = If(CmdlnPollingInterval > 0, CmdlnPollingInterval, c_nDefaultPollingInterval) * 1000
            m_oImp = New CImp
            m_oImp.PreProcessCommandLine()
            If m_bGui Then
                Show()
                Application.DoEvents()
            End If
        End Sub

        ''' <summary>
        ''' Connects to the capture system under the program's licence. A refusal is logged and
        ''' shown, and the program cannot start.
        ''' </summary>
        Public Sub Connect()
            Try
                m_oImp.Create(Me)
            Catch ex As LicClientException
                My.Application.Log.WriteEntry(ex.Message, TraceEventType.Error)
                Utilities.LogToCapture(System.Reflection.MethodBase.GetCurrentMethod.Name, KmMessage.Default, ex.Message)
                Utilities.DisplayMessage(ex.Message, MessageBoxIcon.Error)
                Throw New CouldNotStartException(ex.Message, ex)
            End Try
        End Sub

        ''' <summary>
        ''' Imports every batch description waiting in the polling folder, then posts the message
        ''' of /w /m to the window that asked for it.
        ''' </summary>
        Public Sub ProcessBatches()
            StopTimer()
            btnCancel.Enabled = True
            Try
                Do While m_oImp.StartNextBatch()
                Loop
            Finally
                btnCancel.Enabled = False
            End Try
            clsAscentMsg.Post()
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
            chkAutoScroll.DataBindings.Add("Checked", ApplicationState.Instance, "AutoScrollLog", False, DataSourceUpdateMode.OnPropertyChanged)
            AddHandler ListLogTraceListener.Entries.ListChanged, AddressOf OnLogChanged
            AddHandler ApplicationState.Instance.PropertyChanged, AddressOf OnStateChanged
            btnCancel.Enabled = False
            StartTimer()
        End Sub

        Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
            StopTimer()
            RemoveHandler ListLogTraceListener.Entries.ListChanged, AddressOf OnLogChanged
            RemoveHandler ApplicationState.Instance.PropertyChanged, AddressOf OnStateChanged
            If m_oImp IsNot Nothing Then
                m_oImp.Dispose()
            End If
            MyBase.OnFormClosed(e)
        End Sub

        Private Sub tmrPoll_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrPoll.Tick
            ProcessBatches()
            StartTimer()
        End Sub

        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
            m_oImp.Cancel()
        End Sub

        Private Sub OnLogChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            If ApplicationState.Instance.AutoScrollLog AndAlso lstLog.Items.Count > 0 Then
                lstLog.TopIndex = lstLog.Items.Count - 1
            End If
        End Sub

        Private Sub OnStateChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
            Dim oState As ApplicationState = ApplicationState.Instance
            lblBatch.Text = If(oState.BatchName = "", "", oState.BatchName & " (" & oState.BatchClass & ")")
            lblStatus.Text = oState.Status
            prgPages.Maximum = Math.Max(oState.PageTotal, 1)
            prgPages.Value = Math.Min(oState.PageCount, prgPages.Maximum)
        End Sub
    End Class

End Namespace
