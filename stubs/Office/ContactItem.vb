' Stands in for Outlook's ContactItem (Microsoft.Office.Interop.Outlook): the name, address, phone and
' mail fields the add-in copies to and from its client database.
Namespace Microsoft.Office.Interop.Outlook

    Public Class _ContactItem
        Inherits StoreItem

        Friend Overrides ReadOnly Property ItemType As OlItemType
            Get
                Return OlItemType.olContactItem
            End Get
        End Property

        Friend Overrides ReadOnly Property KindCaption As String
            Get
                Return "Contact"
            End Get
        End Property

        Friend Overrides ReadOnly Property HomeFolder As OlDefaultFolders
            Get
                Return OlDefaultFolders.olFolderContacts
            End Get
        End Property

        Public ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olContact
            End Get
        End Property

        Public ReadOnly Property MessageClass As String
            Get
                Return "IPM.Contact"
            End Get
        End Property

        Public Property Title As String
            Get
                Return Text("Title")
            End Get
            Set(value As String)
                SetProp("Title", value)
            End Set
        End Property

        Public Property FirstName As String
            Get
                Return Text("FirstName")
            End Get
            Set(value As String)
                SetProp("FirstName", value)
            End Set
        End Property

        Public Property MiddleName As String
            Get
                Return Text("MiddleName")
            End Get
            Set(value As String)
                SetProp("MiddleName", value)
            End Set
        End Property

        Public Property LastName As String
            Get
                Return Text("LastName")
            End Get
            Set(value As String)
                SetProp("LastName", value)
            End Set
        End Property

        Public Property Nickname As String
            Get
                Return Text("Nickname")
            End Get
            Set(value As String)
                SetProp("Nickname", value)
            End Set
        End Property

        Public Property Spouse As String
            Get
                Return Text("Spouse")
            End Get
            Set(value As String)
                SetProp("Spouse", value)
            End Set
        End Property

        Public Property CompanyName As String
            Get
                Return Text("CompanyName")
            End Get
            Set(value As String)
                SetProp("CompanyName", value)
            End Set
        End Property

        Public Property JobTitle As String
            Get
                Return Text("JobTitle")
            End Get
            Set(value As String)
                SetProp("JobTitle", value)
            End Set
        End Property

        Public Property BusinessAddressStreet As String
            Get
                Return Text("BusinessAddressStreet")
            End Get
            Set(value As String)
                SetProp("BusinessAddressStreet", value)
            End Set
        End Property

        Public Property BusinessAddressPostOfficeBox As String
            Get
                Return Text("BusinessAddressPostOfficeBox")
            End Get
            Set(value As String)
                SetProp("BusinessAddressPostOfficeBox", value)
            End Set
        End Property

        Public Property BusinessAddressCity As String
            Get
                Return Text("BusinessAddressCity")
            End Get
            Set(value As String)
                SetProp("BusinessAddressCity", value)
            End Set
        End Property

        Public Property BusinessAddressState As String
            Get
                Return Text("BusinessAddressState")
            End Get
            Set(value As String)
                SetProp("BusinessAddressState", value)
            End Set
        End Property

        Public Property BusinessAddressPostalCode As String
            Get
                Return Text("BusinessAddressPostalCode")
            End Get
            Set(value As String)
                SetProp("BusinessAddressPostalCode", value)
            End Set
        End Property

        Public Property BusinessAddressCountry As String
            Get
                Return Text("BusinessAddressCountry")
            End Get
            Set(value As String)
                SetProp("BusinessAddressCountry", value)
            End Set
        End Property

        Public Property HomeAddressStreet As String
            Get
                Return Text("HomeAddressStreet")
            End Get
            Set(value As String)
                SetProp("HomeAddressStreet", value)
            End Set
        End Property

        Public Property HomeAddressPostOfficeBox As String
            Get
                Return Text("HomeAddressPostOfficeBox")
            End Get
            Set(value As String)
                SetProp("HomeAddressPostOfficeBox", value)
            End Set
        End Property

        Public Property HomeAddressCity As String
            Get
                Return Text("HomeAddressCity")
            End Get
            Set(value As String)
                SetProp("HomeAddressCity", value)
            End Set
        End Property

        Public Property HomeAddressState As String
            Get
                Return Text("HomeAddressState")
            End Get
            Set(value As String)
                SetProp("HomeAddressState", value)
            End Set
        End Property

        Public Property HomeAddressPostalCode As String
            Get
                Return Text("HomeAddressPostalCode")
            End Get
            Set(value As String)
                SetProp("HomeAddressPostalCode", value)
            End Set
        End Property

        Public Property HomeAddressCountry As String
            Get
                Return Text("HomeAddressCountry")
            End Get
            Set(value As String)
                SetProp("HomeAddressCountry", value)
            End Set
        End Property

        Public Property OtherAddressStreet As String
            Get
                Return Text("OtherAddressStreet")
            End Get
            Set(value As String)
                SetProp("OtherAddressStreet", value)
            End Set
        End Property

        Public Property OtherAddressPostOfficeBox As String
            Get
                Return Text("OtherAddressPostOfficeBox")
            End Get
            Set(value As String)
                SetProp("OtherAddressPostOfficeBox", value)
            End Set
        End Property

        Public Property OtherAddressCity As String
            Get
                Return Text("OtherAddressCity")
            End Get
            Set(value As String)
                SetProp("OtherAddressCity", value)
            End Set
        End Property

        Public Property OtherAddressState As String
            Get
                Return Text("OtherAddressState")
            End Get
            Set(value As String)
                SetProp("OtherAddressState", value)
            End Set
        End Property

        Public Property OtherAddressPostalCode As String
            Get
                Return Text("OtherAddressPostalCode")
            End Get
            Set(value As String)
                SetProp("OtherAddressPostalCode", value)
            End Set
        End Property

        Public Property OtherAddressCountry As String
            Get
                Return Text("OtherAddressCountry")
            End Get
            Set(value As String)
                SetProp("OtherAddressCountry", value)
            End Set
        End Property

        Public Property AssistantTelephoneNumber As String
            Get
                Return Text("AssistantTelephoneNumber")
            End Get
            Set(value As String)
                SetProp("AssistantTelephoneNumber", value)
            End Set
        End Property

        Public Property BusinessFaxNumber As String
            Get
                Return Text("BusinessFaxNumber")
            End Get
            Set(value As String)
                SetProp("BusinessFaxNumber", value)
            End Set
        End Property

        Public Property BusinessTelephoneNumber As String
            Get
                Return Text("BusinessTelephoneNumber")
            End Get
            Set(value As String)
                SetProp("BusinessTelephoneNumber", value)
            End Set
        End Property

        Public Property Business2TelephoneNumber As String
            Get
                Return Text("Business2TelephoneNumber")
            End Get
            Set(value As String)
                SetProp("Business2TelephoneNumber", value)
            End Set
        End Property

        Public Property CallbackTelephoneNumber As String
            Get
                Return Text("CallbackTelephoneNumber")
            End Get
            Set(value As String)
                SetProp("CallbackTelephoneNumber", value)
            End Set
        End Property

        Public Property CarTelephoneNumber As String
            Get
                Return Text("CarTelephoneNumber")
            End Get
            Set(value As String)
                SetProp("CarTelephoneNumber", value)
            End Set
        End Property

        Public Property MobileTelephoneNumber As String
            Get
                Return Text("MobileTelephoneNumber")
            End Get
            Set(value As String)
                SetProp("MobileTelephoneNumber", value)
            End Set
        End Property

        Public Property CompanyMainTelephoneNumber As String
            Get
                Return Text("CompanyMainTelephoneNumber")
            End Get
            Set(value As String)
                SetProp("CompanyMainTelephoneNumber", value)
            End Set
        End Property

        Public Property HomeFaxNumber As String
            Get
                Return Text("HomeFaxNumber")
            End Get
            Set(value As String)
                SetProp("HomeFaxNumber", value)
            End Set
        End Property

        Public Property HomeTelephoneNumber As String
            Get
                Return Text("HomeTelephoneNumber")
            End Get
            Set(value As String)
                SetProp("HomeTelephoneNumber", value)
            End Set
        End Property

        Public Property Home2TelephoneNumber As String
            Get
                Return Text("Home2TelephoneNumber")
            End Get
            Set(value As String)
                SetProp("Home2TelephoneNumber", value)
            End Set
        End Property

        Public Property ISDNNumber As String
            Get
                Return Text("ISDNNumber")
            End Get
            Set(value As String)
                SetProp("ISDNNumber", value)
            End Set
        End Property

        Public Property OtherFaxNumber As String
            Get
                Return Text("OtherFaxNumber")
            End Get
            Set(value As String)
                SetProp("OtherFaxNumber", value)
            End Set
        End Property

        Public Property OtherTelephoneNumber As String
            Get
                Return Text("OtherTelephoneNumber")
            End Get
            Set(value As String)
                SetProp("OtherTelephoneNumber", value)
            End Set
        End Property

        Public Property PagerNumber As String
            Get
                Return Text("PagerNumber")
            End Get
            Set(value As String)
                SetProp("PagerNumber", value)
            End Set
        End Property

        Public Property PrimaryTelephoneNumber As String
            Get
                Return Text("PrimaryTelephoneNumber")
            End Get
            Set(value As String)
                SetProp("PrimaryTelephoneNumber", value)
            End Set
        End Property

        Public Property RadioTelephoneNumber As String
            Get
                Return Text("RadioTelephoneNumber")
            End Get
            Set(value As String)
                SetProp("RadioTelephoneNumber", value)
            End Set
        End Property

        Public Property TTYTDDTelephoneNumber As String
            Get
                Return Text("TTYTDDTelephoneNumber")
            End Get
            Set(value As String)
                SetProp("TTYTDDTelephoneNumber", value)
            End Set
        End Property

        Public Property TelexNumber As String
            Get
                Return Text("TelexNumber")
            End Get
            Set(value As String)
                SetProp("TelexNumber", value)
            End Set
        End Property

        Public Property AssistantName As String
            Get
                Return Text("AssistantName")
            End Get
            Set(value As String)
                SetProp("AssistantName", value)
            End Set
        End Property

        Public Property Email1Address As String
            Get
                Return Text("Email1Address")
            End Get
            Set(value As String)
                ' Outlook also updates Email1DisplayName and the address type when Email1Address
                ' is set; this stub changes only this one value.
                SetProp("Email1Address", value)
            End Set
        End Property

        Public Property Email2Address As String
            Get
                Return Text("Email2Address")
            End Get
            Set(value As String)
                SetProp("Email2Address", value)
            End Set
        End Property

        Public Property Email3Address As String
            Get
                Return Text("Email3Address")
            End Get
            Set(value As String)
                SetProp("Email3Address", value)
            End Set
        End Property

        Public Property WebPage As String
            Get
                Return Text("WebPage")
            End Get
            Set(value As String)
                SetProp("WebPage", value)
            End Set
        End Property

        Public Property Profession As String
            Get
                Return Text("Profession")
            End Get
            Set(value As String)
                SetProp("Profession", value)
            End Set
        End Property

        Public Property Initials As String
            Get
                Return Text("Initials")
            End Get
            Set(value As String)
                SetProp("Initials", value)
            End Set
        End Property

        Public Property Email1DisplayName As String
            Get
                Return Text("Email1DisplayName")
            End Get
            Set(value As String)
                SetProp("Email1DisplayName", value)
            End Set
        End Property

        Public Property FileAs As String
            Get
                ' Outlook fills FileAs from the contact's name or company when none has been set;
                ' this stub returns only a stored value, so it stays empty until assigned.
                Return Text("FileAs")
            End Get
            Set(value As String)
                SetProp("FileAs", value)
            End Set
        End Property

        Public Property CustomerID As String
            Get
                Return Text("CustomerID")
            End Get
            Set(value As String)
                SetProp("CustomerID", value)
            End Set
        End Property

        ''' <summary>The name set, or else first, middle and last name joined.</summary>
        Public Property FullName As String
            Get
                ' Outlook recomposes FullName whenever a name part changes; here a stored FullName
                ' takes precedence, so a later FirstName or LastName change does not show in it.
                If GetProp("FullName") IsNot Nothing Then Return Text("FullName")
                Return String.Join(" ", {FirstName, MiddleName, LastName}.Where(Function(p) p <> ""))
            End Get
            Set(value As String)
                ' Outlook splits an assigned FullName into FirstName, MiddleName, LastName and
                ' related fields; this stub only stores the string and leaves those parts
                ' unchanged.
                SetProp("FullName", value)
            End Set
        End Property

        Public Property SelectedMailingAddress As OlMailingAddress
            Get
                Return CType(CInt(If(GetProp("SelectedMailingAddress"), 0)), OlMailingAddress)
            End Get
            Set(value As OlMailingAddress)
                SetProp("SelectedMailingAddress", CInt(value))
            End Set
        End Property

        Public Property Anniversary As Date
            Get
                Return DateProp("Anniversary")
            End Get
            Set(value As Date)
                SetProp("Anniversary", If(value = NoDate, Nothing, CObj(value)))
            End Set
        End Property

        Public Property Birthday As Date
            Get
                Return DateProp("Birthday")
            End Get
            Set(value As Date)
                SetProp("Birthday", If(value = NoDate, Nothing, CObj(value)))
            End Set
        End Property
    End Class

    Public Class ContactItem
        Inherits _ContactItem
    End Class

End Namespace
