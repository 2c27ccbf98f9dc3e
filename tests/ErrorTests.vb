Imports BackgroundSend

Public Class ErrorTests
    Inherits ProgramTest

    <Fact>
    Public Sub MissingDataFileShowsStepAndReasonAndWindowStays()
        ' The load fails under State.Load at its step 10, so no campaign is kept and the window
        ' stays open to show the error.
        StartWith(Sample, "DataFilePath=/nowhere/Missing.xml")

        Assert.True(WaitFor(Function() MessageBoxes.Count = 1))
        Assert.Matches("State.Load: Error occurred at line 10\.  Reason: .*Missing\.xml", MessageBoxes(0))
        Assert.True(Form.Visible)
        Assert.Null(m_state)
    End Sub

    <Fact>
    Public Sub CampaignWithoutMessageClassShowsStepAndReasonAndNothingIsSent()
        ' Without the MessageClass attribute, the load hits a null reference at that same step.
        StartWith(Sample.Replace(" MessageClass=""IPM.Note""", ""))

        Assert.True(WaitFor(Function() MessageBoxes.Count = 1))
        Assert.Matches("State.Load: Error occurred at line 10\.  Reason: Object reference", MessageBoxes(0))
        Assert.True(Form.Visible)
        Assert.Null(m_state)
        Assert.Empty(Messages("Outbox"))
    End Sub

    <Fact>
    Public Sub ErrorWhileSendingShowsStepAndReasonAndIsNotReportedAsFinished()
        ' The wait after the first message reads this value in step 8, after that message is sent
        ' and its index saved. So the worker ends there with one message out and Cancel still
        ' enabled.
        StartWith(Sample, "SendMessageEveryNSeconds=soon")

        Assert.True(WaitFor(Function() MessageBoxes.Count = 1 AndAlso Not Sending()))
        Assert.Matches("DoWork: Error occurred at line 8\.  Reason: ", MessageBoxes(0))
        Assert.Equal("Sending 1 of 3", Form.lblProgressValue.Text)
        Assert.True(Form.cmdCancel.Enabled)
        Assert.Single(Messages("Outbox"))
    End Sub
End Class
