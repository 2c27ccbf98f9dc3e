Namespace My

    ''' <summary>
    ''' The start: it shows the progress window.
    ''' </summary>
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(AuthenticationMode.Windows)
            EnableVisualStyles = True
            ShutdownStyle = ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            MainForm = Global.BackgroundSend.My.Forms.frmBackgroundProgress
        End Sub

    End Class

End Namespace
