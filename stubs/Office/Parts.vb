' Stands in for the parts of an Outlook item (Microsoft.Office.Interop.Outlook): UserProperties and
' UserProperty, Recipients and Recipient, AddressEntry, AddressLists, Attachments and Attachment,
' and the PropertyAccessor that reads them by MAPI schema name.
Namespace Microsoft.Office.Interop.Outlook

    Public Class UserProperties
        Implements IEnumerable
        Friend ReadOnly List As New List(Of UserProperty)
        Private ReadOnly m_Item As StoreItem

        Friend Sub New(item As StoreItem)
            m_Item = item
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>By 1-based position or by name; Nothing when no property has the name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As UserProperty
            Get
                If TypeOf Index Is String Then Return Find(CStr(Index))
                Return List(CInt(Index) - 1)
            End Get
        End Property

        Public Function Find(Name As String, Optional Custom As Object = Nothing) As UserProperty
            ' Custom is ignored, so only the item's user properties are searched. In Outlook,
            ' setting Custom to False searches the item's built-in properties instead.
            Return List.FirstOrDefault(Function(p) String.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>Adds a property (or returns the one of that name) holding the empty value of its type.</summary>
        Public Function Add(Name As String, Type As OlUserPropertyType, Optional AddToFolderFields As Object = Nothing, Optional DisplayFormat As Object = Nothing) As UserProperty
            Dim p = Find(Name)
            If p IsNot Nothing Then Return p
            p = New UserProperty(Me, Name, Type)
            List.Add(p)
            Return p
        End Function

        Public Sub Remove(Index As Integer)
            List.RemoveAt(Index - 1)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class UserProperty
        Private ReadOnly m_Owner As UserProperties
        Private ReadOnly m_Name As String
        Private ReadOnly m_Type As OlUserPropertyType
        Friend m_Value As Object

        Friend Sub New(owner As UserProperties, name As String, type As OlUserPropertyType)
            m_Owner = owner
            m_Name = name
            m_Type = type
            Select Case type
                Case OlUserPropertyType.olNumber : m_Value = 0.0
                Case OlUserPropertyType.olYesNo : m_Value = False
                Case OlUserPropertyType.olDateTime : m_Value = StoreItem.NoDate
                Case Else : m_Value = ""
            End Select
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property Type As OlUserPropertyType
            Get
                Return m_Type
            End Get
        End Property

        ''' <summary>Kept as the property's type: a Double for olNumber, Boolean, Date, else text.</summary>
        Public Property Value As Object
            Get
                Return m_Value
            End Get
            Set(value As Object)
                Select Case m_Type
                    Case OlUserPropertyType.olNumber : m_Value = CDbl(If(value, 0))
                    Case OlUserPropertyType.olYesNo : m_Value = CBool(If(value, False))
                    Case OlUserPropertyType.olDateTime : m_Value = CDate(value)
                    Case Else : m_Value = If(value, "").ToString()
                End Select
            End Set
        End Property

        Public Sub Delete()
            m_Owner.List.Remove(Me)
        End Sub
    End Class

    Public Class Recipients
        Implements IEnumerable
        Friend ReadOnly List As New List(Of Recipient)
        Private ReadOnly m_Item As StoreItem

        Friend Sub New(item As StoreItem)
            m_Item = item
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>By 1-based position or by name or address.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Recipient
            Get
                If TypeOf Index Is String Then
                    Return List.FirstOrDefault(Function(r) String.Equals(r.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) OrElse String.Equals(r.Address, CStr(Index), StringComparison.OrdinalIgnoreCase))
                End If
                Return List(CInt(Index) - 1)
            End Get
        End Property

        Public Function Add(Name As String) As Recipient
            Dim r = New Recipient(Me, Name)
            r.Store = m_Item.Store
            List.Add(r)
            Return r
        End Function

        Public Sub Remove(Index As Integer)
            List.RemoveAt(Index - 1)
        End Sub

        Public Function ResolveAll() As Boolean
            Dim all = True
            For Each r In List
                If Not r.Resolve() Then all = False
            Next
            Return all
        End Function

        Friend Function Names(type As OlMailRecipientType) As String
            Return String.Join("; ", List.Where(Function(r) r.Type = type).Select(Function(r) r.Name))
        End Function

        Friend Sub SetNames(type As OlMailRecipientType, names As String)
            List.RemoveAll(Function(r) r.Type = type)
            For Each n In If(names, "").Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                If n.Trim() <> "" Then Add(n.Trim()).Type = type
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Recipient
        Private ReadOnly m_Owner As Recipients
        Friend Store As Store
        ''' <summary>
        ''' Name, Address and Resolved can be set in this stub. In Outlook they are read-only, and
        ''' Name and Address change only when the recipient resolves.
        ''' </summary>
        Public Property Name As String
        Public Property Address As String
        Public Property Type As Integer = OlMailRecipientType.olTo
        Public Property Resolved As Boolean

        Friend Sub New(owner As Recipients, name As String)
            m_Owner = owner
            Me.Name = name
        End Sub

        ''' <summary>
        ''' An SMTP address resolves as itself; a name resolves through the Contacts folder (full name,
        ''' display name or address of a contact with an e-mail address).
        ''' </summary>
        Public Function Resolve() As Boolean
            If Resolved Then Return True
            Dim text = If(Name, "").Trim()
            If text.Contains("@") AndAlso Not text.Contains(" ") Then
                Address = text
                Resolved = True
            ElseIf Store IsNot Nothing Then
                ' Only a whole-text, case-insensitive match on a contact's full name or display
                ' name, or on the current user, resolves here. Outlook also searches the Global
                ' Address List and other address lists, and it resolves a partial name that
                ' matches a single entry.
                For Each c In Store.DefaultFolder(OlDefaultFolders.olFolderContacts).Items.List.OfType(Of _ContactItem)()
                    If c.Email1Address <> "" AndAlso (String.Equals(c.FullName, text, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(c.Email1DisplayName, text, StringComparison.OrdinalIgnoreCase)) Then
                        Name = c.FullName
                        Address = c.Email1Address
                        Resolved = True
                        Exit For
                    End If
                Next
                If Not Resolved AndAlso (String.Equals(text, Store.UserName, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(text, Store.UserAddress, StringComparison.OrdinalIgnoreCase)) Then
                    Address = Store.UserAddress
                    Resolved = True
                End If
            End If
            Return Resolved
        End Function

        Public ReadOnly Property AddressEntry As AddressEntry
            Get
                Dim user = If(Store Is Nothing, Nothing, Store.ExchangeEntry(If(Address, Name)))
                Return If(user, New AddressEntry(Name, If(Address, Name)))
            End Get
        End Property

        Public Sub Delete()
            If m_Owner IsNot Nothing Then m_Owner.List.Remove(Me)
        End Sub
    End Class

    Public Class AddressEntry
        Public Property Name As String
        Public Property Address As String
        Public Property Type As String = "SMTP"
        Friend ReadOnly Props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend MemberList As List(Of AddressEntry)

        Friend Sub New(name As String, address As String)
            Me.Name = name
            Me.Address = address
        End Sub

        ''' <summary>An Exchange user's entry: its address is the Exchange one, PR_SMTP_ADDRESS the SMTP one.</summary>
        Friend Sub New(name As String, exchangeAddress As String, smtpAddress As String)
            Me.New(name, exchangeAddress)
            Type = "EX"
            Props("tag:39FE") = smtpAddress
        End Sub

        Public ReadOnly Property [Class] As Integer
            Get
                Return If(MemberList Is Nothing, 8, 9) ' olAddressEntry / olDistributionList
            End Get
        End Property

        ''' <summary>0 for a person (olUser), 1 for a distribution list.</summary>
        Public ReadOnly Property DisplayType As Integer
            Get
                Return If(MemberList Is Nothing, 0, 1)
            End Get
        End Property

        Public ReadOnly Property Members As AddressEntries
            Get
                Return New AddressEntries(If(MemberList, New List(Of AddressEntry)))
            End Get
        End Property

        ''' <summary>PR_SMTP_ADDRESS is the address itself for an SMTP entry, the user's SMTP address for an Exchange one.</summary>
        Public ReadOnly Property PropertyAccessor As PropertyAccessor
            Get
                Return New PropertyAccessor(AddressOf MapiGet, Sub(k, v) Props(k) = v)
            End Get
        End Property

        Private Function MapiGet(key As String) As Object
            Select Case key
                Case "tag:39FE" : Return If(Type = "SMTP", Address, GetProp(key))
                Case "tag:3003" : Return Address
                Case "tag:3001" : Return Name
                Case "tag:3002" : Return Type
            End Select
            Return GetProp(key)
        End Function

        Private Function GetProp(key As String) As Object
            Dim v As Object = Nothing
            Props.TryGetValue(key, v)
            Return v
        End Function

        ''' <summary>
        ''' This does nothing in this stub, while Outlook's Update writes the changes made to the
        ''' entry back to its address book.
        ''' </summary>
        Public Sub Update(Optional MakePermanent As Object = Nothing, Optional Refresh As Object = Nothing)
        End Sub
    End Class

    Public Class AddressEntries
        Implements IEnumerable
        Private ReadOnly m_List As List(Of AddressEntry)

        Friend Sub New(list As List(Of AddressEntry))
            m_List = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As AddressEntry
            Get
                If TypeOf Index Is String Then Return m_List.FirstOrDefault(Function(e) String.Equals(e.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return m_List(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' "Contacts": the contacts of the Contacts folder that have an e-mail address; and, when the
    ''' store keeps Exchange users, "Global Address List": those users.
    ''' </summary>
    Public Class AddressLists
        Implements IEnumerable
        Private ReadOnly m_Lists As New List(Of AddressList)

        Friend Sub New(store As Store)
            Dim entries = store.DefaultFolder(OlDefaultFolders.olFolderContacts).Items.List.OfType(Of _ContactItem)().
                Where(Function(c) c.Email1Address <> "").Select(Function(c) New AddressEntry(c.FullName, c.Email1Address)).ToList()
            If store.ExchangeUsers.Count > 0 Then m_Lists.Add(New AddressList("Global Address List", store.ExchangeEntries()))
            m_Lists.Add(New AddressList("Contacts", entries))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_Lists.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As AddressList
            Get
                If TypeOf Index Is String Then Return m_Lists.FirstOrDefault(Function(l) String.Equals(l.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return m_Lists(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Lists.GetEnumerator()
        End Function
    End Class

    Public Class AddressList
        Private ReadOnly m_Name As String
        Private ReadOnly m_Entries As List(Of AddressEntry)

        Friend Sub New(name As String, entries As List(Of AddressEntry))
            m_Name = name
            m_Entries = entries
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property AddressEntries As AddressEntries
            Get
                Return New AddressEntries(m_Entries)
            End Get
        End Property
    End Class

    Public Class Attachments
        Implements IEnumerable
        Friend ReadOnly List As New List(Of Attachment)
        Friend ReadOnly Item_ As StoreItem

        Friend Sub New(item As StoreItem)
            Item_ = item
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Attachment
            Get
                Return List(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>Attaches a file (its bytes are kept), or an Outlook item as an embedded item.</summary>
        Public Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Attachment
            ' Type and Position are ignored here, so a path is always attached by value and an
            ' item is always embedded. In Outlook, Position places the attachment within a
            ' rich-text body.
            Dim a As New Attachment(Me)
            Dim item = TryCast(Source, StoreItem)
            If item IsNot Nothing Then
                a.Type = OlAttachmentType.olEmbeddeditem
                a.Embedded = item.Store.LoadItem(item.Store.SaveItem(item))
                a.Embedded.Props.Remove("EntryID")
                a.Props("FileName") = If(item.Subject = "", "Untitled", item.Subject) & ".msg"
                a.Props("tag:3705") = 5 ' ATTACH_EMBEDDED_MSG
            Else
                Dim path = CStr(Source)
                a.Type = OlAttachmentType.olByValue
                a.Data = File.ReadAllBytes(path)
                a.Props("FileName") = IO.Path.GetFileName(path)
                a.Props("tag:3705") = 1 ' ATTACH_BY_VALUE
            End If
            a.Props("DisplayName") = If(DisplayName, a.Props("FileName"))
            List.Add(a)
            Return a
        End Function

        Public Sub Remove(Index As Integer)
            List.RemoveAt(Index - 1)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Attachment
        Private ReadOnly m_Owner As Attachments
        Friend ReadOnly Props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend Data As Byte()
        Friend Embedded As StoreItem
        Public Property Type As OlAttachmentType

        Friend Sub New(owner As Attachments)
            m_Owner = owner
        End Sub

        Public ReadOnly Property Parent As Object
            Get
                Return m_Owner.Item_
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return m_Owner.List.IndexOf(Me) + 1
            End Get
        End Property

        Public ReadOnly Property FileName As String
            Get
                Return CStr(Props("FileName"))
            End Get
        End Property

        Public Property DisplayName As String
            Get
                Return CStr(Props("DisplayName"))
            End Get
            Set(value As String)
                Props("DisplayName") = value
            End Set
        End Property

        Public ReadOnly Property Size As Integer
            Get
                If Embedded IsNot Nothing Then Return Embedded.Size
                Return Data.Length
            End Get
        End Property

        ''' <summary>Writes the file; an embedded item is written as an item file (.msg).</summary>
        Public Sub SaveAsFile(Path As String)
            If Embedded IsNot Nothing Then
                Embedded.SaveAs(Path, OlSaveAsType.olMSG)
            Else
                File.WriteAllBytes(Path, Data)
            End If
        End Sub

        ''' <summary>PR_ATTACH_FILENAME and PR_ATTACH_LONGFILENAME give FileName, PR_ATTACH_METHOD the method; others as set.</summary>
        Public ReadOnly Property PropertyAccessor As PropertyAccessor
            Get
                Return New PropertyAccessor(AddressOf MapiGet, Sub(k, v) Props(k) = v)
            End Get
        End Property

        Private Function MapiGet(key As String) As Object
            Select Case key
                Case "tag:3704", "tag:3707" : Return FileName
                Case "tag:3001" : Return DisplayName
                Case "tag:0E20" : Return Size
            End Select
            Dim v As Object = Nothing
            Props.TryGetValue(key, v)
            Return v
        End Function
    End Class

    ''' <summary>
    ''' Reads and writes an object's properties by MAPI schema name (proptag, named property or DASL
    ''' name). Reading a property the object lacks throws, as Outlook does.
    ''' </summary>
    Public Class PropertyAccessor
        Private ReadOnly m_Get As Func(Of String, Object)
        Private ReadOnly m_Set As Action(Of String, Object)

        Friend Sub New(getter As Func(Of String, Object), setter As Action(Of String, Object))
            m_Get = getter
            m_Set = setter
        End Sub

        Public Function GetProperty(SchemaName As String) As Object
            Dim v = m_Get(Mapi.Key(SchemaName))
            If v Is Nothing Then Throw New System.Runtime.InteropServices.COMException("The property """ & SchemaName & """ is unknown or cannot be found.", &H8004010F)
            Return v
        End Function

        Public Sub SetProperty(SchemaName As String, Value As Object)
            m_Set(Mapi.Key(SchemaName), Value)
        End Sub

        Public Sub DeleteProperty(SchemaName As String)
            m_Set(Mapi.Key(SchemaName), Nothing)
        End Sub
    End Class

End Namespace
