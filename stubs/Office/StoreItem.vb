' Stands in for what Outlook's item types (MailItem, ContactItem, AppointmentItem) have in common:
' EntryID, folder, user properties, attachments, PropertyAccessor, Save/SaveAs/Move/Delete and the
' inspector. Values live in one property bag, so filters, files and the store read what was put in.
Namespace Microsoft.Office.Interop.Outlook

    ''' <summary>
    ''' Holds every item value in the case-insensitive Props bag. Save, Move and Delete file the
    ''' item in a folder, update the store's EntryID index and rewrite store.xml before they raise
    ''' the folder's item events.
    ''' </summary>
    Public MustInherit Class StoreItem
        Friend Store As Store
        Friend Folder As MAPIFolder
        Friend ReadOnly Props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend ItemInspector As Inspector
        Friend ReadOnly UserPropertyList As New UserProperties(Me)
        Friend ReadOnly RecipientList As New Recipients(Me)
        Friend ReadOnly AttachmentList As New Attachments(Me)
        Friend Shared ReadOnly NoDate As New Date(4501, 1, 1)

        Friend MustOverride ReadOnly Property ItemType As OlItemType
        Friend MustOverride ReadOnly Property KindCaption As String
        Friend MustOverride ReadOnly Property HomeFolder As OlDefaultFolders

        Friend Function GetProp(name As String) As Object
            Dim v As Object = Nothing
            Props.TryGetValue(name, v)
            Return v
        End Function

        Friend Sub SetProp(name As String, value As Object)
            If value Is Nothing Then Props.Remove(name) Else Props(name) = value
        End Sub

        Friend Function Text(name As String) As String
            Return If(GetProp(name), "").ToString()
        End Function

        Friend Function DateProp(name As String) As Date
            Dim v = GetProp(name)
            Return If(v Is Nothing, NoDate, CDate(v))
        End Function

        Friend Function Flag(name As String) As Boolean
            Dim v = GetProp(name)
            Return v IsNot Nothing AndAlso CBool(v)
        End Function

        Public ReadOnly Property EntryID As String
            Get
                Return Text("EntryID")
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return Folder
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return Store.App
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return Store.App.Session
            End Get
        End Property

        Public Property Subject As String
            Get
                Return Text("Subject")
            End Get
            Set(value As String)
                SetProp("Subject", value)
            End Set
        End Property

        Public Overridable Property Body As String
            Get
                Return Text("Body")
            End Get
            Set(value As String)
                SetProp("Body", value)
            End Set
        End Property

        Public Property Categories As String
            Get
                Return Text("Categories")
            End Get
            Set(value As String)
                SetProp("Categories", value)
            End Set
        End Property

        Public Property Sensitivity As OlSensitivity
            Get
                Return CType(CInt(If(GetProp("Sensitivity"), 0)), OlSensitivity)
            End Get
            Set(value As OlSensitivity)
                SetProp("Sensitivity", CInt(value))
            End Set
        End Property

        Public ReadOnly Property CreationTime As Date
            Get
                Return DateProp("CreationTime")
            End Get
        End Property

        Public ReadOnly Property LastModificationTime As Date
            Get
                Return DateProp("LastModificationTime")
            End Get
        End Property

        Public ReadOnly Property Saved As Boolean
            Get
                ' In Outlook, Saved turns False once a property changes after a save. Here it
                ' stays True whenever the item has an EntryID, because SetProp never clears it.
                Return EntryID <> ""
            End Get
        End Property

        ''' <summary>The size of the item as it is kept in the store.</summary>
        Public ReadOnly Property Size As Integer
            Get
                ' Outlook reports the item's stored size in bytes, while this stub gives the
                ' character count of the item's XML element. The numbers differ from Outlook's and
                ' grow with property names and base64 attachment data.
                Return Store.SaveItem(Me).ToString().Length
            End Get
        End Property

        Public ReadOnly Property UserProperties As UserProperties
            Get
                Return UserPropertyList
            End Get
        End Property

        Public ReadOnly Property Attachments As Attachments
            Get
                Return AttachmentList
            End Get
        End Property

        Public ReadOnly Property PropertyAccessor As PropertyAccessor
            Get
                Return New PropertyAccessor(AddressOf MapiGet, AddressOf MapiSet)
            End Get
        End Property

        ''' <summary>The item's inspector (made on first use; Display shows it).</summary>
        Public ReadOnly Property GetInspector As Inspector
            Get
                If ItemInspector Is Nothing Then ItemInspector = New Inspector(Me)
                Return ItemInspector
            End Get
        End Property

        ''' <summary>Files the item (a new one in its folder, or the default folder of its kind) and gives it an EntryID.</summary>
        Public Sub Save()
            Dim isNew As Boolean
            SyncLock Store.Gate
                If Folder Is Nothing Then Folder = Store.DefaultFolder(HomeFolder)
                If EntryID = "" Then SetProp("EntryID", Store.NewID())
                isNew = Not Folder.Items.List.Contains(Me)
                If isNew Then Folder.Items.List.Add(Me)
                Store.ItemsByID(EntryID) = Me
                SetProp("LastModificationTime", Now)
            End SyncLock
            Store.Persist()
            If isNew Then Folder.Items.OnItemAdd(Me) Else Folder.Items.OnItemChange(Me)
        End Sub

        ''' <summary>Moves the item to another folder; the EntryID stays the same. Returns the moved item.</summary>
        Public Function Move(DestFldr As MAPIFolder) As Object
            Dim old = Folder
            Dim wasFiled As Boolean
            SyncLock Store.Gate
                wasFiled = old IsNot Nothing AndAlso old.Items.List.Remove(Me)
            End SyncLock
            If wasFiled Then old.Items.OnItemRemove()
            Folder = DestFldr
            Save()
            Return Me
        End Function

        ''' <summary>A saved copy in the same folder, with its own EntryID.</summary>
        Public Function Copy() As Object
            Dim c = Store.LoadItem(Store.SaveItem(Me))
            c.Props.Remove("EntryID")
            c.Folder = Folder
            If Folder IsNot Nothing Then c.Save()
            Return c
        End Function

        ''' <summary>Moves the item to Deleted Items, or deletes it for good when it is there already.</summary>
        Public Sub Delete()
            Dim deleted = Store.DefaultFolder(OlDefaultFolders.olFolderDeletedItems)
            If Folder Is deleted OrElse EntryID = "" Then
                RemoveFromStore()
            Else
                Move(deleted)
            End If
        End Sub

        Friend Sub RemoveFromStore()
            Dim old = Folder
            Dim wasFiled As Boolean
            SyncLock Store.Gate
                wasFiled = old IsNot Nothing AndAlso old.Items.List.Remove(Me)
                If EntryID <> "" Then Store.ItemsByID.Remove(EntryID)
            End SyncLock
            Folder = Nothing
            Store.Persist()
            If wasFiled Then old.Items.OnItemRemove()
        End Sub

        ''' <summary>Writes the item to a file that CreateItemFromTemplate reads back (.msg, .oft); olTXT writes the body.</summary>
        Public Sub SaveAs(Path As String, Optional Type As Object = Nothing)
            Store.WriteItemFile(Me, Path, If(Type Is Nothing, OlSaveAsType.olMSG, CType(CInt(Type), OlSaveAsType)))
        End Sub

        Public Sub Display(Optional Modal As Object = Nothing)
            ' Modal is ignored here, while in Outlook a True value opens the inspector modally.
            GetInspector.Display()
        End Sub

        Public Sub Close(SaveMode As OlInspectorClose)
            If ItemInspector IsNot Nothing Then
                ItemInspector.Close(SaveMode)
            ElseIf SaveMode = OlInspectorClose.olSave Then
                Save()
            End If
        End Sub

        ''' <summary>A Restrict/Find field: a schema name (DASL), else an item property, else a user property.</summary>
        Friend Function FieldValue(name As String) As Object
            If name.IndexOf(":"c) > 0 Then Return MapiGet(Mapi.Key(name))
            Dim p = Me.GetType().GetProperty(name, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.IgnoreCase)
            If p IsNot Nothing AndAlso p.GetIndexParameters().Length = 0 Then
                Dim v = p.GetValue(Me, Nothing)
                If TypeOf v Is Date AndAlso CDate(v) = NoDate Then Return Nothing
                Return v
            End If
            Dim up = UserPropertyList.Find(name)
            Return If(up Is Nothing, Nothing, up.Value)
        End Function

        ''' <summary>The item property behind a proptag or named-property key, if it has one.</summary>
        Friend Overridable Function MappedName(key As String) As String
            Select Case key
                Case "tag:0037" : Return "Subject"
                Case "tag:1000" : Return "Body"
                Case "tag:3007" : Return "CreationTime"
                Case "tag:3008" : Return "LastModificationTime"
                Case "tag:0E08" : Return "Size"
                Case "tag:001A" : Return "MessageClass"
            End Select
            Return Nothing
        End Function

        ''' <summary>Reads a property by its MAPI key (see Mapi.Key); Nothing when the item lacks it.</summary>
        Friend Function MapiGet(key As String) As Object
            If key.StartsWith("user:") Then
                Dim up = UserPropertyList.Find(key.Substring(5))
                Return If(up Is Nothing, Nothing, up.Value)
            End If
            Dim name = MappedName(key)
            If name IsNot Nothing Then
                Dim v = Me.GetType().GetProperty(name, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance).GetValue(Me, Nothing)
                If TypeOf v Is Date AndAlso CDate(v) = NoDate Then Return Nothing
                Return v
            End If
            Return GetProp(key)
        End Function

        Friend Sub MapiSet(key As String, value As Object)
            If key.StartsWith("user:") Then
                Dim name = key.Substring(5)
                Dim up = If(UserPropertyList.Find(name), UserPropertyList.Add(name, If(IsNumeric(value) AndAlso Not TypeOf value Is String, OlUserPropertyType.olNumber, OlUserPropertyType.olText)))
                up.Value = value
                Return
            End If
            Dim pname = MappedName(key)
            If pname IsNot Nothing Then
                Dim p = Me.GetType().GetProperty(pname)
                If p.CanWrite Then p.SetValue(Me, value, Nothing) : Return
            End If
            SetProp(key, value)
        End Sub
    End Class

End Namespace
