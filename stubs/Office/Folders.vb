' Stands in for Outlook's MAPIFolder, Folders and Items (Microsoft.Office.Interop.Outlook).
Namespace Microsoft.Office.Interop.Outlook

    Public Class MAPIFolder
        Friend ReadOnly Store As Store
        Friend ReadOnly ParentFolder As MAPIFolder
        Friend DefaultKind As OlDefaultFolders = -1
        Private m_Name As String
        Private ReadOnly m_EntryID As String
        Private ReadOnly m_Type As OlItemType
        Private ReadOnly m_Folders As Folders
        Private ReadOnly m_Items As Items

        Friend Sub New(store As Store, parent As MAPIFolder, name As String, type As OlItemType, entryID As String)
            Me.Store = store
            ParentFolder = parent
            m_Name = name
            m_Type = type
            m_EntryID = entryID
            m_Folders = New Folders(store, Me)
            m_Items = New Items(Me, Nothing)
        End Sub

        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
                Store.Persist()
            End Set
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return m_EntryID
            End Get
        End Property

        Public ReadOnly Property StoreID As String
            Get
                Return Store.StoreID
            End Get
        End Property

        Public ReadOnly Property FolderPath As String
            Get
                If ParentFolder Is Nothing Then Return "\\" & m_Name
                Return ParentFolder.FolderPath & "\" & m_Name
            End Get
        End Property

        Public ReadOnly Property DefaultItemType As OlItemType
            Get
                Return m_Type
            End Get
        End Property

        Public ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olFolder
            End Get
        End Property

        ''' <summary>The parent folder; the top folder's parent is the NameSpace.</summary>
        Public ReadOnly Property Parent As Object
            Get
                If ParentFolder Is Nothing Then Return Store.App.Session
                Return ParentFolder
            End Get
        End Property

        Public ReadOnly Property Folders As Folders
            Get
                Return m_Folders
            End Get
        End Property

        ''' <summary>The folder's live item collection; the same object each time, so its events reach every listener.</summary>
        Public ReadOnly Property Items As Items
            Get
                Return m_Items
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

        Public Sub Display()
            Store.App.ActiveExplorer().SetCurrentFolder(Me)
        End Sub
    End Class

    Public Class Folders
        Implements IEnumerable
        Friend ReadOnly List As New List(Of MAPIFolder)
        Private ReadOnly m_Store As Store
        Private ReadOnly m_Parent As MAPIFolder

        Friend Sub New(store As Store, parent As MAPIFolder)
            m_Store = store
            m_Parent = parent
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>By 1-based position or by name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As MAPIFolder
            Get
                If TypeOf Index Is String Then
                    Dim f = List.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If f Is Nothing Then Throw New System.Runtime.InteropServices.COMException("The folder " & CStr(Index) & " does not exist.", &H8004010F)
                    Return f
                End If
                Return List(CInt(Index) - 1)
            End Get
        End Property

        Public Function Add(Name As String, Optional Type As Object = Nothing) As MAPIFolder
            If List.Any(Function(x) String.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)) Then
                Throw New System.Runtime.InteropServices.COMException("A folder named " & Name & " already exists.", &H80040604)
            End If
            Dim itemType = m_Parent.DefaultItemType
            If Type IsNot Nothing Then
                ' Only calendar and contacts get their own item type in this stub. Any other Type,
                ' such as olFolderTasks or olFolderNotes, makes a mail folder, whereas Outlook
                ' makes a folder of the requested kind.
                Select Case CInt(Type)
                    Case OlDefaultFolders.olFolderCalendar : itemType = OlItemType.olAppointmentItem
                    Case OlDefaultFolders.olFolderContacts : itemType = OlItemType.olContactItem
                    Case Else : itemType = OlItemType.olMailItem
                End Select
            End If
            Dim f = AddFolder(Name, itemType)
            m_Store.Persist()
            Return f
        End Function

        Friend Function AddFolder(name As String, type As OlItemType) As MAPIFolder
            Dim f = New MAPIFolder(m_Store, m_Parent, name, type, Store.NewID())
            List.Add(f)
            Return f
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' A folder's items (live), or the result of Restrict (a fixed list). Sort orders what Item(i),
    ''' Find and For Each see; Restrict and Find take the Jet form "[Name] op 'value'" (joined by
    ''' And/Or) and the "@SQL=" form with quoted schema names, Like and Is [Not] Null.
    ''' </summary>
    Public Class _Items
        Implements IEnumerable
        Friend ReadOnly Folder As MAPIFolder
        Friend ReadOnly List As List(Of StoreItem)
        Private m_SortBy As String
        Private m_Descending As Boolean
        Private m_FindFilter As Filter
        Private m_FindPos As Integer

        Public Event ItemAdd(Item As Object)
        Public Event ItemChange(Item As Object)
        Public Event ItemRemove()

        Friend Sub New(folder As MAPIFolder, items As List(Of StoreItem))
            Me.Folder = folder
            List = If(items, New List(Of StoreItem))
        End Sub

        Friend Sub OnItemAdd(item As StoreItem)
            RaiseEvent ItemAdd(item)
        End Sub

        Friend Sub OnItemChange(item As StoreItem)
            RaiseEvent ItemChange(item)
        End Sub

        Friend Sub OnItemRemove()
            RaiseEvent ItemRemove()
        End Sub

        Private Function View() As List(Of StoreItem)
            Dim snapshot As List(Of StoreItem)
            SyncLock Folder.Store.Gate
                snapshot = New List(Of StoreItem)(List)
            End SyncLock
            If m_SortBy Is Nothing Then Return snapshot
            Dim key = m_SortBy
            Dim sorted = snapshot.OrderBy(Function(i) i.FieldValue(key), New ValueComparer()).ToList()
            If m_Descending Then sorted.Reverse()
            Return sorted
        End Function

        Public ReadOnly Property Count As Integer
            Get
                SyncLock Folder.Store.Gate
                    Return List.Count
                End SyncLock
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    Return View().FirstOrDefault(Function(i) String.Equals(i.Subject, CStr(Index), StringComparison.OrdinalIgnoreCase))
                End If
                ' A position outside 1 to Count throws ArgumentOutOfRangeException from the list
                ' here, while Outlook reports a bad index with a COMException.
                Return View()(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                Return Folder
            End Get
        End Property

        Public Function Add(Optional Type As Object = Nothing) As Object
            Dim t = If(Type Is Nothing, Folder.DefaultItemType, CType(CInt(Type), OlItemType))
            Return Folder.Store.NewItem(t, Folder)
        End Function

        ''' <summary>Deletes the item at this 1-based position for good.</summary>
        Public Sub Remove(Index As Integer)
            View()(Index - 1).RemoveFromStore()
        End Sub

        Public Sub Sort([Property] As String, Optional Descending As Object = Nothing)
            ' Folder.Items returns the same object every time in this stub, so a sort set here
            ' stays for every later Folder.Items call. In Outlook each call to Folder.Items
            ' returns a new collection, so the sort holds only for the object Sort was called on.
            m_SortBy = [Property].Trim("["c, "]"c)
            m_Descending = Descending IsNot Nothing AndAlso CBool(Descending)
        End Sub

        Public Function Restrict(Filter As String) As Items
            Dim f = New Filter(Filter)
            Dim r = New Items(Folder, View().Where(Function(i) f.Matches(i)).ToList())
            r.m_SortBy = m_SortBy
            r.m_Descending = m_Descending
            Return r
        End Function

        Public Function Find(Filter As String) As Object
            m_FindFilter = New Filter(Filter)
            m_FindPos = 0
            Return FindNext()
        End Function

        Public Function FindNext() As Object
            If m_FindFilter Is Nothing Then Return Nothing
            Dim v = View()
            While m_FindPos < v.Count
                m_FindPos += 1
                If m_FindFilter.Matches(v(m_FindPos - 1)) Then Return v(m_FindPos - 1)
            End While
            Return Nothing
        End Function

        Public Function GetFirst() As Object
            Dim v = View()
            m_FindPos = 0
            Return If(v.Count > 0, v(0), Nothing)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return View().GetEnumerator()
        End Function
    End Class

    Public Class Items
        Inherits _Items

        Friend Sub New(folder As MAPIFolder, items As List(Of StoreItem))
            MyBase.New(folder, items)
        End Sub
    End Class

End Namespace
