<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBackgroundProgress
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        Try
            If Disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(Disposing)
        End Try
    End Sub
	'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents frameSendIndividuallyProgress As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As C1.Win.C1Input.C1Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblCampaign As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents lblEmailingValue As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents lblProgressValue As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents lblEmailing As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents lblProgress As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents lblCampaignValue As C1.Win.C1SuperTooltip.C1SuperLabel
    Friend WithEvents cmdOK As C1.Win.C1Input.C1Button
    Friend WithEvents cmdResume As C1.Win.C1Input.C1Button
    Friend WithEvents cmdPause As C1.Win.C1Input.C1Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBackgroundProgress))
        Me.frameSendIndividuallyProgress = New System.Windows.Forms.GroupBox()
        Me.cmdOK = New C1.Win.C1Input.C1Button()
        Me.cmdResume = New C1.Win.C1Input.C1Button()
        Me.cmdPause = New C1.Win.C1Input.C1Button()
        Me.lblEmailingValue = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.lblProgressValue = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.lblEmailing = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.lblProgress = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.lblCampaignValue = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.cmdCancel = New C1.Win.C1Input.C1Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblCampaign = New C1.Win.C1SuperTooltip.C1SuperLabel()
        Me.frameSendIndividuallyProgress.SuspendLayout()
        Me.SuspendLayout()
        '
        'frameSendIndividuallyProgress
        '
        Me.frameSendIndividuallyProgress.Controls.Add(Me.cmdOK)
        Me.frameSendIndividuallyProgress.Controls.Add(Me.cmdResume)
        Me.frameSendIndividuallyProgress.Controls.Add(Me.cmdPause)
        Me.frameSendIndividuallyProgress.Controls.Add(Me.lblEmailingValue)
        Me.frameSendIndividuallyProgress.Controls.Add(Me.lblProgressValue)
        Me.frameSendIndividuallyProgress.Controls.Add(Me.lblEmailing)
        Me.frameSendIndividuallyProgress.Controls.Add(Me.lblProgress)
        Me.frameSendIndividuallyProgress.Controls.Add(Me.lblCampaignValue)
        Me.frameSendIndividuallyProgress.Controls.Add(Me.cmdCancel)
        Me.frameSendIndividuallyProgress.Controls.Add(Me.ProgressBar1)
        Me.frameSendIndividuallyProgress.Controls.Add(Me.lblCampaign)
        Me.frameSendIndividuallyProgress.Location = New System.Drawing.Point(12, 10)
        Me.frameSendIndividuallyProgress.Name = "frameSendIndividuallyProgress"
        Me.frameSendIndividuallyProgress.Size = New System.Drawing.Size(738, 212)
        Me.frameSendIndividuallyProgress.TabIndex = 1
        Me.frameSendIndividuallyProgress.TabStop = False
        Me.frameSendIndividuallyProgress.Text = "Send Individually Progress"
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(576, 156)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(130, 22)
        Me.cmdOK.TabIndex = 10
        Me.cmdOK.Text = "&Ok"
        Me.cmdOK.UseVisualStyleBackColor = True
        Me.cmdOK.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdResume
        '
        Me.cmdResume.Location = New System.Drawing.Point(374, 156)
        Me.cmdResume.Name = "cmdResume"
        Me.cmdResume.Size = New System.Drawing.Size(130, 22)
        Me.cmdResume.TabIndex = 9
        Me.cmdResume.Text = "&Resume Sending"
        Me.cmdResume.UseVisualStyleBackColor = True
        Me.cmdResume.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'cmdPause
        '
        Me.cmdPause.Location = New System.Drawing.Point(229, 156)
        Me.cmdPause.Name = "cmdPause"
        Me.cmdPause.Size = New System.Drawing.Size(130, 22)
        Me.cmdPause.TabIndex = 8
        Me.cmdPause.Text = "&Pause Sending"
        Me.cmdPause.UseVisualStyleBackColor = True
        Me.cmdPause.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'lblEmailingValue
        '
        Me.lblEmailingValue.Location = New System.Drawing.Point(101, 72)
        Me.lblEmailingValue.Name = "lblEmailingValue"
        Me.lblEmailingValue.Size = New System.Drawing.Size(622, 20)
        Me.lblEmailingValue.TabIndex = 7
        Me.lblEmailingValue.UseMnemonic = True
        '
        'lblProgressValue
        '
        Me.lblProgressValue.Location = New System.Drawing.Point(101, 50)
        Me.lblProgressValue.Name = "lblProgressValue"
        Me.lblProgressValue.Size = New System.Drawing.Size(622, 20)
        Me.lblProgressValue.TabIndex = 6
        Me.lblProgressValue.UseMnemonic = True
        '
        'lblEmailing
        '
        Me.lblEmailing.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmailing.Location = New System.Drawing.Point(26, 72)
        Me.lblEmailing.Name = "lblEmailing"
        Me.lblEmailing.Size = New System.Drawing.Size(78, 20)
        Me.lblEmailing.TabIndex = 5
        Me.lblEmailing.Text = "Emailing:"
        Me.lblEmailing.UseMnemonic = True
        '
        'lblProgress
        '
        Me.lblProgress.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgress.Location = New System.Drawing.Point(26, 50)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(78, 20)
        Me.lblProgress.TabIndex = 4
        Me.lblProgress.Text = "Progress:"
        Me.lblProgress.UseMnemonic = True
        '
        'lblCampaignValue
        '
        Me.lblCampaignValue.Location = New System.Drawing.Point(101, 28)
        Me.lblCampaignValue.Name = "lblCampaignValue"
        Me.lblCampaignValue.Size = New System.Drawing.Size(622, 20)
        Me.lblCampaignValue.TabIndex = 3
        Me.lblCampaignValue.UseMnemonic = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(84, 156)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(130, 22)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel Sending"
        Me.cmdCancel.UseVisualStyleBackColor = True
        Me.cmdCancel.VisualStyleBaseStyle = C1.Win.C1Input.VisualStyle.Office2007Blue
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(20, 110)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(708, 18)
        Me.ProgressBar1.TabIndex = 1
        '
        'lblCampaign
        '
        Me.lblCampaign.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCampaign.Location = New System.Drawing.Point(26, 28)
        Me.lblCampaign.Name = "lblCampaign"
        Me.lblCampaign.Size = New System.Drawing.Size(78, 20)
        Me.lblCampaign.TabIndex = 0
        Me.lblCampaign.Text = "Campaign:"
        Me.lblCampaign.UseMnemonic = True
        '
        'frmBackgroundProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(762, 237)
        Me.Controls.Add(Me.frameSendIndividuallyProgress)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmBackgroundProgress"
        Me.Text = "Sending..."
        Me.frameSendIndividuallyProgress.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
