Imports BackgroundSend

Public Class CommandTests
    Inherits ProgramTest

    <Fact>
    Public Sub CodesFromTheAddInShowSuspendResumeAndHaltTheRunningSend()
        StartWith(Sample, "SendMessageEveryNSeconds=1")
        Assert.True(WaitForSent(1))

        ' Code 7 leaves the saved state at Sending, and after OK has hidden the window, code 1
        ' shows it again.
        Start.NextInstance("7")
        Assert.Equal("Sending", Setting("SendState"))
        Form.cmdOK.PerformClick()
        Start.NextInstance("1")
        Assert.True(Form.Visible)
        Start.NextInstance("2")
        Assert.Equal("Suspended", Setting("SendState"))
        Assert.True(Sending())

        Form.cmdPause.PerformClick()
        Assert.True(WaitFor(Function() Not Sending()))
        Form.cmdOK.PerformClick()
        Start.NextInstance("3")
        Assert.True(Form.Visible)
        Assert.True(WaitForSent(2))
        Start.NextInstance("4")
        Assert.True(WaitFor(Function() Not Sending()))
        ' This sleep is longer than the one-second wait, so any message sent after code 4 would
        ' have reached the Outbox by now.
        Threading.Thread.Sleep(1500)
        Assert.Equal(2, Messages("Outbox").Count)
        Assert.Equal("Cancelled", Setting("SendState"))
        Assert.Equal("-1", Setting("RecipientIndex"))
    End Sub

End Class
