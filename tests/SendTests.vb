Imports BackgroundSend

Public Class SendTests
    Inherits ProgramTest

    <Fact>
    Public Sub StartShowsCampaignSavedStateAndTheButtonsItAllows()
        ' A saved paused state at the second recipient is shown as it stands, and no worker is
        ' started.
        StartWith(Sample, "SendState=Paused", "RecipientIndex=1")

        Assert.Equal("Spring sale: 20% off", Form.lblCampaignValue.Text)
        Assert.Equal("Paused", Form.lblProgressValue.Text)
        Assert.True(Form.cmdCancel.Enabled)
        Assert.False(Form.cmdPause.Enabled)
        Assert.True(Form.cmdResume.Enabled)
        Assert.False(Sending())
        Assert.Empty(MessageBoxes)
    End Sub

    <Fact>
    Public Sub SendPutsOneCopyOfTheTemplateForEachRecipientInTheOutbox()
        StartWith(Sample)

        Assert.True(WaitFor(Function() Form.lblProgressValue.Text.StartsWith("Finished sending at ")))
        Dim sent As List(Of String) = Messages("Outbox")
        Assert.Equal(3, sent.Count)
        For Each recipient As String In {"ann@example.com", "bob@example.com", "cy@example.com"}
            ' WriteTo ends the To header with vbCrLf, so each address matches its own To line
            ' exactly once.
            Dim message As String = Assert.Single(sent, Function(text) text.Contains("To: " & recipient & vbCrLf))
            Assert.Contains("From: ""Sales Team"" <sales@example.com>", message)
            Assert.Contains("Bcc: archive@example.com", message)
            Assert.Contains("Subject: Spring sale: 20% off", message)
            Assert.Contains("X-Account: sales@example.com", message)
            Assert.Contains("Our spring sale starts today.", message)
        Next
        ' The last report sets the bar to index + 1, which for the third recipient equals the
        ' maximum, 3.
        Assert.Equal(Form.ProgressBar1.Maximum, Form.ProgressBar1.Value)
        ' RecipientIndex is saved as index + 1 after each send, so it reads 3 after the last.
        Assert.Equal("3", Setting("RecipientIndex"))
        Assert.Equal("Completed", Setting("SendState"))
        Assert.Empty(MessageBoxes)
    End Sub

    <Fact>
    Public Sub PauseStopsAfterTheCurrentMessageAndResumeSendsTheRestOnce()
        StartWith(Sample, "SendMessageEveryNSeconds=1")
        Assert.True(WaitForSent(1))

        ' Pause ends the worker during its one-second wait, so the second message is never started
        ' and RecipientIndex stays at 1.
        Form.cmdPause.PerformClick()
        Assert.True(WaitFor(Function() Form.lblProgressValue.Text = "Paused..."))
        Assert.Equal(1, Messages("Outbox").Count)
        Assert.Equal("1", Setting("RecipientIndex"))
        Assert.True(Form.cmdResume.Enabled)

        Form.cmdResume.PerformClick()
        Assert.True(WaitFor(Function() Form.lblProgressValue.Text.StartsWith("Finished sending at ")))
        Dim sent As List(Of String) = Messages("Outbox")
        Assert.Equal(3, sent.Count)
        For Each recipient As String In {"ann@example.com", "bob@example.com", "cy@example.com"}
            ' One copy per address shows that the resumed send began at the saved index and did
            ' not repeat ann.
            Assert.Single(sent, Function(text) text.Contains("To: " & recipient & vbCrLf))
        Next
    End Sub

    <Fact>
    Public Sub CancelSendsNothingMoreAndTurnsTheButtonsOff()
        StartWith(Sample, "SendMessageEveryNSeconds=1")
        Assert.True(WaitForSent(1))

        Form.cmdCancel.PerformClick()
        Assert.True(WaitFor(Function() Not Sending()))
        ' This sleep is longer than the one-second wait, so any further send would have reached
        ' the Outbox by now.
        Threading.Thread.Sleep(1500)
        Assert.Equal(1, Messages("Outbox").Count)
        Assert.Equal("Cancelled", Setting("SendState"))
        Assert.Equal("-1", Setting("RecipientIndex"))
        Assert.False(Form.cmdCancel.Enabled Or Form.cmdPause.Enabled Or Form.cmdResume.Enabled)
    End Sub

    <Fact>
    Public Sub CancelOfAPausedSendThatStartedNoWorkerTurnsTheButtonsOffWithoutAnError()
        StartWith(Sample, "SendState=Paused", "RecipientIndex=1")

        ' No worker runs here; Cancel still saves the cancelled state and disables the buttons.
        Form.cmdCancel.PerformClick()
        Assert.Equal("Cancelled", Setting("SendState"))
        Assert.Equal("-1", Setting("RecipientIndex"))
        Assert.False(Form.cmdPause.Enabled Or Form.cmdResume.Enabled)
        Assert.Empty(MessageBoxes)
    End Sub

    <Fact>
    Public Sub OkAndClosingHideTheWindowWhileSendingAndCloseItOnceCompleted()
        StartWith(Sample, "SendMessageEveryNSeconds=1")
        Assert.True(WaitForSent(1))

        ' While sending, OK and Close only hide the window; the form and the campaign are kept.
        Form.cmdOK.PerformClick()
        Assert.False(Form.Visible)
        Form.Close()
        Assert.False(Form.IsDisposed)
        Assert.NotNull(m_state)

        ' When the send completes, the window shows itself again; OK then closes it and m_state is
        ' cleared.
        Assert.True(WaitFor(Function() Form.Visible))
        Assert.Equal(3, Messages("Outbox").Count)
        Assert.Equal("Completed", Setting("SendState"))
        Form.cmdOK.PerformClick()
        Assert.True(Form.IsDisposed)
        Assert.Null(m_state)
    End Sub

    <Fact>
    Public Sub SettingsDisplayTheFirstMessageWaitDeliverEveryNAndReportWhenFinished()
        Dim started As Date = Now
        ' Three recipients with a one-second wait give two waits, so at least 2 seconds pass.
        ' DisplayFirstMessage also writes ann's copy to Drafts.
        StartWith(Sample, "DisplayFirstMessage=1", "SendMessageEveryNSeconds=1", "PerformSendReceiveWanted=1",
                  "PerformSendReceive=2", "EmailWhenFinished=1")

        Assert.True(WaitFor(Function() Form.lblProgressValue.Text.StartsWith("Finished sending at ")))
        Assert.True(Now - started >= TimeSpan.FromSeconds(2))
        Assert.Contains("To: ann@example.com" & vbCrLf, Assert.Single(Messages("Drafts")))
        ' PerformSendReceive=2 runs DeliverNow after the second message, which moves ann's and
        ' bob's copies from the Outbox to Sent Items.
        Dim delivered As List(Of String) = Messages("Sent Items")
        Assert.Equal(2, delivered.Count)
        Assert.Single(delivered, Function(text) text.Contains("To: bob@example.com" & vbCrLf))
        ' Left behind are cy's copy and the finished report, addressed to the sender.
        Dim waiting As List(Of String) = Messages("Outbox")
        Assert.Equal(2, waiting.Count)
        Assert.Single(waiting, Function(text) text.Contains("To: cy@example.com" & vbCrLf))
        Dim report As String = Assert.Single(waiting, Function(text) text.Contains("To: sales@example.com" & vbCrLf))
        ' The report subject starts with reportName, where the campaign's colon appears as an
        ' underscore.
        Assert.Contains("Subject: Spring sale_ 20% off: sent to 3 recipients", report)
    End Sub

End Class
