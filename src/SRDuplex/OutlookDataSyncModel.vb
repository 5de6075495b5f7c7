Imports System.Runtime.Serialization

Namespace SRDuplex
    ''' <summary>
    ''' The wire contract is fixed by this attribute and the DataMember attributes below. With
    ''' DataContractSerializer only DataMember members are written, each under its property name in
    ''' the namespace given here. Names are matched case-sensitively, so renaming a property or
    ''' changing Name, Namespace or a member's type breaks the exchange without any compile error on
    ''' this side. Members without an explicit Order are written in ordinal name order, which is why
    ''' the members appear alphabetically. Uppercase sorts before lowercase, so ISDNNumber comes
    ''' before Initials, TTYTDDTelephoneNumber before TableTS, and restricted after WebPage. Because
    ''' DataContract is present, Serializable matters only to field-based formatters. Those see the
    ''' private fields, not the DataMember names. Setters do no validation: any value, including
    ''' Nothing and empty strings, is stored as given. DebuggerStepThrough makes the debugger step
    ''' over these accessors instead of into them.
    ''' </summary>
    <System.Serializable(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),
     System.Runtime.Serialization.DataContractAttribute(Name:="OutlookDataSyncModel", [Namespace]:="http://schemas.datacontract.org/2004/07/Fennorex.Essentials.Site.App_Code.WCF"), System.Diagnostics.DebuggerStepThroughAttribute()>
    Public Class OutlookDataSyncModel
        Inherits Object
        Implements IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' ExtensionDataObject is not marked serializable, so NonSerialized keeps field-based
        ''' formatters from trying to write it. Without it, they would fail on any instance that had
        ''' received extension data. Only DataContractSerializer reads and writes this value,
        ''' through the ExtensionData property.
        ''' </summary>
        <System.NonSerializedAttribute()>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' OptionalField only affects field-based formatters. When an older stream lacks this
        ''' field, deserialization leaves it at its default instead of failing.
        ''' DataContractSerializer ignores this attribute. There, a DataMember missing from the
        ''' message also leaves its field at the default, because IsRequired is not set and no
        ''' constructor runs. Defaults are Nothing for String, 0 for Integer, Date.MinValue for Date
        ''' and the default Guid for Guid. A reader cannot tell a missing member from one that was
        ''' sent with that default value.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private AnniversaryField As Date

        ''' <summary>
        ''' Each ...Field from here down backs the public property with the same name minus the
        ''' suffix. DataMember sits on the property, so DataContractSerializer never uses these
        ''' field names. Only field-based formatters record them, and for those formatters renaming
        ''' a field changes the member name they store.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private AssistantNameField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private AssistantTelephoneNumberField As String

        ''' <summary>
        ''' A Date holds ticks and a Kind together. On a new instance this is Date.MinValue, with
        ''' Ticks 0 and Kind Unspecified. A message that sends a value with Ticks 0 leaves the field
        ''' untouched, because the setter's tick comparison sees no change.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private BirthdayField As Date

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private Business2TelephoneNumberField As String

        ''' <summary>
        ''' The Business, Home and Other groups each keep city, country, post office box, postal
        ''' code, state and street in six separate String fields. Nothing here joins them into one
        ''' address or keeps them consistent with one another.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private BusinessAddressCityField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private BusinessAddressCountryField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private BusinessAddressPostOfficeBoxField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private BusinessAddressPostalCodeField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private BusinessAddressStateField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private BusinessAddressStreetField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private BusinessFaxNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private BusinessTelephoneNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private CallbackTelephoneNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private CarTelephoneNumberField As String

        ''' <summary>
        ''' One String holds all categories. The class neither splits nor joins it, so any separator
        ''' convention belongs to the code that reads or writes the value.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private CategoriesField As String

        ''' <summary>
        ''' Integer, so it holds -2147483648 through 2147483647, and the setter accepts negatives
        ''' and 0 alike. A number outside that range cannot be stored in this field.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private ClientIDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private CompanyMainTelephoneNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private CompanyNameField As String

        ''' <summary>
        ''' Unlike ClientID and EmpID, this member is a String, so leading zeros and letters
        ''' survive. For example, "007" stays "007" here, while the same text read into an Integer
        ''' member would become 7.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private CustomerIDField As String

        ''' <summary>
        ''' Email1, Email2 and Email3 are three unrelated fields. Setting one never changes the
        ''' others or raises an event for them, and nothing orders or deduplicates them.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private Email1AddressField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private Email2AddressField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private Email3AddressField As String

        ''' <summary>
        ''' No rule links EmpID to ClientID, ID or CustomerID. Each is set, compared and sent on its
        ''' own.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private EmpIDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private FirstNameField As String

        ''' <summary>
        ''' Kept as text, not parsed into a Guid or a number. Because the setter compares
        ''' references, two holders of the same text count as equal only if the calling code
        ''' compares their characters itself.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private FolderStoreIDField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private Home2TelephoneNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private HomeAddressCityField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private HomeAddressCountryField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private HomeAddressPostOfficeBoxField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private HomeAddressPostalCodeField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private HomeAddressStateField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private HomeAddressStreetField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private HomeFaxNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private HomeTelephoneNumberField As String

        ''' <summary>
        ''' ID is one of five Integer fields, together with ClientID, EmpID, TableTS and restricted.
        ''' All five setters compare by value rather than by reference.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private IDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private ISDNNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private InitialsField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private JobTitleField As String

        ''' <summary>
        ''' This is the only Guid in the contract. Unlike the String members it cannot hold Nothing,
        ''' so every written message carries a Guid value for JxOwner.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private JxOwnerField As System.Guid

        ''' <summary>
        ''' Holds whatever time the caller or the message supplies. The class never sets it itself,
        ''' so it does not advance when other properties change.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private LastModificationTimeField As Date

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private LastNameField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private MiddleNameField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private MobileTelephoneNumberField As String

        ''' <summary>
        ''' Free text that no code in this class reads or tests. Its meaning is left entirely to the
        ''' code that uses it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private ModeField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private NicknameField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private OtherAddressCityField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private OtherAddressCountryField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private OtherAddressPostOfficeBoxField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private OtherAddressPostalCodeField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private OtherAddressStateField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private OtherAddressStreetField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private OtherFaxNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private OtherTelephoneNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private PagerNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private PrimaryTelephoneNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private ProfessionField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private RadioTelephoneNumberField As String

        ''' <summary>
        ''' Stored independently of the Business, Home and Other address fields. Changing any of
        ''' those raises no event for SelectedMailingAddress, and changing this one neither copies
        ''' nor clears them.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private SelectedMailingAddressField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private SpouseField As String

        ''' <summary>
        ''' Like Mode, this is plain text the class never inspects. It is written exactly as stored,
        ''' including Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private SyncCommandField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private TTYTDDTelephoneNumberField As String

        ''' <summary>
        ''' Integer, compared by value in its setter. The class never increments it or derives it
        ''' from other members.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private TableTSField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private TelexNumberField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private TitleField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private WebPageField As String

        ''' <summary>
        ''' Backs the lowercase restricted property. It is an Integer, not a Boolean, so any value
        ''' from -2147483648 to 2147483647 is kept, not just 0 and 1.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>
        Private restrictedField As Integer

        ''' <summary>
        ''' Holds members the service sends that this class does not declare. DataContractSerializer
        ''' fills it on read and writes the same members back on the next send. A contact returned
        ''' to the service therefore keeps fields this client does not know about. Clearing or
        ''' replacing the value drops those members from the next message. Setting it raises no
        ''' PropertyChanged.
        ''' </summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                ' Returns the stored object itself, not a copy. Assigning it to another
                ' OutlookDataSyncModel makes both instances carry, and later write, the same
                ' unknown members.
                Return Me.extensionDataField
            End Get
            Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
                ' Stored without any comparison, unlike the DataMember setters. Reassigning the
                ' same object therefore changes nothing, and Nothing is accepted.
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' Members of type Date are written with their Kind. A value built with Unspecified Kind
        ''' travels without an offset, and the receiver applies its own interpretation.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Anniversary() As Date
            Get
                ' Hands back a copy of the stored Date with its Kind intact. On an instance built
                ' from a message that lacked Anniversary, this is Date.MinValue, whose Ticks is 0.
                Return Me.AnniversaryField
            End Get
            Set(ByVal value As Date)
                ' DateTime.Equals compares ticks only and ignores Kind. Suppose the field holds a
                ' Local value and a Utc value with the same ticks is assigned. The test sees no
                ' change, the field keeps its Local Kind and no event is raised. A value that
                ' differs from the stored one only in Kind therefore never reaches the field
                ' through this setter.
                If (Me.AnniversaryField.Equals(value) <> True) Then
                    ' Ticks and Kind are stored together. Worked case: the field holds a Local
                    ' value at N ticks, and a Utc value at N + 1 ticks is assigned. Equals sees
                    ' different ticks, so the field becomes that Utc value. Its Kind changes only
                    ' because the ticks also did.
                    Me.AnniversaryField = value
                    ' The string must equal the property name exactly, including case. Listeners
                    ' that filter on PropertyName, as data binding does, ignore an event whose
                    ' name does not match. Renaming the property requires changing this literal as
                    ' well, since no compile check ties the two together.
                    Me.RaisePropertyChanged("Anniversary")
                End If
            End Set
        End Property

        ''' <summary>
        ''' No Name is given, so the element is called AssistantName. EmitDefaultValue keeps its
        ''' default of True, so a Nothing value is still written, as an element marked nil rather
        ''' than left out of the message.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property AssistantName() As String
            Get
                ' Returns the stored reference. Strings are immutable, so a caller cannot change
                ' the stored text through it, and passing that same reference back to the setter
                ' raises nothing.
                Return Me.AssistantNameField
            End Get
            Set(ByVal value As String)
                ' Strings are compared by reference, not by text. Assigning the instance already
                ' held, or Nothing over Nothing, raises no event. Assigning a different String
                ' instance with the same characters still replaces the field and raises
                ' PropertyChanged, even though nothing visible changed. A value copied from a
                ' fresh service response is one such case. Listeners that count or log changes
                ' must expect these extra notifications. Every string setter in this class follows
                ' the same rule.
                If (Object.ReferenceEquals(Me.AssistantNameField, value) <> True) Then
                    Me.AssistantNameField = value
                    ' Raised after the assignment above. Swapping the two lines would let handlers
                    ' read the old value through the getter while the event reports a change.
                    Me.RaisePropertyChanged("AssistantName")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property AssistantTelephoneNumber() As String
            Get
                Return Me.AssistantTelephoneNumberField
            End Get
            Set(ByVal value As String)
                ' Worked case: identical literals share one interned instance, so assigning "555"
                ' twice raises only one event. Text built at run time, for example by
                ' concatenating a variable holding "55" with "5", is a new instance. It therefore
                ' passes this test and raises another event, although the characters are the same.
                If (Object.ReferenceEquals(Me.AssistantTelephoneNumberField, value) <> True) Then
                    Me.AssistantTelephoneNumberField = value
                    ' One event is raised per changed reference. Several setter calls in a row
                    ' raise one event each, with no batching across properties.
                    Me.RaisePropertyChanged("AssistantTelephoneNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Birthday() As Date
            Get
                Return Me.BirthdayField
            End Get
            Set(ByVal value As Date)
                ' Birthday uses the same tick-only comparison as Anniversary, so a value that
                ' differs only in Kind is not stored.
                If (Me.BirthdayField.Equals(value) <> True) Then
                    Me.BirthdayField = value
                    Me.RaisePropertyChanged("Birthday")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ordinal order puts Business2TelephoneNumber before BusinessAddressCity, because '2'
        ''' (0x32) sorts before 'A' (0x41). DataContractSerializer reads members in this order. An
        ''' element that arrives out of place is not matched to its property; it goes into
        ''' ExtensionData, and the property keeps its default.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Business2TelephoneNumber() As String
            Get
                Return Me.Business2TelephoneNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.Business2TelephoneNumberField, value) <> True) Then
                    Me.Business2TelephoneNumberField = value
                    Me.RaisePropertyChanged("Business2TelephoneNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property BusinessAddressCity() As String
            Get
                Return Me.BusinessAddressCityField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.BusinessAddressCityField, value) <> True) Then
                    Me.BusinessAddressCityField = value
                    Me.RaisePropertyChanged("BusinessAddressCity")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property BusinessAddressCountry() As String
            Get
                Return Me.BusinessAddressCountryField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.BusinessAddressCountryField, value) <> True) Then
                    Me.BusinessAddressCountryField = value
                    Me.RaisePropertyChanged("BusinessAddressCountry")
                End If
            End Set
        End Property

        ''' <summary>
        ''' BusinessAddressPostOfficeBox sorts before BusinessAddressPostalCode. After the shared
        ''' "Post", 'O' (0x4F) comes before 'a' (0x61), the same uppercase-first rule that orders
        ''' the whole contract.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property BusinessAddressPostOfficeBox() As String
            Get
                Return Me.BusinessAddressPostOfficeBoxField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.BusinessAddressPostOfficeBoxField, value) <> True) Then
                    Me.BusinessAddressPostOfficeBoxField = value
                    Me.RaisePropertyChanged("BusinessAddressPostOfficeBox")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property BusinessAddressPostalCode() As String
            Get
                Return Me.BusinessAddressPostalCodeField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.BusinessAddressPostalCodeField, value) <> True) Then
                    Me.BusinessAddressPostalCodeField = value
                    Me.RaisePropertyChanged("BusinessAddressPostalCode")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property BusinessAddressState() As String
            Get
                Return Me.BusinessAddressStateField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.BusinessAddressStateField, value) <> True) Then
                    Me.BusinessAddressStateField = value
                    Me.RaisePropertyChanged("BusinessAddressState")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property BusinessAddressStreet() As String
            Get
                Return Me.BusinessAddressStreetField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.BusinessAddressStreetField, value) <> True) Then
                    Me.BusinessAddressStreetField = value
                    Me.RaisePropertyChanged("BusinessAddressStreet")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property BusinessFaxNumber() As String
            Get
                Return Me.BusinessFaxNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.BusinessFaxNumberField, value) <> True) Then
                    Me.BusinessFaxNumberField = value
                    Me.RaisePropertyChanged("BusinessFaxNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property BusinessTelephoneNumber() As String
            Get
                Return Me.BusinessTelephoneNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.BusinessTelephoneNumberField, value) <> True) Then
                    Me.BusinessTelephoneNumberField = value
                    Me.RaisePropertyChanged("BusinessTelephoneNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property CallbackTelephoneNumber() As String
            Get
                Return Me.CallbackTelephoneNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.CallbackTelephoneNumberField, value) <> True) Then
                    Me.CallbackTelephoneNumberField = value
                    Me.RaisePropertyChanged("CallbackTelephoneNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property CarTelephoneNumber() As String
            Get
                Return Me.CarTelephoneNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.CarTelephoneNumberField, value) <> True) Then
                    Me.CarTelephoneNumberField = value
                    Me.RaisePropertyChanged("CarTelephoneNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Categories() As String
            Get
                Return Me.CategoriesField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.CategoriesField, value) <> True) Then
                    Me.CategoriesField = value
                    Me.RaisePropertyChanged("Categories")
                End If
            End Set
        End Property

        ''' <summary>
        ''' An Integer member is always written, 0 included, because EmitDefaultValue is left True.
        ''' A receiver that reads 0 cannot tell it from an instance whose ClientID was never set.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property ClientID() As Integer
            Get
                ' Returns a copy of the stored number, which is 0 on a new instance.
                Return Me.ClientIDField
            End Get
            Set(ByVal value As Integer)
                ' Integer comparison is by value. Assigning the value already held raises nothing.
                ' Any other value, including 0, replaces it and notifies.
                If (Me.ClientIDField.Equals(value) <> True) Then
                    Me.ClientIDField = value
                    Me.RaisePropertyChanged("ClientID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' CompanyMainTelephoneNumber sorts before CompanyName, because after the shared prefix
        ''' "Company", 'M' (0x4D) precedes 'N' (0x4E).
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property CompanyMainTelephoneNumber() As String
            Get
                Return Me.CompanyMainTelephoneNumberField
            End Get
            Set(ByVal value As String)
                ' Written with Not instead of comparing to True. The result is identical, so this
                ' setter follows the same reference-comparison rule as the other string
                ' properties.
                If Not (Object.ReferenceEquals(Me.CompanyMainTelephoneNumberField, value)) Then
                    Me.CompanyMainTelephoneNumberField = value
                    Me.RaisePropertyChanged("CompanyMainTelephoneNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property CompanyName() As String
            Get
                Return Me.CompanyNameField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.CompanyNameField, value) <> True) Then
                    Me.CompanyNameField = value
                    Me.RaisePropertyChanged("CompanyName")
                End If
            End Set
        End Property

        ''' <summary>
        ''' On the wire, Nothing becomes an element marked nil and an empty string becomes an empty
        ''' element. The difference the setter notices therefore survives a round trip through
        ''' DataContractSerializer.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property CustomerID() As String
            Get
                Return Me.CustomerIDField
            End Get
            Set(ByVal value As String)
                ' Nothing and an empty string are different references, so switching between them
                ' stores the new value and raises PropertyChanged. Listeners that treat both as
                ' "no value" still get the event.
                If (Object.ReferenceEquals(Me.CustomerIDField, value) <> True) Then
                    Me.CustomerIDField = value
                    Me.RaisePropertyChanged("CustomerID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The three e-mail members sort by their digit, with Email1Address first. They are written
        ''' as three separate elements even when some of them hold Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Email1Address() As String
            Get
                Return Me.Email1AddressField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.Email1AddressField, value) <> True) Then
                    Me.Email1AddressField = value
                    Me.RaisePropertyChanged("Email1Address")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Email2Address() As String
            Get
                Return Me.Email2AddressField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.Email2AddressField, value) <> True) Then
                    Me.Email2AddressField = value
                    Me.RaisePropertyChanged("Email2Address")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Email3Address() As String
            Get
                Return Me.Email3AddressField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.Email3AddressField, value) <> True) Then
                    Me.Email3AddressField = value
                    Me.RaisePropertyChanged("Email3Address")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property EmpID() As Integer
            Get
                Return Me.EmpIDField
            End Get
            Set(ByVal value As Integer)
                ' Worked case: the field holds 0. Assigning 0 stores nothing and raises nothing.
                ' Assigning -1 passes the test, is stored with no range check, and raises one
                ' event named EmpID.
                If (Me.EmpIDField.Equals(value) <> True) Then
                    Me.EmpIDField = value
                    Me.RaisePropertyChanged("EmpID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property FirstName() As String
            Get
                Return Me.FirstNameField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.FirstNameField, value) <> True) Then
                    Me.FirstNameField = value
                    Me.RaisePropertyChanged("FirstName")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property FolderStoreID() As String
            Get
                Return Me.FolderStoreIDField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.FolderStoreIDField, value) <> True) Then
                    Me.FolderStoreIDField = value
                    Me.RaisePropertyChanged("FolderStoreID")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Home2TelephoneNumber is written before HomeAddressCity for the same reason as
        ''' Business2TelephoneNumber: a digit sorts ahead of every letter.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Home2TelephoneNumber() As String
            Get
                Return Me.Home2TelephoneNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.Home2TelephoneNumberField, value) <> True) Then
                    Me.Home2TelephoneNumberField = value
                    Me.RaisePropertyChanged("Home2TelephoneNumber")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The six HomeAddress members sort after Home2TelephoneNumber and before HomeFaxNumber,
        ''' since 'A' (0x41) precedes 'F' (0x46).
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property HomeAddressCity() As String
            Get
                Return Me.HomeAddressCityField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.HomeAddressCityField, value) <> True) Then
                    Me.HomeAddressCityField = value
                    Me.RaisePropertyChanged("HomeAddressCity")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property HomeAddressCountry() As String
            Get
                Return Me.HomeAddressCountryField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.HomeAddressCountryField, value) <> True) Then
                    Me.HomeAddressCountryField = value
                    Me.RaisePropertyChanged("HomeAddressCountry")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property HomeAddressPostOfficeBox() As String
            Get
                Return Me.HomeAddressPostOfficeBoxField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.HomeAddressPostOfficeBoxField, value) <> True) Then
                    Me.HomeAddressPostOfficeBoxField = value
                    Me.RaisePropertyChanged("HomeAddressPostOfficeBox")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property HomeAddressPostalCode() As String
            Get
                Return Me.HomeAddressPostalCodeField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.HomeAddressPostalCodeField, value) <> True) Then
                    Me.HomeAddressPostalCodeField = value
                    Me.RaisePropertyChanged("HomeAddressPostalCode")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property HomeAddressState() As String
            Get
                Return Me.HomeAddressStateField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.HomeAddressStateField, value) <> True) Then
                    Me.HomeAddressStateField = value
                    Me.RaisePropertyChanged("HomeAddressState")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property HomeAddressStreet() As String
            Get
                Return Me.HomeAddressStreetField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.HomeAddressStreetField, value) <> True) Then
                    Me.HomeAddressStreetField = value
                    Me.RaisePropertyChanged("HomeAddressStreet")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property HomeFaxNumber() As String
            Get
                Return Me.HomeFaxNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.HomeFaxNumberField, value) <> True) Then
                    Me.HomeFaxNumberField = value
                    Me.RaisePropertyChanged("HomeFaxNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property HomeTelephoneNumber() As String
            Get
                Return Me.HomeTelephoneNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.HomeTelephoneNumberField, value) <> True) Then
                    Me.HomeTelephoneNumberField = value
                    Me.RaisePropertyChanged("HomeTelephoneNumber")
                End If
            End Set
        End Property

        ''' <summary>
        ''' ID sorts before ISDNNumber because 'D' (0x44) precedes 'S' (0x53). Both come ahead of
        ''' Initials, whose second character is lowercase.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property ID() As Integer
            Get
                Return Me.IDField
            End Get
            Set(ByVal value As Integer)
                ' Same value rule as ClientID. A member missing from the message leaves this at 0,
                ' which looks the same as an ID sent as 0.
                If (Me.IDField.Equals(value) <> True) Then
                    Me.IDField = value
                    Me.RaisePropertyChanged("ID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property ISDNNumber() As String
            Get
                Return Me.ISDNNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.ISDNNumberField, value) <> True) Then
                    Me.ISDNNumberField = value
                    Me.RaisePropertyChanged("ISDNNumber")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Initials is stored independently of FirstName, MiddleName and LastName. The class does
        ''' not derive it from them or update it when they change.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Initials() As String
            Get
                Return Me.InitialsField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.InitialsField, value) <> True) Then
                    Me.InitialsField = value
                    Me.RaisePropertyChanged("Initials")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property JobTitle() As String
            Get
                Return Me.JobTitleField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.JobTitleField, value) <> True) Then
                    Me.JobTitleField = value
                    Me.RaisePropertyChanged("JobTitle")
                End If
            End Set
        End Property

        ''' <summary>
        ''' JxOwner is written after JobTitle, because 'o' (0x6F) sorts before 'x' (0x78).
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property JxOwner() As System.Guid
            Get
                Return Me.JxOwnerField
            End Get
            Set(ByVal value As System.Guid)
                ' Guid.Equals compares the full value. Any differing Guid raises PropertyChanged,
                ' and an identical value from a separate variable does not.
                If (Me.JxOwnerField.Equals(value) <> True) Then
                    ' Guid is a value type, so the field receives its own copy of the caller's
                    ' value. Reassigning the caller's variable afterwards does not reach this
                    ' field.
                    Me.JxOwnerField = value
                    Me.RaisePropertyChanged("JxOwner")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property LastModificationTime() As Date
            Get
                ' Returns the stored Kind along with the ticks. ToUniversalTime treats a value
                ' whose Kind is Unspecified as local time, so callers that normalize this value
                ' should check Kind first.
                Return Me.LastModificationTimeField
            End Get
            Set(ByVal value As Date)
                ' Same Kind rule as Anniversary: a new value that differs only in Kind is dropped.
                ' Code that compares this time with Utc timestamps cannot assume the setter stored
                ' the caller's Kind.
                If (Me.LastModificationTimeField.Equals(value) <> True) Then
                    Me.LastModificationTimeField = value
                    Me.RaisePropertyChanged("LastModificationTime")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property LastName() As String
            Get
                Return Me.LastNameField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.LastNameField, value) <> True) Then
                    Me.LastNameField = value
                    Me.RaisePropertyChanged("LastName")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property MiddleName() As String
            Get
                Return Me.MiddleNameField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.MiddleNameField, value) <> True) Then
                    Me.MiddleNameField = value
                    Me.RaisePropertyChanged("MiddleName")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property MobileTelephoneNumber() As String
            Get
                Return Me.MobileTelephoneNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.MobileTelephoneNumberField, value) <> True) Then
                    Me.MobileTelephoneNumberField = value
                    Me.RaisePropertyChanged("MobileTelephoneNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Mode() As String
            Get
                Return Me.ModeField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.ModeField, value) <> True) Then
                    Me.ModeField = value
                    Me.RaisePropertyChanged("Mode")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Nickname() As String
            Get
                Return Me.NicknameField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.NicknameField, value) <> True) Then
                    Me.NicknameField = value
                    Me.RaisePropertyChanged("Nickname")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property OtherAddressCity() As String
            Get
                Return Me.OtherAddressCityField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.OtherAddressCityField, value) <> True) Then
                    Me.OtherAddressCityField = value
                    Me.RaisePropertyChanged("OtherAddressCity")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property OtherAddressCountry() As String
            Get
                Return Me.OtherAddressCountryField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.OtherAddressCountryField, value) <> True) Then
                    Me.OtherAddressCountryField = value
                    Me.RaisePropertyChanged("OtherAddressCountry")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property OtherAddressPostOfficeBox() As String
            Get
                Return Me.OtherAddressPostOfficeBoxField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.OtherAddressPostOfficeBoxField, value) <> True) Then
                    Me.OtherAddressPostOfficeBoxField = value
                    Me.RaisePropertyChanged("OtherAddressPostOfficeBox")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property OtherAddressPostalCode() As String
            Get
                Return Me.OtherAddressPostalCodeField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.OtherAddressPostalCodeField, value) <> True) Then
                    Me.OtherAddressPostalCodeField = value
                    Me.RaisePropertyChanged("OtherAddressPostalCode")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property OtherAddressState() As String
            Get
                Return Me.OtherAddressStateField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.OtherAddressStateField, value) <> True) Then
                    Me.OtherAddressStateField = value
                    Me.RaisePropertyChanged("OtherAddressState")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property OtherAddressStreet() As String
            Get
                Return Me.OtherAddressStreetField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.OtherAddressStreetField, value) <> True) Then
                    Me.OtherAddressStreetField = value
                    Me.RaisePropertyChanged("OtherAddressStreet")
                End If
            End Set
        End Property

        ''' <summary>
        ''' OtherFaxNumber precedes OtherTelephoneNumber because 'F' sorts before 'T'. Both follow
        ''' the six OtherAddress members, since 'A' comes before 'F'.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property OtherFaxNumber() As String
            Get
                Return Me.OtherFaxNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.OtherFaxNumberField, value) <> True) Then
                    Me.OtherFaxNumberField = value
                    Me.RaisePropertyChanged("OtherFaxNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property OtherTelephoneNumber() As String
            Get
                Return Me.OtherTelephoneNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.OtherTelephoneNumberField, value) <> True) Then
                    Me.OtherTelephoneNumberField = value
                    Me.RaisePropertyChanged("OtherTelephoneNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property PagerNumber() As String
            Get
                Return Me.PagerNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.PagerNumberField, value) <> True) Then
                    Me.PagerNumberField = value
                    Me.RaisePropertyChanged("PagerNumber")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Kept separately from the other telephone members. The class does not copy it from, or
        ''' check it against, the Business, Home or Mobile numbers.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property PrimaryTelephoneNumber() As String
            Get
                Return Me.PrimaryTelephoneNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.PrimaryTelephoneNumberField, value) <> True) Then
                    Me.PrimaryTelephoneNumberField = value
                    Me.RaisePropertyChanged("PrimaryTelephoneNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Profession() As String
            Get
                Return Me.ProfessionField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.ProfessionField, value) <> True) Then
                    Me.ProfessionField = value
                    Me.RaisePropertyChanged("Profession")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property RadioTelephoneNumber() As String
            Get
                Return Me.RadioTelephoneNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.RadioTelephoneNumberField, value) <> True) Then
                    Me.RadioTelephoneNumberField = value
                    Me.RaisePropertyChanged("RadioTelephoneNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property SelectedMailingAddress() As String
            Get
                Return Me.SelectedMailingAddressField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.SelectedMailingAddressField, value) <> True) Then
                    Me.SelectedMailingAddressField = value
                    Me.RaisePropertyChanged("SelectedMailingAddress")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Spouse() As String
            Get
                Return Me.SpouseField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.SpouseField, value) <> True) Then
                    Me.SpouseField = value
                    Me.RaisePropertyChanged("Spouse")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property SyncCommand() As String
            Get
                ' Returns exactly what was last stored. The class never resets it after a send, so
                ' an instance reused for a later message carries the same SyncCommand unless a
                ' caller changes it.
                Return Me.SyncCommandField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.SyncCommandField, value) <> True) Then
                    Me.SyncCommandField = value
                    Me.RaisePropertyChanged("SyncCommand")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property TTYTDDTelephoneNumber() As String
            Get
                Return Me.TTYTDDTelephoneNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.TTYTDDTelephoneNumberField, value) <> True) Then
                    Me.TTYTDDTelephoneNumberField = value
                    Me.RaisePropertyChanged("TTYTDDTelephoneNumber")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property TableTS() As Integer
            Get
                Return Me.TableTSField
            End Get
            Set(ByVal value As Integer)
                ' Same value rule as ClientID. Each distinct value assigned raises one event, even
                ' if callers assign several values in a row.
                If (Me.TableTSField.Equals(value) <> True) Then
                    Me.TableTSField = value
                    ' The event argument names only TableTS. A listener that needs other members
                    ' reads them from the sender, which is this instance.
                    Me.RaisePropertyChanged("TableTS")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property TelexNumber() As String
            Get
                Return Me.TelexNumberField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.TelexNumberField, value) <> True) Then
                    Me.TelexNumberField = value
                    Me.RaisePropertyChanged("TelexNumber")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Title and JobTitle are separate members with separate events. Setting one leaves the
        ''' other unchanged.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property Title() As String
            Get
                Return Me.TitleField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.TitleField, value) <> True) Then
                    Me.TitleField = value
                    Me.RaisePropertyChanged("Title")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property WebPage() As String
            Get
                Return Me.WebPageField
            End Get
            Set(ByVal value As String)
                If (Object.ReferenceEquals(Me.WebPageField, value) <> True) Then
                    Me.WebPageField = value
                    Me.RaisePropertyChanged("WebPage")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The lowercase name is part of the wire contract, because DataMember takes the property
        ''' name as the member name. Restricted would be a different member, and this one would then
        ''' arrive as 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>
        Public Property restricted() As Integer
            Get
                Return Me.restrictedField
            End Get
            Set(ByVal value As Integer)
                ' Worked case: the field holds 0. Assigning 1 stores it and raises an event named
                ' restricted. Assigning 1 again makes Equals true, so nothing happens. Assigning 2
                ' stores it and raises another event.
                If (Me.restrictedField.Equals(value) <> True) Then
                    Me.restrictedField = value
                    ' The literal keeps the lowercase spelling. A listener that filters for
                    ' "Restricted" with a capital R will not match it under an ordinal comparison.
                    Me.RaisePropertyChanged("restricted")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The event is not a DataMember, so DataContractSerializer never sends it. Every instance
        ''' returned by the service starts with no handlers, and subscriptions must be made again on
        ''' each new instance.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Called only after the field has been assigned, so handlers read the new value through
        ''' the property. Handlers run synchronously on the thread that called the setter. If a
        ''' handler throws, the exception leaves the setter with the field already changed. When
        ''' nobody is subscribed, RaiseEvent does nothing. During deserialization the setters run on
        ''' a fresh instance with no handlers, so reading a message raises no visible events.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' A new PropertyChangedEventArgs is created for every change, carrying only the
            ' property name. The previous value is not passed, so listeners that need it must keep
            ' their own copy.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
