' Files Outlook mail items against client actions through one of two back ends, chosen by
' comparing AddinModule.DataProvider.GetProviderName: a direct SQL Server connection with client
' folders on disk, or the cloud data provider. HandleThisEmail is the main path. It finds the
' action token in the item's user properties or body, gathers addresses and dates into the m_
' fields, and calls SaveEmail, which may route, block, file or queue the message. It then stamps
' the returned IDs onto the item, puts the token into the body, and writes the .msg file and
' attachments. When the direct connection is missing, SaveEmail appends a line to Que.csv, and
' ReadEmailFromQue later replays those lines through the same instance, along with any parked .msg
' files and attachments. WriteEmailToTSLastProcessed keeps per-profile files holding the newest
' received and sent dates handled, while PrepOutlookSendingEmail and the SMTPAddress helpers serve
' outgoing mail and address resolution.
Imports System.ComponentModel
Imports AddinExpress.MSO
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.IO.Directory
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop
Imports System.Windows.Forms

''' <summary>
''' Files one Outlook mail item against a client action, either through the "Ixrenia" provider
''' (direct SQL plus client folders) or through the cloud provider. ReadEmailFromQue replays many
''' messages through one instance, so per-message state such as m_EmailAddMessage is reset by hand
''' after each message.
''' </summary>
Public Class EmailHandler
#Region " Public Variables "
    ''' <summary>
    ''' Per-message fields that HandleThisEmail fills and SaveEmail reads. HandleThisEmail clears
    ''' the address, ID, tracker and date fields at its start, but subject, body and entry fields
    ''' are overwritten only when a message actually goes on to be filed.
    ''' </summary>
    Private m_ToAddress As String = ""
    Private m_FromAddress As String = ""
    Private m_SenderName As String = ""
    Private m_CC As String = ""
    Private m_BCC As String = ""
    Private m_Subject As String = ""
    Private m_BodyText As String = ""
    Private m_BodyHTML As String = ""
    Private m_InFolder As String = ""
    Private m_EntryID As String = ""
    Private m_ClientActionID As Long = 0
    ''' <summary>
    ''' Address the database matches a client on: the first recipient for outgoing mail and the
    ''' sender for incoming mail.
    ''' </summary>
    Private m_EmailAddToMatch As String = ""
    ''' <summary>
    ''' Email ID read from the item's own user property before filing. A value above 0 means the
    ''' item was filed before, and after a new save it leads to EmailMoveToNewAction from this ID to
    ''' the new one.
    ''' </summary>
    Private m_EmailID As Long = 0
    Private m_EmpID As Long = 0
    Private m_MailDate As DateTime = Now
    ''' <summary>
    ''' This initial value is the "unset" marker for both dates. SaveEmail sends DBNull in its
    ''' place, and HandleThisEmail puts it back at the start of every message.
    ''' </summary>
    Private m_ReceivedOn As DateTime = New DateTime(1899, 12, 30)
    Private m_SentOn As DateTime = New DateTime(1899, 12, 30)
    Private m_Size As Long = 0
    ''' <summary>
    ''' Holds only the first three characters of the direction argument. Code compares it with "IN",
    ''' and every If/Else treats anything else as outgoing.
    ''' </summary>
    Private m_INorOUT As String = ""
    ''' <summary>
    ''' Compared case-insensitively with "OFF" in PrepOutlookSendingEmail and passed to proc_Email.
    ''' HandleThisEmail checks the shared AddinModule.s_EmailHandling instead of this copy.
    ''' </summary>
    Private m_UsersEmailHandling As String = ""
    ''' <summary>
    ''' An empty value means the direct-SQL back end is offline: SaveEmail queues instead of saving,
    ''' and the helper methods return at once. SaveEmail clears this after a failed open, so the
    ''' rest of this instance's work goes to the queue.
    ''' </summary>
    Private m_ConnectionString As String = ""
    ''' <summary>
    ''' Used with m_EntryID to find the item again during queue replay, and written into the queue
    ''' and TS files.
    ''' </summary>
    Private m_StoreID As String = ""
    Private MyDebug As Debug = AddinModule.MyDebug
    ''' <summary>
    ''' True only while ReadEmailFromQue is replaying, so that SaveEmail does not append a replayed
    ''' message to the queue a second time.
    ''' </summary>
    Private m_ReadingFromQue As Boolean = False
    Private m_ConversationIndex As String = ""
    ''' <summary>
    ''' Starts at -1 for each message and is sent to proc_Email. It is then replaced by the
    ''' PrivateDeleteFromTracker column of the result, where 0 drives the prompt or stop logic in
    ''' HandleThisEmail.
    ''' </summary>
    Private m_PrivateDeleteFromTracker As Integer = -1
    ''' <summary>
    ''' Read and raised by HandleThisEmail only for "BUTTON" calls. Values 0 or 1 become 1 before
    ''' the second SaveEmail, and the caller can set a higher value in advance.
    ''' </summary>
    Public OverRidePromptStatus As Integer = 0
    ''' <summary>
    ''' Result fields for the caller: HandleThisEmail fills ThisActionID, ThisEmailAddress and
    ''' ThisEmailID after a successful save. ThisEmailAddress also carries the routing message or "
    ''' (no match found)".
    ''' </summary>
    Public ThisActionID As String = ""
    Public ThisEmailAddress As String = ""
    Public ThisEmailID As String = ""
    Private m_ClientID As Long = 0
    ''' <summary>
    ''' Client ID given to the constructor. HandleThisEmail copies it back into m_ClientID for each
    ''' message, so a client chosen by routing for one message does not carry over to the next.
    ''' </summary>
    Private m_ClientIDGiven As Long = 0
    ''' <summary>
    ''' Suffix set by routing block rules and appended to ThisEmailAddress. HandleThisEmail empties
    ''' it after each save because one instance handles many messages.
    ''' </summary>
    Private m_EmailAddMessage As String = ""
    ''' <summary>
    ''' When True, IxreniaRouting returns False at once, so no block or route rule is applied.
    ''' </summary>
    Public OverRideRouting As Boolean = False
    ''' <summary>
    ''' Caller tag ("EVENT", "BUTTON" or other) copied just before SaveEmail. Routing and the
    ''' duplicate check apply only when it is "EVENT" and the direction is "IN".
    ''' </summary>
    Private m_FromWho As String = ""
    ''' <summary>
    ''' Message IDs sent to the add-in module through ADXAddinModule.SendMessage.
    ''' HandleSecurityManager sends 14 before and 15 after handling an item, and cloud filing sends
    ''' 25 after writing the .msg file.
    ''' </summary>
    Private Const WM_MYMESSAGES14 As Int32 = &H400 + 1014
    Private Const WM_MYMESSAGES15 As Int32 = &H400 + 1015
    Private Const WM_MYMESSAGES25 As Int32 = &H400 + 1025
#End Region
#Region " New "
    ''' <summary>
    ''' An omitted ClientID becomes 0, which the code treats as "no client given".
    ''' </summary>
    Public Sub New(ByVal StoreID As String, ByVal INorOut As String, ByVal InFolder As String, Optional ByVal ClientID As Long = Nothing)
        MyDebug.HandleLogMsg("Message", "EmailHandler New", "EmailHandler Called By " & InFolder)
        m_ConnectionString = AddinModule.s_ConnectionString
        m_EmpID = AddinModule.s_EmpID
        m_UsersEmailHandling = AddinModule.s_EmailHandling
        ' Left keeps three characters, so "OUTGOING" becomes "OUT"; since only "IN" is tested, any
        ' other value behaves as outgoing.
        m_INorOUT = Left(INorOut, 3)
        m_StoreID = StoreID
        m_InFolder = InFolder
        m_ClientID = ClientID
        m_ClientIDGiven = ClientID
    End Sub
    ''' <summary>
    ''' Leaves folder, direction and store empty, so m_INorOUT of "" takes the outgoing branches.
    ''' ReadEmailFromQue fills these fields from each queue line before handling.
    ''' </summary>
    Public Sub New()
        m_ConnectionString = AddinModule.s_ConnectionString
        m_EmpID = AddinModule.s_EmpID
        m_UsersEmailHandling = AddinModule.s_EmailHandling
    End Sub
