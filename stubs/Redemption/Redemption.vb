' Stand-in for the Redemption MAPI library, not the vendor's code: just the members BackgroundSend calls.
' A profile's store is a folder per mail folder under the user's local application data (MAPIStore\PROFILE\Outbox,
' Drafts, Sent Items); a message there is a plain .eml text file. Templates (.oft, .msg) are read with MsgReader.

Public Enum rdoDefaultFolders
    olFolderOutbox = 4
    olFolderSentMail = 5
    olFolderDrafts = 16
End Enum

<Runtime.InteropServices.ProgId("SSOutlook.SSRDOSession")>
Public Class RDOSession

    ' The session that MAPIUtils works on: the one logged on last in this process.
    Friend Shared s_current As RDOSession

    Private m_profileName As String = ""
    Private ReadOnly m_accounts As New RDOAccounts

    Public ReadOnly Property ProfileName() As String
        Get
            Return m_profileName
        End Get
    End Property

    Public ReadOnly Property Accounts() As RDOAccounts
        Get
            Return m_accounts
        End Get
    End Property

    ''' <summary>
    ''' Without a profile name, the default profile, "Outlook".
    ''' </summary>
    Public Sub Logon(Optional ByVal profileName As String = "")
        m_profileName = If(profileName = "", "Outlook", profileName)
        s_current = Me
    End Sub

    Public Function GetDefaultFolder(ByVal folderType As rdoDefaultFolders) As RDOFolder
        Dim name As String = If(folderType = rdoDefaultFolders.olFolderOutbox, "Outbox", If(folderType = rdoDefaultFolders.olFolderDrafts, "Drafts", "Sent Items"))
        Dim folderPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "MAPIStore", m_profileName, name)
        Directory.CreateDirectory(folderPath)
        Return New RDOFolder(Me, folderPath)
    End Function

    ''' <summary>
    ''' Reads a saved message or template. Its body format is that of Outlook: 1 text, 2 HTML, 3 RTF.
    ''' </summary>
    Public Function GetMessageFromMsgFile(ByVal fileName As String) As RDOMail
        Dim mail As New RDOMail(Me, Nothing)
        Using msg As New MsgReader.Outlook.Storage.Message(fileName, FileAccess.Read)
            mail.MessageClass = CStr(msg.GetMapiProperty("001A"))
            mail.Subject = msg.Subject
            mail.Body = msg.BodyText
            mail.HTMLBody = msg.BodyHtml
            mail.RTFBody = msg.BodyRtf
            mail.BodyFormat = If(Not String.IsNullOrEmpty(mail.HTMLBody), 2, If(Not String.IsNullOrEmpty(mail.RTFBody), 3, 1))
            For Each recipient As MsgReader.Outlook.Storage.Recipient In msg.Recipients
                mail.Recipients.Add(recipient.Email)
            Next
        End Using
        Return mail
    End Function

End Class

Public Class RDOFolder

    Private ReadOnly m_items As RDOItems

    Friend Sub New(ByVal session As RDOSession, ByVal folderPath As String)
        m_items = New RDOItems(session, folderPath)
    End Sub

    Public ReadOnly Property Items() As RDOItems
        Get
            Return m_items
        End Get
    End Property

End Class

Public Class RDOItems

    Private ReadOnly m_session As RDOSession
    Friend ReadOnly FolderPath As String

    Friend Sub New(ByVal session As RDOSession, ByVal folderPath As String)
        m_session = session
        Me.FolderPath = folderPath
    End Sub

    Public Function Add(ByVal messageClass As String) As RDOMail
        Dim mail As New RDOMail(m_session, FolderPath)
        mail.MessageClass = messageClass
        Return mail
    End Function

End Class

