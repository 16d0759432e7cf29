Imports System.Windows.Forms
Imports Galtarix.AscentCaptureAdminMod
Imports Xunit

''' <summary>
''' The sample control is created by ProgID and used through late binding, then given an
''' AdminApplication whose active class is Invoices.
''' </summary>
Public Class SampleSetUpTests
    <Fact>
    Public Sub EachRefreshButtonListsItsAdministrationObjects()
        TestSite.Create()
        Dim app As New AdminApplication()
        app.ActiveBatchClass = app.BatchClasses("Invoices")
        ' CreateObject returns Object, so setting Application and the later members are resolved
        ' at run time.
        Dim ctrl As Object = CreateObject("SmpSetUp_NET.SmpSetUp")
        ctrl.Application = app
        Dim control As Control = CType(ctrl, Control)
        Using form As New Form()
            form.Controls.Add(control)
            form.Show()
            Dim lists As New List(Of String)
            For Each name As String In {"BatchClasses", "DocumentClasses", "FieldTypes", "FolderClasses", "Users", "Groups", "RemoteSites"}
                CType(control.Controls("cmdRefresh" & name), Button).PerformClick()
                ' Each cmdRefresh button fills the text box of the same suffix; line breaks become
                ' "|", so every name ends with one, including the last.
                lists.Add(control.Controls("txt" & name).Text.Replace(vbCrLf, "|"))
            Next
            ' Remote sites are listed as their name followed by their ID in parentheses.
            Assert.Equal({"Invoices|Letters|", "Invoice|Letter|", "Amount|Date|Name|", "Customer|", "Admin|", "Everyone|None|",
                          "North ({0F3C2A77-91B4-4D2E-8C5A-7E1B9D4F6A23})|Site1 ({6B1D7E52-0C4A-4F7B-9D1E-3A2F5C8B9E01})|"}, lists.ToArray())
        End Using
    End Sub
End Class
