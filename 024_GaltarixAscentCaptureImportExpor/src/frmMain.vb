' Runs a transfer job (with optional packing) or an unpack job on a Work object, either inside
' this modal progress dialog or directly on the caller's thread. Transfer and Unpack store the
' pack file path and place the chosen procedure in the action delegate. OnShown runs that delegate
' once the dialog appears; without the dialog it runs at once. Status lines from the form and from
' Work's Message event are appended to txtMsg. Failures are kept in ErrNum, ErrDesc and ErrSrc,
' and are then either written to txtMsg or rethrown.
Option Explicit On

Imports System.Threading
Imports Galtarix.RENLETEC.Configuration


Public Class frmMain 
	Inherits System.Windows.Forms.Form
	
	Const MaxLineLength As Short = 50
    ''' <summary>
    ''' Upper bound on txtMsg's text; Work_Message trims older text to stay within it.
    ''' </summary>
    Const MaxMsgLength As Short = 32767
    Private WithEvents m_work As Work
    Private packFile As String
    Private action As ImportExportAction
    Private iErrNum As Integer
    Private sErrDesc As String
    Private sErrSource As String
    ''' <summary>
    ''' Defaults to True, so Transfer and Unpack open the modal dialog unless this is cleared
    ''' beforehand.
    ''' </summary>
    Private m_bShowProgressDialog As Boolean = True

    Private Delegate Sub ImportExportAction()

    Public Sub New(ByVal Work As Work)
        MyBase.New()
        ' Called before InitializeComponent, so the controls are built after the thread's UI
        ' language has been set.
        Galtarix.RENLETEC.Configuration.AscentInfo.SetThreadUILanguage(Thread.CurrentThread)
        InitializeComponent()
        Me.m_work = Work
    End Sub

    Public ReadOnly Property ErrNum() As Integer
        Get
            Return iErrNum
        End Get
    End Property

    Public ReadOnly Property ErrDesc() As String
        Get
            Return sErrDesc
        End Get
    End Property

    Public ReadOnly Property ErrSrc() As String
        Get
            Return sErrSource
        End Get
    End Property
	
    Public WriteOnly Property SetImpExp() As Work
        Set(ByVal value As Work)
            m_work = value
        End Set
    End Property

    Public Property ShowProgressDialog() As Boolean
        Get
            Return m_bShowProgressDialog
        End Get
        Set(ByVal Value As Boolean)
            m_bShowProgressDialog = Value
        End Set
    End Property
	
    Public Sub ClearScreen()
        txtMsg.Clear()
    End Sub

    Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
        ' The button text doubles as run state. Each procedure's Finally sets it to OK. A later
        ' click restores Cancel for the next run and hides the form, which ends ShowDialog.
        If btnCancel.Text = My.Resources.strOk Then
            btnCancel.Text = My.Resources.strCancel
            Hide()
        Else
            ' While running, this only raises the flag on Work and does not stop anything here.
            m_work.DoCancel = True
        End If
    End Sub

    Private Sub TransferStart()
        Cursor = Cursors.AppStarting

        Try
            ' Clears the cancel flag and any previous error, so ErrNum reads 0 after a successful
            ' run.
            m_work.DoCancel = False
            iErrNum = 0
            sErrDesc = Nothing
            sErrSource = Nothing
            Work_Message(My.Resources.strTransferStarted)
            m_work.Transfer()
            ' Packing happens only when a non-empty pack path was given.
            If Not String.IsNullOrEmpty(packFile) Then
                Work_Message(My.Resources.strTransferCompleted)
                m_work.Pack(packFile)
            End If
            Work_Message(My.Resources.strCompleted)
            ' When the log is hidden, the form closes itself instead of waiting for OK.
            If Not txtMsg.Visible Then Hide()

        Catch ex As Exception
            iErrNum = Err.Number
            sErrDesc = Err.Description
            sErrSource = Err.Source
            ' Error 122 is neither shown nor rethrown, but ErrNum still keeps it.
            If (iErrNum <> 122) Then
                If (iErrNum = 75) Then
                    sErrDesc = sErrDesc & vbNewLine & My.Resources.strFileOrPathErrorInfo
                End If
                PreprocessError()
            End If
        Finally
            Cursor = Cursors.Default
            btnCancel.Text = My.Resources.strOk
        End Try
    End Sub

    ''' <summary>
    ''' Handles Work's Message event and is also called directly. It does nothing while txtMsg is
    ''' hidden.
    ''' </summary>
    Public Sub Work_Message(ByRef Msg As String) Handles m_work.Message
        If txtMsg.Visible Then
            Dim s As String
            s = txtMsg.Text & Msg & vbCrLf
            ' Keeps only the newest tail. For example, a 32770-character result drops its first 3
            ' characters.
            txtMsg.Text = Strings.Right(s, MaxMsgLength)
            ' Places the caret near the end so that ScrollToCaret shows the latest line.
            txtMsg.Select(txtMsg.TextLength - 1, 0)
            txtMsg.ScrollToCaret()
        End If
    End Sub

    Public Sub Transfer(ByVal sPackFile As String)
        packFile = sPackFile
        action = AddressOf TransferStart

        ' Without the dialog, the job runs synchronously, and errors surface as exceptions from
        ' PreprocessError.
        If (m_bShowProgressDialog) Then
            ShowDialog()
        Else
            action.Invoke()
        End If
    End Sub

    Public Sub Unpack(ByVal sPackFile As String)
        packFile = sPackFile
        action = AddressOf UnpackProcedure

        If (m_bShowProgressDialog) Then
            ShowDialog()
        Else
            action.Invoke()
        End If
    End Sub

    Private Sub UnpackProcedure()
        Cursor = Cursors.AppStarting

        Try
            m_work.DoCancel = False
            iErrNum = 0
            sErrDesc = Nothing
            sErrSource = Nothing
            m_work.UnPack(packFile)
            Work_Message(My.Resources.strCompleted)
        Catch ex As Exception
            iErrNum = Err.Number
            sErrDesc = Err.Description
            sErrSource = Err.Source

            If (iErrNum <> 122) Then
                If (iErrNum = 75) Then
                    sErrDesc = sErrDesc & vbNewLine & My.Resources.strFileOrPathErrorInfo
                End If

                PreprocessError()
            End If
        Finally
            Cursor = Cursors.Default
            btnCancel.Text = My.Resources.strOk
        End Try
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' Paints the form before the action starts, because the action occupies the UI thread
        ' until it finishes.
        Update()
        action.Invoke()
    End Sub

    Private Sub PreprocessError()
        Dim ex As Exception

        ' In dialog mode the error only goes to the log. Otherwise a new Exception carrying the
        ' description and source is thrown, and the number remains available only through ErrNum.
        If m_bShowProgressDialog Then
            Work_Message(My.Resources.strError & iErrNum & " - " & sErrDesc)
        Else
            ex = New System.Exception(sErrDesc)
            ex.Source = sErrSource
		   Throw ex
        End If
    End Sub
End Class
