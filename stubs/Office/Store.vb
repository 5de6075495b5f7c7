' Stands in for Outlook's mail store (the data file behind the object model): folders and items kept
' in memory and written to <store folder>\store.xml after every change, so a restart reads them back.
' Item files written by SaveAs and read by CreateItemFromTemplate use the same XML form for one item.
' It also keeps the Exchange users of the Global Address List, one element each under <Store>:
'   <ExchangeUser Name="Bob Jones" Address="/o=Firm/ou=Admin/cn=Recipients/cn=bob" SmtpAddress="bob@firm.example" />
Imports System.Globalization
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Outlook

    ''' <summary>
    ''' Keeps the whole mail store in memory and rewrites it as one XML file, where Outlook uses a
    ''' MAPI data file: the constructor either loads store.xml or builds a root holding the default
    ''' folders, and each Persist call serializes the folders, items and Exchange users again.
    ''' SaveItem and LoadItem give the one-item XML form that the store, SaveAs files and embedded
    ''' attachments share.
    ''' </summary>
    Friend Class Store
        Friend ReadOnly Folder As String
        Friend App As Application
        Friend StoreID As String
        Friend UserName As String
        Friend UserAddress As String
        Friend Root As MAPIFolder
        Friend TopFolders As Folders
        Friend ReadOnly ItemsByID As New Dictionary(Of String, StoreItem)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly ExchangeUsers As New List(Of XElement)
        Friend ReadOnly Gate As New Object
        Private m_Loading As Boolean

        Private Shared ReadOnly DefaultNames As New Dictionary(Of OlDefaultFolders, String) From {
            {OlDefaultFolders.olFolderInbox, "Inbox"}, {OlDefaultFolders.olFolderSentMail, "Sent Items"},
            {OlDefaultFolders.olFolderOutbox, "Outbox"}, {OlDefaultFolders.olFolderDrafts, "Drafts"},
            {OlDefaultFolders.olFolderDeletedItems, "Deleted Items"}, {OlDefaultFolders.olFolderCalendar, "Calendar"},
            {OlDefaultFolders.olFolderContacts, "Contacts"}}

        Friend Sub New(folder As String, userName As String, userAddress As String)
            Me.Folder = folder
            Directory.CreateDirectory(folder)
            m_Loading = True
            If File.Exists(FilePath) Then
                Load(XElement.Load(FilePath))
            Else
                StoreID = NewID()
                Root = New MAPIFolder(Me, Nothing, "Personal Folders", OlItemType.olMailItem, NewID())
                For Each kv In DefaultNames
                    Dim type = If(kv.Key = OlDefaultFolders.olFolderCalendar, OlItemType.olAppointmentItem, If(kv.Key = OlDefaultFolders.olFolderContacts, OlItemType.olContactItem, OlItemType.olMailItem))
                    Dim f = Root.Folders.AddFolder(kv.Value, type)
                    f.DefaultKind = kv.Key
                Next
            End If
            If userName IsNot Nothing Then Me.UserName = userName
            If userAddress IsNot Nothing Then Me.UserAddress = userAddress
            If Me.UserName Is Nothing Then Me.UserName = Environment.UserName
            If Me.UserAddress Is Nothing Then Me.UserAddress = Environment.UserName & "@localhost"
            TopFolders = New Folders(Me, Nothing)
            TopFolders.List.Add(Root)
            m_Loading = False
            Persist()
        End Sub

        Friend ReadOnly Property FilePath As String
            Get
                Return Path.Combine(Folder, "store.xml")
            End Get
        End Property

        Friend Shared Function NewID() As String
            Return "00000000" & Guid.NewGuid().ToString("N").ToUpperInvariant()
        End Function

        Friend Function DefaultFolder(kind As OlDefaultFolders) As MAPIFolder
            For Each f In Root.Folders.List
                If f.DefaultKind = kind Then Return f
            Next
            Throw New System.Runtime.InteropServices.COMException("No such default folder.", &H80040111)
        End Function

        Friend Function FindFolder(entryID As String) As MAPIFolder
            Return FindFolderIn(Root, entryID)
        End Function

        Private Function FindFolderIn(f As MAPIFolder, entryID As String) As MAPIFolder
            If String.Equals(f.EntryID, entryID, StringComparison.OrdinalIgnoreCase) Then Return f
            For Each c In f.Folders.List
                Dim r = FindFolderIn(c, entryID)
                If r IsNot Nothing Then Return r
            Next
            Return Nothing
        End Function

        ''' <summary>The Global Address List: a new entry for each stored Exchange user (each read in Outlook gives one).</summary>
        Friend Function ExchangeEntries() As List(Of AddressEntry)
            Return ExchangeUsers.Select(Function(u) New AddressEntry(u.@Name, u.@Address, u.@SmtpAddress)).ToList()
        End Function

        ''' <summary>The entry of the stored Exchange user with this Exchange or SMTP address, or Nothing.</summary>
        Friend Function ExchangeEntry(address As String) As AddressEntry
            Return ExchangeEntries().FirstOrDefault(Function(e) String.Equals(e.Address, address, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(CStr(e.Props("tag:39FE")), address, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function FindItem(entryID As String) As StoreItem
            SyncLock Gate
                Dim item As StoreItem = Nothing
                If entryID IsNot Nothing AndAlso ItemsByID.TryGetValue(entryID, item) Then Return item
                Return Nothing
            End SyncLock
        End Function

        Friend Function NewItem(type As OlItemType, folder As MAPIFolder) As StoreItem
            Dim item As StoreItem
            Select Case type
                Case OlItemType.olAppointmentItem : item = New AppointmentItem()
                Case OlItemType.olContactItem : item = New ContactItem()
                Case Else : item = New MailItem()
            End Select
            item.Store = Me
            item.Folder = folder
            item.SetProp("CreationTime", Now)
            Return item
        End Function

        ''' <summary>Writes the whole store to store.xml (through a temporary file).</summary>
        Friend Sub Persist()
            If m_Loading Then Return
            SyncLock Gate
                Dim x = New XElement("Store", New XAttribute("StoreID", StoreID), New XAttribute("UserName", UserName), New XAttribute("UserAddress", UserAddress), ExchangeUsers, SaveFolder(Root))
                Dim tmp = FilePath & ".tmp"
                x.Save(tmp)
                If File.Exists(FilePath) Then File.Delete(FilePath)
                File.Move(tmp, FilePath)
            End SyncLock
        End Sub

        Private Function SaveFolder(f As MAPIFolder) As XElement
            Dim x = New XElement("Folder", New XAttribute("Name", f.Name), New XAttribute("EntryID", f.EntryID),
                                 New XAttribute("Type", CInt(f.DefaultItemType)), New XAttribute("Default", CInt(f.DefaultKind)))
            For Each i In f.Items.List
                x.Add(SaveItem(i))
            Next
            For Each c In f.Folders.List
                x.Add(SaveFolder(c))
            Next
            Return x
        End Function

        Private Sub Load(x As XElement)
            StoreID = x.@StoreID
            UserName = x.@UserName
            UserAddress = x.@UserAddress
            ExchangeUsers.AddRange(x.Elements("ExchangeUser"))
            Root = LoadFolder(x.Element("Folder"), Nothing)
        End Sub

        Private Function LoadFolder(x As XElement, parent As MAPIFolder) As MAPIFolder
            Dim f = New MAPIFolder(Me, parent, x.@Name, CType(CInt(x.@Type), OlItemType), x.@EntryID)
            f.DefaultKind = CType(CInt(x.@Default), OlDefaultFolders)
            For Each ix In x.Elements("Item")
                Dim item = LoadItem(ix)
                item.Folder = f
                f.Items.List.Add(item)
                ItemsByID(item.EntryID) = item
            Next
            For Each cx In x.Elements("Folder")
                f.Folders.List.Add(LoadFolder(cx, f))
            Next
            Return f
        End Function

        ' ---- one item as XML (the store, SaveAs files and embedded attachments) ----

        Friend Function SaveItem(item As StoreItem) As XElement
            Dim x = New XElement("Item", New XAttribute("Type", CInt(item.ItemType)))
            For Each kv In item.Props
                x.Add(ValueElement("P", kv.Key, kv.Value))
            Next
            For Each up In item.UserProperties.List
                Dim ux = ValueElement("U", up.Name, up.Value)
                ux.Add(New XAttribute("Kind", CInt(up.Type)))
                x.Add(ux)
            Next
            For Each r In item.RecipientList.List
                x.Add(New XElement("R", New XAttribute("Type", r.Type), New XAttribute("Name", If(r.Name, "")), New XAttribute("Address", If(r.Address, "")), New XAttribute("Resolved", r.Resolved)))
            Next
            For Each a In item.Attachments.List
                Dim ax = New XElement("A", New XAttribute("Type", CInt(a.Type)))
                For Each kv In a.Props
                    ax.Add(ValueElement("P", kv.Key, kv.Value))
                Next
                If a.Embedded IsNot Nothing Then ax.Add(SaveItem(a.Embedded)) Else ax.Add(New XElement("Data", Convert.ToBase64String(If(a.Data, New Byte() {}))))
                x.Add(ax)
            Next
            Return x
        End Function

        Friend Function LoadItem(x As XElement) As StoreItem
            Dim item = NewItem(CType(CInt(x.@Type), OlItemType), Nothing)
            item.Props.Clear()
            For Each px In x.Elements("P")
                item.Props(px.@Name) = ReadValue(px)
            Next
            For Each ux In x.Elements("U")
                Dim up = item.UserProperties.Add(ux.@Name, CType(CInt(ux.@Kind), OlUserPropertyType))
                up.m_Value = ReadValue(ux)
            Next
            For Each rx In x.Elements("R")
                Dim r = item.RecipientList.Add(rx.@Name)
                r.Type = CInt(rx.@Type)
                r.Address = rx.@Address
                r.Resolved = CBool(rx.@Resolved)
            Next
            For Each ax In x.Elements("A")
                Dim a As New Attachment(item.Attachments) With {.Type = CType(CInt(ax.@Type), OlAttachmentType)}
                For Each px In ax.Elements("P")
                    a.Props(px.@Name) = ReadValue(px)
                Next
                Dim ex = ax.Element("Item")
                If ex IsNot Nothing Then a.Embedded = LoadItem(ex) Else a.Data = Convert.FromBase64String(ax.Element("Data").Value)
                item.Attachments.List.Add(a)
            Next
            Return item
        End Function

        ''' <summary>Writes one item to a file (SaveAs as .msg or .oft); a plain-text type writes the body only.</summary>
        Friend Sub WriteItemFile(item As StoreItem, filePath As String, type As OlSaveAsType)
            ' Outlook writes .msg and .oft files as binary compound files, but this stub writes
            ' its own XML for every type except olTXT. Such files open only through ReadItemFile
            ' here, and .msg or .oft files made by Outlook will not load.
            If type = OlSaveAsType.olTXT Then
                File.WriteAllText(filePath, item.Body)
            Else
                Dim x = SaveItem(item)
                x.Elements("P").Where(Function(p) p.@Name = "EntryID").Remove()
                x.Save(filePath)
            End If
        End Sub

        ''' <summary>Reads an item file back as a new, unsaved item.</summary>
        Friend Function ReadItemFile(filePath As String) As StoreItem
            If Not File.Exists(filePath) Then Throw New System.Runtime.InteropServices.COMException("Cannot open file: " & filePath, &H80030002)
            Return LoadItem(XElement.Load(filePath))
        End Function

        Private Shared Function ValueElement(tag As String, name As String, value As Object) As XElement
            Dim x = New XElement(tag, New XAttribute("Name", name))
            Select Case True
                Case value Is Nothing : x.Add(New XAttribute("T", "N"))
                Case TypeOf value Is Date : x.Add(New XAttribute("T", "D"), CDate(value).ToString("o", CultureInfo.InvariantCulture))
                Case TypeOf value Is Boolean : x.Add(New XAttribute("T", "B"), CBool(value).ToString())
                Case TypeOf value Is Integer : x.Add(New XAttribute("T", "I"), CInt(value).ToString(CultureInfo.InvariantCulture))
                Case TypeOf value Is Long : x.Add(New XAttribute("T", "L"), CLng(value).ToString(CultureInfo.InvariantCulture))
                Case TypeOf value Is Double OrElse TypeOf value Is Single OrElse TypeOf value Is Decimal : x.Add(New XAttribute("T", "F"), CDbl(value).ToString("R", CultureInfo.InvariantCulture))
                Case TypeOf value Is Byte() : x.Add(New XAttribute("T", "X"), Convert.ToBase64String(CType(value, Byte())))
                Case Else : x.Add(New XAttribute("T", "S"), value.ToString())
            End Select
            Return x
        End Function

        Private Shared Function ReadValue(x As XElement) As Object
            Dim v = x.Value
            Select Case x.@T
                Case "N" : Return Nothing
                Case "D" : Return Date.Parse(v, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
                Case "B" : Return Boolean.Parse(v)
                Case "I" : Return Integer.Parse(v, CultureInfo.InvariantCulture)
                Case "L" : Return Long.Parse(v, CultureInfo.InvariantCulture)
                Case "F" : Return Double.Parse(v, CultureInfo.InvariantCulture)
                Case "X" : Return Convert.FromBase64String(v)
                Case Else : Return v
            End Select
        End Function
    End Class

End Namespace
