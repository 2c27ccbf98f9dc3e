' Shows and controls a send that runs on a BackgroundWorker, through the Pause, Resume, Cancel and
' OK buttons and a Command entry point that takes the codes 1 to 4. The send state is kept as the
' saved setting SendState under SendIndividually: the buttons and Command write it, and Load reads
' it to set the labels and buttons and to restart the worker when it is Sending. The worker's
' DoWork handler calls DoWork, ProgressChanged copies a CUIState into the labels and progress bar,
' and RunWorkerCompleted branches on m_state.SendState to show a paused, cancelled or finished
' form. A close that goes through clears m_state and both worker fields, so the next Load builds
' and loads a fresh CState.
Option Strict Off
Option Explicit On

Imports ElnetoShared.CYSUtil

Public Class frmBackgroundProgress
	
	''' <summary>
	''' Resume and halt run the same code as the Resume and Cancel buttons; a code other than 1 to 4
	''' does nothing.
	''' </summary>
	Public Function Command(ByRef internalCommand As Integer) As Boolean
		If internalCommand = 1 Then
			WriteToLog("OutlookMessage", "Show cmd from Outlook")
			Me.Show()
		ElseIf internalCommand = 2 Then 
			WriteToLog("OutlookMessage", "Suspend cmd from Outlook")
			' Only the saved state changes here: the worker is not asked to stop, and the buttons
			' stay as they are.
			SaveSetting(m_appTitle, "SendIndividually", "SendState", "Suspended")
		ElseIf internalCommand = 3 Then 
			WriteToLog("OutlookMessage", "Resuming cmd from Outlook")
			
			' 7/29/10 - Added reference to name of command object raising event.
			cmdResume_Click(cmdResume, New System.EventArgs())
			Me.Show()
		ElseIf internalCommand = 4 Then 
			WriteToLog("OutlookMessage", "Halt cmd from Outlook")
			
			' 7/29/10 - Added reference to name of command object raising event.
			cmdCancel_Click(cmdCancel, New System.EventArgs())
		End If
	End Function
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		On Error GoTo ErrorHandler
		
		lblProgressValue.Text = "Cancelled"
		
		' CancelAsync serves both pause and cancel, so the saved SendState is what
		' RunWorkerCompleted uses to tell them apart. It is written before the worker, if a send
		' started one, is asked to stop.
		SaveSetting(m_appTitle, "SendIndividually", "SendState", "Cancelled")
		
		SaveSetting(m_appTitle, "SendIndividually", "RecipientIndex", -1)
		
		' CancelAsync only sets CancellationPending, so the worker ends when DoWork returns. With
		' no worker, only the label, the saved state and the buttons change.
		If Not m_backgroundProcess Is Nothing Then m_backgroundProcess.CancelAsync()
		
		cmdPause.Enabled = False
		cmdResume.Enabled = False
		Exit Sub
ErrorHandler: 
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKOnly, "SendIndividually.cmdCancel_Click")
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		On Error GoTo ErrorHandler

        ' errorLine records the step reached, so the error message names step 2, 4 or 6.
        Dim errorLine As Integer = 2

        Dim current_state As String = GetSetting(m_appTitle, "SendIndividually", "SendState", "Idle")
		
		' Only a finished or cancelled send closes the form. Any other state, including the
		' default Idle, just hides it, so a running worker keeps its form and handlers.
		If current_state = "Completed" Or current_state = "Cancelled" Then
			WriteToLog("cmdOK_Click", "SendStateOnExit: " & current_state)
			errorLine = 4
			
			' Close runs FormClosing and FormClosed, which clear m_state and the worker fields.
			Me.Close()
		Else
			errorLine = 6
			Me.Hide()
		End If
		Exit Sub
ErrorHandler: 
		YSUtil_MsgBox("Error occurred at line " & errorLine & ".  Reason: " & Err.Description, MsgBoxStyle.OKOnly, "SendIndividually.cmdOK")
	End Sub
	
	Private Sub cmdPause_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPause.Click
		On Error GoTo ErrorHandler
		
		SaveSetting(m_appTitle, "SendIndividually", "SendState", "Paused")
		
		' The worker stops once DoWork returns, and RunWorkerCompleted then sets the paused labels
		' and buttons.
		m_backgroundProcess.CancelAsync()
		
		lblProgressValue.Text = "Paused"
		
		cmdResume.Enabled = True
		cmdPause.Enabled = False
		Exit Sub
