Namespace My

    ''' <summary>
    ''' The start: one running copy shows the progress window. A later start, as the add-in's
    ''' "BackgroundSend.exe CODE", hands its code to that window instead.
    ''' </summary>
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(AuthenticationMode.Windows)
            IsSingleInstance = True
            EnableVisualStyles = True
            ShutdownStyle = ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            MainForm = Global.BackgroundSend.My.Forms.frmBackgroundProgress
        End Sub

        Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            If e.CommandLine.Count > 0 AndAlso IsNumeric(e.CommandLine(0)) Then
                CType(MainForm, frmBackgroundProgress).Command(CInt(e.CommandLine(0)))
            End If
        End Sub

    End Class

End Namespace