Public Class RDOMail

    Private ReadOnly m_session As RDOSession
    Private ReadOnly m_folderPath As String

    Public Property MessageClass As String
    Public Property Subject As String
    Public Property Body As String
    Public Property HTMLBody As String
    Public Property RTFBody As String
    Public Property BodyFormat As Integer
    Public Property InternetCodepage As Integer
    Public Property SenderEntryID As String
    Public Property SenderName As String
    Public Property SenderEmailAddress As String
    Public Property Account As RDOAccount
    Public Property BCC As String
    Public ReadOnly Property Recipients As New RDORecipients

    Friend Sub New(ByVal session As RDOSession, ByVal folderPath As String)
        m_session = session
        m_folderPath = folderPath
    End Sub

    ''' <summary>
    ''' Copies the content (subject and bodies) into another message; its class and addresses stay.
    ''' </summary>
    Public Sub CopyTo(ByVal target As RDOMail)
        target.Subject = Subject
        target.Body = Body
        target.HTMLBody = HTMLBody
        target.RTFBody = RTFBody
        target.BodyFormat = BodyFormat
    End Sub

    ''' <summary>
    ''' Submits the message: it is written into its folder, the Outbox, for DeliverNow.
    ''' </summary>
    Public Sub Send()
        WriteTo(m_folderPath)
    End Sub

    ''' <summary>
    ''' Shows the message to the user: here it is kept among the profile's Drafts.
    ''' </summary>
    Public Sub Display()
        WriteTo(m_session.GetDefaultFolder(rdoDefaultFolders.olFolderDrafts).Items.FolderPath)
    End Sub

    Private Sub WriteTo(ByVal folderPath As String)
        Dim encoding As Encoding = If(InternetCodepage = 0, New UTF8Encoding(False), Encoding.GetEncoding(InternetCodepage))
        Dim html As Boolean = BodyFormat = 2
        Dim text As String = String.Join(vbCrLf, {
            "From: """ & SenderName & """ <" & SenderEmailAddress & ">",
            "X-Sender-Entry-Id: " & SenderEntryID,
            "To: " & String.Join(", ", Recipients.Addresses),
            "Bcc: " & BCC,
            "Subject: " & Subject,
            "X-Message-Class: " & MessageClass,
            "X-Account: " & If(Account Is Nothing, "", Account.Name),
            "Content-Type: " & If(html, "text/html", "text/plain") & "; charset=" & encoding.WebName,
            "",
            If(html, HTMLBody, Body)})
        File.WriteAllBytes(Path.Combine(folderPath, Guid.NewGuid().ToString("N") & ".eml"), encoding.GetBytes(text))
    End Sub

End Class

Public Class RDORecipients

    Friend ReadOnly Addresses As New List(Of String)

    Public ReadOnly Property Count() As Integer
        Get
            Return Addresses.Count
        End Get
    End Property

    Public Sub Add(ByVal address As String)
        Addresses.Add(address)
    End Sub

    ''' <summary>
    ''' Index is 1-based, as in MAPI.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        Addresses.RemoveAt(index - 1)
    End Sub

End Class

Public Class RDOAccounts

    ''' <summary>
    ''' The profile's account of that name.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal name As String) As RDOAccount
        Get
            Return New RDOAccount With {.Name = name}
        End Get
    End Property

End Class

Public Class RDOAccount
    Public Property Name As String
End Class

<Runtime.InteropServices.ProgId("SSOutlook.SSMAPIUtils")>
Public Class MAPIUtils

    ''' <summary>
    ''' Delivers what waits in the logged-on profile's Outbox: each message moves to Sent Items.
    ''' </summary>
    Public Sub DeliverNow()
        Dim outbox As String = RDOSession.s_current.GetDefaultFolder(rdoDefaultFolders.olFolderOutbox).Items.FolderPath
        Dim sentItems As String = RDOSession.s_current.GetDefaultFolder(rdoDefaultFolders.olFolderSentMail).Items.FolderPath
        For Each message As String In Directory.GetFiles(outbox, "*.eml")
            File.Move(message, Path.Combine(sentItems, Path.GetFileName(message)))
        Next
    End Sub

End Class
