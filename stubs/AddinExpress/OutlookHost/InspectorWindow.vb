' Stands in for Outlook's inspector window: one mail, appointment or contact with its fields, Send (an
' unsent mail), Save and Close, and the add-in's inspector forms beside it. The window shows the item as
' it is now (what the add-in puts into it too) and writes back only what the person changed. It follows
' its Inspector: it comes up on Activate and goes when the Inspector closes (after Send, or when the
' add-in closes it).
Imports AddinExpress.OL

Namespace OutlookHost

    Public Class InspectorWindow
        Inherits Form

        Private ReadOnly m_App As Olk.Application
        Private ReadOnly m_Inspector As Olk.Inspector
        Private ReadOnly m_Item As Object
        Private ReadOnly m_Managers As List(Of ADXOlFormsManager)
        Private ReadOnly m_Fields As New TableLayoutPanel With {.Dock = DockStyle.Top, .ColumnCount = 2, .AutoSize = True}
        Private ReadOnly m_Body As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Both, .AcceptsReturn = True}
        Private ReadOnly m_FormArea As New Panel With {.Dock = DockStyle.Right, .Width = 460, .Visible = False}
        Private ReadOnly m_Boxes As New Dictionary(Of String, Control)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>The item's value each box last showed: a box whose text differs was changed by the person.</summary>
        Private ReadOnly m_Shown As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_Refresh As New Timer With {.Interval = 500}
        Private m_Closed As Boolean

        Public Sub New(app As Olk.Application, inspector As Olk.Inspector, managers As List(Of ADXOlFormsManager))
            m_App = app
            m_Inspector = inspector
            m_Item = inspector.CurrentItem
            m_Managers = managers
            Text = inspector.Caption
            Size = New Size(1000, 700)
            Dim isMail = TypeOf m_Item Is Olk._MailItem
            Dim isUnsent = isMail AndAlso Not DirectCast(m_Item, Olk._MailItem).Sent
            Dim tools As New ToolStrip
            If isUnsent Then tools.Items.Add("Send", Nothing, Sub() SendItem())
            tools.Items.Add("Save", Nothing, Sub() SaveItem())
            tools.Items.Add("Close", Nothing, Sub() Close())
            If isMail Then
                If Not isUnsent Then AddField("From", "SenderName", True)
                AddField("To", "To", Not isUnsent)
                AddField("Cc", "CC", Not isUnsent)
                AddField("Subject", "Subject", Not isUnsent)
            ElseIf TypeOf m_Item Is Olk._ContactItem Then
                ' A contact shows only these fourteen properties, far fewer than Outlook's contact
                ' form offers. A property the item lacks shows as an empty box, because Value
                ' returns "" on any error.
                For Each prop In {"FirstName", "LastName", "CompanyName", "Email1Address", "Email2Address", "Email3Address",
                                  "BusinessTelephoneNumber", "HomeTelephoneNumber", "MobileTelephoneNumber", "BusinessAddressStreet",
                                  "BusinessAddressCity", "BusinessAddressState", "BusinessAddressPostalCode", "BusinessAddressCountry"}
                    AddField(prop, prop, False)
                Next
            Else
                ' Any item that is neither a mail nor a contact gets only these four fields
                ' besides the body. Outlook's appointment form also has attendees, a reminder and
                ' an all-day switch.
                AddField("Subject", "Subject", False)
                AddField("Location", "Location", False)
                AddField("Start", "Start", False)
                AddField("End", "End", False)
            End If
            m_Boxes("Body") = m_Body
            m_Body.ReadOnly = isMail AndAlso Not isUnsent
            ShowItem()
            AddHandler m_Refresh.Tick, Sub() ShowItem()
            m_Refresh.Start()
            m_Fields.TabIndex = 0
            m_Body.TabIndex = 1
            Controls.Add(m_Body)
            Controls.Add(m_FormArea)
            Controls.Add(m_Fields)
            Controls.Add(tools)
            AddHandler m_Inspector.InspectorActivate, AddressOf Inspector_Activate
            AddHandler m_Inspector.InspectorClose, AddressOf Inspector_Close
        End Sub

        Private Sub AddField(label As String, prop As String, readOnlyField As Boolean)
            Dim box As New TextBox With {.ReadOnly = readOnlyField, .Width = 420, .Anchor = AnchorStyles.Left Or AnchorStyles.Right}
            m_Fields.Controls.Add(New Label With {.Text = label, .AutoSize = True, .Anchor = AnchorStyles.Left})
            m_Fields.Controls.Add(box)
            m_Boxes(prop) = box
        End Sub

        Private Function Value(prop As String) As String
            Try
                Return CStr(CallByName(m_Item, prop, CallType.Get))
            Catch
                Return ""
            End Try
        End Function

        ''' <summary>Shows the item's values as they are now in the boxes the person has not changed.</summary>
        Private Sub ShowItem()
            For Each pair In m_Boxes
                If m_Shown.ContainsKey(pair.Key) AndAlso pair.Value.Text <> m_Shown(pair.Key) Then Continue For
                m_Shown(pair.Key) = Value(pair.Key)
                If pair.Value.Text <> m_Shown(pair.Key) Then pair.Value.Text = m_Shown(pair.Key)
            Next
        End Sub

        ''' <summary>Writes what the person changed back to the item.</summary>
        Private Sub ApplyEdits()
            For Each pair In m_Boxes.Where(Function(p) Not DirectCast(p.Value, TextBox).ReadOnly)
                If pair.Value.Text = m_Shown(pair.Key) Then Continue For
                If pair.Key = "Start" OrElse pair.Key = "End" Then
                    CallByName(m_Item, pair.Key, CallType.Let, CDate(pair.Value.Text))
                Else
                    CallByName(m_Item, pair.Key, CallType.Let, pair.Value.Text)
                End If
                m_Shown(pair.Key) = pair.Value.Text
            Next
        End Sub

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            m_FormArea.Visible = True
            Dim type = If(TypeOf m_Item Is Olk._MailItem, Olk.OlItemType.olMailItem, If(TypeOf m_Item Is Olk._AppointmentItem, Olk.OlItemType.olAppointmentItem, Olk.OlItemType.olContactItem))
            For Each manager In m_Managers
                manager.ShowForms(m_Inspector, True, type, m_FormArea, m_FormArea)
            Next
            m_FormArea.Visible = m_FormArea.Controls.Cast(Of Control).Any(Function(c) c.Visible)
            Dim first = m_Boxes.Values.Cast(Of TextBox).FirstOrDefault(Function(b) Not b.ReadOnly)
            If first IsNot Nothing Then ActiveControl = first
        End Sub

        Protected Overrides Sub OnActivated(e As EventArgs)
            MyBase.OnActivated(e)
            If Not m_Closed AndAlso m_App.ActiveInspector() IsNot m_Inspector Then m_Inspector.Activate()
        End Sub

        Private Sub Inspector_Activate()
            If IsHandleCreated AndAlso Not InvokeRequired AndAlso Not ContainsFocus Then
                Me.Activate()
            End If
        End Sub

        Private Sub SendItem()
            Try
                ApplyEdits()
                DirectCast(m_Item, Olk._MailItem).Send()
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "Send", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Private Sub SaveItem()
            Try
                ApplyEdits()
                CallByName(m_Item, "Save", CallType.Method)
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "Save", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            m_Refresh.Stop()
            If Not m_Closed Then
                m_Closed = True
                ' Closing the window discards every edit not yet written by Save or Send. Outlook,
                ' by contrast, asks whether to save a changed item before it closes.
                m_Inspector.Close(Olk.OlInspectorClose.olDiscard)
            End If
            MyBase.OnFormClosing(e)
        End Sub

        Private Sub Inspector_Close()
            If InvokeRequired Then
                BeginInvoke(New Action(AddressOf Inspector_Close))
                Return
            End If
            RemoveHandler m_Inspector.InspectorActivate, AddressOf Inspector_Activate
            RemoveHandler m_Inspector.InspectorClose, AddressOf Inspector_Close
            For Each manager In m_Managers
                manager.CloseForms(m_Inspector)
            Next
            m_Closed = True
            If Not IsDisposed Then Close()
        End Sub

    End Class

End Namespace
