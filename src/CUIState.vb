''' <summary>
''' Plain storage for what a progress window shows: the label texts, the progress bar bounds and
''' position, whether the Cancel, Pause and Resume buttons are enabled, and a completion percentage.
''' Each property stores and returns its value unchanged, so keeping the values consistent with each
''' other is up to the caller.
''' </summary>
Public Class CUIState

    Private m_lblCampaignValue As String
    Private m_lblProgressValue As String
    Private m_lblEmailingValue As String


    ''' <summary>
    ''' Stored exactly as given; nothing clamps the value between the minimum and maximum or checks
    ''' that the minimum is below the maximum.
    ''' </summary>
    Private m_progressBarMin As Integer
    Private m_progressBarMax As Integer
    Private m_progressBarValue As Integer


    ''' <summary>
    ''' The three button flags are independent; enabling Pause, for instance, does not clear Resume.
    ''' </summary>
    Private m_cmdCancelEnabled As Boolean
    Private m_cmdPauseEnabled As Boolean
    Private m_cmdResumeEnabled As Boolean
    ''' <summary>
    ''' Kept separately from the bar values, not derived from them. With min 0, max 200 and value
    ''' 50, this still holds whatever the caller last set rather than 25.
    ''' </summary>
    Private m_percentComplete As Integer

    Public Property lblCampaignValue() As String
        Get
            lblCampaignValue = m_lblCampaignValue
        End Get
        Set(ByVal Value As String)
            m_lblCampaignValue = Value
        End Set
    End Property

    Public Property lblProgressValue() As String
        Get
            lblProgressValue = m_lblProgressValue
        End Get
        Set(ByVal Value As String)
            m_lblProgressValue = Value
        End Set
    End Property


    Public Property lblEmailingValue() As String
        Get
            lblEmailingValue = m_lblEmailingValue
        End Get
        Set(ByVal Value As String)
            m_lblEmailingValue = Value
        End Set
    End Property


    Public Property progressBarMin() As Integer
        Get
            progressBarMin = m_progressBarMin
        End Get
        Set(ByVal Value As Integer)
            m_progressBarMin = Value
        End Set
    End Property

    Public Property progressBarMax() As Integer
        Get
            progressBarMax = m_progressBarMax
        End Get
        Set(ByVal Value As Integer)
            m_progressBarMax = Value
        End Set
    End Property

    Public Property progressBarValue() As Integer
        Get
            progressBarValue = m_progressBarValue
        End Get
        Set(ByVal Value As Integer)
            m_progressBarValue = Value
        End Set
    End Property


    Public Property cmdCancelEnabled() As Boolean
        Get
            cmdCancelEnabled = m_cmdCancelEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_cmdCancelEnabled = Value
        End Set
    End Property
    Public Property cmdPauseEnabled() As Boolean
        Get
            cmdPauseEnabled = m_cmdPauseEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_cmdPauseEnabled = Value
        End Set
    End Property
    Public Property cmdResumeEnabled() As Boolean
        Get
            cmdResumeEnabled = m_cmdResumeEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_cmdResumeEnabled = Value
        End Set
    End Property
    Public Property percentComplete() As Integer
        Get
            percentComplete = m_percentComplete
        End Get
        Set(ByVal Value As Integer)
            m_percentComplete = Value
        End Set
    End Property


End Class