#End Region
    ''' <summary>
    ''' Sends message 14 when EnableSecurity is True and message 15 when it is False, but sends
    ''' nothing while a form named frmSendEmail is open. HandleThisEmail calls it in matching pairs
    ''' around one item.
    ''' </summary>
    Private Sub HandleSecurityManager(ByVal EnableSecurity As Boolean)
        Dim SendEmailFormOpen As Boolean = False
        ' Scans every open Windows Forms window of the process by Name; the first match is enough.
        For Each frm As Form In System.Windows.Forms.Application.OpenForms
            If frm.Name = "frmSendEmail" Then
                SendEmailFormOpen = True
                Exit For
            End If
        Next
        If Not SendEmailFormOpen Then
            If EnableSecurity Then
                AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES14, IntPtr.Zero, IntPtr.Zero)
            Else
                AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES15, IntPtr.Zero, IntPtr.Zero)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The file written depends on m_INorOUT from the constructor, and so does the date set.
    ''' </summary>
    Public Sub ManualReadUpdateLastProcessed(ByVal rDateTime As DateTime, ByVal rEntryID As String)
        ' The date goes into the field that WriteEmailToTSLastProcessed reads for this direction,
        ' so the file is updated only when rDateTime is newer than the date already stored there.
        If m_INorOUT = "IN" Then m_ReceivedOn = rDateTime Else m_SentOn = rDateTime
        m_EntryID = rEntryID
        WriteEmailToTSLastProcessed()
    End Sub
    ''' <summary>
    ''' Builds "&lt;s_FolderLastTS&gt;\EmailTempFolder\&lt;EmailID&gt;.msg", creating the folder if
    ''' it is missing and deleting any old file of that name. Any failure yields "", and the return
    ''' type is left untyped (Object).
    ''' </summary>
    Private Function GetTempPath(ByVal EmailID As Integer)
        Dim MyTempPath As String = AddinModule.s_FolderLastTS
        ' Dropping one trailing backslash keeps the joins below single: "C:\TS\" becomes "C:\TS",
        ' and then "C:\TS\EmailTempFolder".
        If MyTempPath.EndsWith("\") Then
            MyTempPath = MyTempPath.Substring(0, MyTempPath.Length - 1)   'Takes The Last \ Off
        End If
        Try
            If My.Computer.FileSystem.DirectoryExists(MyTempPath & "\EmailTempFolder") = False Then
                ' CreateDirectory here takes a relative name, so the process-wide current
                ' directory is set to the root first; the current directory stays changed after
                ' this call.
                My.Computer.FileSystem.CurrentDirectory = MyTempPath
                My.Computer.FileSystem.CreateDirectory("EmailTempFolder")
            End If
            MyTempPath = MyTempPath & "\EmailTempFolder\" & EmailID.ToString & ".msg"
        Catch ex As Exception
            MyTempPath = ""
        End Try

        If MyTempPath <> "" Then
            Try
                ' Deleting the old file means the later SaveAs writes a fresh copy under the same
                ' EmailID name. A delete failure yields "" instead.
                If My.Computer.FileSystem.FileExists(MyTempPath) Then
                    My.Computer.FileSystem.DeleteFile(MyTempPath)
                End If
            Catch ex As Exception
                MyTempPath = ""
            End Try
        End If

        Return MyTempPath
    End Function
    ''' <summary>
    ''' Runs when the user sends mail. It strips any cloud ID marker, asks the database for a token
    ''' when the body has none, adds that token before the closing body tag or at the end of plain
    ''' text, and removes the add-in's user properties. It returns False only when Email_PrepSent
    ''' answers with a DataSet not named "PASS", and every exception is logged with True returned.
    ''' </summary>
    Public Function PrepOutlookSendingEmail(ByVal Item As Microsoft.Office.Interop.Outlook._MailItem) As Boolean
        Dim PrepResult As Boolean = True
        Dim Temp As Outlook.UserProperty = Nothing
        Dim UserProperties As Outlook.UserProperties = Nothing
        Dim ds As New DataSet
        Dim myRecipients As Outlook.Recipients = Nothing
        Try
            ' With handling "OFF" (any case) nothing is changed and True is returned.
            If m_UsersEmailHandling.ToUpper <> "OFF" Then
                Dim ClientActionID As Integer = 0
                Dim CloudEmailID As Integer = 0
                'If we get here then it is an outgoing email and the user has clicked Send, either directly or from the reply, reply all or forward buttons
                ' Is Ixrenia Action Token in the  outlook message
                If Item.HTMLBody IsNot Nothing Then
                    ' The HTML body is searched first. The plain body is tried only when no action
                    ' ID came from it, which also covers a plain-text item whose HTMLBody is
                    ' Nothing.
                    ClientActionID = GetClientActionIDFromBody(Item.HTMLBody)
                    CloudEmailID = GetCloudEmailIDFromBody(Item.HTMLBody)
                End If
                If ClientActionID = Nothing Then
                    ClientActionID = GetClientActionIDFromBody(Item.Body)
                    CloudEmailID = GetCloudEmailIDFromBody(Item.Body)
                End If

                ' The cloud ID marker is removed before sending: for ID 57 the text "{|57|}" is
                ' replaced with "". The HTML body is edited when present, and the plain body
                ' otherwise.
                If CloudEmailID > 0 Then
                    Dim sCloudEmailID As String = "{|" & CloudEmailID.ToString & "|}"
                    If Item.HTMLBody IsNot Nothing Then
                        Item.HTMLBody = Item.HTMLBody.Replace(sCloudEmailID, "")
                    Else
                        Item.Body = Item.Body.Replace(sCloudEmailID, "")
                    End If
                End If

                ' With no token in the body, the database is asked for one by subject, employee
                ' and the first recipient's SMTP address. An item with no recipients makes Item(1)
                ' throw, which is logged, and True is returned.
                If ClientActionID = Nothing Then
                    myRecipients = Item.Recipients
                    m_EmailAddToMatch = SMTPAddress(myRecipients.Item(1).AddressEntry)
                    m_Subject = If(Item.Subject, "")
                    Dim params As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
                    params.AddWithValue("@Subject", m_Subject)
                    params.AddWithValue("@EmpID", m_EmpID)
                    params.AddWithValue("@PrivateEmailToMatch", m_EmailAddToMatch)
                    ds = AddinModule.DataProvider.Email_PrepSent(params)
                    ' "PASS" in DataSetName marks a successful call. Any other name makes the send
                    ' preparation report False to the caller.
                    If ds.DataSetName = "PASS" Then
                        If ds.Tables.Count > 0 Then
                            If ds.Tables(0).Rows.Count > 0 Then
                                ' The first column of the first row is the token ID, and an empty
                                ' result inserts nothing while still returning True.
                                Dim TokenID As Long = ds.Tables(0).Rows(0).Item(0)
                                ' The "xxx" placeholder in the token template receives the ID, so
                                ' ID 42 replaces every "xxx" with "42".
                                Dim TheTokenText = Replace(AddinModule.s_TokenText, "xxx", TokenID.ToString)
                                If Item.HTMLBody IsNot Nothing Then
                                    If Not Item.HTMLBody.Contains(TheTokenText) Then
                                        ' The search runs on an upper-cased copy so "</body>" in
                                        ' any case matches. InStr is 1-based, so subtracting 1
                                        ' gives the 0-based index of "<": in
                                        ' "<html><body>x</body></html>" the tag is found at 14 and
                                        ' the token goes in at index 13, just before the tag. HTML
                                        ' with no closing body tag gets no token here.
                                        If InStr(Item.HTMLBody.ToString.ToUpper, "</BODY>") > 0 Then
                                            Item.HTMLBody = Item.HTMLBody.Insert(InStr(Item.HTMLBody.ToString.ToUpper, "</BODY>") - 1, TheTokenText)
                                        End If
                                    End If
                                Else    'For Plain Text Emails
                                    ' Plain-text mail gets the plain token after a blank line,
                                    ' unless that exact text is already at hand.
                                    Dim TokenPlainText As String = Replace(AddinModule.s_TokenPlainText, "xxx", TokenID.ToString)
                                    TokenPlainText = vbCrLf & vbCrLf & TokenPlainText
                                    If Not Item.Body.Contains(TokenPlainText) Then
                                        Item.Body = Item.Body & TokenPlainText
                                    End If
                                End If
                            End If
                        End If
                    Else
                        PrepResult = False
                    End If
                End If
                ' The global-email, email-ID and token properties are deleted before sending, so
                ' that a later HandleThisEmail on this item reads the token from the body instead
                ' of from stale properties.
                UserProperties = Item.UserProperties
                If UserProperties.Item("GlobalEmail") IsNot Nothing Then
                    Temp = UserProperties.Item("GlobalEmail")
                    Temp.Delete()
                End If
                If UserProperties.Item(AddinModule.s_JXEmailIDName) IsNot Nothing Then
                    Temp = UserProperties.Item(AddinModule.s_JXEmailIDName)
                    Temp.Delete()
                End If
                If UserProperties.Item(AddinModule.s_TokenName) IsNot Nothing Then
                    Temp = UserProperties.Item(AddinModule.s_TokenName)
                    Temp.Delete()
                End If
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "PrepOutlookSendingEmail", ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' Releases the COM wrappers obtained above. Temp holds only the last property fetched.
            ds.Dispose()
            If Temp IsNot Nothing Then
                Marshal.ReleaseComObject(Temp)
            End If
            If UserProperties IsNot Nothing Then
                Marshal.ReleaseComObject(UserProperties)
            End If
            If myRecipients IsNot Nothing Then
                Marshal.ReleaseComObject(myRecipients)
            End If
        End Try
        Return PrepResult
    End Function
    ''' <summary>
    ''' Returns the number between the token marker s_TokenLookFor and the next "])", or 0 when the
    ''' marker or the end is missing or the text is not all digits. Example: with a 3-character
    ''' marker found at 1-based position 5 and "])" at 1-based 11, the start is 5+3-1 = 7 (0-based,
    ''' just past the marker) and the length 11-7-1 = 3, so 0-based characters 7 to 9 are taken.
    ''' </summary>
    Public Function GetClientActionIDFromBody(ByVal TheBody As String) As Long
        Dim LookFor As Integer = 0
        Dim Ecount As Integer = 0
        Dim TargetText As String = AddinModule.s_TokenLookFor
        Dim S_ClientActionID As Long = Nothing
        Dim ClientActionID As String = ""
        Try
            LookFor = InStr(TheBody, TargetText)
            If LookFor > 0 Then
                ' The search for "])" starts at the marker, so an earlier "])" elsewhere in the
                ' body is ignored.
                Ecount = InStr(LookFor, TheBody, "])")
                If LookFor > 0 And Ecount > 0 Then
                    LookFor = LookFor + TargetText.Length - 1
                    Ecount = Ecount - LookFor - 1
                    ClientActionID = TheBody.Substring(LookFor, Ecount)
                    Dim Myregex As New Regex("^\d+$")
                    ' Only a run of digits is accepted; spaces, signs or markup between the marker
                    ' and "])" give 0. A digit run too long for Long throws, is logged, and also
                    ' gives 0.
                    If Myregex.IsMatch(ClientActionID) Then
                        S_ClientActionID = ClientActionID
                    End If
                End If
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "GetClientActionIDFromBody", ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Return S_ClientActionID
    End Function
    ''' <summary>
    ''' Always 0 for the "Ixrenia" provider. Otherwise returns the number in the first "{|...|}"
    ''' after the token marker, e.g. "...{|57|}" gives 57. If the first "|}" comes before the first
    ''' "{|", the negative length throws, which is logged and gives 0.
    ''' </summary>
    Public Function GetCloudEmailIDFromBody(ByVal TheBody As String) As Long
        Dim CloudEmailID As Long = Nothing
        If AddinModule.DataProvider.GetProviderName <> "Ixrenia" Then
            Dim LookFor As Integer = 0
            Dim TargetText As String = AddinModule.s_TokenLookFor
            Dim sCloudEmailID As String = ""
            Try
                LookFor = InStr(TheBody, TargetText)
                If LookFor > 0 Then
                    ' Find the Email ID
                    Dim EmailText As String = TheBody.Substring(LookFor)

                    If EmailText.Contains("{|") AndAlso EmailText.Contains("|}") Then
                        ' Start and length come from the first "{|" and the first "|}": with "{|"
                        ' at index 10 and "|}" at 14, the start is 12 and the length 14-10-2 = 2.
                        sCloudEmailID = EmailText.Substring(EmailText.IndexOf("{|") + 2, EmailText.IndexOf("|}") - EmailText.IndexOf("{|") - 2)
                        Dim Myregex As New Regex("^\d+$")
                        If Myregex.IsMatch(sCloudEmailID) Then
                            CloudEmailID = sCloudEmailID
                        End If
                    End If
                End If
            Catch ex As Exception
                MyDebug.HandleLogMsg("ERROR", "GetCloudEmailIDFromBody", ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End If
        Return CloudEmailID
    End Function
#Region "Routing"
    ''' <summary>
    ''' Returns True when the first recipient of a reply to this item has one fixed address, which
    ''' tells the caller to skip the item. Any error is swallowed and gives False.
    ''' </summary>
    Public Function DoNotHandle(ByVal Item As Microsoft.Office.Interop.Outlook._MailItem) As Boolean
        Dim myRecipients As Outlook.Recipients = Nothing
        Dim StillProcessing As Boolean = False
        Try
            myRecipients = Item.Reply.Recipients
            If Not myRecipients Is Nothing Then

                If myRecipients.Count > 0 Then

                    ' An exact, case-sensitive comparison on the address as Outlook reports it,
                    ' with no SMTP resolution.
                    If myRecipients.Item(1).AddressEntry.Address = "HomeOfficeCommunications@brokerage.example" Then
                        StillProcessing = True
                        ' On a match this releases the caller's Item wrapper, so the caller must
                        ' not use Item after a True result.
                        If Item IsNot Nothing Then Marshal.ReleaseComObject(Item)
                        Exit Try
                    End If
                End If
            End If
        Catch ex As Exception
        Finally
            If myRecipients IsNot Nothing Then Marshal.ReleaseComObject(myRecipients)
        End Try
        Return StillProcessing
    End Function
    Public Function IxreniaRouting() As Boolean
        Dim StillProcessing As Boolean = False
        If OverRideRouting Then Return False
        Dim ds As New DataSet
        Dim ds2 As New DataSet
        Try
            Dim params As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
            params.AddWithValue("EmpID", AddinModule.s_EmpID)
            ' The address list holds the full sender and its domain part: "user@domain" becomes
            ' "user@domain;@domain".
            params.AddWithValue("EmailAddress", m_FromAddress + ";" & m_FromAddress.Substring(m_FromAddress.IndexOf("@")))
            params.AddWithValue("CC", m_CC)
            ds = AddinModule.DataProvider.Email_RoutingingRules(params)
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    ' Only the first row's RouteType picks the case, and only RouteBySubject looks
                    ' at the later rows.
                    Dim RouteType As String = ds.Tables(0).Rows(0)("RouteType")

                    Select Case RouteType
                        ' Each block case records a suffix for ThisEmailAddress and returns True.
                        Case "BlockDomain"
                            MyDebug.HandleLogMsg("Routing", "BlockDomain", m_FromAddress)
                            m_EmailAddMessage = " (Domain Blocked)"
                            StillProcessing = True
                        Case "BlockAddress"
                            MyDebug.HandleLogMsg("Routing", "BlockAddress", m_FromAddress)
                            m_EmailAddMessage = " (Address Blocked)"
                            StillProcessing = True
                        Case "BlockCC"
                            ' A CC block applies only when the message actually has CC addresses;
                            ' with none, the message is not blocked.
                            If Not String.IsNullOrEmpty(m_CC) Then
                                MyDebug.HandleLogMsg("Routing", "BlockCC", m_CC)
                                m_EmailAddMessage = " (CC Address Blocked)"
                                StillProcessing = True
                            End If
                        Case "RouteByAddress"
                            ' The client chosen here overrides the constructor's client for this
                            ' message only, because HandleThisEmail restores m_ClientIDGiven next
                            ' time.
                            m_ClientID = ds.Tables(0).Rows(0)("RouteToClientID")
                            MyDebug.HandleLogMsg("Routing", "RouteByAddress", m_FromAddress & " to UIRecordID: " & m_ClientID.ToString)
                        Case "RouteByDomain"
                            m_ClientID = ds.Tables(0).Rows(0)("RouteToClientID")
                            MyDebug.HandleLogMsg("Routing", "RouteByDomain", m_FromAddress & " to UIRecordID: " & m_ClientID.ToString)
                        Case "RouteBySubject"
                            Dim RouteFound As Boolean = False
                            ' Rows are tried in order, and the first row with a matching word
                            ' wins. Matching is a case-insensitive substring test on the subject.
                            For Each row As DataRow In ds.Tables(0).Rows
                                Dim SearchWords As String = row("SearchWords")
                                ' A row without ";" is one phrase. With ";" it is split into
                                ' words, any of which matches: "invoice;bill" matches the subject
                                ' "Your Bill".
                                If Not SearchWords.Contains(";") Then
                                    If m_Subject.ToLower.Contains(SearchWords.ToLower) Then
                                        m_ClientID = row("RouteToClientID")
                                        MyDebug.HandleLogMsg("Routing", "RouteBySubject", "Subject:" & m_Subject & " | Search String: " & SearchWords & " to UIRecordID: " & m_ClientID.ToString)
                                        Exit For
                                    End If
                                Else
                                    ' An empty piece, as from a trailing ";", is contained in
                                    ' every subject, so it matches any message.
                                    Dim words As String() = SearchWords.Split(";"c)
                                    For Each sKeyWord As String In words
                                        If m_Subject.ToLower.Contains(sKeyWord.ToLower) Then
                                            m_ClientID = row("RouteToClientID")
                                            MyDebug.HandleLogMsg("Routing", "RouteBySubject", "Subject:" & m_Subject & " | Search String: " & SearchWords & " to UIRecordID: " & m_ClientID.ToString)
                                            RouteFound = True
                                            Exit For
                                        End If
                                    Next
                                    If RouteFound Then Exit For
                                End If
                            Next
                        Case "RoutePhone"
                            ' Only the first row is used. Digits after the first occurrence of
                            ' LastWordBeforePhone are collected, and the first 10 are kept.
                            Dim LastWordBeforePhone As String = ds.Tables(0).Rows(0)("LastWordBeforePhone")
                            If m_Subject.Contains(LastWordBeforePhone) Then
                                Dim phone As String = ""
                                Dim FromLastWord As String = m_Subject.Substring(m_Subject.IndexOf(LastWordBeforePhone) + LastWordBeforePhone.Length)

                                ' Example: the word "from" and the subject "Call from 555-123-4567
                                ' now" give the text " 555-123-4567 now". The digits 5551234567
                                ' are collected, and the loop stops at the tenth digit.
                                For i As Integer = 0 To FromLastWord.Length - 1
                                    If IsNumeric(FromLastWord.Substring(i, 1)) Then
                                        phone &= FromLastWord.Substring(i, 1)
                                        If phone.Length = 10 Then Exit For
                                    End If
                                Next
                                If phone <> "" Then
                                    ' The phone is added to the same parameter collection, so the
                                    ' lookup also receives EmpID, EmailAddress and CC. When its
                                    ' first table has a row, that row's ClientID becomes the
                                    ' client.
                                    params.AddWithValue("Phone", phone)
                                    ds2 = AddinModule.DataProvider.Email_RoutingRulesLookPhone(params)
                                    If ds2.Tables(0).Rows.Count > 0 Then
                                        MyDebug.HandleLogMsg("Routing", "RoutePhone", m_FromAddress)
                                        m_ClientID = ds2.Tables(0).Rows(0)("ClientID")
                                    End If
                                End If
                            End If
                    End Select
                End If
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "IxreniaRouting", ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Return StillProcessing
    End Function
#End Region
    ''' <summary>
    ''' Files one item in two stages. The first stage sets m_ClientActionID and decides whether the
    ''' item counts as already filed: a token property on an incoming event item, a token plus email
    ''' ID on other calls except BUTTON, cloud handling of a sent item, or handling OFF for a
    ''' tokenless sent item. Items already filed only move the TS file forward. For the rest, the
    ''' second stage gathers fields, calls SaveEmail, and from its first row stamps IDs on the item,
    ''' adds the token to the body, writes the .msg and attachments, and saves the item. Item is
    ''' released in Finally, so the caller must not use it afterwards.
    ''' </summary>
    Public Sub HandleThisEmail(ByVal Item As Microsoft.Office.Interop.Outlook.MailItem, ByVal FromWho As String, Optional SkipSecurity As Boolean = False)

        Dim ds As New DataSet
        Dim Ecount As Integer = 0
        Dim counter As Integer = 0
        Dim EmailAlreadySaved As Boolean = False
        ' The security message pair brackets the whole method: 14 is sent here and 15 in Finally,
        ' each under the same SkipSecurity value.
        If Not SkipSecurity Then HandleSecurityManager(True)
        Dim ConversationIndex As String = ""
        Dim ClientActionID As Long = 0
        Dim TargetText As String = AddinModule.s_TokenLookFor
        Dim EmailUnRead As Boolean = False
        Dim ReadReceiptRequested As Boolean = False
        Dim EmailNeedsSaving As Boolean = False
        Dim sw As New Stopwatch
        sw.Start()
        Dim adrEntry As Outlook.AddressEntry = Nothing
        Dim Temp As Outlook.UserProperty = Nothing
        Dim UserProperties As Outlook.UserProperties = Nothing
        Dim myRecipients As Outlook.Recipients = Nothing
        Dim myRecipients2 As Outlook.Recipients = Nothing
        Dim Body As String = ""
        ' One instance may file many messages (queue replay, scans), so what the last message set
        ' is cleared first.
        m_ToAddress = "" : m_FromAddress = "" : m_CC = "" : m_BCC = "" : m_EmailID = 0 : m_PrivateDeleteFromTracker = -1
        ' Dates return to the unset marker and the client to the constructor's value, so nothing
        ' from the previous message leaks into this one.
        m_SentOn = New DateTime(1899, 12, 30) : m_ReceivedOn = New DateTime(1899, 12, 30) : m_ClientID = m_ClientIDGiven

        Try
            'Get the body taking plain text into account 
            If Item.HTMLBody IsNot Nothing Then
                Body = Item.HTMLBody 'one of these is Nothing
            ElseIf Item.Body IsNot Nothing Then
                Body = Item.Body
            End If
            UserProperties = Item.UserProperties
            ' A stored email ID shows that this item was filed before. It is also used in the
            ' already-filed test and in the move to a new action.
            If UserProperties.Item(AddinModule.s_JXEmailIDName) IsNot Nothing Then
                Temp = UserProperties.Item(AddinModule.s_JXEmailIDName)
                m_EmailID = Temp.Value
            End If
            If UserProperties.Item(AddinModule.s_TokenName) IsNot Nothing Then
                ' For incoming event items, a stored token of 0 is deleted, and the body is then
                ' searched at the m_ClientActionID = 0 check below. Any other stored value marks
                ' the item as filed.
                If FromWho = "EVENT" And m_INorOUT = "IN" Then
                    ' For Incoming emails we dont use the ClientActionID from the user properties.
                    Temp = UserProperties.Item(AddinModule.s_TokenName)
                    m_ClientActionID = Temp.Value
                    If m_ClientActionID = 0 Then
                        EmailAlreadySaved = False
                        Temp.Delete()
                    Else
                        EmailAlreadySaved = True
                    End If
                Else
                    'For Outbound Emails We Use the ClientActionID from the user properties as it is useful for clients with IxreniaSql that can have more than one open action.  Do Not Use This For Incoming Emails
                    Temp = UserProperties.Item(AddinModule.s_TokenName)
                    m_ClientActionID = Temp.Value
                    ' On other calls the stored token is taken, and the item counts as filed only
                    ' when both IDs are above 0. A "BUTTON" call always files again, so the user
                    ' can refile an item deliberately.
                    If m_ClientActionID > 0 AndAlso m_EmailID > 0 AndAlso FromWho <> "BUTTON" Then
                        EmailAlreadySaved = True
                    End If

                End If
            Else
                m_ClientActionID = GetClientActionIDFromBody(Body)
            End If
            ' The global-email property is dropped on every pass.
            If UserProperties.Item("GlobalEmail") IsNot Nothing Then
                Temp = UserProperties.Item("GlobalEmail")
                Temp.Delete()
            End If
            ' Fallbacks when no token was found: the preferred body first, then Item.Body in case
            ' the token exists only in the plain text.
            If m_ClientActionID = 0 Then
                m_ClientActionID = GetClientActionIDFromBody(Body)
            End If
            If m_ClientActionID = 0 And Item.Body IsNot Nothing Then
                m_ClientActionID = GetClientActionIDFromBody(Item.Body)
            End If

            ' Cloud back end, Sent Items and a token: when the plain body also has a cloud ID
            ' marker and Email_HandeledInCloud accepts it, the item is stamped with both IDs,
            ' saved, and counted as filed, so it is not sent through SaveEmail again.
            If m_ClientActionID > 0 AndAlso m_InFolder = "SentItems" AndAlso AddinModule.DataProvider.GetProviderName <> "Ixrenia" Then
                Dim CloudEmailID = GetCloudEmailIDFromBody(Item.Body)
                If CloudEmailID > 0 Then
                    ' HANDLED IN CLOUD
                    ' Mark Email As Handled With Tokens If Not Exists Add Else Update
                    If AddinModule.DataProvider.Email_HandeledInCloud(m_ClientActionID, CloudEmailID) Then
                        UserProperties = Item.UserProperties

                        If UserProperties.Item(AddinModule.s_TokenName) Is Nothing Then
                            UserProperties.Add(AddinModule.s_TokenName, Outlook.OlUserPropertyType.olNumber, True)
                        End If

                        Temp = UserProperties.Item(AddinModule.s_TokenName)
                        Temp.Value = m_ClientActionID

                        If UserProperties.Item(AddinModule.s_JXEmailIDName) Is Nothing Then
                            UserProperties.Add(AddinModule.s_JXEmailIDName, Outlook.OlUserPropertyType.olNumber, True)
                        End If
                        Temp = UserProperties.Item(AddinModule.s_JXEmailIDName)
                        Temp.Value = CloudEmailID

                        Trace.WriteLine("        HandleThisEmailTime CW preSave: " & sw.ElapsedMilliseconds)
                        Item.Save()
                        EmailAlreadySaved = True
                        m_SentOn = Item.SentOn
                        Trace.WriteLine("        HandleThisEmailTime CW Handled in: " & sw.ElapsedMilliseconds)
                    End If
                End If
            End If

            ' With the shared handling set to OFF, a tokenless sent item raised by the event is
            ' skipped by marking it as filed, which still moves the TS file forward below.
            If AddinModule.s_EmailHandling = "OFF" AndAlso (m_ClientActionID = Nothing And FromWho = "EVENT" And m_InFolder = "SentItems") Then
                EmailAlreadySaved = True
                MyDebug.HandleLogMsg("SKIP", "HandleThisEmail", "Skipping SentItems email")
            End If

            ' A filed item only records its date, received for IN and sent otherwise, so the TS
            ' file moves past it.
            If EmailAlreadySaved Then ' When the user tockes deliberately for an incoming email, then is gets saved even though it has already been handled.
                If m_INorOUT = "IN" Then
                    m_ReceivedOn = Item.ReceivedTime
                Else
                    m_SentOn = Item.SentOn
                End If
                WriteEmailToTSLastProcessed()
            End If

        Catch ex As Exception
            ' A failure here is logged, and EmailAlreadySaved keeps whatever value it had reached,
            ' so the second stage still runs on that basis.
            MyDebug.HandleLogMsg("Message", "HandleThisEmail", "First Try Catch " & ex.Message)
        End Try


        Try
            Trace.WriteLine("   HandleThisEmailTime 1: " & sw.ElapsedMilliseconds)
            ' The unread flag is captured before anything touches the item and written back at the
            ' end, so the item keeps its unread state.
            EmailUnRead = Item.UnRead
            If Not EmailAlreadySaved Then
                ' The read-receipt request is switched off during processing and switched back on
                ' near the end. On 32-bit Outlook, clsMAPI.HandleEmail_ReadReceipt is called with
                ' False, and a True result also counts as a request to restore.
                ReadReceiptRequested = Item.ReadReceiptRequested
                If ReadReceiptRequested Then Item.ReadReceiptRequested = False
                If Not AddinModule.Is64BitOutlook Then
                    Dim mapiAdd As New clsMAPI
                    If mapiAdd.HandleEmail_ReadReceipt(Item, False) Then ReadReceiptRequested = True
                End If

                myRecipients = Item.Recipients
                ' Unless the sender property is configured, or Outlook reports year "2007", the
                ' sender address is taken from the first recipient of a reply to this item. If
                ' Reply fails, myRecipients2 stays Nothing and the From logic below falls back.
                If Not AddinModule.s_UseSenderEmailAddress AndAlso AddinModule.s_OutlookVersionYear <> "2007" Then
                    Try
                        myRecipients2 = Item.Reply.Recipients
                    Catch ex As Exception

                    End Try

                End If
                m_SenderName = If(Item.SenderName, "")

                ' CC and BCC recipients are resolved to SMTP addresses and joined with ";", so two
                ' CCs give "a@x;b@y".
                For counter = 1 To myRecipients.Count()
                    ' Addresses are joined with ";".
                    If myRecipients.Item(counter).Type = Outlook.OlMailRecipientType.olCC Then
                        If m_CC = "" Then
                            m_CC = SMTPAddress(myRecipients.Item(counter).AddressEntry)
                        Else
                            m_CC += ";" & SMTPAddress(myRecipients.Item(counter).AddressEntry)
                        End If
                    ElseIf myRecipients.Item(counter).Type = Outlook.OlMailRecipientType.olBCC Then
                        If m_BCC = "" Then
                            m_BCC = SMTPAddress(myRecipients.Item(counter).AddressEntry)
                        Else
                            m_BCC += ";" & SMTPAddress(myRecipients.Item(counter).AddressEntry)
                        End If
                    End If
                Next
                m_Subject = If(Item.Subject, "")
                m_BodyText = If(Item.Body, "")
                m_BodyHTML = If(Item.HTMLBody, "")
                m_EntryID = Item.EntryID

                m_ConversationIndex = If(ConversationIndex, "")
                m_Size = Item.Size
                ' Outgoing path: the To list, the sent date, the match address (first recipient)
                ' and the From address are set, with the current user as the final From fallback.
                If m_INorOUT = "OUT" Then    'This is an outbound(Sent Items) email   "OUT"
                    ' A shared flag is set that other add-in code can read to know a sent-item
                    ' event was handled.
                    AddinModule.s_SentItemsEventHanled = True
                    For counter = 1 To myRecipients.Count()
                        If Not myRecipients.Item(counter) Is Nothing Then
                            If myRecipients.Item(counter).Type = Outlook.OlMailRecipientType.olTo Then
                                If m_ToAddress = "" Then
                                    m_ToAddress = SMTPAddress(myRecipients.Item(counter).AddressEntry)
                                Else
                                    m_ToAddress += ";" & SMTPAddress(myRecipients.Item(counter).AddressEntry)
                                End If
                            End If
                        End If
                    Next
                    m_MailDate = Item.SentOn
                    ' An unset date reads as Date.MinValue.
                    ' This is not the 1899 marker used for m_SentOn and m_ReceivedOn.
                    If m_MailDate = Date.MinValue Then  'If its Nothing
                        m_MailDate = Now    'Use Outlook's System server time and if that fails
                    End If                  ' use this computer
                    m_SentOn = m_MailDate
                    ' The first recipient of any type is used for matching. An item with no
                    ' recipients makes Item(1) throw, the outer catch logs it, and nothing is
                    ' filed.
                    m_EmailAddToMatch = SMTPAddress(myRecipients.Item(1).AddressEntry)
                    If Not AddinModule.s_UseSenderEmailAddress Then

                        ' The reply-based sender applies only when Reply succeeded. A reply with
                        ' no recipients leaves m_FromAddress as cleared, and the fallback below
                        ' then supplies the current user.
                        If Not myRecipients2 Is Nothing Then
                            If myRecipients2.Count > 0 Then
                                m_FromAddress = SMTPAddress(myRecipients2.Item(1).AddressEntry)
                            End If
                        Else
                            m_FromAddress = ""
                        End If
                    Else
                        If AddinModule.s_OutlookVersionYear = "2007" Then
                            ' For Outlook reporting "2007", the raw sender string goes through
                            ' SMTPAddressOld. Later versions resolve the Sender AddressEntry
                            ' through SMTPAddress.
                            m_FromAddress = If(SMTPAddressOld(CObj(Item).SenderEmailAddress), "")
                        Else
                            m_FromAddress = If(SMTPAddress(CObj(Item).Sender), "")
                        End If
                    End If
                    If m_FromAddress = "" Then
                        m_FromAddress = AddinModule.s_CurrentUserAddress
                    End If
                Else    'this is an Inbound(Inbox) email   "IN"
                    ' Incoming path: the sender becomes the match address. There is no
                    ' current-user fallback, so an unresolved sender stays "" or "jxnull".
                    If Not AddinModule.s_UseSenderEmailAddress Then
                        If Not myRecipients2 Is Nothing Then
                            If myRecipients2.Count > 0 Then
                                m_FromAddress = SMTPAddress(myRecipients2.Item(1).AddressEntry)
                            End If
                        End If
                    Else
                        If AddinModule.s_OutlookVersionYear = "2007" Then
                            m_FromAddress = If(SMTPAddressOld(CObj(Item).SenderEmailAddress), "")
                        Else
                            ' A missing Sender only beeps. SMTPAddress(Nothing) returns "jxnull",
                            ' which then becomes the From and match address.
                            If CObj(Item).Sender Is Nothing Then
                                Beep()
                            End If
                            m_FromAddress = If(SMTPAddress(CObj(Item).Sender), "")
                        End If
                    End If

                    ' For incoming mail only the first recipient is kept as To, not the full list.
                    If myRecipients.Count > 0 Then
                        m_ToAddress = SMTPAddress(myRecipients.Item(1).AddressEntry)
                    Else
                        m_ToAddress = ""
                    End If
                    m_MailDate = Item.ReceivedTime
                    ' As for sent mail, a missing received time falls back to the local clock.
                    If m_MailDate = Date.MinValue Then  'If its Nothing
                        m_MailDate = Now    'Use Outlook's System server time and if that fails
                    End If                  ' use this computer
                    m_ReceivedOn = m_MailDate
                    m_EmailAddToMatch = m_FromAddress
                End If
                m_FromWho = FromWho
                Trace.WriteLine("   HandleThisEmailTime PreWCF: " & sw.ElapsedMilliseconds)
                ' SaveEmail may route, block, queue or file the message. An empty DataSet
                ' (blocked, queued, no "@" in From, or an error) skips the rest of the block
                ' below.
                ds = SaveEmail()
                Trace.WriteLine("   HandleThisEmailTime PostWCF: " & sw.ElapsedMilliseconds)
                ' "BUTTON" calls do not move the TS file, which tracks automatic processing.
                If FromWho <> "BUTTON" Then WriteEmailToTSLastProcessed()
                ' ThisEmailAddress reports the match address plus the routing suffix, or " (no
                ' match found)" when routing set none, and the suffix is then cleared for the next
                ' message.
                If m_EmailAddMessage = "" Then m_EmailAddMessage = " (no match found)"
                ThisEmailAddress = m_EmailAddToMatch & m_EmailAddMessage
                m_EmailAddMessage = "" 'Reset The Message For The Next Run
                If ds.Tables.Count > 0 Then
                    If ds.Tables(0).Rows.Count > 0 Then
                        ' PrivateDeleteFromTracker 0 means the database asked for confirmation. A
                        ' "BUTTON" call saves again, first raising OverRidePromptStatus to 1 when
                        ' it is 0 or 1. On the second call the direct back end sends
                        ' @PrivateDeleteFromTracker as 0 instead of -1.
                        m_PrivateDeleteFromTracker = ds.Tables(0).Rows(0)("PrivateDeleteFromTracker")
                        If m_PrivateDeleteFromTracker = 0 Then
                            If FromWho = "BUTTON" Then
                                If OverRidePromptStatus <= 1 Then 'If We Have Not Prompted First Then 1 is returned to request we prompt the user
                                    OverRidePromptStatus = 1
                                    ds = SaveEmail() ' Calls save again with OverRideAddinStatusCheck = True so email will save with double outbound and send email alert
                                Else
                                    ds = SaveEmail()
                                End If
                            Else
                                'Automatic
                                ds.Dispose()
                                ' Automatic calls stop here without filing; the item is released
                                ' and nothing further is written to it.
                                If Item IsNot Nothing Then Marshal.ReleaseComObject(Item)
                                Exit Sub
                            End If
                        End If
                    End If
                End If
                ' First-row columns used below: 0 is the client path relative to
                ' s_SaveClientDocPath ("" means nothing to save), 1 is the attachment name prefix,
                ' 2 is the new EmailID and 3 is the ClientActionID. Named columns ClientID and
                ' ActionDeleted are read as well.
                If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                    Dim SaveEmailPath As String = ""
                    Dim EmailID As Long = 0
                    SaveEmailPath = ds.Tables(0).Rows(0).Item(0).ToString
                    If SaveEmailPath <> "" Then
                        ' Leading backslashes are trimmed so the join has one separator: "X:\Docs"
                        ' and "\Client\Attachments" give "X:\Docs\Client\Attachments".
                        SaveEmailPath = AddinModule.s_SaveClientDocPath & "\" & ds.Tables(0).Rows(0).Item(0).ToString.TrimStart("\"c)
                        MyDebug.HandleLogMsg("Message", "HandleThisEmail", "Save Eamil Attachments To: " & SaveEmailPath)
                        EmailID = ds.Tables(0).Rows(0).Item(2)
                        ClientActionID = ds.Tables(0).Rows(0).Item(3)
                        ThisActionID = ClientActionID
                        ThisEmailAddress = m_EmailAddToMatch
                        ThisEmailID = EmailID
                        ' Only the cloud back end returns the client. The direct back end keeps
                        ' the routed or given m_ClientID.
                        If Not AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                            m_ClientID = ds.Tables(0).Rows(0)("ClientID")
                        End If
                        If ClientActionID > 0 Then
                            ' The IDs returned are stored as numeric user properties, created when
                            ' missing. These are what the first stage reads the next time this
                            ' item is seen.
                            UserProperties = Item.UserProperties
                            If UserProperties.Item(AddinModule.s_TokenName) Is Nothing Then
                                UserProperties.Add(AddinModule.s_TokenName, Outlook.OlUserPropertyType.olNumber, True)
                            End If
                            Temp = UserProperties.Item(AddinModule.s_TokenName)
                            Temp.Value = ClientActionID
                        End If
                        If EmailID > 0 Then
                            If UserProperties.Item(AddinModule.s_JXEmailIDName) Is Nothing Then
                                UserProperties.Add(AddinModule.s_JXEmailIDName, Outlook.OlUserPropertyType.olNumber, True)
                            End If
                            Temp = UserProperties.Item(AddinModule.s_JXEmailIDName)
                            Temp.Value = EmailID
                        End If
                        ' A client of 0 is not stored.
                        If m_ClientID <> Nothing Then
                            If UserProperties.Item("ClientID") Is Nothing Then
                                UserProperties.Add("ClientID", Outlook.OlUserPropertyType.olNumber, True)
                            End If
                            Temp = UserProperties.Item("ClientID")
                            Temp.Value = m_ClientID
                        End If
                        ' Outgoing event items get no body token. When their subject equals the
                        ' current global email subject, the processed count rises and the timer is
                        ' restarted: disabling and re-enabling resets its countdown, with a 10000
                        ' ms interval.
                        If FromWho = "EVENT" And m_INorOUT = "OUT" Then
                            If AddinModule.s_GlobalEmailSubject <> "" AndAlso m_Subject = AddinModule.s_GlobalEmailSubject Then
                                AddinModule.s_GlobalEmailCountProcessed += 1
                                'Sending of email found, handle and set timer to 10 seconds.  Next one will be handled 10 seconds after the Time event
                                With CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, AddinModule)
                                    .TimerGlobalEmail.Enabled = False
                                    .TimerGlobalEmail.Enabled = True
                                    .TimerGlobalEmail.Interval = 10000
                                End With
                            End If
                        Else
                            ' Other items get the token. The HTML check looks for the plain token
                            ' text, case-insensitively, so an item already carrying it is not
                            ' tagged twice. The full HTML token goes before the closing body tag
                            ' found by the upper-case search, or is appended when there is none.
                            Dim FullTokenText = Replace(AddinModule.s_TokenText, "xxx", ClientActionID.ToString)
                            Dim TokenPlainText = Replace(AddinModule.s_TokenPlainText, "xxx", ClientActionID.ToString)
                            If Item.HTMLBody IsNot Nothing Then
                                If Not Item.HTMLBody.ToLower.Contains(TokenPlainText.ToLower) Then

                                    If InStr(Item.HTMLBody.ToString.ToUpper, "</BODY>") > 0 Then

                                        Item.HTMLBody = Item.HTMLBody.Insert(InStr(Item.HTMLBody.ToString.ToUpper, "</BODY>") - 1, FullTokenText)
                                    Else    ' Append Text
                                        Item.HTMLBody = Item.HTMLBody & FullTokenText
                                    End If

                                End If
                            Else ' For Plain Text Only Email 
                                ' Plain-text items get a blank line and the plain token, unless
                                ' that exact text is already at the end or anywhere in the body.
                                FullTokenText = vbCrLf & vbCrLf & Replace(AddinModule.s_TokenPlainText, "xxx", ClientActionID.ToString)
                                If Not Item.Body.ToLower.Contains(FullTokenText.ToLower) Then
                                    Item.Body = Item.Body & FullTokenText
                                End If
                            End If


                        End If
                        ' A positive ActionDeleted is the action this email was moved from. Its
                        ' old token text in the body is replaced with "Email moved from Action N",
                        ' for example N = 31.
                        Dim ActionDeleted As Long = ds.Tables(0).Rows(0)("ActionDeleted")
                        If ActionDeleted > 0 Then
                            Dim NewToken As String = "Email moved from Action " & ActionDeleted
                            Dim OldToken As String = Replace(AddinModule.s_TokenPlainText, "xxx", ActionDeleted.ToString)
                            If Item.HTMLBody IsNot Nothing Then
                                If Item.HTMLBody.ToLower.Contains(OldToken.ToLower) Then
                                    Item.HTMLBody = Item.HTMLBody.Replace(OldToken, NewToken)
                                End If
                            Else    'Text Only
                                If Item.Body.ToLower.Contains(OldToken.ToLower) Then

                                    Item.Body = Item.Body.Replace(OldToken, NewToken)
                                End If
                            End If

                        End If

                        ' "Ixrenia" keeps the .msg in EmailTempFolder unless a store path is set.
                        ' ReadEmailFromQue later passes anything left there to SaveToStore.
                        If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                            'Save The MSG To a temp folder
                            Dim EmailPath As String = GetTempPath(EmailID)
                            ' The item is written in .msg format to the temp path named by
                            ' EmailID. When a store path is configured, SaveToStore moves the file
                            ' there straight away.
                            CType(Item, Outlook._MailItem).SaveAs(EmailPath, Outlook.OlSaveAsType.olMSG)
                            If AddinModule.s_SaveEmailMessageStorePath <> "" Then
                                SaveToStore(EmailPath) ' Moves the email to a replica store for manual restoration if needed
                            End If
                        Else
                            ' Cloud back end: the file name is joined to s_FolderCloudSaveName
                            ' with no separator, so that folder value has to end with one.
                            SaveEmailPath = AddinModule.s_FolderCloudSaveName
                            If Not My.Computer.FileSystem.DirectoryExists(SaveEmailPath) Then
                                My.Computer.FileSystem.CreateDirectory(SaveEmailPath)
                            End If

                            ' Before saving, each recipient's address entry is rewritten as an
                            ' "Internet" type with its SMTP address. A failure is logged per
                            ' recipient and does not stop the loop.
                            For counter = 1 To myRecipients.Count
                                Dim TempRecipient As String = ""
                                Try
                                    Dim ContactAdd As String
                                    TempRecipient = myRecipients.Item(counter).Address
                                    adrEntry = myRecipients.Item(counter).AddressEntry
                                    If Not adrEntry Is Nothing Then
                                        ContactAdd = SMTPAddress(myRecipients.Item(counter).AddressEntry)
                                        Item.Recipients.Item(counter).AddressEntry.Address = ContactAdd
                                        Item.Recipients.Item(counter).AddressEntry.Type = "Internet"
                                        Item.Recipients.Item(counter).AddressEntry.Update(System.Reflection.Missing.Value, System.Reflection.Missing.Value)
                                    End If
                                Catch ex As Exception
                                    MyDebug.HandleLogMsg("ERROR", "HandleThisEmail", "ERROR setting recipients email addresses to Internet type recipient " & TempRecipient & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
                                End Try
                            Next
                            ' Saved as Unicode .msg named after the EmailID, and message 25 is
                            ' sent right after.
                            CType(Item, Outlook._MailItem).SaveAs(SaveEmailPath & EmailID.ToString & ".msg", Outlook.OlSaveAsType.olMSGUnicode)

                            AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES25, IntPtr.Zero, IntPtr.Zero)
                            ' A "<EmailID>.temp" file found in the cloud folder is renamed to
                            ' "<EmailID>.msg".
                            If My.Computer.FileSystem.FileExists(SaveEmailPath & EmailID.ToString & ".temp") Then
                                'Rename the temp file named with the EmailDetailID to the Email ID
                                My.Computer.FileSystem.RenameFile(SaveEmailPath & EmailID.ToString & ".temp", EmailID.ToString & ".msg")
                            End If
                            Trace.WriteLine("   HandleThisEmailTime PostSave: " & sw.ElapsedMilliseconds)
                        End If
                        ' From here on the item has been changed (properties, body), so it is
                        ' saved at the end of this block.
                        EmailNeedsSaving = True
                        ' An item filed before keeps its history: the old email ID is moved to the
                        ' new one, and its attachments are not saved again here.
                        If m_EmailID > 0 And SaveEmailPath <> "" Then
                            EmailMoveToNewAction(EmailID)
                        ElseIf SaveEmailPath <> "" And Item.Attachments.Count > 0 And AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                            ' When the client folder cannot be created, MakeBlobFromPath switches
                            ' to parking attachments under the watcher folder's AttachmentTemp.
                            ' ReadEmailFromQue later moves them to the path registered for them.
                            Dim MakeBlobFromPath As Boolean = False
                            If Not My.Computer.FileSystem.DirectoryExists(SaveEmailPath) Then
                                Try
                                    My.Computer.FileSystem.CreateDirectory(SaveEmailPath)
                                Catch ex As Exception
                                    MakeBlobFromPath = True
                                End Try
                            End If
                            ' Sibling folders for the client are created from the database list
                            ' before any attachment is written.
                            BuildClientFolders(SaveEmailPath) 'In Case This Client Has No Client Folders
                            Ecount = 0
                            Dim attachmentDetails As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
                            ' The provider decides which attachments count, honouring the embedded
                            ' and hidden-flag settings. Only each entry's display name is used
                            ' below.
                            attachmentDetails = AddinModule.DataProvider.HandleThisEmail_Attachments(Item, AddinModule.s_SaveEmbeddedAttachments, AddinModule.s_UseAttachmentHiddenFlag)
                            For Each entry In attachmentDetails
                                Dim DisplayName As String = entry.Value
                                Ecount += 1
                                SaveEmailPath = ds.Tables(0).Rows(0).Item(0).ToString & "\" & ds.Tables(0).Rows(0).Item(1).ToString & "-" & AttachmentFileName(DisplayName)
                                Dim EmailAttachmentID As String = ""
                                MyDebug.HandleLogMsg("Message", "HandleThisEmail", "Attachment " & Ecount & " Of " & Item.Attachments.Count & " As " & SaveEmailPath)
                                ' Parked: registered under its client path, saved as AttachmentTemp\<EmailAttachID>.
                                Dim TempAttachPath As String = ""
                                ' In parked mode the AttachmentTemp folder is created if needed.
                                ' If that fails, the user is told and this attachment is skipped
                                ' by clearing SaveEmailPath.
                                If MakeBlobFromPath Then
                                    TempAttachPath = AddinModule.s_FolderWatcherName & "\AttachmentTemp"
                                    If Not My.Computer.FileSystem.DirectoryExists(TempAttachPath) Then
                                        Try
                                            My.Computer.FileSystem.CreateDirectory(AddinModule.s_FolderWatcherName & "\AttachmentTemp")
                                        Catch ex As Exception
                                            MsgBox("Error Creating Folder '" & AddinModule.s_FolderWatcherName & "\AttachmentTemp" & "' For Saving Attachments!" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Ixrenia Email")
                                            SaveEmailPath = ""
                                        End Try
                                    End If
                                End If

                                If SaveEmailPath <> "" Then
                                    Try
                                        ' The doc root is prefixed and doubled backslashes
                                        ' collapsed: "X:\Docs" & "\" & "\Client\..." gives
                                        ' "X:\Docs\Client\...".
                                        SaveEmailPath = Replace(AddinModule.s_SaveClientDocPath & "\" & SaveEmailPath, "\\", "\")

                                        ' The attachment is matched first by DisplayName, for
                                        ' inserted files, whose real file name is then appended
                                        ' unless the path already ends with it. It is matched
                                        ' otherwise by FileName, for embedded items, and only the
                                        ' first match is saved.
                                        For att As Integer = 1 To Item.Attachments.Count()
                                            If DisplayName <> "" Then
                                                If Item.Attachments.Item(att).DisplayName = DisplayName Then    'NOT Embedded But Inserted Item
                                                    DisplayName = AttachmentFileName(Item.Attachments.Item(att).FileName)
                                                    If Not SaveEmailPath.EndsWith(DisplayName) Then
                                                        SaveEmailPath = SaveEmailPath & DisplayName
                                                    End If
                                                    ' In parked mode the attachment is registered first,
                                                    ' and the ID returned becomes the file name in
                                                    ' AttachmentTemp, which is how MoveAttachments finds
                                                    ' its record later.
                                                    If TempAttachPath <> "" Then EmailAttachmentID = SaveAttachments(EmailID, SaveEmailPath)
                                                    Item.Attachments.Item(att).SaveAsFile(If(TempAttachPath <> "", TempAttachPath & "\" & EmailAttachmentID, SaveEmailPath))
                                                    Exit For
                                                ElseIf Item.Attachments.Item(att).FileName = DisplayName Then   'Embedded Photo or Eimbedded Inline Attachment
                                                    If TempAttachPath <> "" Then EmailAttachmentID = SaveAttachments(EmailID, SaveEmailPath)
                                                    Item.Attachments.Item(att).SaveAsFile(If(TempAttachPath <> "", TempAttachPath & "\" & EmailAttachmentID, SaveEmailPath))
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        ' In normal mode the attachment is registered after the
                                        ' save attempt, under the full client path.
                                        If TempAttachPath = "" Then EmailAttachmentID = SaveAttachments(EmailID, SaveEmailPath)
                                    Catch ex As Exception
                                        MyDebug.HandleLogMsg("ERROR", "HandleThisEmail", "ERROR could not create attachment path for EmailDetailID = " & EmailAttachmentID.ToString & vbCrLf & "Path = " & SaveEmailPath & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
                                        ' On failure, a record that already received a numeric ID
                                        ' is deleted again.
                                        If IsNumeric(EmailAttachmentID) Then DeleteAttachments(EmailAttachmentID)
                                    End Try
                                End If

                            Next

                        End If
                    End If
                End If
                ' The read-receipt request and the unread state are restored before the single
                ' final Save, so the saved item keeps them.
                If ReadReceiptRequested Then Item.ReadReceiptRequested = True
                If EmailUnRead Then Item.UnRead = EmailUnRead
                If EmailNeedsSaving Then
                    Try
                        Item.Save()
                    Catch ex As Exception
                        MyDebug.HandleLogMsg("ERROR", "HandleThisEmail - Item Save", ex.Message & vbCrLf & ex.StackTrace)
                    End Try
                End If
            End If
            ' This also runs for items that were already filed, which skipped the block above.
            If EmailUnRead Then Item.UnRead = EmailUnRead
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "HandleThisEmail", ex.Message & vbCrLf & ex.StackTrace)
        Finally

            ' Every COM wrapper is released here, including the caller's Item, and the security
            ' pair is closed with message 15.
            ds.Dispose()
            If myRecipients IsNot Nothing Then Marshal.ReleaseComObject(myRecipients)
            If myRecipients2 IsNot Nothing Then Marshal.ReleaseComObject(myRecipients2)
            If Item IsNot Nothing Then Marshal.ReleaseComObject(Item)
            If adrEntry IsNot Nothing Then Marshal.ReleaseComObject(adrEntry)
            If Temp IsNot Nothing Then Marshal.ReleaseComObject(Temp)
            If UserProperties IsNot Nothing Then Marshal.ReleaseComObject(UserProperties)
            If Not SkipSecurity Then HandleSecurityManager(False)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same quick SMTP check as SMTPAddress, then resolves through clsPropAccessor without
    ''' reading or updating the address cache. Any failure returns the raw address.
    ''' </summary>
    Public Function SMTPAddress_Offline(ByVal addressEntry As Microsoft.Office.Interop.Outlook.AddressEntry) As String
        Dim Address As String
        Dim SMTPAdd As String
        Address = addressEntry.Address
        ' An address with "@" and no "/" or "=" is taken as SMTP already. Anything else, such as
        ' an Exchange distinguished name, needs resolving.
        If Address.Contains("@") AndAlso (Not Address.Contains("/") And Not Address.Contains("=")) Then
            ' Address Passed In Already Appears To Be An SMTP address
            SMTPAdd = Address
        Else
            SMTPAdd = Address
            Try
                ' Get Offline Address Working.
                MyDebug.HandleLogMsg("Messge", "Handling SMTPAddress", "Address = " & Address)
                Dim myPropAccessor As New clsPropAccessor
                SMTPAdd = myPropAccessor.GetSMTPAddress(addressEntry)

            Catch ex As Exception
                MyDebug.HandleLogMsg("ERROR", "SMTPAddress", "Address = " & Address & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            End Try

        End If
        Return SMTPAdd
    End Function

    ''' <summary>
    ''' Returns an SMTP address for an AddressEntry. A Nothing entry gives "jxnull", and an
    ''' SMTP-looking address is returned as is. Other addresses are first looked up in the database
    ''' cache; on a miss they are resolved through clsPropAccessor and the pair is stored, or
    ''' through SMTPAddressOld on Outlook "2007". Errors return the raw address.
    ''' </summary>
    Public Function SMTPAddress(ByVal addressEntry As Microsoft.Office.Interop.Outlook.AddressEntry) As String
        If addressEntry Is Nothing Then Return "jxnull"
        Dim Address As String
        Dim SMTPAdd As String
        Address = addressEntry.Address
        If Address.Contains("@") AndAlso (Not Address.Contains("/") And Not Address.Contains("=")) Then
            SMTPAdd = Address
        Else
            SMTPAdd = Address
            Try
                Dim Myparams As New SqlClient.SqlParameter
                Myparams.ParameterName = "@Address"
                Myparams.Value = Address
                ' A non-empty answer means the cache already maps this address, so Outlook is not
                ' asked again.
                Dim Answer As String = AddinModule.DataProvider.Email_SMTPAddressLook(Myparams)
                If Answer <> "" Then 'Went Into Table And Found This Address
                    SMTPAdd = Answer
                Else
                    MyDebug.HandleLogMsg("Messge", "Handling SMTPAddress for " & AddinModule.s_OutlookVersionYear, "Address = " & Address)

                    ' The new mapping is saved so the next lookup of this address hits the cache.
                    If Not AddinModule.s_OutlookVersionYear = "2007" Then
                        Dim myPropAccessor As New clsPropAccessor
                        SMTPAdd = myPropAccessor.GetSMTPAddress(addressEntry)
                        Dim params As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
                        params.AddWithValue("@SMPTAdd", SMTPAdd)
                        params.AddWithValue("@ExAdd", Address)
                        AddinModule.DataProvider.Email_SMTPAddressAdd(params)

                    Else
                        SMTPAdd = SMTPAddressOld(Address)
                    End If

                End If
            Catch ex As Exception
                MyDebug.HandleLogMsg("ERROR", "SMTPAddress", "Address = " & Address & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            End Try

        End If
        Return SMTPAdd
    End Function
    ''' <summary>
    ''' Resolves a raw address string to SMTP for Outlook "2007". It returns SMTP-looking input as
    ''' is, then tries the database cache, then a temporary contact whose display name Outlook
    ''' builds from the address. The result is stored in the cache, and on any error the input comes
    ''' back.
    ''' </summary>
    Public Function SMTPAddressOld(ByVal EmailAdd As String) As String
        If EmailAdd.Contains("@") AndAlso (Not EmailAdd.Contains("/") And Not EmailAdd.Contains("=")) Then
            Return EmailAdd
        End If
        Dim TempContact As Outlook.ContactItem = Nothing
        Dim objNS As Outlook.NameSpace = Nothing
        Dim TempFolder As Outlook.MAPIFolder = Nothing
        Dim olApp As Outlook._Application = CType(ADXAddinModule.CurrentInstance.HostApplication, Outlook._Application)
        Dim olItems As Outlook._Items = Nothing
        Dim objTemp As Object = Nothing
        Dim SMTPAdd As String = EmailAdd
        Dim delete As Boolean = True
        Dim params As SqlClient.SqlParameterCollection
        Try
            Dim Myparams As New SqlClient.SqlParameter
            Myparams.ParameterName = "@Address"
            Myparams.Value = EmailAdd
            Dim Answer As String = AddinModule.DataProvider.Email_SMTPAddressLook(Myparams)
            If Answer <> "" Then
                SMTPAdd = Answer
                Exit Try
            End If
            ' The temporary contact is given the address and a unique full name and saved. Its
            ' Email1DisplayName then has the form "<name> (<address>)", and removing the
            ' parentheses and the name leaves the address.
            TempContact = olApp.CreateItem(Outlook.OlItemType.olContactItem)
            TempContact.Email1Address = EmailAdd
            ' The name combines a random number and the current time with "." removed, so
            ' concurrent calls do not pick each other's contact.
            Dim ContactName As String = "_JXTEMP" & Replace(CStr(Rnd() * 100000) & Format(Now, "DDMMYYYYHmmss"), ".", "")
            TempContact.FullName = ContactName
            TempContact.Save()
            SMTPAdd = Trim(Replace(Replace(Replace(TempContact.Email1DisplayName, "(", ""), ")", ""), ContactName, ""))
            ' The contact is deleted, and its copy in Deleted Items, found by that unique name as
            ' Subject, is deleted as well. A failure on the second delete is ignored.
            If delete Then
                TempContact.Delete()
                TempContact = Nothing
                objNS = olApp.GetNamespace("MAPI")
                TempFolder = objNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDeletedItems)
                olItems = TempFolder.Items
                objTemp = olItems.Find(("[Subject]='" & ContactName & "'"))
                If objTemp IsNot Nothing Then
                    Try
                        objTemp.Delete()
                    Catch ex As Exception

                    End Try
                End If
            End If

            ' The resolved pair is cached, even when the display-name trick left the input
            ' unchanged.
            params = AddinModule.DataProvider.GetSqlParameterCollection
            params.AddWithValue("@SMPTAdd", SMTPAdd)
            params.AddWithValue("@ExAdd", EmailAdd)
            AddinModule.DataProvider.Email_SMTPAddressAdd(params)
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "SMTPAddress", "Address = " & EmailAdd & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If TempContact IsNot Nothing Then Marshal.ReleaseComObject(TempContact)
            If olItems IsNot Nothing Then Marshal.ReleaseComObject(olItems)
            If objNS IsNot Nothing Then Marshal.ReleaseComObject(objNS)
            If TempFolder IsNot Nothing Then Marshal.ReleaseComObject(TempFolder)
            If objTemp IsNot Nothing Then Marshal.ReleaseComObject(objTemp)
        End Try
        Return SMTPAdd
    End Function
    ''' <summary>
    ''' Sends the current m_ fields to the database and returns its result set, where an empty
    ''' DataSet means nothing was filed. Mail from one fixed sender address is refused. Incoming
    ''' event mail is routed first, and a block rule returns empty. The direct back end calls
    ''' proc_Email, or queues the message when offline, and the cloud back end calls Email_Save.
    ''' </summary>
    Private Function SaveEmail() As DataSet
        Dim Emailds As New DataSet
        Dim Myparams As SqlClient.SqlParameter
        Dim IfCheckForDuplicate As Boolean = False

        ' Matching is case-insensitive because the sender is lowered first.
        If m_FromAddress.ToLower = "noreply@ixrenia.example" Then
            MyDebug.HandleLogMsg("Message", "SaveEmail Blocked email from noreply@ixrenia.example", "")
            Return Emailds
        End If

        ' Only incoming event mail asks the cloud back end to check for duplicates. The direct
        ' branch does not use this flag.
        If m_INorOUT = "IN" And m_FromWho = "EVENT" Then IfCheckForDuplicate = True ' Check For Duplicates Only Email Coming From Incoming Email Event
        Dim cmdText As String = ""
        If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
            Dim da As New SqlClient.SqlDataAdapter
            If m_INorOUT = "IN" And m_FromWho = "EVENT" Then
                If IxreniaRouting() Then
                    MyDebug.HandleLogMsg("Routing", "SaveEmail Blocked", "")
                    Return Emailds
                End If
            End If
            ' With no connection string the message is appended to Que.csv, except during replay,
            ' so it is tried again later.
            If AddinModule.DataProvider.GetProviderName = "Ixrenia" AndAlso m_ConnectionString = "" Then
                If m_ReadingFromQue = False Then
                    WriteEmailToQue()
                End If
                Return Emailds
            End If
            Dim sqlConn As New SqlClient.SqlConnection(m_ConnectionString)

            Try
                sqlConn.Open()
            Catch ex As Exception
                MyDebug.HandleLogMsg("ERROR", "SaveEmail", ex.Message & vbCrLf & ex.StackTrace)
                ' A failed open queues the message and clears the connection string. Later calls
                ' on this instance then go straight to the queue, and ReadEmailFromQue stops its
                ' replay.
                If m_ReadingFromQue = False Then
                    WriteEmailToQue()
                End If
                m_ConnectionString = ""
                Return Emailds 'There Is No Connection
            End Try
            Try
                Dim sqlcmd As New SqlClient.SqlCommand("proc_Email", sqlConn)
                sqlcmd.CommandType = CommandType.StoredProcedure
                sqlcmd.Parameters.AddWithValue("@ToAddress", m_ToAddress)
                sqlcmd.Parameters.AddWithValue("@FromAddress", m_FromAddress)
                sqlcmd.Parameters.AddWithValue("@SenderName", m_SenderName)
                sqlcmd.Parameters.AddWithValue("@CC", m_CC)
                sqlcmd.Parameters.AddWithValue("@Bcc", m_BCC)
                sqlcmd.Parameters.AddWithValue("@Subject", m_Subject)
                sqlcmd.Parameters.AddWithValue("@BodyText", m_BodyText)
                sqlcmd.Parameters.AddWithValue("@BodyHTML", m_BodyHTML)
                sqlcmd.Parameters.AddWithValue("@InFolder", m_InFolder)
                sqlcmd.Parameters.AddWithValue("@EntryID", m_EntryID)
                sqlcmd.Parameters.AddWithValue("@ConversationIndex", m_ConversationIndex)
                sqlcmd.Parameters.AddWithValue("@ClientActionID", m_ClientActionID)
                sqlcmd.Parameters.AddWithValue("@EmpID", m_EmpID)
                sqlcmd.Parameters.AddWithValue("@PrivateMailDate", m_MailDate)
                ' Dates still at the unset marker are sent as DBNull.
                sqlcmd.Parameters.AddWithValue("@SentOn", IIf(m_SentOn = #12/30/1899#, DBNull.Value, m_SentOn))
                sqlcmd.Parameters.AddWithValue("@ReceivedOn", IIf(m_ReceivedOn = #12/30/1899#, DBNull.Value, m_ReceivedOn))
                sqlcmd.Parameters.AddWithValue("@PrivateEmailAddToMatch", m_EmailAddToMatch)
                sqlcmd.Parameters.AddWithValue("@PrivateInOrOut", m_INorOUT)
                sqlcmd.Parameters.AddWithValue("@PrivateUsersEmailHandling", m_UsersEmailHandling)
                sqlcmd.Parameters.AddWithValue("@PrivateDeleteFromTracker", m_PrivateDeleteFromTracker)
                sqlcmd.Parameters.AddWithValue("@ClientIDManual", m_ClientID) 'The Client ID Can Be Forced (Overridden) By The ClientID Selected
                ' For A Rule (If AddType = RouteByToAddress or RouteByCCAddress)
                Dim DeclarSql As String = "DECLARE @RC int" & vbCrLf
                Dim SelectSql As String = ""
                Dim ParameterSql As String = ""
                Dim NewValue As String = ""

                For Each Myparams In sqlcmd.Parameters
                    ' Single quotes are removed from logged values so the script's literals stay
                    ' well formed: "Bob's" becomes "Bobs".
                    NewValue = Replace(Myparams.Value.ToString, "'", "") & ""
                    ' Body parameters and NText values are written inline as N'...' literals in
                    ' the EXEC list instead of as declared variables.
                    If Myparams.SqlDbType = SqlDbType.NText Or Myparams.ParameterName.Contains("Body") Then
                        If ParameterSql = "" Then
                            ParameterSql &= "N'" & NewValue & "'"
                        Else
                            ParameterSql &= ", N'" & NewValue & "'"
                        End If
                    Else
                        If Myparams.SqlDbType = SqlDbType.DateTime Then
                            DeclarSql &= "DECLARE " & Myparams.ParameterName & " datetime" & vbCrLf
                            SelectSql &= "SELECT " & Myparams.ParameterName & " = '" & Myparams.Value.ToString & "'" & vbCrLf
                        ElseIf Myparams.SqlDbType = SqlDbType.NVarChar Then
                            ' String variables are declared one character longer than their value:
                            ' "Bobs" gives nvarchar(5) and SELECT @Subject = N'Bobs'.
                            DeclarSql &= "DECLARE " & Myparams.ParameterName & " nvarchar(" & ((NewValue.Length + 1).ToString) & ")" & vbCrLf
                            SelectSql &= "SELECT " & Myparams.ParameterName & " = N'" & NewValue & "'" & vbCrLf
                        Else
                            ' Every other type, including Long values, is declared as int and
                            ' assigned unquoted.
                            DeclarSql &= "DECLARE " & Myparams.ParameterName & " int" & vbCrLf
                            SelectSql &= "SELECT " & Myparams.ParameterName & " = " & NewValue & vbCrLf
                        End If
                        If ParameterSql = "" Then
                            ParameterSql &= Myparams.ParameterName
                        Else
                            ParameterSql &= ", " & Myparams.ParameterName
                        End If
                    End If

                Next

                cmdText = DeclarSql & _
                    vbCrLf & SelectSql & _
                  vbCrLf & "EXEC @RC = [IxreniaSqlDotNet].[dbo].[proc_Email]" & ParameterSql

                ' The stored procedure runs through the adapter, which fills the DataSet that
                ' HandleThisEmail reads.
                da.SelectCommand = sqlcmd
                da.Fill(Emailds)
                MyDebug.HandleLogMsg("EVENT", "SaveEmail", cmdText)
            Catch ex As Exception
                MyDebug.HandleLogMsg("ERROR", "SaveEmail", ex.Message & vbCrLf & cmdText)
            Finally
                da.Dispose()
                Emailds.Dispose()
                sqlConn.Close()
                sqlConn.Dispose()
            End Try
        Else 'Using Cloud Database
            ' The cloud branch routes incoming event mail the same way, and also requires "@" in
            ' the sender.
            If m_INorOUT = "IN" And m_FromWho = "EVENT" Then
                If IxreniaRouting() Then
                    MyDebug.HandleLogMsg("Routing", "SaveEmail Blocked", "")
                    Return Emailds
                End If
            End If
            If m_FromAddress.Contains("@") = False Then
                Return Emailds 'There is no @ sign
            End If

            ' The cloud call takes two collections: action, employee, entry, duplicate flag and
            ' manual client in the first, and folder, dates and match address in the second.
            Dim params As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
            params.AddWithValue("@ClientActionID", m_ClientActionID)
            params.AddWithValue("@EmpID", m_EmpID)
            params.AddWithValue("@EntryID", m_EntryID)
            params.AddWithValue("@CheckForDuplicates", IfCheckForDuplicate)
            params.AddWithValue("@ClientIDManual", m_ClientID)
            Dim params2 As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
            params2.AddWithValue("@EmpID", m_EmpID)
            params2.AddWithValue("@InFolder", m_InFolder)
            params2.AddWithValue("@SentOn", IIf(m_SentOn = #12/30/1899#, DBNull.Value, m_SentOn))
            params2.AddWithValue("@ReceivedOn", IIf(m_ReceivedOn = #12/30/1899#, DBNull.Value, m_ReceivedOn))
            params2.AddWithValue("@PrivateEmailAddToMatch", m_EmailAddToMatch)
            ' The sender address is set on the shared provider only for this call and reset to
            ' "not set" afterwards.
            AddinModule.DataProvider.Senderemailaddress = m_FromAddress
            Emailds = AddinModule.DataProvider.Email_Save(params, params2)
            AddinModule.DataProvider.Senderemailaddress = "not set"
        End If
        Return Emailds
    End Function
    Private Sub DebugSP()
    End Sub
    ''' <summary>
    ''' Creates one folder per row of Email_BuildClientFolders by replacing "Attachments" in AttPath
    ''' with the row's FolderName: "X:\Docs\C1\Attachments" with "Letters" gives
    ''' "X:\Docs\C1\Letters". It is skipped when the direct back end is offline, and errors are
    ''' logged.
    ''' </summary>
    Private Sub BuildClientFolders(ByVal AttPath As String)
        If AddinModule.DataProvider.GetProviderName <> "Ixrenia" OrElse m_ConnectionString <> "" Then

            Try
                Dim ds As DataSet = AddinModule.DataProvider.Email_BuildClientFolders
                If ds.Tables.Count > 0 Then
                    If ds.Tables(0).Rows.Count > 0 Then
                        For Each row As DataRow In ds.Tables(0).Rows
                            Dim NewFolderPath As String = AttPath.Replace("Attachments", row("FolderName"))
                            If My.Computer.FileSystem.DirectoryExists(NewFolderPath) = False Then
                                My.Computer.FileSystem.CreateDirectory(NewFolderPath)
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                MyDebug.HandleLogMsg("ERROR", "BuildClientFolders", ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns the text after the last "\" or "/": "C:\tmp\a.pdf" gives "a.pdf". With no separator
    ''' LastIndexOfAny gives -1, so the whole name is returned, and Nothing gives "".
    ''' </summary>
    Private Shared Function AttachmentFileName(ByVal Name As String) As String
        If Name Is Nothing Then Return ""
        Return Name.Substring(Name.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
    End Function
    ''' <summary>
    ''' Registers an attachment path for an email and returns the provider's answer, which the
    ''' caller uses as the attachment ID. When the direct back end is offline it returns "".
    ''' </summary>
    Private Function SaveAttachments(ByVal TheEmailID As Long, ByVal TheFileName As String)
        Dim Filename As String = ""
        If AddinModule.DataProvider.GetProviderName = "Ixrenia" AndAlso m_ConnectionString = "" Then Return Filename
        Dim params As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
        params.AddWithValue("@EmailID", TheEmailID)
        params.AddWithValue("@FileName", TheFileName)
        Filename = AddinModule.DataProvider.Email_SaveAttachments(params)
        Return Filename
    End Function
    ''' <summary>
    ''' Tells the database that the email with ID m_EmailID now continues as NewEmailID. It always
    ''' returns "", and errors are logged.
    ''' </summary>
    Private Function EmailMoveToNewAction(ByVal NewEmailID As Long)
        Dim Message As String = ""
        If AddinModule.DataProvider.GetProviderName = "Ixrenia" AndAlso m_ConnectionString = "" Then Return Message
        Try
            Dim params As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
            params.AddWithValue("@OrigEmailID", m_EmailID)
            params.AddWithValue("@NewEmailID", NewEmailID)
            AddinModule.DataProvider.Email_MoveToNewAction(params)
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "EmailMoveToNewAction", ex.Message & vbCrLf & ex.StackTrace)
        End Try

        Return Message
    End Function
    ''' <summary>
    ''' Deletes one attachment record by ID. HandleThisEmail passes a numeric string, which is
    ''' converted to Long.
    ''' </summary>
    Private Function DeleteAttachments(ByVal EmailAttachID As Long)
        Dim Message As String = ""
        If AddinModule.DataProvider.GetProviderName = "Ixrenia" AndAlso m_ConnectionString = "" Then Return Message
        Dim params As New SqlClient.SqlParameter
        params.ParameterName = "@EmailAttachID"
        params.Value = EmailAttachID
        AddinModule.DataProvider.Email_DeleteAttachments(params)

        Return Message
    End Function
    ''' <summary>
    ''' The parked file's name is its attachment ID. Non-numeric names or an offline direct back end
    ''' give "". Otherwise the provider returns the destination path, and the attachment record is
    ''' moved there.
    ''' </summary>
    Private Function MoveAttachments(ByVal strEmailAttachID As String) As String
        Dim Message As String = ""
        Dim intEmailAttachID As Integer = 0
        If Not IsNumeric(strEmailAttachID) Then Return Message
        intEmailAttachID = strEmailAttachID
        If AddinModule.DataProvider.GetProviderName = "Ixrenia" AndAlso m_ConnectionString = "" Then Return Message
        Dim params As New SqlClient.SqlParameter
        params.ParameterName = "@EmailAttachID"
        params.Value = intEmailAttachID
        Message = AddinModule.DataProvider.Email_MoveAttachments(params)

        Return Message
    End Function
    ''' <summary>
    ''' Moves a .msg file into s_SaveEmailMessageStorePath, under the same file name. If a file of
    ''' that name is already there, the local copy is deleted instead. Low free space on the store
    ''' drive warns once per session.
    ''' </summary>
    Private Sub SaveToStore(ByVal SaveEmailPath As String)
        Try

            If My.Computer.FileSystem.FileExists(SaveEmailPath) = False Then Exit Sub
            Dim DiskMessage As String = ""
            ' The name is taken from the last "\" onward, so the store path must not end with a
            ' separator: "S:\Store" + "\15.msg".
            Dim StoragePath As String = AddinModule.s_SaveEmailMessageStorePath & SaveEmailPath.Substring(SaveEmailPath.LastIndexOf("\"))
            If My.Computer.FileSystem.FileExists(StoragePath) Then
                My.Computer.FileSystem.DeleteFile(SaveEmailPath)
                Exit Try
            End If
            ' The first three characters are used as the drive root, as in "S:\", so the store
            ' path has to start with a drive letter.
            Dim DrvLetter As String = AddinModule.s_SaveEmailMessageStorePath.Substring(0, 3)
            Dim drv As DriveInfo = New DriveInfo(DrvLetter)
            If drv.IsReady Then
                ' At or below 500,000,000 free bytes a critical message is shown, and at or below
                ' 1,000,000,000 a warning. The shared s_EmailStorageSpaceMessageShown flag limits
                ' this to one message per session.
                If drv.TotalFreeSpace <= 500000000 Then ' 500M
                    If AddinModule.s_EmailStorageSpaceMessageShown = False Then
                        DiskMessage = "CRITICAL: Disk Space On Drive " & DrvLetter & " Is Critically Low!"
                    End If
                ElseIf drv.TotalFreeSpace <= 1000000000 Then ' 1G
                    If AddinModule.s_EmailStorageSpaceMessageShown = False Then
                        DiskMessage = "WARNING: Low Disk Space On Drive " & DrvLetter
                    End If
                End If
                If DiskMessage <> "" Then
                    MyDebug.HandleLogMsg("WARNING", "HandleThisEmail", "Low Disk Space On " & DrvLetter & " Space available: " & drv.TotalFreeSpace.ToString)
                    MessageBox.Show(DiskMessage & vbCrLf & "Please Correct This As Soon As Possible", "Ixrenia Outlook Add-in", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    DiskMessage = ""
                    AddinModule.s_EmailStorageSpaceMessageShown = True
                End If
                If My.Computer.FileSystem.DirectoryExists(AddinModule.s_SaveEmailMessageStorePath) = False Then
                    Try
                        My.Computer.FileSystem.CreateDirectory(AddinModule.s_SaveEmailMessageStorePath)
                    Catch ex As Exception
                        MyDebug.HandleLogMsg("ERROR", "HandleThisEmail", "Email Storage Path " & AddinModule.s_SaveEmailMessageStorePath & " Could Not Be Created")
                    End Try
                End If
                If My.Computer.FileSystem.DirectoryExists(AddinModule.s_SaveEmailMessageStorePath) Then
                    Dim MyEmailFile As System.IO.FileInfo = New System.IO.FileInfo(SaveEmailPath)
                    MyEmailFile = My.Computer.FileSystem.GetFileInfo(SaveEmailPath)
                    ' The file is moved only when it is smaller than the drive's free space;
                    ' otherwise it stays for a later pass.
                    If MyEmailFile.Length < drv.TotalFreeSpace Then
                        MyEmailFile.MoveTo(StoragePath)
                    End If
                End If
            Else
                MyDebug.HandleLogMsg("ERROR", "SaveToStore", "Email Storage Drive " & DrvLetter & " Is Not Ready")
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "SaveToStore", ex.Message)
            MyDebug.HandleError(ex, "SaveToStore")
        End Try
    End Sub
    ''' <summary>
    ''' Reads a file into a byte array, sends it to proc_EmailBlob with the email ID, and deletes
    ''' the file after a successful call. It does nothing when the file is missing or the direct
    ''' back end is offline.
    ''' </summary>
    Private Sub SaveBlob(ByVal EmailPath As String, ByVal EmailID As Integer, ByVal ClientActionID As Integer)

        If AddinModule.DataProvider.GetProviderName = "Ixrenia" AndAlso m_ConnectionString = "" Then Exit Sub
        If Not My.Computer.FileSystem.FileExists(EmailPath) Then Exit Sub
        Dim Bytes() As Byte
        Dim sqlConn As SqlClient.SqlConnection = Nothing
        Try
            Dim FS As New FileStream(EmailPath, FileMode.OpenOrCreate, FileAccess.Read)
            ReDim Bytes(CInt(FS.Length))

            FS.Read(Bytes, 0, Convert.ToInt32(FS.Length))
            FS.Close()
            FS.Dispose()

            sqlConn = New SqlClient.SqlConnection(m_ConnectionString)
            sqlConn.Open()
            Dim sqlcmd As New SqlClient.SqlCommand("proc_EmailBlob", sqlConn)
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.Parameters.AddWithValue("@EmailID", EmailID)
            sqlcmd.Parameters.AddWithValue("@Blob", Bytes)
            sqlcmd.ExecuteNonQuery()
            My.Computer.FileSystem.DeleteFile(EmailPath)
        Catch ex As Exception
            MyDebug.HandleError(ex, "EmailHandler SaveAttachments")
        Finally
            If sqlConn Is Nothing = False Then
                sqlConn.Close()
                sqlConn.Dispose()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Builds a text dump of the current per-message fields between two lines of 100 dashes, for
    ''' logging. The return type is left untyped (Object).
    ''' </summary>
    Public Function ExposeValues()
        Dim Msg As New StringBuilder("")
        Try
            Msg.AppendLine("".PadRight(100, "-"))
            Msg.AppendLine("ToAddress " & vbCrLf & m_ToAddress & vbCrLf)
            Msg.AppendLine("FromAddress " & vbCrLf & m_FromAddress & vbCrLf)
            Msg.AppendLine("Sender Name " & vbCrLf & m_SenderName & vbCrLf)
            Msg.AppendLine("CC " & vbCrLf & m_CC & vbCrLf)
            Msg.AppendLine("Bcc " & vbCrLf & m_BCC & vbCrLf)
            Msg.AppendLine("Subject " & vbCrLf & m_Subject & vbCrLf)
            Msg.AppendLine("BodyText " & vbCrLf & m_BodyText & vbCrLf)
            Msg.AppendLine("BodyHTML " & vbCrLf & m_BodyHTML & vbCrLf)
            Msg.AppendLine("InFolder " & vbCrLf & m_InFolder & vbCrLf)
            Msg.AppendLine("ConnectionString  " & vbCrLf & m_ConnectionString & vbCrLf)
            Msg.AppendLine("PrivateEmailAddToMatch " & vbCrLf & m_EmailAddToMatch & vbCrLf)
            Msg.AppendLine("ClientActionID " & vbCrLf & m_ClientActionID & vbCrLf)
            Msg.AppendLine("EmpID " & vbCrLf & m_EmpID & vbCrLf)
            Msg.AppendLine("StoreID " & vbCrLf & m_StoreID & vbCrLf)
            Msg.AppendLine("EntryID " & vbCrLf & m_EntryID & vbCrLf)
            Msg.AppendLine("MailDate " & vbCrLf & m_MailDate & vbCrLf)
            Msg.AppendLine("PrivateInOrOut " & vbCrLf & m_INorOUT & vbCrLf)
            Msg.AppendLine("PrivateEmailHandling " & vbCrLf & m_UsersEmailHandling & vbCrLf)
            Msg.AppendLine("ConversationIndex " & vbCrLf & m_ConversationIndex & vbCrLf)
            Msg.AppendLine("PrivateDeleteFromTracker" & vbCrLf & m_PrivateDeleteFromTracker & vbCrLf)
            Msg.AppendLine("END EmailHandler - Exposed Values")
            Msg.AppendLine("".PadRight(100, "-"))
        Catch ex As Exception
            MyDebug.HandleError(ex, "EmailHandler ExposeValues")
        End Try
        Return Msg.ToString
    End Function
    ''' <summary>
    ''' Replays deferred work in three steps. It moves leftover .msg files from EmailTempFolder to
    ''' the store, then moves parked attachments to their registered paths. Finally it re-handles
    ''' each Que.csv line through HandleThisEmail as an "EVENT". The queue file is deleted only when
    ''' every non-blank line was handled.
    ''' </summary>
    Public Sub ReadEmailFromQue(ByRef olApp As Outlook._Application)
        Dim TempLocation As String
        Dim TempCount As Integer
        Dim DriveReady As Boolean
        Try
            ' Each .msg left in EmailTempFolder goes through SaveToStore. Files whose store drive
            ' is not ready stay for a later call.
            Dim mypath As String = AddinModule.s_FolderLastTS & "\" & "EmailTempFolder"
            If My.Computer.FileSystem.DirectoryExists(mypath) Then
                For Each foundFile As String In My.Computer.FileSystem.GetFiles _
                     (mypath, FileIO.SearchOption.SearchTopLevelOnly, "*.msg")
                    SaveToStore(foundFile)
                Next
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "ReadEmailFromQue", "SaveToStore" & vbCrLf & ex.Message)
        End Try
        DriveReady = False
        TempLocation = AddinModule.s_FolderWatcherName & "\AttachmentTemp"
        If My.Computer.FileSystem.DirectoryExists(TempLocation) Then
            For Each foundFile As String In My.Computer.FileSystem.GetFiles _
                     (TempLocation)
                TempCount = foundFile.LastIndexOf("\")
                TempCount = TempCount + 1
                ' The parked file name (for example "812" from "...\AttachmentTemp\812") is the
                ' attachment ID, and MoveAttachments returns where it belongs.
                Dim FileLocation As String = MoveAttachments(foundFile.Substring(TempCount))
                If FileLocation <> "" Then
                    Try
                        ' Drive readiness is checked once, for the drive of the first destination.
                        ' A failed or not-ready drive ends this step for all remaining files.
                        If DriveReady = False Then
                            Try
                                DriveReady = My.Computer.FileSystem.GetDriveInfo(FileLocation.Substring(0, 3)).IsReady
                            Catch ex As Exception
                                MyDebug.HandleLogMsg("ERROR", "ReadEmailFromQue", "Error Getting Drive Info For '" & FileLocation.Substring(0, 3) & "'" & vbCrLf & ex.Message)
                                Exit For
                            End Try
                            If DriveReady = False Then Exit For
                        End If
                        If My.Computer.FileSystem.DirectoryExists(FileLocation.Substring(0, FileLocation.LastIndexOf("\"))) = False Then
                            My.Computer.FileSystem.CreateDirectory(FileLocation.Substring(0, FileLocation.LastIndexOf("\")))
                        End If
                        ' The parent folder is created if needed, and the move overwrites an
                        ' existing file at the destination.
                        My.Computer.FileSystem.MoveFile(foundFile, FileLocation, True)
                    Catch ex As Exception
                        MyDebug.HandleLogMsg("ERROR", "ReadEmailFromQue", "Error Moving Attachment" & vbCrLf & ex.Message)
                    End Try
                End If
            Next
        End If
        Dim counter As Integer = 0
        Dim TotalCount As Integer = 0
        ' The queue path is built exactly as in WriteEmailToQue, so both name the same file.
        Dim FilePath As String = AddinModule.s_FolderWatcherName & "Que.csv"

        Dim TempMapi As Outlook._MailItem
        Dim FileExists As Boolean = My.Computer.FileSystem.FileExists(FilePath)
        If FileExists = False Then
            MyDebug.HandleLogMsg("Message", "ReadEmailFromQue", "The File " & FilePath & " Does Not Exists")
            Exit Sub
        End If
        Dim SR As New StreamReader(FilePath)
        Dim mySR As String = ""
        Try
            ' Replay needs a connection. Exiting here still runs Finally, which closes the reader
            ' and, with TotalCount 0, keeps the file.
            If m_ConnectionString = "" Then Exit Sub
            ' While this is True, SaveEmail does not queue a failed message again, so a replay
            ' cannot grow the file it is reading.
            m_ReadingFromQue = True
            Do While Not mySR Is Nothing
                mySR = SR.ReadLine()
                If AddinModule.DataProvider.GetProviderName = "Ixrenia" AndAlso m_ConnectionString = "" Then Exit Do
                If Not mySR Is Nothing Then
                    If mySR <> "" Then
                        TotalCount += 1
                        ' The fields come back in WriteEmailToQue's order: folder, direction,
                        ' action ID, EntryID, StoreID. HandleThisEmail reads folder and direction
                        ' from them, but sets the action ID again from the item.
                        m_InFolder = Split(mySR, ",")(0)
                        m_INorOUT = Split(mySR, ",")(1)
                        m_ClientActionID = Split(mySR, ",")(2)
                        m_EntryID = Split(mySR, ",")(3)
                        m_StoreID = Split(mySR, ",")(4)
                        MyDebug.HandleLogMsg("Message", "ReadEmailFromQue", "EntryID" & vbCrLf & m_EntryID & vbCrLf & "StoreID " & vbCrLf & "'" & m_StoreID & "'")
                        TempMapi = Nothing
                        Try
                            Try
                                ' The item is looked up by EntryID and StoreID first, then by
                                ' EntryID alone. If both fail, the line is logged and still
                                ' counted.
                                TempMapi = CType(olApp.Session.GetItemFromID(m_EntryID, m_StoreID), Outlook.MailItem)
                            Catch ex As Exception
                            End Try
                            If TempMapi Is Nothing Then
                                Try
                                    TempMapi = CType(olApp.Session.GetItemFromID(m_EntryID), Outlook.MailItem)
                                Catch ex As Exception
                                End Try
                            End If
                            If TempMapi Is Nothing Then
                                MyDebug.HandleLogMsg("Message", "ReadEmailFromQue", "GetItemFromID Did Not Return An Email" & vbCrLf & "EntryID" & vbCrLf & m_EntryID & vbCrLf & "StoreID " & vbCrLf & "'" & m_StoreID & "'")
                            Else
                                HandleThisEmail(CType(TempMapi, Outlook.MailItem), "EVENT")
                                ' SaveEmail clears the connection string when a connection fails,
                                ' which stops the replay. The rest of the file stays for a later
                                ' call.
                                If AddinModule.DataProvider.GetProviderName = "Ixrenia" AndAlso m_ConnectionString = "" Then
                                    Exit Do
                                End If
                            End If
                            ' The counter rises for every line whose lookup and handling threw no
                            ' exception, including lines whose item was not found.
                            counter += 1
                        Catch ex As Exception

                        Finally
                            If TempMapi IsNot Nothing Then
                                ' Releases until the reference count reaches 0, after
                                ' HandleThisEmail has already released its own reference.
                                Do While Marshal.ReleaseComObject(TempMapi) > 0
                                    Marshal.ReleaseComObject(TempMapi)
                                Loop
                            End If

                        End Try
                    End If
                End If
            Loop


        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "ReadEmailFromQue", "Error Moving Attachment" & vbCrLf & ex.Message)
        Finally
            SR.Close()
            SR.Dispose()
            ' The file is deleted only when at least one line was read and every line was counted;
            ' otherwise the counts are logged and the file stays.
            If TotalCount = counter And TotalCount > 0 Then
                MyDebug.HandleLogMsg("Message", "ReadEmailFromQue", "Saved All From QueDeleteing " & FilePath)
                Kill(FilePath)
            Else
                MyDebug.HandleLogMsg("Message", "ReadEmailFromQue", counter.ToString & " Saved " & TotalCount.ToString & " Rows")
            End If
            m_ReadingFromQue = False
        End Try
    End Sub
    ''' <summary>
    ''' Appends one comma-separated line (folder, direction, action ID, EntryID, StoreID) to
    ''' Que.csv, in the order ReadEmailFromQue splits. Any failure is logged and the message is not
    ''' queued.
    ''' </summary>
    Private Sub WriteEmailToQue()
        Try
            Dim QueFile As String = ""
            QueFile = AddinModule.s_FolderWatcherName & "Que.csv"

            MyDebug.HandleLogMsg("Message", "WriteEmailToQue FileName:", QueFile)
            ' The writer opens in append mode, so the file is created on first use and earlier
            ' lines are kept.
            Dim aWriter As New StreamWriter(QueFile, True)
            aWriter.WriteLine(m_InFolder & "," & m_INorOUT & "," & m_ClientActionID & "," & m_EntryID & "," & m_StoreID)
            aWriter.Close()
            aWriter.Dispose()
            MyDebug.HandleLogMsg("Message", "WriteEmailToQue", "Saved To Que Complete")
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "WriteEmailToQue", ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Keeps one line per Outlook profile and direction,
    ''' "&lt;date&gt;,&lt;EntryID&gt;,&lt;StoreID&gt;", and rewrites it only when this message's
    ''' date is newer than the stored one. Incoming mail uses m_ReceivedOn and TSLastProcessed.csv,
    ''' and other mail uses m_SentOn and TSLastProcessedSent.csv.
    ''' </summary>
    Private Sub WriteEmailToTSLastProcessed()
        Dim TsLine As String = ""
        ' Nothing gives DateTime.MinValue, so with no file or a blank first line any later date is
        ' written, including the unset marker.
        Dim FileDate As DateTime = Nothing
        Dim myProfileName As String = ADXAddinModule.CurrentInstance.OutlookProfileName
        Try
            If m_INorOUT = "IN" Then
                ' The file name is the LastTS folder, the profile name and the suffix joined
                ' without separators.
                Dim TsLastProcessed As String = AddinModule.s_FolderLastTS & myProfileName & "TSLastProcessed.csv"
                If My.Computer.FileSystem.FileExists(TsLastProcessed) Then
                    Dim myReader As New StreamReader(TsLastProcessed)
                    Try
                        TsLine = myReader.ReadLine
                        If Not TsLine Is Nothing AndAlso TsLine <> "" Then
                            ' Only the first field of the first line is read, and it is converted
                            ' to a date by the implicit culture-aware conversion used when it was
                            ' written.
                            FileDate = Split(TsLine, ",")(0)
                        End If
                        myReader.Close()
                    Catch ex As Exception

                    Finally
                        myReader.Close()
                        myReader.Dispose()
                    End Try
                End If
                ' A date not newer than the stored one leaves the file unchanged, so processing
                ' out of order never moves the mark backwards.
                If FileDate < m_ReceivedOn Then
                    Dim myWriter As StreamWriter = Nothing
                    Try
                        ' The file is overwritten, not appended, so it always holds a single line.
                        myWriter = New StreamWriter(TsLastProcessed, False)
                        myWriter.WriteLine(m_ReceivedOn & "," & m_EntryID & "," & m_StoreID)
                    Catch ex As Exception
                    Finally
                        If myWriter IsNot Nothing Then
                            myWriter.Close()
                            myWriter.Dispose()
                        End If
                    End Try

                End If
            Else
                ' Outgoing mail uses the same steps with the sent date and its own file.
                Dim TsLastProcessedSent As String = AddinModule.s_FolderLastTS & myProfileName & "TSLastProcessedSent.csv"
                If My.Computer.FileSystem.FileExists(TsLastProcessedSent) Then
                    Dim myReader As New StreamReader(TsLastProcessedSent)
                    Try
                        TsLine = myReader.ReadLine
                        If Not TsLine Is Nothing AndAlso TsLine <> "" Then
                            FileDate = Split(TsLine, ",")(0)
                        End If
                        myReader.Close()
                    Catch ex As Exception

                    Finally
                        myReader.Close()
                        myReader.Dispose()
                    End Try
                End If
                If FileDate < m_SentOn Then
                    Dim myWriter As StreamWriter = Nothing
                    Try
                        myWriter = New StreamWriter(TsLastProcessedSent, False)
                        myWriter.WriteLine(m_SentOn & "," & m_EntryID & "," & m_StoreID)
                    Catch ex As Exception

                    Finally
                        If myWriter IsNot Nothing Then
                            myWriter.Close()
                            myWriter.Dispose()
                        End If
                    End Try

                End If
            End If
        Catch ex As Exception
            MyDebug.HandleError(ex, "WriteEmailToQue")
        End Try
    End Sub
End Class