ErrorHandler: 
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKOnly, "SendIndividually.cmdPause_Click")
	End Sub
	
	Private Sub cmdResume_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResume.Click
		On Error GoTo ErrorHandler
		
		SaveSetting(m_appTitle, "SendIndividually", "SendState", "Sending")
		
		lblProgressValue.Text = "Sending"
		
		cmdPause.Enabled = True
		cmdResume.Enabled = False
		WriteToLog("cmdResume_Click", "DoWork being called")
		
		' A worker left over from a pause is reused. Assigning a new one to the WithEvents field
		' hooks the three handlers below to it.
		If m_backgroundProcess Is Nothing Then
			m_backgroundProcess = New ComponentModel.BackgroundWorker()
			m_backgroundProcessCopy = m_backgroundProcess
			m_backgroundProcess.WorkerReportsProgress = True
			m_backgroundProcess.WorkerSupportsCancellation = True
		End If
		
		' RunWorkerAsync raises an error while the worker is still busy, for example when Resume
		' follows Pause before DoWork has returned. The handler then reports it after the state
		' and buttons have already been set to Sending.
		m_backgroundProcess.RunWorkerAsync()
		
		WriteToLog("cmdResume_Click", "DoWork called")
		Exit Sub
ErrorHandler: 
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKOnly, "SendIndividually.cmdResume_Click")
	End Sub
	
	Private Sub frmBackgroundProgress_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		On Error GoTo ErrorHandler
		
		WriteToLog("FormLoad", "Loading BackgroundSend")
		
		' CState is built and loaded once per open form. If Initialize or Load fails, the fields
		' are cleared and the rest of Load is skipped, so the labels and buttons are left
		' untouched.
		If m_state Is Nothing Then
            m_state = New BackgroundSend.CState
			
			If m_state.Initialize() = False Then
				m_state = Nothing
				m_backgroundProcess = Nothing
				m_backgroundProcessCopy = Nothing
				Exit Sub
			End If
			
			If m_state.Load() = False Then
				m_state = Nothing
				m_backgroundProcess = Nothing
				m_backgroundProcessCopy = Nothing
				Exit Sub
			End If
		End If

        Dim strMyState As String = GetSetting(m_appTitle, "SendIndividually", "SendState", "Idle")
		
		Me.Text = "Sending..."
		
		lblCampaignValue.Text = ""
		' The original mail's subject is used before campaignName. With neither, the label stays
		' empty.
		If Not m_state.myOriginalRDOMail Is Nothing Then
			lblCampaignValue.Text = m_state.myOriginalRDOMail.Subject
		ElseIf m_state.campaignName <> "" Then 
			lblCampaignValue.Text = m_state.campaignName
		End If
		
		lblProgressValue.Text = strMyState
		
		lblEmailingValue.Text = ""
		
		' All three buttons start enabled, and each state below disables some of them; a state not
		' listed keeps all three. For example, Paused leaves Cancel and Resume on.
		cmdCancel.Enabled = True
		cmdPause.Enabled = True
		cmdResume.Enabled = True
		
		If strMyState = "Cancelled" Then
			cmdCancel.Enabled = False
			cmdPause.Enabled = False
			cmdResume.Enabled = False
		ElseIf strMyState = "Completed" Then 
			cmdCancel.Enabled = False
			cmdPause.Enabled = False
			cmdResume.Enabled = False
		ElseIf strMyState = "Idle" Then 
			cmdCancel.Enabled = False
			cmdPause.Enabled = False
			cmdResume.Enabled = False
		ElseIf strMyState = "Paused" Then 
			cmdPause.Enabled = False
		ElseIf strMyState = "Sending" Then 
			cmdResume.Enabled = False
		ElseIf strMyState = "Suspended" Then 
			cmdPause.Enabled = False
		End If
		
		WriteToLog("FormLoad", "State: Sending")
		' A saved Sending state means the send continues, so a new worker is made and started
		' here, replacing any earlier one.
		If strMyState = "Sending" Then
			WriteToLog("FormLoad", "DoWork being called")
			m_backgroundProcess = New ComponentModel.BackgroundWorker()
			m_backgroundProcess.WorkerReportsProgress = True
			m_backgroundProcess.WorkerSupportsCancellation = True
			m_backgroundProcessCopy = m_backgroundProcess
			m_backgroundProcess.RunWorkerAsync()
			WriteToLog("FormLoad", "DoWork called")
		End If
		Exit Sub
