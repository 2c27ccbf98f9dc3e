''' <summary>
''' What the progress window and the campaign share: the title that every setting is kept under, the
''' loaded campaign, the window's worker, and the send that the worker runs.
''' </summary>
Module modBackgroundSend

    ''' <summary>
    ''' "ElnetoSoftware - " and the profile that CState.Initialize logged on to.
    ''' </summary>
    Public m_appTitle As String
    Public m_state As CState
    ''' <summary>
    ''' The window's worker, for DoWork: progress goes out through it, and Pause and Cancel ask it to stop.
    ''' </summary>
    Public m_backgroundProcessCopy As BackgroundWorker

    ''' <summary>
    ''' Puts one copy of the template into the Outbox for each recipient from RecipientIndex on, and
    ''' saves the next index after each. It runs on the worker thread, so it touches no control.
    ''' </summary>
    Public Sub DoWork()
        On Error GoTo ErrHandler

        Dim errorString As String
        ' errorLine holds step markers for the error message.
        Dim errorLine As Integer = 2
        Dim count As Integer = m_state.recipientsList.Count
        Dim address As String
        Dim mail As Redemption.RDOMail
        Dim progress As CUIState
        Dim account As Redemption.RDOAccount = m_state.myRDOSession.Accounts(m_state.ItemSendFromAccount)

        For index As Integer = m_state.RecipientIndex To count - 1
            If m_backgroundProcessCopy.CancellationPending Then Exit Sub

            errorLine = 4
            address = m_state.recipientsList.Item(index).InnerText
            mail = m_state.myRDOOutboxFolder.Items.Add(m_state.ItemMessageClass)
            m_state.myOriginalRDOMail.CopyTo(mail)
            mail.InternetCodepage = m_state.ItemInternetCodepage
            mail.SenderEntryID = m_state.ItemSenderEntryId
            mail.SenderName = m_state.ItemSenderName
            mail.SenderEmailAddress = m_state.ItemSenderEmailAddress
            mail.Account = account
            mail.BCC = m_state.ItemBCCAddress
            mail.Recipients.Add(address)

            progress = New CUIState
            progress.lblEmailingValue = address
            progress.lblProgressValue = "Sending " & (index + 1) & " of " & count
            progress.progressBarMin = 0
            progress.progressBarMax = count
            ' Reported as it goes out, this message counts as done.
            progress.progressBarValue = index + 1
            progress.percentComplete = (index + 1) * 100 \ count
            m_backgroundProcessCopy.ReportProgress(progress.percentComplete, progress)

            errorLine = 6
            If index = 0 AndAlso m_state.DisplayFirstMessage = 1 Then
                mail.Display()
            End If
            mail.Send()
            ' A Cancel during the send has set RecipientIndex to -1, and it stays so.
            If m_state.SendState = "Cancelled" Then Exit Sub
            SaveSetting(m_appTitle, "SendIndividually", "RecipientIndex", index + 1)

            errorLine = 8
            If m_state.PerformSendReceiveWanted = 1 AndAlso m_state.PerformSendReceiveAt > 0 AndAlso (index + 1) Mod m_state.PerformSendReceiveAt = 0 Then
                m_state.Utils.DeliverNow()
            End If
            ' The wait between messages ends early when the worker is asked to stop.
            If index < count - 1 Then
                Dim sendNext As Date = Now.AddSeconds(m_state.SendMessageEveryNSeconds)
                Do While Now < sendNext And Not m_backgroundProcessCopy.CancellationPending
                    Threading.Thread.Sleep(100)
                Loop
            End If
        Next
        If m_backgroundProcessCopy.CancellationPending Then Exit Sub

        errorLine = 10
        If m_state.EmailWhenFinished = 1 Then
            mail = m_state.myRDOOutboxFolder.Items.Add("IPM.Note")
            mail.Subject = m_state.reportName & ": sent to " & count & " recipients"
            mail.Body = mail.Subject
            mail.BodyFormat = 1
            mail.SenderName = m_state.ItemSenderName
            mail.SenderEmailAddress = m_state.ItemSenderEmailAddress
            mail.Account = account
            mail.Recipients.Add(m_state.ItemSenderEmailAddress)
            mail.Send()
        End If

        SaveSetting(m_appTitle, "SendIndividually", "SendState", "Completed")
        Exit Sub

ErrHandler:
        errorString = "Error occurred at line " & errorLine & ".  Reason: " & Err().Description
        ' Raised on, the error ends the worker, and the window shows it from RunWorkerCompleted.
        Err.Raise(Err.Number, , errorString)
    End Sub

End Module
