''' <summary>
''' The shared helpers of Elneto Software's programs: message boxes that are also logged, COM clean-up,
''' the text log and file names. It is a Module so that its members can be called unqualified.
''' </summary>
Public Module CYSUtil

    Private ReadOnly m_logLock As New Object

    ''' <summary>
    ''' Logs the prompt, then shows it and returns the answer.
    ''' </summary>
    Public Function YSUtil_MsgBox(ByVal prompt As String, ByVal buttons As MsgBoxStyle, ByVal title As String) As MsgBoxResult
        WriteToLog(title, prompt)
        Return MsgBox(prompt, buttons, title)
    End Function

    ''' <summary>
    ''' Releases a COM object at once. Anything else, Nothing included, is left to the garbage collector.
    ''' </summary>
    Public Sub YSUtil_DestroyComObject(ByVal obj As Object)
        If obj IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(obj) Then
            Runtime.InteropServices.Marshal.FinalReleaseComObject(obj)
        End If
    End Sub

    Public Function OutlookTypeName(ByVal obj As Object) As String
        Return TypeName(obj)
    End Function

    ''' <summary>
    ''' The log file: ElnetoSoftware\ElnetoSoftware.log under the user's local application data.
    ''' </summary>
    Private ReadOnly m_logFilePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ElnetoSoftware", "ElnetoSoftware.log")

    ''' <summary>
    ''' Appends one dated line. The worker thread and the window both log, so writes are serialised.
    ''' </summary>
    Public Sub WriteToLog(ByVal where As String, ByVal text As String)
        SyncLock m_logLock
            Directory.CreateDirectory(Path.GetDirectoryName(m_logFilePath))
            File.AppendAllText(m_logFilePath, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & where & ": " & text & Environment.NewLine)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Replaces each character that Windows forbids in a file name with an underscore.
    ''' </summary>
    Public Function MakeValidFileName(ByVal text As String) As String
        Dim result As New Text.StringBuilder(text)
        For index As Integer = 0 To result.Length - 1
            If AscW(result(index)) < 32 OrElse "<>:""/\|?*".IndexOf(result(index)) >= 0 Then
                result(index) = "_"c
            End If
        Next
        Return result.ToString()
    End Function

End Module
