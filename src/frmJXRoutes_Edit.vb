' Edits one inbox routing rule in a modal dialog. The caller fills the public properties (route
' type, route ID, the existing rules table, address, client, search words) before showing it, and
' reads them back after an OK result. On load, LoadSetup uses RouteType to pick which controls are
' shown, copies the properties into them and loads a matching HTML help page into the browser
' pane. Save runs IsValid, which copies the controls back into the properties and checks the
' values for that route type. It then looks for clashes among the other rows of CurrentRoutes and
' asks the data provider whether the address is already in use, and sets DialogResult to OK only
' when every check passes. The client search writes its selection through the data provider at
' once, separately from Save.
Imports System.Text
Imports System.Data.SqlClient
Public Class frmJXRoutes_Edit
    ''' <summary>
    ''' A RouteID of 0 marks a new route. It picks the "New" title on load and is passed to the
    ''' provider's in-use check. The conflict scans skip rows whose RouteID equals it, so for a new
    ''' route they skip nothing unless a row also has ID 0.
    ''' </summary>
    Private m_RouteID As Long = 0
    Private m_RouteType As String = ""
    ''' <summary>
    ''' Backs CurrentRoutes. The conflict scans read its RouteID, RouteType, EmailAddress and
    ''' SearchWords columns.
    ''' </summary>
    Private m_DT As New DataTable
    Private m_Dirty As Boolean = False
    ''' <summary>
    ''' Set by the caller when editing, or by the client search. IsValid rejects 0 for every route
    ''' type that needs a client.
    ''' </summary>
    Private m_RouteToClientID As Long = 0
    Private m_EmailAddress As String = ""
    Private m_SearchWords As String = ""
    Private m_LastWordBeforePhone As String = ""
    Private m_ClientName As String = ""
    Private m_ConnectionString As String = AddinModule.s_ConnectionString
    ''' <summary>
    ''' The form's background color as an HTML color string (a color name or a #RRGGBB value). Each
    ''' help page uses it as its body color so the page blends with the form.
    ''' </summary>
    Private ReadOnly Property ThisBackColor As String
        Get
            Return System.Drawing.ColorTranslator.ToHtml(BackColor)
        End Get
    End Property

    Public Property CurrentRoutes() As DataTable
        Get
            Return m_DT
        End Get
        Set(value As DataTable)
            m_DT = value
        End Set
    End Property

    Public Property RouteType() As String
        Get
            Return m_RouteType
        End Get
        Set(value As String)
            m_RouteType = value
        End Set
    End Property

    Public Property RouteID() As Long
        Get
            Return m_RouteID
        End Get
        Set(value As Long)
            m_RouteID = value
        End Set
    End Property

    Public Property RouteToClientID() As Long
        Get
            Return m_RouteToClientID
        End Get
        Set(value As Long)
            m_RouteToClientID = value
        End Set
    End Property

    Public Property EmailAddress() As String
        Get
            Return m_EmailAddress
        End Get
        Set(value As String)
            m_EmailAddress = value
        End Set
    End Property

    Public Property SearchWords() As String
        Get
            ' Normalizes the list on read. For example, "Newsletter; workshop " becomes
            ' "Newsletter;workshop". Only one space directly after a semicolon is removed, so "a;
            ' b" reads back as "a; b". Trim affects only the ends of the whole string.
            If m_SearchWords.Contains(";") Then
                Return Replace(m_SearchWords, "; ", ";").Trim
            Else
                Return m_SearchWords.Trim
            End If
        End Get
        Set(value As String)
            m_SearchWords = value
        End Set
    End Property
    Public Property LastWordBeforePhone() As String
        Get
            Return m_LastWordBeforePhone
        End Get
        Set(value As String)
            m_LastWordBeforePhone = value
        End Set
    End Property
    Public Property ClientName() As String
        Get
            Return m_ClientName
        End Get
        Set(value As String)
            m_ClientName = value
        End Set
    End Property
    ''' <summary>
    ''' Each help page is a small HTML body built with the form's background color. LoadSetup
    ''' assigns exactly one of them to WebBrowser1.DocumentText, chosen by RouteType.
    ''' </summary>
    Private ReadOnly Property HTML_Welcome() As String
        Get
            Dim SB As New StringBuilder
            SB.Append("<body bgcolor=""" & ThisBackColor & """>")
            SB.Append("<b><font face=""Verdana"" size=""1"">")
            SB.Append("<b>Welcome to Ixrenia Routing</b><hr>")
            SB.Append("Here you can override the how the add-in imports emails by:")
            SB.Append("<ul>")
            SB.Append("<li>Blocking emails from specific email addresses or domains</li>")
            SB.Append("<li>Route emails from a given email addresses or domain to a specific client</li>")
            SB.Append("<li>Route emails with certain text in the subject to specific clients</li>")
            SB.Append("<li>Route voice email messages from your phone provider to the Ixrenia client</li>")
            SB.Append("</ul>")
            SB.Append("To get started click the Add New Ixrenia Routing Rule button...</font></body>")
            Return SB.ToString
        End Get
    End Property
    Private ReadOnly Property HTML_BlockDomain() As String
        Get

            Dim SB As New StringBuilder
            SB.Append("<body bgcolor=""" & ThisBackColor & """>")
            SB.Append("<b><font face=""Verdana"" size=""1"">")
            SB.Append("<b>Block By Domain</b><hr>")
            SB.Append("This allows you to block all emails from a domain.<br>")
            SB.Append("What is the domain?<blockquote>")
            SB.Append("If the email address is 'someone@SomeDomain.com' then ")
            SB.Append("the domain would be '@SomeDomain.com'.")
            SB.Append("</blockquote>")
            SB.Append("Here's how it works:")
            SB.Append("<blockquote>Say you have a Ixrenia contact that has a classification of email or")
            SB.Append(" client, but do not want any of their emails getting imported into Ixrenia. ")
            SB.Append("Then you can use this feature to block all emails from the domain '@SomeDomain.com'.")
            SB.Append("</blockquote></font></body>")
            Return SB.ToString
        End Get
    End Property
    Private ReadOnly Property HTML_BlockAddress() As String
        Get
            Dim SB As New StringBuilder
            SB.Append("<body bgcolor=""" & ThisBackColor & """>")
            SB.Append("<b><font face=""Verdana"" size=""1"">")

            SB.Append("<b>Block By Email Address</b><hr>")
            SB.Append("This allows you to block all emails from an email address.<br>")
            SB.Append("Here's how it works:")
            SB.Append("<blockquote>Say you have a Ixrenia contact that has a classification of email or")
            SB.Append(" client, but do not want any of their emails from a specific address imported into Ixrenia.  ")
            SB.Append("Then you can use this feature to block the email from that email address.")
            SB.Append("</blockquote></font></body>")
            Return SB.ToString
        End Get
    End Property
    Private ReadOnly Property HTML_BlockCC() As String
        Get
            Dim SB As New StringBuilder
            SB.Append("<body bgcolor=""" & ThisBackColor & """>")
            SB.Append("<b><font face=""Verdana"" size=""1"">")

            SB.Append("<b>Block Emails You Are Copied On</b><hr>")
            SB.Append("This allows you to block all emails that you are copied on.<br>")
            SB.Append("Here's how it works:")
            SB.Append("<blockquote>Your client sends an email and copies multiple people in your office. ")
            SB.Append(" With this option on, only the person that the email was sent to will import ")
            SB.Append(" the email into Ixrenia, preventing multiple actions for the same email.")
            SB.Append("</blockquote></font></body>")
            Return SB.ToString
        End Get
    End Property
    Private ReadOnly Property HTML_RouteByAddress() As String
        Get
            Dim SB As New StringBuilder
            SB.Append("<body bgcolor=""" & ThisBackColor & """>")
            SB.Append("<b><font face=""Verdana"" size=""1"">")

            SB.Append("<b>Route By Email Address</b><hr>")
            SB.Append("This allows you to route a specific email address to a specific client.<br>")
            SB.Append("Here's how it works:")
            SB.Append("<blockquote>If you would like all emails from joe@gmail.com to be saved to the John Doe record,")
            SB.Append(" enter joe@gmail.com in Email Address To Route. Then use the binoculars button to populate")
            SB.Append(" John Doe's name in the Route To This Client field.  Any emails you receive from joe@gmail.com")
            SB.Append(" after you click Save & Close will be saved to John Doe’s record.</blockquote></font></body>")
            Return SB.ToString
        End Get
    End Property

    Private ReadOnly Property HTML_RouteByDomain() As String
        Get
            Dim SB As New StringBuilder
            SB.Append("<body bgcolor=""" & ThisBackColor & """>")
            SB.Append("<b><font face=""Verdana"" size=""1"">")

            SB.Append("<b>Route By Domain</b><hr>")
            SB.Append("This allows you to route all emails from a domain to a specific client.<br>")
            SB.Append("What is the domain?<blockquote>")
            SB.Append("If the email address is 'someone@SomeDomain.com' then ")
            SB.Append("the domain would be '@SomeDomain.com'.")
            SB.Append("</blockquote>")
            SB.Append("Here's how it works:")
            SB.Append("<blockquote>Say you have a Ixrenia contact that is a vendor and you want all of their emails ")
            SB.Append(" assigned to the same client without adding all of their email addresses into Ixrenia.")
            SB.Append("  Enter their domain, select the client using the search button and save it. ")
            SB.Append(" Now all emails from that domain will be assigned to your selected client.")
            SB.Append("</blockquote></font></body>")
            Return SB.ToString
        End Get
    End Property

    Private ReadOnly Property HTML_RouteBySubject() As String
        Get

            Dim SB As New StringBuilder
            SB.Append("<body bgcolor=""" & ThisBackColor & """>")
            SB.Append("<b><font face=""Verdana"" size=""1"">")

            SB.Append("<b>Route By Subject</b><hr>")
            ' The semicolon-separated format described on this page is the one IsSubjectTextUsed
            ' splits on when checking for conflicts.
            SB.Append("If the subject contains the text you specifiy then route the email to the specified client.<br>")
            SB.Append("Here's how it works:")
            SB.Append("<blockquote>Say you want all emails that contain the words 'Newsletter' or 'workshop' to go to a certain client.  ")
            SB.Append("Then you would enter: Newsletter;workshop into the text box above and save it.  ")
            SB.Append("Now any emails that contain either of those words will go to the client you specified.  ")
            SB.Append("</blockquote></font></body>")
            Return SB.ToString
        End Get
    End Property
    Private ReadOnly Property HTML_RoutePhone() As String
        Get
            Dim SB As New StringBuilder
            SB.Append("<body bgcolor=""" & ThisBackColor & """>")
            SB.Append("<b><font face=""Verdana"" size=""1"">")

            SB.Append("<b>Route By Phone</b><hr>")
            SB.Append("If your phone provider sends you voice mails via email then you can use this to import the email to the correct client<br>")
            SB.Append("Here's how it works:")
            SB.Append("<blockquote>When you receive and email from your phone provider Ixrenia will parse out the phone ")
            SB.Append("number and get the first client it finds with that phone number.  ")
            SB.Append("It will then handle the voice mail just like a regular email, creating an action for that client.")
            SB.Append("  The email must be sent from an email address and the phone number must be in the subject line for this to work.")
            SB.Append("</blockquote></font></body>")
            Return SB.ToString
        End Get
    End Property
    ''' <summary>
    ''' Both group boxes are hidden first, so only the one LoadSetup re-shows for the current
    ''' RouteType is visible. An unrecognized RouteType leaves both hidden.
    ''' </summary>
    Private Sub frmRules_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gbRouteBy.Visible = False
        gbPhone.Visible = False

        ' The title depends only on RouteID: 0 means a new rule, anything else an edit.
        If RouteID() = 0 Then
            Me.Text = "New - Ixrenia Inbox Routing"
        Else
            Me.Text = "Edit - Ixrenia Inbox Routing"
        End If
        LoadSetup()

    End Sub
    ''' <summary>
    ''' Lays out the form for the current RouteType and fills the visible fields from the public
    ''' properties.
    ''' </summary>
    Private Sub LoadSetup()

        ' The route group is placed exactly over the phone group. The two layouts share one spot
        ' and only one is ever visible.
        gbRouteBy.Top = gbPhone.Top
        gbRouteBy.Left = gbPhone.Left

        ' All fields are cleared first, so fields unused by this RouteType stay empty. This
        ' matters for RouteBySubject: IsValid reads the hidden txtRouteByText into EmailAddress,
        ' which stays empty and so skips the provider's address check.
        txtPhoneAddress.Text = ""
        txtAfterText.Text = ""
        txtSubject.Text = ""
        txtClient.Text = ""
        txtRouteByText.Text = ""
        Select Case RouteType()
            Case "BlockDomain"
                gbPhone.Visible = False
                pnlClient.Visible = False
                pnlRouteAddress.Visible = True
                pnlSubjectContains.Visible = False
                ' The block layouts hide the client row, so the group is 75 high. Layouts that
                ' show pnlClient use 105.
                gbRouteBy.Height = 75
                gbRouteBy.Visible = True
                gbRouteBy.Text = "Block By Domain"
                lblRouteBySender.Text = "Domain To Block"
                txtRouteByText.Focus()
                txtRouteByText.Text = EmailAddress()
                WebBrowser1.DocumentText = HTML_BlockDomain()
            Case "BlockAddress"
                gbPhone.Visible = False
                pnlClient.Visible = False
                pnlRouteAddress.Visible = True
                pnlSubjectContains.Visible = False
                gbRouteBy.Height = 75
                gbRouteBy.Visible = True
                gbRouteBy.Text = "Block By Email Address"
                lblRouteBySender.Text = "Email Address To Block"
                txtRouteByText.Focus()
                WebBrowser1.DocumentText = HTML_BlockAddress()
                txtRouteByText.Text = EmailAddress()

            Case "RouteByAddress"
                gbPhone.Visible = False
                pnlRouteAddress.Visible = True
                pnlClient.Visible = True
                pnlSubjectContains.Visible = False
                gbRouteBy.Height = 105
                gbRouteBy.Visible = True
                gbRouteBy.Text = "Route By Email Address"
                lblRouteBySender.Text = "Email Address To Route"
                txtRouteByText.Focus()
                txtClient.Text = ClientName()
                txtRouteByText.Text = EmailAddress()
                WebBrowser1.DocumentText = HTML_RouteByAddress()

            Case "RouteByDomain"
                gbPhone.Visible = False

                pnlClient.Visible = True
                pnlRouteAddress.Visible = True
                pnlSubjectContains.Visible = False
                gbRouteBy.Height = 105
                gbRouteBy.Visible = True
                gbRouteBy.Text = "Route By Domain"
                lblRouteBySender.Text = "Domain To Route"
                txtRouteByText.Focus()
                txtClient.Text = ClientName()
                txtRouteByText.Text = EmailAddress()
                WebBrowser1.DocumentText = HTML_RouteByDomain()

            Case "RouteBySubject"

                gbPhone.Visible = False
                pnlClient.Visible = True
                pnlRouteAddress.Visible = False
                pnlSubjectContains.Visible = True
                ' The address panel is hidden here, so the subject panel is moved into its slot
                ' with the same height.
                pnlSubjectContains.Top = pnlRouteAddress.Top
                pnlSubjectContains.Height = pnlRouteAddress.Height
                gbRouteBy.Height = 105
                gbRouteBy.Visible = True
                gbRouteBy.Text = "Route By Subject"
                txtClient.Text = ClientName()
                txtSubject.Text = SearchWords()
                WebBrowser1.DocumentText = HTML_RouteBySubject()
                pnlSubjectContains.Focus()
                txtSubject.Focus()

            Case "RoutePhone"
                ' Phone routing uses its own group box with the sender address and the word before
                ' the number. The route group and client panel are hidden.
                gbPhone.Visible = True
                pnlClient.Visible = False
                pnlSubjectContains.Visible = False
                gbRouteBy.Visible = False
                txtPhoneAddress.Focus()
                WebBrowser1.DocumentText = HTML_RoutePhone()
                txtPhoneAddress.Text = EmailAddress()
                txtAfterText.Text = LastWordBeforePhone()
            Case "BlockCC"
                gbPhone.Visible = False
                pnlClient.Visible = False
                pnlRouteAddress.Visible = True
                pnlSubjectContains.Visible = False
                gbRouteBy.Height = 75
                gbRouteBy.Visible = True
                gbRouteBy.Text = "Block Emails You Are Copied On"
                lblRouteBySender.Text = "Your Email Address"
                txtRouteByText.Focus()
                WebBrowser1.DocumentText = HTML_BlockCC()
                ' If no address was supplied, BlockCC defaults to the current user's address. IIf
                ' evaluates both arguments before choosing; it does not short-circuit.
                txtRouteByText.Text = IIf(EmailAddress() = "", AddinModule.s_CurrentUserAddress, EmailAddress())

        End Select
        WebBrowser1.Update()
    End Sub


    Private Sub cmdSearchClient_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSearchClient.Click
        ' Opens the client search as a modal child of this form and reads its selection only when
        ' it returns OK.
        Using Search As New frmClientSearch
            If Search.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                txtClient.Text = Search.ClientName()
                RouteToClientID = Search.ID
                ' This provider call runs as soon as a client is picked. Closing the form later
                ' with Cancel does not undo it.
                AddinModule.DataProvider.Email_RoutingingRulesInsertRouteToClient(Search.ClientName, Search.ID)
            End If
        End Using
    End Sub

    Private Sub tsClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsClose.Click
        ' Setting DialogResult on a modally shown form closes it. The caller sees Cancel and the
        ' properties may hold partly edited values.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' When IsValid fails, the form stays open and ErrorProvider icons mark the fields that need
    ''' attention.
    ''' </summary>
    Private Sub tsSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsSave.Click
        If IsValid() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub
    ''' <summary>
    ''' ReturnValue is true once any error has been found, and the function returns its negation.
    ''' Per-type checks run first, then the scans of CurrentRoutes, then the provider's address
    ''' check.
    ''' </summary>
    Private Function IsValid() As Boolean
        Dim ReturnValue As Boolean = False
        Dim T As String = ""
        ' Clears the error icons from the previous Save attempt so that only current problems are
        ' shown.
        ErrorProvider1.Clear()
        Select Case RouteType()
            Case "BlockDomain"
                ' These assignments copy the typed values into the properties before checking. The
                ' caller therefore sees the edited values even if validation fails.
                EmailAddress() = txtRouteByText.Text
                ' A domain must start with "@" and contain a dot. For example, "@x.com" passes,
                ' while "x.com" and "@x" fail. Or does not short-circuit, so both tests always
                ' run.
                If EmailAddress.StartsWith("@") = False Or EmailAddress.Contains(".") = False Then
                    ErrorProvider1.SetError(txtRouteByText, "Please enter a domain e.g. @somedomain.com")
                    ReturnValue = True
                    Exit Select
                End If
                ' For a blocked domain, IsEmailAddressUsed scans the other address rules for any
                ' address ending in this domain.
                T = IsEmailAddressUsed()

                If T = "" Then
                Else
                    ErrorProvider1.SetError(txtRouteByText, T)
                    ReturnValue = True
                    Exit Select
                End If

            Case "BlockAddress"
                EmailAddress() = txtRouteByText.Text
                If EmailAddress.Contains("@") = False Or EmailAddress.Contains(".") = False Then
                    ErrorProvider1.SetError(txtRouteByText, "Please enter a valid email address")
                    ReturnValue = True
                    Exit Select
                End If

                ' For a blocked address, IsDomainUsed compares the part from "@" onward against
                ' the existing domain rules.
                T = IsDomainUsed()

                If T = "" Then
                Else
                    ErrorProvider1.SetError(txtRouteByText, T)
                    ReturnValue = True
                    Exit Select
                End If
            ' BlockCC has only the format check here. It is not scanned against CurrentRoutes,
            ' only against the provider check after the Select.
            Case "BlockCC"
                EmailAddress() = txtRouteByText.Text
                If EmailAddress.Contains("@") = False Or EmailAddress.Contains(".") = False Then
                    ErrorProvider1.SetError(txtRouteByText, "Please enter a valid email address")
                    ReturnValue = True
                    Exit Select
                End If
            Case "RouteByAddress"
                ClientName() = txtClient.Text
                EmailAddress() = txtRouteByText.Text
                ' In the routing cases, the address test and the client test both run before
                ' exiting, so both errors can show at once. The conflict scan runs only if both
                ' pass.
                If EmailAddress.Contains("@") = False Or EmailAddress.Contains(".") = False Then
                    ErrorProvider1.SetError(txtRouteByText, "Please enter a valid email address")
                    ReturnValue = True
                End If

                ' RouteToClientID changes on this form only through the client search. An edited
                ' route keeps the ID the caller supplied.
                If RouteToClientID() = 0 Then
                    ErrorProvider1.SetError(txtClient, "Please select a client to route the email to")
                    ReturnValue = True
                End If
                If ReturnValue = True Then
                    Exit Select
                End If

                T = IsDomainUsed()

                If T = "" Then
                Else
                    ErrorProvider1.SetError(txtRouteByText, T)
                    ReturnValue = True
                    Exit Select
                End If
            Case "RouteByDomain"
                ClientName() = txtClient.Text
                EmailAddress() = txtRouteByText.Text
                If EmailAddress.StartsWith("@") = False Or EmailAddress.Contains(".") = False Then
                    ErrorProvider1.SetError(txtRouteByText, "Please enter a domain e.g. @somedomain.com")
                    ReturnValue = True
                End If
                If RouteToClientID() = 0 Then
                    ErrorProvider1.SetError(txtClient, "Please select a client to route the email to")
                    ReturnValue = True
                End If
                If ReturnValue = True Then
                    Exit Select
                End If
                T = IsEmailAddressUsed()
                If T = "" Then
                Else
                    ErrorProvider1.SetError(txtRouteByText, T)
                    ReturnValue = True
                    Exit Select
                End If

            Case "RouteBySubject"
                ClientName() = txtClient.Text
                ' The hidden txtRouteByText was cleared in LoadSetup, so EmailAddress is normally
                ' empty for subject routes and the provider check below is skipped.
                EmailAddress() = txtRouteByText.Text
                SearchWords() = txtSubject.Text
                If RouteToClientID() = 0 Then
                    ErrorProvider1.SetError(txtClient, "Please select a client to route the email to")
                    ReturnValue = True
                End If
                ' The length is taken from the normalized getter value. For example, "ab" fails,
                ' while "a;b" passes with three characters.
                If SearchWords.Length < 3 Then
                    ErrorProvider1.SetError(txtSubject, "Please enter search words (at least 3 letters)")
                    ReturnValue = True
                End If
                If ReturnValue = True Then
                    Exit Select
                End If
                T = IsSubjectTextUsed()
                If T = "" Then
                Else
                    ErrorProvider1.SetError(txtSubject, T)
                    ReturnValue = True
                    Exit Select
                End If
            ' Phone routes are not scanned against CurrentRoutes. Both field errors are reported
            ' together.
            Case "RoutePhone"

                EmailAddress() = txtPhoneAddress.Text
                LastWordBeforePhone() = txtAfterText.Text
                If EmailAddress.Contains("@") = False Or EmailAddress.Contains(".") = False Then
                    ErrorProvider1.SetError(txtPhoneAddress, "Please enter a valid email address")
                    ReturnValue = True
                End If
                If LastWordBeforePhone.Length = 0 Then
                    ErrorProvider1.SetError(txtAfterText, "Please enter the word before the phone number")
                    ReturnValue = True
                End If

        End Select
        ' The provider check runs only when every per-type check passed and an address is present.
        ' An unrecognized RouteType skips all per-type checks and reaches this step with whatever
        ' EmailAddress already held.
        If ReturnValue = False And EmailAddress() <> "" Then
            Dim UsedByEmail As String = ISEmailAlreadyUsed()
            If UsedByEmail <> "" Then
                ' The error is placed on whichever text box supplied the address for this route
                ' type.
                ErrorProvider1.SetError(If(RouteType() = "RoutePhone", txtPhoneAddress, txtRouteByText), UsedByEmail)
                ReturnValue = True
            End If
        End If
        Return Not (ReturnValue)
    End Function
    ''' <summary>
    ''' Returns a conflict message listing the new subject words already covered by another
    ''' RouteBySubject rule, or an empty string if there are none.
    ''' </summary>
    Private Function IsSubjectTextUsed() As String

        Dim ReturnValue As String = ""

        Try
            ' The normalized list is split on ";". A trailing ";" produces an empty word.
            Dim Words() As String = Me.SearchWords().Split(";")

            For Each R As DataRow In CurrentRoutes.Rows
                If R("RouteID") = RouteID() Then

                Else
                    If R("RouteType") = "RouteBySubject" Then
                        For Each Word As String In Words
                            ' The match is a case-insensitive substring test against the other
                            ' rule's whole SearchWords text. For example, the new word "work"
                            ' conflicts with an existing "workshop", and an empty word matches any
                            ' subject rule.
                            If R("SearchWords").ToString.ToLower.Contains(Word.ToLower) Then
                                If ReturnValue = "" Then
                                    ' The first match gets the full message, and later matches
                                    ' from the same row are appended as ";word". Exit For then
                                    ' stops after the first row that conflicts, so only that row's
                                    ' words are listed.
                                    ReturnValue = "Conflict: You have an existing route which uses the subject text: " & Word
                                Else
                                    ReturnValue &= ";" & Word
                                End If
                            End If
                        Next

                    End If
                    If ReturnValue <> "" Then Exit For
                End If

            Next

        Catch ex As Exception

        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Used by the domain rules. Returns a conflict message if any other BlockAddress or
    ''' RouteByAddress rule has an address inside the domain being saved.
    ''' </summary>
    Private Function IsEmailAddressUsed() As String
        Dim ReturnValue As String = ""
        Try
            For Each R As DataRow In CurrentRoutes.Rows
                If R("RouteID") = RouteID() Then
                Else
                    If R("RouteType") = "BlockAddress" Then
                        If R("EmailAddress").ToString.ToLower.EndsWith(Me.EmailAddress().ToLower()) Then
                            ReturnValue = "Conflict: You have an existing route which uses this domain." & vbCrLf & R("EmailAddress")
                        End If

                    Else
                        If R("RouteType") = "RouteByAddress" Then
                            If R("EmailAddress").ToString.ToLower.EndsWith(Me.EmailAddress().ToLower()) Then
                                ReturnValue = "Conflict: You have an existing route which uses this domain." & vbCrLf & R("EmailAddress")
                            End If
                        End If
                    End If
                    ' Stops at the first conflicting row. The message names that row's address.
                    If ReturnValue <> "" Then Exit For
                End If
            Next
        Catch ex As Exception

        End Try
        Return ReturnValue
    End Function
    ''' <summary>
    ''' Used by the address rules. Returns a conflict message if another BlockDomain or
    ''' RouteByDomain rule names the same domain as the address being saved.
    ''' </summary>
    Private Function IsDomainUsed() As String
        Dim ReturnValue As String = ""

        Dim D As String = ""
        Try
            D = Me.EmailAddress.Substring(Me.EmailAddress.IndexOf("@"))

            For Each R As DataRow In CurrentRoutes.Rows
                If R("RouteID") = RouteID() Then
                Else
                    If R("RouteType") = "BlockDomain" Then
                        ' The domain rule must match exactly, ignoring case. For example, "@X.com"
                        ' matches "@x.com", but "@mail.x.com" does not.
                        If R("EmailAddress").ToString.ToLower = D.ToLower Then
                            ReturnValue = "Conflict: You have an existing route which uses this domain." & vbCrLf & R("EmailAddress")
                        End If

                    Else
                        If R("RouteType") = "RouteByDomain" Then
                            If R("EmailAddress").ToString.ToLower = D.ToLower Then
                                ReturnValue = "Conflict: You have an existing route which uses this domain." & vbCrLf & R("EmailAddress")
                            End If
                        End If
                    End If
                    If ReturnValue <> "" Then Exit For
                End If
            Next
        Catch ex As Exception

        End Try

        Return ReturnValue
    End Function
    ''' <summary>
    ''' Asks the data provider whether this address is already used by another route for the current
    ''' employee, and returns the provider's answer as an error message.
    ''' </summary>
    Private Function ISEmailAlreadyUsed() As String
        Dim ReturnValue As String = ""
        ' With no address there is nothing to look up, so the check passes immediately.
        If EmailAddress() = "" Then Return ReturnValue

        Try
            Dim DS As New DataSet
            Dim Params As SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
            With Params
                .AddWithValue("@EmpID", AddinModule.s_EmpID)
                .AddWithValue("@RouteID", RouteID)
                If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                    .AddWithValue("@EmailAddress", EmailAddress & "," & EmailAddress.Substring(EmailAddress.IndexOf("@")))

                Else
                    .AddWithValue("@EmailAddress", EmailAddress)
                End If
            End With
            DS = AddinModule.DataProvider.Email_RoutingRulesEmailUsedInRoute(Params)

            Dim DA As New SqlDataAdapter
            ' Any row in the first returned table means the address is in use. The first column of
            ' the first row is shown as where it is used.
            If DS.Tables(0).Rows.Count > 0 Then
                ReturnValue = "Email Address Already Used In " & DS.Tables(0).Rows(0)(0)
            End If
        Catch ex As Exception
            ' A failed lookup, including a result with no tables, becomes a validation error, so
            ' Save is blocked rather than allowed.
            ReturnValue = "Unable to check whether this email address is already used: " & ex.Message
        End Try
        Return ReturnValue
    End Function

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        ' Help button: constructs FormHelp with this form's topic key. The handler keeps no
        ' reference to it after returning.
        Dim F As New FormHelp("Outlook.InboxRouting")
    End Sub
End Class
