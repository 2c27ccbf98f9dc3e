' Stand-in for the mail client's add-in (SendIndividually), which is not part of this project: it writes the
' settings that the add-in writes before it starts BackgroundSend, and can save a template as the add-in does.
'   SendIndividually.exe CAMPAIGN.xml [Key=Value ...]   Profile=NAME picks the profile (default Outlook); other
'                                                        keys override the section SendIndividually.
'   SendIndividually.exe --template FILE.oft SUBJECT HTMLBODY
Public Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length = 4 AndAlso args(0) = "--template" Then
            Using template As New MsgKit.Email(New MsgKit.Sender("", ""), args(2))
                template.BodyHtml = args(3)
                template.Save(args(1))
            End Using
            Return 0
        End If
        If args.Length = 0 Then
            Console.Error.WriteLine("usage: SendIndividually.exe CAMPAIGN.xml [Key=Value ...] | --template FILE.oft SUBJECT HTMLBODY")
            Return 2
        End If

        Dim settings As New Collections.Generic.Dictionary(Of String, String) From {
            {"Profile", "Outlook"}, {"DataFilePath", Path.GetFullPath(args(0))}, {"SendState", "Sending"},
            {"RecipientIndex", "0"}, {"DisplayFirstMessage", "0"}, {"SendMessageEveryNSeconds", "0"},
            {"PerformSendReceiveWanted", "0"}, {"PerformSendReceive", "0"}, {"EmailWhenFinished", "0"}}
        For Each pair As String In args.Skip(1)
            settings(pair.Split("="c)(0)) = pair.Substring(pair.IndexOf("="c) + 1)
        Next

        Dim appTitle As String = "ElnetoSoftware - " & settings("Profile")
        SaveSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile", appTitle)
        settings.Remove("Profile")
        For Each setting In settings
            SaveSetting(appTitle, "SendIndividually", setting.Key, setting.Value)
        Next
        Console.WriteLine("Settings written for " & appTitle & ": " & String.Join(", ", settings))
        Return 0
    End Function

End Module
