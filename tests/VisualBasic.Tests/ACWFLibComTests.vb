Imports Galtarix.AscentCapture.CaptureDataObjectsCom
Imports Galtarix.Capture.ACWFLibCom
Imports Galtarix.IKdoLib
Imports Xunit

Public Class ACWFLibComTests
    ''' <summary>
    ''' Names in custom storage: the class's threshold and the batch's confidence, which the sample
    ''' agent reads.
    ''' </summary>
    Private Const Threshold As String = "Galtarix.ACWFSample.NET.Confidence"
    Private Const Confidence As String = "Galtarix.ACWFSample.NET.BatchConfidence"

    ''' <summary>
    ''' Holds the ByRef outputs of InvokeWorkflowAgents_v3, which the call fills in.
    ''' </summary>
    Private Class Routing
        Public State, Queue, Process, BatchType, ErrorCode As Integer
        Public SiteGuid, SiteName, ErrorText As String
    End Class

    Private Shared Sub Sql(db As KdoDatabase, text As String, ParamArray namesAndValues As Object())
        ' Pairs are bound as alternating names and values; Execute(False) runs the SQL without
        ' returning rows.
        Dim command As KdoCommand = db.GetNewCommand(text, CommandType.kdoCmdSQLText)
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            command.AddParameter(CStr(namesAndValues(i)), namesAndValues(i + 1), 0)
        Next
        command.Execute(False)
    End Sub

    ' Batch 1 of the sample class Invoices closes in process 12 (recognition), as a capture module closes it.
    Private Shared Function Close(db As KdoDatabase, process As Integer) As Routing
        Dim r As New Routing()
        ' Created by its ProgID through COM and disposed after the single call.
        Dim controller As IACWorkflowController = CType(CreateObject("Galtarix.Capture.ACWFLibCom.ACWorkflowController"), IACWorkflowController)
        Dim recordsets As IKdoRecordsetArray = New KdoRecordsetArray()
        controller.InvokeWorkflowAgents_v3(db, 1, True, process, False, r.State, r.Queue, r.Process, r.SiteGuid, r.SiteName, r.BatchType, r.ErrorCode, r.ErrorText, recordsets, Nothing)
        controller.Dispose()
        Return r
    End Function

    Private Shared Function Stored(db As KdoDatabase, name As String) As String
        ' Reads batch 1's custom storage through the stored procedure; Nothing when no entry has
        ' that name.
        Dim command As KdoCommand = db.GetNewCommand("procWFGetBatchStorage", CommandType.kdoCmdStoredProcedure)
        command.AddParameter("BatchID", 1, 0)
        Dim rs As KdoRecordset = command.OpenRecordset()
        While Not rs.EOF
            If rs.FieldValueString("Name") = name Then Return rs.FieldValueString("Value")
            rs.MoveNext()
        End While
        Return Nothing
    End Function

    Private Shared Function OpenSite() As KdoDatabase
        TestSite.Create()
        Dim db As KdoDatabase = New KdoDatabaseClass()
        db.Open()
        Return db
    End Function

    <Fact>
    Public Sub AgentSendsAConfidentBatchPastValidationToTheCentralSite()
        Dim db As KdoDatabase = OpenSite()
        Sql(db, "INSERT INTO BatchCustomStorage (BatchID, Name, Value) VALUES (1, @Name, '97')", "Name", Confidence)
        Dim r As Routing = Close(db, 12)
        ' A confidence of 97 sends the batch to queue 4, process 14, past validation.
        Assert.Equal({1, 4, 14, 0, 0}, {r.State, r.Queue, r.Process, r.BatchType, r.ErrorCode})
        Assert.Equal("{6B1D7E52-0C4A-4F7B-9D1E-3A2F5C8B9E01} Site1", r.SiteGuid & " " & r.SiteName)
        Assert.Equal("skip validation", Stored(db, "Galtarix.ACWFSample.NET.Route"))
        db.Close()
    End Sub

    <Fact>
    Public Sub AgentValidatesManuallyAndSetsTheErrorStateWithoutAConfidence()
        Dim db As KdoDatabase = OpenSite()
        Dim r As Routing = Close(db, 12)
        ' With no confidence, state 8 and error code 1 are returned.
        Assert.Equal({8, 1}, {r.State, r.ErrorCode})
        Assert.Equal("The batch has no recognition confidence.", r.ErrorText)

        ' With the threshold at -95, a confidence of 99 still routes to queue 3, process 13, at
        ' site North, and stores "validate".
        Sql(db, "UPDATE BatchClassCustomStorage SET Value = '-95' WHERE Name = @Name", "Name", Threshold)
        Sql(db, "INSERT INTO BatchCustomStorage (BatchID, Name, Value) VALUES (1, @Name, '99')", "Name", Confidence)
        r = Close(db, 12)
        Assert.Equal({1, 3, 13, 0}, {r.State, r.Queue, r.Process, r.ErrorCode})
        Assert.Equal("North", r.SiteName)
        Assert.Equal("validate", Stored(db, "Galtarix.ACWFSample.NET.Route"))
        db.Close()
    End Sub

    <Fact>
    Public Sub AnAgentThatCannotLoadStopsTheRunWithItsErrorAndTheDefaultRouting()
        Dim db As KdoDatabase = OpenSite()
        ' A workflow agent whose ProgID cannot be created, at Sequence 0.
        Sql(db, "INSERT INTO BatchClassWorkflowAgent (BatchClassID, Sequence, ProgID) VALUES (1, 0, 'No.SuchAgent')")
        Dim r As Routing = Close(db, 11)
        Assert.NotEqual(0, r.ErrorCode)
        Assert.StartsWith("No.SuchAgent: ", r.ErrorText)
        ' Process 11 gets the default routing, queue 2 and process 12, and no route is stored in
        ' the batch's custom storage.
        Assert.Equal({1, 2, 12}, {r.State, r.Queue, r.Process})
        Assert.Null(Stored(db, "Galtarix.ACWFSample.NET.Route"))
        db.Close()
    End Sub
End Class
