' Edits a per-batch-class confidence threshold and a choice between manual validation and skipping
' it, both kept in one custom storage string on the active batch class. Every time the form
' becomes visible, its controls are reset to defaults and then overridden from the stored string.
' OK writes the slider value back, with a leading minus sign when manual validation is chosen, so
' the sign holds the choice and the magnitude holds the threshold. SetApp must run before the form
' is shown, because loading and saving both read the active batch class through it.
Imports Galtarix.AscentCaptureAdminMod
Imports Galtarix.KHelpFinder
Imports Galtarix.SDK.CaptureInfo
Imports System.Resources
Imports System.Threading

<Runtime.InteropServices.Guid("A3418F65-D92B-3B61-A65F-2D8A2BD4AFB2"), _
  Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None), _
  Runtime.InteropServices.ProgId("VBNetSampleWorkflowSetup.WorkflowAgentSetup")> _
Friend Class WorkflowAgentSetup

    Sub New()
        CaptureInfo.SetThreadUILanguage(Thread.CurrentThread)
        InitializeComponent()
    End Sub

#Region "Member Declarations"
    Private m_oApp As AdminApplication
    ''' <summary>
    ''' This threshold is used when the batch class has no stored value or the value cannot be read.
    ''' </summary>
    Private Const lDEFAULT_CONFIDENCE As Long = 95
    Private Const strCUSTOM_STORAGE_NAME As String = "Galtarix.ACWFSample.NET.Confidence"
    Private Const lHELP_ID As Long = 32871
#End Region

#Region "Member Function Implementations"

    Public Sub SetApp(ByVal oApp As AdminApplication)
        m_oApp = oApp
    End Sub

#End Region

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If (OptManuallyValidate.Checked) Then
            ' For example, a slider at 80 with manual validation selected stores "-80".
            m_oApp.ActiveBatchClass.CustomStorageString(strCUSTOM_STORAGE_NAME) = ("-" & SliderConfidence.Value)
        Else
            ' Without the sign the value is stored as plain digits, such as "80", which selects
            ' skipping when loaded.
            m_oApp.ActiveBatchClass.CustomStorageString(strCUSTOM_STORAGE_NAME) = SliderConfidence.Value
        End If

        ' Hiding keeps the instance for the next ShowDialog, and OnVisibleChanged reloads it then.
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Hide()

    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Dim help As New KChmHlp
        help.ShowHelp(System.Windows.Forms.Application.StartupPath & System.IO.Path.DirectorySeparatorChar & "Admin", lHELP_ID)
    End Sub

    ''' <summary>
    ''' Only the skip option enables the threshold slider and its label.
    ''' </summary>
    Private Sub OptSkipManual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptSkipManual.CheckedChanged
        If OptSkipManual.Checked Then
            lblConfidence.Enabled = True
            SliderConfidence.Enabled = True
        Else
            lblConfidence.Enabled = False
            SliderConfidence.Enabled = False
        End If

    End Sub
    Private Sub SliderConfidence_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SliderConfidence.Scroll
        ' For example, a slider value of 72 shows "72%".
        lblConfidence.Text = SliderConfidence.Value & "%"
    End Sub

    ''' <summary>
    ''' The hidden instance is shown again for each opening, so the stored value is read on every
    ''' showing, the first included.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        MyBase.OnVisibleChanged(e)
        If Me.Visible Then
            LoadSettings()
        End If
    End Sub

    Private Sub LoadSettings()
        Try
            lblConfidence.Text = lDEFAULT_CONFIDENCE & "%"
            SliderConfidence.Value = lDEFAULT_CONFIDENCE
            lblConfidence.Enabled = False
            SliderConfidence.Enabled = False

            OptManuallyValidate.Checked = True
        Finally
            Dim strConfidence As String
            Try
                ' A failed read is handled like an empty value, so the defaults set above stay in
                ' place.
                strConfidence = m_oApp.ActiveBatchClass.CustomStorageString(strCUSTOM_STORAGE_NAME)
            Catch
                strConfidence = ""
            End Try

            If Not strConfidence = "" Then
                ' The conversion is implicit, so "-80" becomes -80 here.
                Dim lConfidence As Long = strConfidence
                lblConfidence.Text = CStr(Math.Abs(lConfidence)) & "%"
                ' The absolute value restores the threshold even in manual mode; only a value
                ' without a minus sign selects skipping, so "-0" stays manual.
                SliderConfidence.Value = Math.Abs(lConfidence)
                ' For example, "80" enables the slider at 80 and selects skipping, while "-80"
                ' keeps manual validation with the slider at 80 but disabled.
                If Not strConfidence.Trim().StartsWith("-") Then
                    lblConfidence.Enabled = True
                    SliderConfidence.Enabled = True
                    OptSkipManual.Checked = True
                End If
            End If

        End Try
    End Sub


End Class
