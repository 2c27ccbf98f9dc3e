Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Threading
Imports BackgroundSend

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program as its start does, for profile "Test": its store is MAPIStore\Test under local
''' application data.
''' </summary>
Public MustInherit Class ProgramTest
    Implements IDisposable

    Protected Const AppTitle As String = "ElnetoSoftware - Test"
    Protected Shared ReadOnly Sample As String = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Spring.xml"))
    Private Shared ReadOnly LocalData As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
    Protected Shared ReadOnly Store As String = Path.Combine(LocalData, "MAPIStore", "Test")
    Protected ReadOnly MessageBoxes As New List(Of String)
    Friend Start As New TestStart
    Friend Form As frmBackgroundProgress
    Private ReadOnly m_closer As New Windows.Forms.Timer With {.Interval = 200}

    Friend Class TestStart
        Inherits BackgroundSend.My.MyApplication

        Public Function CreateMainForm() As frmBackgroundProgress
            OnCreateMainForm()
            Return CType(MainForm, frmBackgroundProgress)
        End Function

        Public Sub NextInstance(ByVal ParamArray commandLine As String())
            OnStartupNextInstance(New StartupNextInstanceEventArgs(New ReadOnlyCollection(Of String)(commandLine), False))
        End Sub
    End Class

    ''' <summary>
    ''' Writes the campaign beside a copy of the sample template, has the add-in's stand-in write its settings
    ''' (Key=Value overrides), then shows the main form as the start does.
    ''' </summary>
    Protected Sub StartWith(ByVal campaign As String, ByVal ParamArray settings As String())
        Dim dataFile As String = Path.Combine(Path.GetTempPath(), "BackgroundSendTests", "Campaign.xml")
        Directory.CreateDirectory(Path.GetDirectoryName(dataFile))
        File.Copy(Path.Combine(AppContext.BaseDirectory, "Spring.oft"), Path.ChangeExtension(dataFile, ".oft"), True)
        File.WriteAllText(dataFile, campaign)
        If Directory.Exists(Store) Then Directory.Delete(Store, True)
        SendIndividually.Program.Main({dataFile, "Profile=Test"}.Concat(settings).ToArray())

        ' Message boxes are logged by the program, recorded here and closed, as a user would.
        SynchronizationContext.SetSynchronizationContext(New Windows.Forms.WindowsFormsSynchronizationContext())
        AddHandler m_closer.Tick, AddressOf CloseMessageBoxes
        m_closer.Start()
        Form = Start.CreateMainForm()
        Form.Show()
    End Sub

    Private Sub CloseMessageBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each open As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList()
            If open IsNot Form Then
                MessageBoxes.Add(LastLogLine())
                open.Close()
            End If
        Next
    End Sub

    Private Shared Function LastLogLine() As String
        Return File.ReadAllLines(Path.Combine(LocalData, "ElnetoSoftware", "ElnetoSoftware.log")).Last()
    End Function

    ''' <summary>
    ''' Runs the window's messages until the condition holds, for 20 seconds at most.
    ''' </summary>
    Protected Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim giveUp As Date = Now.AddSeconds(20)
        Do Until condition() OrElse Now > giveUp
            Windows.Forms.Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return condition()
    End Function

    ''' <summary>
    ''' Waits for that many messages in the Outbox, and a moment more. Mono's registry can lose a setting that two
    ''' threads write at once, so a test acts while the worker waits between messages, not while it saves.
    ''' </summary>
    Protected Function WaitForSent(ByVal count As Integer) As Boolean
        Dim sent As Boolean = WaitFor(Function() Messages("Outbox").Count = count)
        Thread.Sleep(300)
        Return sent
    End Function

    Protected Function Setting(ByVal key As String) As String
        Return GetSetting(AppTitle, "SendIndividually", key, "")
    End Function

    ''' <summary>
    ''' The messages in a folder of the store, each as its text.
    ''' </summary>
    Protected Function Messages(ByVal folder As String) As List(Of String)
        Dim folderPath As String = Path.Combine(Store, folder)
        If Not Directory.Exists(folderPath) Then Return New List(Of String)
        Return Directory.GetFiles(folderPath, "*.eml").Select(Function(name) File.ReadAllText(name)).ToList()
    End Function

    Protected Function Sending() As Boolean
        Return m_backgroundProcessCopy IsNot Nothing AndAlso m_backgroundProcessCopy.IsBusy
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        WaitFor(Function() Not Sending())
        m_closer.Stop()
        m_state = Nothing
        m_backgroundProcessCopy = Nothing
        Form.Dispose()
    End Sub

End Class
