Imports System.Windows.Forms
Imports Galtarix.AscentCaptureAdminMod
Imports Xunit

Public Class SampleWorkflowSetupTests
    ''' <summary>
    ''' The batch class custom storage key under which the dialog stores the signed threshold.
    ''' </summary>
    Private Const Threshold As String = "Galtarix.ACWFSample.NET.Confidence"

    ' Raises the menu item's action; once the dialog shows, answer() reads and answers it.
    Private Shared Sub ChooseMenu(ctrl As Object, argument As Object, answer As Action(Of Form))
        ' The timer polls every 200 ms for a visible form named WorkflowAgentSetup and stops
        ' before calling answer, so answer runs at most once; if no dialog shows, the timer is
        ' disposed unused after ActionEvent returns.
        Dim timer As New System.Windows.Forms.Timer() With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim dlg As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = "WorkflowAgentSetup" AndAlso f.Visible)
                                   If dlg Is Nothing Then Return
                                   timer.Stop()
                                   answer(dlg)
                               End Sub
        timer.Start()
        ' cancel starts at -1, and the late-bound call passes it by reference, so the NoCancel
        ' check shows that the control set it.
        Dim cancel As Integer = -1
        Assert.Equal(CInt(ActionReturn.NoReturn), CInt(ctrl.ActionEvent(ActionItems.EnterMenuItem, argument, cancel)))
        Assert.Equal(CInt(CancelAction.NoCancel), cancel)
        timer.Dispose()
    End Sub

    ''' <summary>
    ''' Finds the first control of that name at any depth and casts it to T; a wrong type throws.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(dlg As Form, name As String) As T
        Return CType(dlg.Controls.Find(name, True)(0), T)
    End Function

    <Fact>
    Public Sub MenuItemOpensTheDialogThatStoresTheThresholdSignedByTheMode()
        TestSite.Create()
        Dim app As New AdminApplication()
        app.ActiveBatchClass = app.BatchClasses("Letters")
        Dim ctrl As Object = CreateObject("SampleWorkflowSetup.net.SampleWorkflowCtrl")
        ctrl.Application = app
        ' Single also asserts that exactly one menu was added to the application.
        Dim menu As AdminMenu = app.Menus.Single()
        Assert.Equal("NET Workflow Agent Test Menu|Workflow Agent Setup...|BatchClass", menu.ID & "|" & menu.Text & "|" & menu.Menu)

        Dim shown As String = Nothing
        ' The first opening shows the defaults, manual validation at 95; choosing skip at 80
        ' stores "80".
        ChooseMenu(ctrl, menu.ID, Sub(dlg)
                                      shown = Find(Of RadioButton)(dlg, "OptManuallyValidate").Checked & " " & Find(Of TrackBar)(dlg, "SliderConfidence").Value
                                      Find(Of RadioButton)(dlg, "OptSkipManual").Checked = True
                                      Find(Of TrackBar)(dlg, "SliderConfidence").Value = 80
                                      Find(Of Button)(dlg, "cmdOK").PerformClick()
                                  End Sub)
        Assert.Equal("True 95", shown)
        Assert.Equal("80", app.ActiveBatchClass.CustomStorageString(Threshold))

        ' Reopened, the dialog shows skip with the label "80%"; choosing manual keeps 80 and
        ' stores "-80", so the sign carries the mode and the digits carry the threshold.
        ChooseMenu(ctrl, menu.ID, Sub(dlg)
                                      shown = Find(Of RadioButton)(dlg, "OptSkipManual").Checked & " " & Find(Of Label)(dlg, "lblConfidence").Text
                                      Find(Of RadioButton)(dlg, "OptManuallyValidate").Checked = True
                                      Find(Of Button)(dlg, "cmdOK").PerformClick()
                                  End Sub)
        Assert.Equal("True 80%", shown)
        Assert.Equal("-80", app.ActiveBatchClass.CustomStorageString(Threshold))

        ' Another menu item, and Cancel, leave the stored value alone.
        ChooseMenu(ctrl, "Other", Sub(dlg) Find(Of Button)(dlg, "cmdOK").PerformClick())
        ChooseMenu(ctrl, menu.ID, Sub(dlg)
                                      Find(Of RadioButton)(dlg, "OptSkipManual").Checked = True
                                      Find(Of Button)(dlg, "cmdCancel").PerformClick()
                                  End Sub)
        Assert.Equal("-80", app.ActiveBatchClass.CustomStorageString(Threshold))

        ' Manual validation at 0 is stored as "-0" and shown as manual again.
        ChooseMenu(ctrl, menu.ID, Sub(dlg)
                                      Find(Of TrackBar)(dlg, "SliderConfidence").Value = 0
                                      Find(Of Button)(dlg, "cmdOK").PerformClick()
                                  End Sub)
        ' Only the radio state is kept in shown, and the stored value is appended for the single
        ' check below.
        ChooseMenu(ctrl, menu.ID, Sub(dlg)
                                      shown = Find(Of RadioButton)(dlg, "OptManuallyValidate").Checked.ToString()
                                      Find(Of Button)(dlg, "cmdCancel").PerformClick()
                                  End Sub)
        Assert.Equal("True -0", shown & " " & app.ActiveBatchClass.CustomStorageString(Threshold))
    End Sub
End Class
