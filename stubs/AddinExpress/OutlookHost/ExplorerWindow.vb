' Stands in for Outlook's main (explorer) window: the folder list with the add-in's module-area forms
' under it, the item list of the current folder with a reading pane and the add-in's form-area forms,
' and the add-in's task panes. The menus deliver a mail file into the Inbox, write a mail or an
' appointment, open, move and delete the selected item, switch folders and quit.
Imports AddinExpress.MSO
Imports AddinExpress.OL

Namespace OutlookHost

    Public Class ExplorerWindow
        Inherits Form

        Private ReadOnly m_App As Olk.Application
        Private ReadOnly m_Explorer As Olk.Explorer
        Private ReadOnly m_Addin As ADXAddinModule
        Private ReadOnly m_Profile As String
        Private ReadOnly m_Folders As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
        Private ReadOnly m_ModuleArea As New Panel With {.Dock = DockStyle.Fill}
        Private ReadOnly m_List As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False}
        Private ReadOnly m_Reading As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}
        Private ReadOnly m_FormArea As New Panel With {.Dock = DockStyle.Right, .Width = 460, .Visible = False}
        Private ReadOnly m_PaneArea As New Panel With {.Dock = DockStyle.Right, .Width = 380, .Visible = False}
        Private ReadOnly m_Status As New ToolStripStatusLabel
        Private ReadOnly m_PaneMenu As New ToolStripMenuItem("&Task panes")
        Private m_Items As Olk.Items
        Private m_Quitting As Boolean

        Public Sub New(app As Olk.Application, addin As ADXAddinModule, profile As String)
            m_App = app
            m_Explorer = app.ActiveExplorer()
            m_Addin = addin
            m_Profile = profile
            Text = "Outlook (host) - " & profile & If(addin Is Nothing, " - no add-in", "")
            Size = New Size(1200, 780)
            KeyPreview = True
            BuildLayout()
            AddHandler m_Explorer.FolderSwitch, AddressOf Explorer_FolderSwitch
            AddHandler m_Explorer.SelectionChange, AddressOf Explorer_SelectionChange
            AddHandler m_App.NewInspector, AddressOf App_NewInspector
            FillFolders()
            If m_Addin IsNot Nothing Then
                m_Addin.ConnectToHost(m_App, m_Profile)
                For Each pane In m_Addin.TaskPanes
                    AddHandler pane.VisibleChanged, Sub() ShowTaskPanes()
                    Dim p = pane
                    Dim entry As New ToolStripMenuItem(If(pane.Title = "", pane.ControlProgID, pane.Title)) With {.Checked = pane.Visible, .CheckOnClick = True}
                    AddHandler entry.CheckedChanged, Sub() p.Visible = entry.Checked
                    m_PaneMenu.DropDownItems.Add(entry)
                Next
            End If
        End Sub

        Private Sub BuildLayout()
            Dim menu As New MenuStrip
            Dim file As New ToolStripMenuItem("&File")
            file.DropDownItems.Add("&Deliver mail file to Inbox...", Nothing, Sub() DeliverMailFile())
            file.DropDownItems.Add("New &mail", Nothing, Sub() NewItem(Olk.OlItemType.olMailItem))
            file.DropDownItems.Add("New &appointment", Nothing, Sub() NewItem(Olk.OlItemType.olAppointmentItem))
            file.DropDownItems.Add("New &contact", Nothing, Sub() NewItem(Olk.OlItemType.olContactItem))
            file.DropDownItems.Add("&Refresh", Nothing, Sub() FillFolders())
            file.DropDownItems.Add("&Quit", Nothing, Sub() Close())
            Dim item As New ToolStripMenuItem("&Item")
            item.DropDownItems.Add("&Open", Nothing, Sub() OpenSelected())
            item.DropDownItems.Add("&Move to folder...", Nothing, Sub() MoveSelected())
            item.DropDownItems.Add("&Delete", Nothing, Sub() DeleteSelected())
            Dim view As New ToolStripMenuItem("&View")
            view.DropDownItems.Add(m_PaneMenu)
            menu.Items.AddRange({file, item, view})

            Dim left As New SplitContainer With {.Dock = DockStyle.Left, .Width = 300, .Orientation = Orientation.Horizontal, .SplitterDistance = 300}
            left.Panel1.Controls.Add(m_Folders)
            left.Panel2.Controls.Add(m_ModuleArea)
            Dim center As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal, .SplitterDistance = 320}
            center.Panel1.Controls.Add(m_List)
            center.Panel2.Controls.Add(m_Reading)
            m_List.Columns.Add("From / To", 200)
            m_List.Columns.Add("Subject", 320)
            m_List.Columns.Add("Date", 140)
            Dim status As New StatusStrip
            status.Items.Add(m_Status)

            Controls.Add(center)
            Controls.Add(m_FormArea)
            Controls.Add(m_PaneArea)
            Controls.Add(left)
            Controls.Add(status)
            Controls.Add(menu)
            MainMenuStrip = menu
            AddHandler m_Folders.AfterSelect, Sub(s, e) If e.Node.Tag IsNot m_Explorer.CurrentFolder Then m_Explorer.SetCurrentFolder(e.Node.Tag)
            AddHandler m_List.SelectedIndexChanged, Sub() m_Explorer.SetSelection(SelectedItems())
            AddHandler m_List.DoubleClick, Sub() OpenSelected()
        End Sub

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            If m_Explorer.CurrentFolder Is Nothing Then m_Explorer.CurrentFolder = m_App.Session.GetDefaultFolder(Olk.OlDefaultFolders.olFolderInbox)
            ShowFolder()
            For Each manager In FormsManagers()
                manager.RaisePaneShow(m_Explorer)
            Next
            ShowTaskPanes()
            m_App.RaiseStartup()
            If m_Addin IsNot Nothing Then m_Addin.RaiseStartupComplete()
            Program.Log("explorer open; start-up sequence done")
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If m_Addin IsNot Nothing AndAlso m_Addin.RaiseKeyDown(e.KeyValue) Then e.Handled = True
            MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            If Not m_Quitting Then
                m_Quitting = True
                If m_Addin IsNot Nothing Then m_Addin.RaiseBeginShutdown()
                ' Every open inspector is closed with its changes discarded and no prompt, whereas
                ' Outlook asks whether to save an edited item before it quits.
                For Each insp In m_App.Inspectors.ToList()
                    insp.Close(Olk.OlInspectorClose.olDiscard)
                Next
                m_App.RaiseQuit()
                If m_Addin IsNot Nothing Then m_Addin.DisconnectFromHost()
                Program.Log("quit")
            End If
            MyBase.OnFormClosing(e)
        End Sub

        Private Function FormsManagers() As List(Of ADXOlFormsManager)
            If m_Addin Is Nothing OrElse m_Addin.GetContainer() Is Nothing Then Return New List(Of ADXOlFormsManager)
            Return m_Addin.GetContainer().Components.OfType(Of ADXOlFormsManager)().ToList()
        End Function

        ' ---- folders and items ----

        Private Sub FillFolders()
            m_Folders.BeginUpdate()
            m_Folders.Nodes.Clear()
            For Each f As Olk.MAPIFolder In m_App.RootFolder.Folders
                m_Folders.Nodes.Add(FolderNode(f))
            Next
            m_Folders.ExpandAll()
            m_Folders.EndUpdate()
            SelectFolderNode(m_Folders.Nodes)
        End Sub

        Private Function FolderNode(folder As Olk.MAPIFolder) As TreeNode
            Dim node As New TreeNode(folder.Name) With {.Tag = folder}
            For Each child As Olk.MAPIFolder In folder.Folders
                node.Nodes.Add(FolderNode(child))
            Next
            Return node
        End Function

        Private Sub SelectFolderNode(nodes As TreeNodeCollection)
            For Each n As TreeNode In nodes
                If n.Tag Is m_Explorer.CurrentFolder Then m_Folders.SelectedNode = n
                SelectFolderNode(n.Nodes)
            Next
        End Sub

        Private Sub Explorer_FolderSwitch()
            If InvokeRequired Then
                BeginInvoke(New Action(AddressOf Explorer_FolderSwitch))
                Return
            End If
            ShowFolder()
            SelectFolderNode(m_Folders.Nodes)
            For Each manager In FormsManagers()
                manager.FolderSwitched(m_Explorer, m_Explorer.CurrentFolder)
            Next
        End Sub

        ''' <summary>Lists the current folder and shows the add-in's forms for its item type.</summary>
        Private Sub ShowFolder()
            Dim folder = m_Explorer.CurrentFolder
            If m_Items IsNot Nothing Then
                RemoveHandler m_Items.ItemAdd, AddressOf Items_Changed
                RemoveHandler m_Items.ItemChange, AddressOf Items_Changed
                RemoveHandler m_Items.ItemRemove, AddressOf Items_Removed
            End If
            m_Items = folder.Items
            AddHandler m_Items.ItemAdd, AddressOf Items_Changed
            AddHandler m_Items.ItemChange, AddressOf Items_Changed
            AddHandler m_Items.ItemRemove, AddressOf Items_Removed
            FillList()
            m_FormArea.Visible = True
            For Each manager In FormsManagers()
                manager.ShowForms(m_Explorer, False, folder.DefaultItemType, m_ModuleArea, m_FormArea)
            Next
            m_FormArea.Visible = m_FormArea.Controls.Cast(Of Control).Any(Function(c) c.Visible)
        End Sub

        Private Sub Items_Changed(item As Object)
            Items_Removed()
        End Sub

        Private Sub Items_Removed()
            If IsDisposed OrElse Not IsHandleCreated Then Return
            BeginInvoke(New Action(AddressOf FillList))
        End Sub

        Private Sub FillList()
            Dim selected = SelectedItems()
            m_List.BeginUpdate()
            m_List.Items.Clear()
            For Each item In m_Items
                Dim row As New ListViewItem({Who(item), Field(item, "Subject"), DateOf(item)}) With {.Tag = item}
                m_List.Items.Add(row)
                row.Selected = selected.Contains(item)
            Next
            m_List.EndUpdate()
            m_Status.Text = m_Explorer.CurrentFolder.Name & ": " & m_List.Items.Count & " item(s)" & If(m_Addin Is Nothing, "; no add-in loaded", "")
            ShowReading()
        End Sub

        Private Shared Function Field(item As Object, name As String) As String
            Try
                Return CStr(CallByName(item, name, CallType.Get))
            Catch
                Return ""
            End Try
        End Function

        Private Function Who(item As Object) As String
            If TypeOf item Is Olk._MailItem Then Return If(OwnMailFolder(), Field(item, "To"), Field(item, "SenderName"))
            If TypeOf item Is Olk._AppointmentItem Then Return Field(item, "Location")
            Return Field(item, "FullName")
        End Function

        ''' <summary>Sent Items, Outbox and Drafts list whom a mail goes to; other folders, who sent it.</summary>
        Private Function OwnMailFolder() As Boolean
            Dim ns = m_App.Session
            Return {Olk.OlDefaultFolders.olFolderSentMail, Olk.OlDefaultFolders.olFolderOutbox, Olk.OlDefaultFolders.olFolderDrafts}.Any(Function(k) ns.GetDefaultFolder(k) Is m_Explorer.CurrentFolder)
        End Function

        Private Shared Function DateOf(item As Object) As String
            If TypeOf item Is Olk._AppointmentItem Then Return Field(item, "Start")
            If TypeOf item Is Olk._MailItem Then Return Field(item, If(DirectCast(item, Olk._MailItem).Sent, "ReceivedTime", "LastModificationTime"))
            Return Field(item, "LastModificationTime")
        End Function

        Private Function SelectedItems() As List(Of Object)
            Return m_List.SelectedItems.Cast(Of ListViewItem).Select(Function(r) r.Tag).ToList()
        End Function

        Private Sub Explorer_SelectionChange()
            If InvokeRequired Then
                BeginInvoke(New Action(AddressOf Explorer_SelectionChange))
                Return
            End If
            ShowReading()
            For Each manager In FormsManagers()
                manager.SelectionChanged(m_Explorer)
            Next
        End Sub

        Private Sub ShowReading()
            Dim item = SelectedItems().FirstOrDefault()
            m_Reading.Text = If(item Is Nothing, "", Field(item, "Subject") & vbCrLf & vbCrLf & Field(item, "Body"))
        End Sub

        ' ---- commands ----

        Private Sub DeliverMailFile()
            Using dlg As New OpenFileDialog With {.Title = "Deliver a mail file to the Inbox", .Filter = "Mail files (*.eml)|*.eml|All files (*.*)|*.*"}
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
                Try
                    Dim mail = MailFile.Deliver(m_App, dlg.FileName)
                    Program.Log("delivered " & dlg.FileName & " as " & mail.EntryID)
                Catch ex As Exception
                    MessageBox.Show(Me, ex.Message, "Deliver mail", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End Using
        End Sub

        Private Sub NewItem(type As Olk.OlItemType)
            Dim item = m_App.CreateItem(type)
            If type = Olk.OlItemType.olAppointmentItem Then
                Dim start = Today.AddHours(Math.Ceiling(Now.TimeOfDay.TotalHours * 2) / 2)
                item.Start = start
                item.End = start.AddMinutes(30)
            End If
            item.Display()
        End Sub

        Private Sub OpenSelected()
            Dim item = SelectedItems().FirstOrDefault()
            If item IsNot Nothing Then m_App.OpenItem(item)
        End Sub

        Private Sub MoveSelected()
            Dim items = SelectedItems()
            If items.Count = 0 Then Return
            Dim target = PickFolder()
            If target Is Nothing Then Return
            For Each item In items
                item.Move(target)
            Next
        End Sub

        Private Sub DeleteSelected()
            For Each item In SelectedItems()
                item.Delete()
            Next
        End Sub

        Private Function PickFolder() As Olk.MAPIFolder
            Using dlg As New Form With {.Text = "Move to folder", .Size = New Size(320, 420), .StartPosition = FormStartPosition.CenterParent}
                Dim tree As New TreeView With {.Dock = DockStyle.Fill}
                For Each f As Olk.MAPIFolder In m_App.RootFolder.Folders
                    tree.Nodes.Add(FolderNode(f))
                Next
                tree.ExpandAll()
                ' Mono's TreeView forgets its selected node when the dialog closes: it is kept as it is chosen.
                Dim picked As Olk.MAPIFolder = Nothing
                AddHandler tree.AfterSelect, Sub(s, e) picked = DirectCast(e.Node.Tag, Olk.MAPIFolder)
                Dim ok As New Button With {.Text = "Move", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
                dlg.Controls.Add(tree)
                dlg.Controls.Add(ok)
                dlg.AcceptButton = ok
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Return Nothing
                Return picked
            End Using
        End Function

        ' ---- inspectors and task panes ----

        Private Sub App_NewInspector(inspector As Olk.Inspector)
            If InvokeRequired Then
                Invoke(New Action(Of Olk.Inspector)(AddressOf App_NewInspector), inspector)
                Return
            End If
            Dim window As New InspectorWindow(m_App, inspector, FormsManagers())
            window.Show()
        End Sub

        Private Sub ShowTaskPanes()
            If m_Addin Is Nothing Then Return
            m_PaneArea.Controls.Clear()
            For Each pane In m_Addin.TaskPanes.Where(Function(p) p.Visible AndAlso p.OutlookWindows = ADXCTPOutlookWindow.olcwExplorer)
                Try
                    Dim box As New GroupBox With {.Text = pane.Title, .Dock = DockStyle.Fill}
                    Dim control = pane.GetControl(m_Addin.GetType().Assembly)
                    box.Controls.Add(control)
                    m_PaneArea.Controls.Add(box)
                    ' The pane is as wide as its control (Mono's larger font scales it up), as a task pane fits its control.
                    m_PaneArea.Width = Math.Max(m_PaneArea.Width, control.Width + box.Width - box.DisplayRectangle.Width)
                    control.Dock = DockStyle.Fill
                Catch ex As Exception
                    Program.Log("task pane " & pane.ControlProgID & " not shown: " & ex.Message)
                End Try
            Next
            m_PaneArea.Visible = m_PaneArea.Controls.Count > 0
        End Sub

    End Class

End Namespace