ErrorHandler: 
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKOnly, My.Application.Info.AssemblyName & ".Form_Load")
	End Sub
	
	Private Sub frmBackgroundProgress_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		Dim Hiding As Boolean = False
		
		' The test uses m_state.SendState, not the saved setting. While that is Sending, the close
		' is turned into a hide, so the worker and its handlers stay alive.
		If Not m_state Is Nothing Then
			If m_state.SendState = "Sending" Then
				' Don't let the form close while we are sending
				Me.Hide()
				eventArgs.Cancel = True
				Hiding = True
			End If
		End If
		
		' Setting the WithEvents field to Nothing also unhooks its handlers from the old worker.
		If Hiding = False Then
            m_state = Nothing
            m_backgroundProcess = Nothing
            m_backgroundProcessCopy = Nothing
		End If
	End Sub
	
	Private Sub frmBackgroundProgress_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        m_state = Nothing
        m_backgroundProcess = Nothing
        m_backgroundProcessCopy = Nothing
	End Sub
	
	''' <summary>
	''' Declared WithEvents, so the Handles clauses follow whatever worker is assigned. Each
	''' assignment in this class also sets m_backgroundProcessCopy to the same value.
	''' </summary>
	Private WithEvents m_backgroundProcess As System.ComponentModel.BackgroundWorker
	
	''' <summary>
	''' Runs on a thread-pool thread. An exception from DoWork is not caught here and reaches
	''' RunWorkerCompleted as e.Error.
	''' </summary>
	Private Sub m_backgroundProcess_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_backgroundProcess.DoWork
		WriteToLog("DoWork", "DoWork being called")
		
		DoWork()
		
		WriteToLog("DoWork", "DoWork called")
	End Sub
	
	''' <summary>
	''' Raised on the UI thread because RunWorkerAsync is called from form events, so the controls
	''' are set directly.
	''' </summary>
	Private Sub m_backgroundProcess_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles m_backgroundProcess.ProgressChanged
		On Error GoTo ErrorHandler
			
		WriteToLog("ProgressChanged", "ProgressChanged event")
		' With Option Strict Off, the cast happens at run time, and a UserState that is not a
		' CUIState goes to the error handler.
		Dim state As CUIState = e.UserState
		
		lblCampaignValue.Text = m_state.campaignName
		lblEmailingValue.Text = state.lblEmailingValue
		lblProgressValue.Text = state.lblProgressValue
		' Maximum and Minimum are set before Value so that a new range is in place first. With an
		' old maximum of 10 and a new state of 0 to 50 at 30, setting Value first would raise an
		' error, while this order accepts it.
		ProgressBar1.Maximum = state.progressBarMax
		ProgressBar1.Minimum = state.progressBarMin
		ProgressBar1.Value = state.progressBarValue
		ProgressBar1.Refresh()
		
		WriteToLog("ProgressChanged", "Emailing: " & lblEmailingValue.Text)
		WriteToLog("ProgressChanged", "Recipient #: " & ProgressBar1.Value & " of " & ProgressBar1.Maximum)
		Exit Sub
ErrorHandler: 
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKOnly, "BackgroundSend.ProgressChanged")
	End Sub
	
	Private Sub m_backgroundProcess_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_backgroundProcess.RunWorkerCompleted
		On Error GoTo ErrorHandler
		
		WriteToLog("RunWorkerCompleted", "RunWorkerCompleted event")
		
		' An error in DoWork is shown with its step and reason, and the send is not counted as
		' finished.
		If Not e.Error Is Nothing Then
			YSUtil_MsgBox(e.Error.Message, MsgBoxStyle.OKOnly, My.Application.Info.AssemblyName & ".DoWork")
			Exit Sub
		End If
		
		' Any state other than Paused or Cancelled, Sending included, is treated as a finished
		' send.
		If m_state.SendState = "Paused" Then
			WriteToLog("RunWorkerCompleted", "Pausing operations...")

            lblCampaignValue.Text = m_state.campaignName
            lblEmailingValue.Text = ""
            lblProgressValue.Text = "Paused..."
            cmdPause.Enabled = False
			cmdResume.Enabled = True
		ElseIf m_state.SendState = "Cancelled" Then 
			lblCampaignValue.Text = m_state.campaignName
			cmdCancel.Enabled = False
			cmdPause.Enabled = False
			cmdResume.Enabled = False
		Else
			lblCampaignValue.Text = m_state.campaignName
			lblEmailingValue.Text = ""
			lblProgressValue.Text = "Finished sending at " & Now
			' Fills the bar whatever value was last reported.
			ProgressBar1.Value = ProgressBar1.Maximum
			cmdCancel.Enabled = False
			cmdPause.Enabled = False
			cmdResume.Enabled = False
			Me.Text = "Complete"
			' Show brings back a form that was hidden by OK or by a close during the send.
			Me.Show()
		End If
		Exit Sub
ErrorHandler: 
		YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OKOnly, "BackgroundSend.RunWorkerCompleted")
	End Sub
End Class
