''' <summary>
''' Holds one contact record as a flat set of auto-implemented properties with no methods,
''' validation or shared state, so callers can read or assign each field in any order. The fields
''' fall into identifiers, personal and company names, three parallel address blocks (business, home
''' and other), telephone and fax numbers, e-mail and web fields, and extra values such as
''' SyncCommand, TableTS and JxOwner. The three Date? properties can hold Nothing for an absent
''' date. The Integer, Long and Guid properties always hold a value and start at their type defaults
''' until set.
''' </summary>
Public Class POCO
    Public Property ID As Integer
    Public Property restricted As Integer
    Public Property FolderStoreID As String
    Public Property EmpID As Integer
    Public Property ClientID As Integer
    Public Property CustomerID As String
    Public Property LastModificationTime As Date?
    Public Property SelectedMailingAddress As String
    Public Property Title As String
    Public Property FirstName As String
    Public Property MiddleName As String
    Public Property LastName As String
    Public Property Nickname As String
    Public Property Spouse As String
    Public Property CompanyName As String
    Public Property JobTitle As String
    Public Property BusinessAddressStreet As String
    Public Property BusinessAddressPostOfficeBox As String
    Public Property BusinessAddressCity As String
    Public Property BusinessAddressState As String
    Public Property BusinessAddressPostalCode As String
    Public Property BusinessAddressCountry As String
    Public Property HomeAddressStreet As String
    Public Property HomeAddressPostOfficeBox As String
    Public Property HomeAddressCity As String
    Public Property HomeAddressState As String
    Public Property HomeAddressPostalCode As String
    Public Property HomeAddressCountry As String
    Public Property OtherAddressStreet As String
    Public Property OtherAddressPostOfficeBox As String
    Public Property OtherAddressCity As String
    Public Property OtherAddressState As String
    Public Property OtherAddressPostalCode As String
    Public Property OtherAddressCountry As String
    Public Property AssistantTelephoneNumber As String
    Public Property BusinessFaxNumber As String
    Public Property BusinessTelephoneNumber As String
    Public Property Business2TelephoneNumber As String
    Public Property CallbackTelephoneNumber As String
    Public Property CarTelephoneNumber As String
    Public Property MobileTelephoneNumber As String
    Public Property CompanyMainTelephoneNumber As String
    Public Property HomeFaxNumber As String
    Public Property HomeTelephoneNumber As String
    Public Property Home2TelephoneNumber As String
    Public Property ISDNNumber As String
    Public Property OtherFaxNumber As String
    Public Property OtherTelephoneNumber As String
    Public Property PagerNumber As String
    Public Property PrimaryTelephoneNumber As String
    Public Property RadioTelephoneNumber As String
    Public Property TTYTDDTelephoneNumber As String
    Public Property TelexNumber As String
    Public Property AssistantName As String
    Public Property Email1Address As String
    Public Property Email2Address As String
    Public Property Email3Address As String
    Public Property WebPage As String
    Public Property Profession As String
    Public Property Initials As String
    Public Property Anniversary As Date?
    Public Property Birthday As Date?
    Public Property Mode As String
    Public Property Categories As String
    Public Property SyncCommand As String
    Public Property TableTS As Long
    Public Property JxOwner As Guid

End Class
