' Holds the state for sending one campaign message to each recipient separately. Initialize opens
' the RDO session once, logging on to the stored profile when one is set. It then sets the shared
' m_appTitle, the registry section that every settings read here uses, and creates the MAPI
' utilities object. Load must follow Initialize: it reads the campaign XML named by the
' DataFilePath setting, opens the matching .oft template through the session, strips the
' template's recipients, derives the report name and body format, and fetches the Outbox. The
' send-progress properties read the registry on every access rather than caching, and both loading
' methods show a message box and return False on any error.
Option Strict Off
Option Explicit On

Imports Redemption
Imports ElnetoShared
Imports System.Xml
Friend Class CState

    ''' <summary>
    ''' Created only when still Nothing, so repeated Initialize calls reuse the same logged-on
    ''' session.
    ''' </summary>
    Private m_myRDOSession As RDOSession
    ''' <summary>
    ''' Declared as Object so that members such as BodyFormat, Subject and Recipients bind late
    ''' under Option Strict Off. IsLoaded reports whether this is set.
    ''' </summary>
    Private m_myOriginalRDOMail As Object
    Private m_myRDOOutboxFolder As RDOFolder

    Private m_itemMessageClass As String
    ''' <summary>
    ''' Load assigns this only when the InternetCodepage attribute is numeric, so a non-numeric
    ''' value leaves the codepage from an earlier load in place.
    ''' </summary>
    Private m_itemInternetCodepage As Long
    Private m_itemSenderEntryId As String

    Private m_itemSenderName As String
    Private m_itemSenderEmailAddress As String
    Private m_itemSendFromAccount As String
    Private m_itemBCCAddress As String

    ''' <summary>
    ''' Holds the child nodes of the third child element of the Campaign node, one node per
    ''' recipient.
    ''' </summary>
    Private m_recipientsList As XmlNodeList

    Private m_emailFormat As String
    Private m_reportName As String

    Private m_utils As MAPIUtils

    ''' <summary>
    ''' Releases the template mail through the CYSUtil helper before dropping the references.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        CYSUtil.YSUtil_DestroyComObject(m_myOriginalRDOMail)

        m_recipientsList = Nothing
        m_myRDOOutboxFolder = Nothing
        m_myOriginalRDOMail = Nothing
        m_myRDOSession = Nothing
        m_utils = Nothing
    End Sub
    Public ReadOnly Property myRDOSession() As RDOSession
        Get
            myRDOSession = m_myRDOSession
        End Get
    End Property

    Public ReadOnly Property myOriginalRDOMail() As Object
        Get
            myOriginalRDOMail = m_myOriginalRDOMail
        End Get
    End Property


    Public ReadOnly Property ItemMessageClass() As String
        Get
            ItemMessageClass = m_itemMessageClass
        End Get
    End Property

    Public ReadOnly Property ItemInternetCodepage() As Long
        Get
            ItemInternetCodepage = m_itemInternetCodepage
        End Get
    End Property

    Public ReadOnly Property ItemSenderEntryId() As String
        Get
            ItemSenderEntryId = m_itemSenderEntryId
        End Get
    End Property

    Public ReadOnly Property ItemSenderName() As String
        Get
            ItemSenderName = m_itemSenderName
        End Get
    End Property

    Public ReadOnly Property ItemSendFromAccount() As String
        Get
            ItemSendFromAccount = m_itemSendFromAccount
        End Get
    End Property

    Public ReadOnly Property ItemBCCAddress() As String
        Get
            ItemBCCAddress = m_itemBCCAddress
        End Get
    End Property
    Public ReadOnly Property ItemSenderEmailAddress() As String
        Get
            ItemSenderEmailAddress = m_itemSenderEmailAddress
        End Get
    End Property


    Public ReadOnly Property myRDOOutboxFolder() As RDOFolder
        Get
            myRDOOutboxFolder = m_myRDOOutboxFolder
        End Get
    End Property

    Public ReadOnly Property recipientsList() As XmlNodeList
        Get
            recipientsList = m_recipientsList
        End Get
    End Property

    Public ReadOnly Property emailFormat() As String
        Get
            emailFormat = m_emailFormat
        End Get
    End Property
    Public ReadOnly Property reportName() As String
        Get
            reportName = m_reportName
        End Get
    End Property
    ''' <summary>
    ''' Returns the same subject-derived file name as reportName.
    ''' </summary>
    Public ReadOnly Property campaignName() As String
        Get
            campaignName = m_reportName
        End Get
    End Property

    ''' <summary>
    ''' Every setting below lives under the SendIndividually key of the m_appTitle section, so the
    ''' values depend on Initialize having set m_appTitle for the current profile. CType raises an
    ''' error if a stored value is not numeric; the last argument is the default used when the
    ''' setting is absent.
    ''' </summary>
    Public ReadOnly Property DisplayFirstMessage() As Integer
        Get
            DisplayFirstMessage = CType(GetSetting(m_appTitle, "SendIndividually", "DisplayFirstMessage", 1), Integer)
        End Get
    End Property

    Public ReadOnly Property SendMessageEveryNSeconds() As Integer
        Get
            SendMessageEveryNSeconds = CType(GetSetting(m_appTitle, "SendIndividually", "SendMessageEveryNSeconds", 0), Integer)
        End Get
    End Property
    Public ReadOnly Property RecipientIndex() As Integer
        Get
            RecipientIndex = CType(GetSetting(m_appTitle, "SendIndividually", "RecipientIndex", 0), Integer)
        End Get
    End Property
    Public ReadOnly Property SendState() As String
        Get
            ' Defaults to "Idle" when no send state has been stored.
            SendState = GetSetting(m_appTitle, "SendIndividually", "SendState", "Idle")
        End Get
    End Property

    Public ReadOnly Property PerformSendReceiveWanted() As Integer
        Get
            PerformSendReceiveWanted = CType(GetSetting(m_appTitle, "SendIndividually", "PerformSendReceiveWanted", 0), Integer)
        End Get
    End Property

    Public ReadOnly Property PerformSendReceiveAt() As Integer
        Get
            ' Reads the key named PerformSendReceive, not PerformSendReceiveAt.
            PerformSendReceiveAt = CType(GetSetting(m_appTitle, "SendIndividually", "PerformSendReceive", 0), Integer)
        End Get
    End Property

    Public ReadOnly Property EmailWhenFinished() As Integer
        Get
            EmailWhenFinished = CType(GetSetting(m_appTitle, "SendIndividually", "EmailWhenFinished", 1), Integer)
        End Get
    End Property

    Public ReadOnly Property Utils() As MAPIUtils
        Get
            Utils = m_utils
        End Get
    End Property
    ''' <summary>
    ''' The stored CurrentProfile value has the title prefix removed before logon; an empty result
    ''' falls back to Logon with no profile name. Returns True only when every step succeeds.
    ''' </summary>
    Public Function Initialize() As Boolean
        On Error GoTo ErrHandler

        Dim errorString As String
        ' errorLine is a progress marker; the handler reports its last value so the message shows
        ' which step failed.
        Dim errorLine As Integer = 6


        If m_myRDOSession Is Nothing Then
            m_myRDOSession = CType(CreateObject("SSOutlook.SSRDOSession"), RDOSession)
            errorLine = 8
            Dim profileName As String = Replace(GetSetting("ElnetoSoftware", "ElnetoSoftware", "CurrentProfile"), "ElnetoSoftware - ", "")
            If "" <> profileName Then
                m_myRDOSession.Logon(profileName)
            Else
                m_myRDOSession.Logon()
            End If
        End If


        errorLine = 10

        ' Reset on every call, even when the session already existed, so settings reads follow the
        ' profile the session is logged on to.
        m_appTitle = "ElnetoSoftware - " & m_myRDOSession.ProfileName

        errorLine = 12

        m_utils = CType(CreateObject("SSOutlook.SSMAPIUtils"), MAPIUtils)

        Initialize = True
        Exit Function

ErrHandler:
        errorString = "Error occurred at line " & errorLine & ".  Reason: " & Err().Description
        CYSUtil.YSUtil_MsgBox(errorString, vbOKOnly, My.Application.Info.AssemblyName & ".CState.Initialize")
        Exit Function

    End Function
    ''' <summary>
    ''' True only after Load has opened the template message.
    ''' </summary>
    Public Function IsLoaded() As Boolean
        IsLoaded = m_myOriginalRDOMail IsNot Nothing
    End Function
    '*
    '* Here we need to load up an email and its recipient list from an xml file
    '*
    Public Function Load() As Boolean
        On Error GoTo ErrHandler

        Dim errorString As String
        Dim doLoad As Boolean
        Dim errorLine As Integer

        Dim dataFilePath As String
        Dim dataFilePathOFT As String

        Dim xmlCustomerList As XmlNodeList
        Dim xmlCustomer As XmlNode


        Dim messageClassAttribute As XmlNode
        Dim internetCodePageAttribute As XmlNode

        Dim senderEntryIdAttribute As XmlNode
        Dim senderNameAttribute As XmlNode
        Dim senderEmailAddressAttribute As XmlNode

        Dim myXMLDoc As XmlDocument

        ' Clears the optional sender fields so that values from an earlier load do not carry over
        ' when the new file lacks those attributes. MessageClass and codepage are not cleared.
        m_itemSenderEntryId = ""
        m_itemSenderEmailAddress = ""
        m_itemSenderName = ""
        m_itemBCCAddress = ""


        errorLine = 8
        dataFilePath = GetSetting(m_appTitle, "SendIndividually", "DataFilePath", "")
        ' Text comparison makes the match case-insensitive; for example, C:\data\Camp.XML becomes
        ' C:\data\Camp.oft. Every occurrence of .xml in the path is replaced.
        dataFilePathOFT = Replace(dataFilePath, ".xml", ".oft", 1, , CompareMethod.Text)
        errorLine = 10

        doLoad = True


        If doLoad Then

            myXMLDoc = New XmlDocument()


            myXMLDoc.Load(dataFilePath)

            Dim campaigns As XmlNodeList
            campaigns = myXMLDoc.GetElementsByTagName("Campaign")


            If (Not campaigns Is Nothing) Then

                If (campaigns.Count <> 0) Then

                    ' Note that we should only have 1 campaign in each xml file...

                    Dim campaign As XmlNode
                    ' Only the first Campaign element is used.
                    campaign = campaigns.Item(0)

                    ' MessageClass and InternetCodepage are read without a Nothing check, so the
                    ' file must carry both; a missing one raises an error that goes to ErrHandler.
                    messageClassAttribute = campaign.Attributes.GetNamedItem("MessageClass")
                    m_itemMessageClass = messageClassAttribute.Value
                    internetCodePageAttribute = campaign.Attributes.GetNamedItem("InternetCodepage")
                    If IsNumeric(internetCodePageAttribute.Value) Then
                        m_itemInternetCodepage = CInt(internetCodePageAttribute.Value)
                    End If
                    senderEntryIdAttribute = campaign.Attributes.GetNamedItem("SenderEntryId")
                    If senderEntryIdAttribute IsNot Nothing Then
                        m_itemSenderEntryId = senderEntryIdAttribute.Value
                    End If
                    senderNameAttribute = campaign.Attributes.GetNamedItem("SenderName")
                    If senderNameAttribute IsNot Nothing Then
                        m_itemSenderName = senderNameAttribute.Value
                    End If
                    senderEmailAddressAttribute = campaign.Attributes.GetNamedItem("SenderEmailAddress")
                    If senderEmailAddressAttribute IsNot Nothing Then
                        m_itemSenderEmailAddress = senderEmailAddressAttribute.Value
                    End If
                    errorLine = 110

                    ' The Campaign node's children are read by position: the first gives the
                    ' send-from account text, the second the BCC text, and the third holds the
                    ' recipients. If there are fewer than three, Item returns Nothing and reading
                    ' its Name fails into the handler.
                    xmlCustomer = campaigns.Item(0)

                    errorLine = 112

                    xmlCustomerList = xmlCustomer.ChildNodes

                    errorLine = 114
                    xmlCustomer = xmlCustomerList.Item(0)
                    WriteToLog("Load", "node.Name: " & xmlCustomer.Name)
                    m_itemSendFromAccount = xmlCustomer.InnerText
                    errorLine = 116
                    xmlCustomer = xmlCustomerList.Item(1)
                    WriteToLog("Load", "node.Name: " & xmlCustomer.Name)
                    errorLine = 118
                    m_itemBCCAddress = xmlCustomer.InnerText

                    xmlCustomer = xmlCustomerList.Item(2)
                    WriteToLog("Load", "node.Name: " & xmlCustomer.Name)
                    m_recipientsList = xmlCustomer.ChildNodes

                    xmlCustomer = Nothing


                End If

            End If
            campaigns = Nothing

        Else
            errorString = "Error occurred.  Failed to load xml file at " & dataFilePath
            CYSUtil.YSUtil_MsgBox(errorString, vbOKOnly, "SendIndividually.CState.Load")
        End If

        myXMLDoc = Nothing

        errorLine = 12
        ' Opens the template whose path was derived from the data file path above; a missing file
        ' ends Load through the handler.
        m_myOriginalRDOMail = m_myRDOSession.GetMessageFromMsgFile(dataFilePathOFT)

        WriteToLog("State.Load", "TypeName(m_myOriginalRDOMail): " & CYSUtil.OutlookTypeName(m_myOriginalRDOMail))
        WriteToLog("State.Load", "m_myOriginalRDOMail.MessageClass: " & m_myOriginalRDOMail.MessageClass)
        WriteToLog("State.Load", "m_myOriginalRDOMail.Subject: " & m_myOriginalRDOMail.Subject)

        errorLine = 14
        ' Turns the template subject into a name usable as a report file name.
        m_reportName = MakeValidFileName(m_myOriginalRDOMail.Subject)

        errorLine = 16
        ' Maps BodyFormat 1, 2 and 3 to TEXT, HTML and RTF. Any other value leaves m_emailFormat
        ' as the previous load set it.
        If m_myOriginalRDOMail.BodyFormat = 1 Then                 ' plain text
            m_emailFormat = "TEXT"
        ElseIf m_myOriginalRDOMail.BodyFormat = 2 Then              ' HTML
            m_emailFormat = "HTML"
        ElseIf m_myOriginalRDOMail.BodyFormat = 3 Then          ' rich text
            m_emailFormat = "RTF"
        End If

        'Just need to delete recipients from m_myOriginalRDOMail.
        errorLine = 18
        Dim index As Integer
        ' Removes from the last index down so that the remaining indices do not shift. Counting
        ' upward would skip every second recipient and run past the end.
        For index = m_myOriginalRDOMail.Recipients.Count To 1 Step -1
            ' A distinct marker, so a failure during a single removal can be told apart from the
            ' others.
            errorLine = 512
            m_myOriginalRDOMail.Recipients.Remove(index)
        Next


        errorLine = 20
        ' Cached here so the sender can reach the Outbox without asking the session again.
        m_myRDOOutboxFolder = m_myRDOSession.GetDefaultFolder(rdoDefaultFolders.olFolderOutbox)


        Load = True
        Exit Function

ErrHandler:
        errorString = "Error occurred at line " & errorLine & ".  Reason: " & Err().Description
        CYSUtil.YSUtil_MsgBox(errorString, vbOKOnly, My.Application.Info.AssemblyName & ".State.Load")
        Exit Function

    End Function
    Public Function Save() As Boolean
        On Error GoTo ErrHandler

        Dim errorString As String
        Dim errorLine As Integer

        Save = True
        Exit Function

ErrHandler:
        errorString = "Error occurred at line " & errorLine & ".  Reason: " & Err().Description
        CYSUtil.YSUtil_MsgBox(errorString, vbOKOnly, My.Application.Info.AssemblyName & ".State.Save")
        Exit Function

    End Function


End Class
