''' <summary>
''' Holds MAPI property type codes and property tags, plus the tag strings that clsPropAccessor
''' passes to PropertyAccessor.
''' </summary>
Public Class MAPIPA


    Declare Function HrGetOneProp Lib "MAPI32.DLL" _
   Alias "HrGetOneProp@12" _
 (ByVal pmp As IntPtr, _
ByVal ulPropTag As Integer, _
ByRef ppProp As IntPtr) _
As Integer

    ''' <summary>
    ''' Frees a buffer that MAPI allocated, such as the one HrGetOneProp returns in ppProp.
    ''' </summary>
    Declare Sub MAPIFreeBuffer Lib "MAPI32.DLL" _
    Alias "MAPIFreeBuffer@4" _
    (ByVal lpBuffer As IntPtr)


    Public Const S_OK As Integer = 0

#Region "Property Types"
    ''' <summary>
    ''' OR-ing MV_FLAG into a type marks it multi-valued. Example: PT_STRING8 &amp;H1E becomes
    ''' PT_MV_TSTRING &amp;H101E.
    ''' </summary>
    Public Const MV_FLAG As Integer = &H1000S
    ''' <summary>
    ''' Unspecified 0x0000
    ''' </summary>
    Public Const PT_UNSPECIFIED As Integer = &H0S
    ''' <summary>
    ''' Null property 0x0001
    ''' </summary>
    Public Const PT_NULL As Integer = &H1S
    ''' <summary>
    ''' Signed 16-bit value 0x0002
    ''' </summary>
    Public Const PT_I2 As Integer = &H2S
    ''' <summary>
    ''' Signed 32-bit value 0x0003
    ''' </summary>
    Public Const PT_LONG As Integer = &H3S
    ''' <summary>
    ''' 4-byte floating point 0x0004
    ''' </summary>
    Public Const PT_R4 As Integer = &H4S
    ''' <summary>
    ''' Floating point double 0x0005
    ''' </summary>
    Public Const PT_DOUBLE As Integer = &H5S
    ''' <summary>
    ''' Signed 64-bit int (decimal w/4 digits right of decimal pt) 0x0006
    ''' </summary>
    Public Const PT_CURRENCY As Integer = &H6S
    ''' <summary>
    ''' Application time 0x0007
    ''' </summary>
    Public Const PT_APPTIME As Integer = &H7S
    ''' <summary>
    ''' 32-bit error value 0x000A
    ''' </summary>
    Public Const PT_ERROR As Integer = &HAS
    ''' <summary>
    ''' 16-bit Boolean (non-zero true) 0x000B
    ''' </summary>
    Public Const PT_BOOLEAN As Integer = &HBS
    ''' <summary>
    ''' Embedded object in a property 0x000D
    ''' </summary>
    Public Const PT_OBJECT As Integer = &HDS
    ''' <summary>
    ''' 8-byte signed integer 0x0014
    ''' </summary>
    Public Const PT_I8 As Integer = &H14S
    ''' <summary>
    ''' Null terminated 8-bit character string 0x001E
    ''' </summary>
    Public Const PT_STRING8 As Integer = &H1ES
    ''' <summary>
    ''' Null terminated 16-bit character string 
    ''' </summary>
    Public Const PT_UNICODE As Integer = &H1FS
    ''' <summary>
    ''' FILETIME 64-bit int w/ number of 100ns periods since Jan 1, 1601 0x0040
    ''' </summary>
    Public Const PT_SYSTIME As Integer = &H40S
    ''' <summary>
    ''' OLE GUID 0x0048
    ''' </summary>
    Public Const PT_CLSID As Integer = &H48S
    ''' <summary>
    ''' Uninterpreted (counted byte array)
    ''' </summary>
    Public Const PT_BINARY As Integer = &H102S

    ''' <summary>
    ''' An array of tchars (32, 8, or Unicode).
    ''' </summary>
    Public Const PT_MV_TSTRING As Integer = &H101EI
#End Region

#Region "ProptagConstants"


    ''' <summary>
    ''' MAPI 1.0: Identifies an attachment and is only used if the object is an embedded message attachment.
    ''' This property would exist only in the attachment object.
    ''' </summary>
    Public Const PR_ATTACH_CONTENT_ID As Integer = &H3712001EI

    ''' <summary>
    ''' MAPI 1.0: Same as above, with PT_UNICODE type
    ''' </summary> 
    Public Const PR_ATTACH_CONTENT_ID_W As Integer = &H3712001FI

    ''' <summary>
    ''' MAPI 1.0: A collection of flags.
    ''' </summary>
    Public Const PR_ATTACH_FLAGS As Integer = &H37140003I

    ''' <summary>
    ''' A tag packs the property ID in the high 16 bits and the type in the low 16. Example:
    ''' &amp;H37050003 is ID &amp;H3705 with type PT_LONG.
    ''' </summary>
    Public Const PR_ATTACH_METHOD As Integer = &H37050003I

    Public Const PR_ATTACH_CONTENT_LOCATION As Integer = &H3713001EI
    '   MAPI 1.0: The URL for the content of the attachment.
    Public Const PR_ATTACH_CONTENT_LOCATION_W As Integer = &H3713001FI
    '   MAPI 1.0: The URL for the content of the attachment. 

    <Flags()>
    Enum PrAttachFlags_ENUM
        None = 0
        attInvisibleInHtml = 1
        attInvisibleInRtf = 2
        ''' <summary>
        ''' Values are single bits and may combine, so test them with And. Example: 5 And
        ''' attRenderedInBody gives 4.
        ''' </summary>
        attRenderedInBody = 4        '//MAPI 1.0
    End Enum

    ''' <summary>
    ''' Values are compared directly with PR_ATTACH_METHOD values read from items, so they must keep
    ''' these numbers. There is no 3.
    ''' </summary>
    Public Enum PrAttachMethod_ENUM
        afNone = 0
        '  Indicates that the exact method to use is unknown.
        afByValue = 1
        ' The attachment object contains a copy the file.
        afByReference = 2
        '   The file was left on the hard disk, but the client maintains write 
        '   access and can choose to save it back to its original location.
        afByReferenceOnly = 4
        '   The file was left on the hard disk, but the client  does not maintain write access.
        afEmbeddedMessage = 5
        ' The attachment is a message. The PR_ATTACH_DATA_OBJ property value contains the embedded message object.
        afStorage = 6
        ' The attachment data is in the PR_ATTACH_DATA_OBJ property value in a storage object.
    End Enum
#End Region

    ''' <summary>
    ''' Field order and sizes define the unmanaged layout, so fields must not be reordered or
    ''' resized.
    ''' </summary>
    Public Structure SPropValue
        Public ulPropTag As UInteger
        Public dwAlignPad As UInteger
        Public Value As Long
    End Structure

    ''' <summary>
    ''' The _str constants are the same tags written as hexadecimal text for PropertyAccessor schema
    ''' names. Each must match its Integer twin above, as &amp;H3712001E matches "0x3712001E".
    ''' </summary>
    Public Const PR_ATTACH_CONTENT_ID_str As String = "0x3712001E"
    Public Const PR_ATTACH_CONTENT_ID_W_str As String = "0x3712001F"
    Public Const PR_ATTACH_FLAGS_str As String = "0x37140003"
    Public Const PR_ATTACH_METHOD_str As String = "0x37050003"
    Public Const PR_ATTACH_CONTENT_LOCATION_str As String = "0x3713001E"
    '   MAPI 1.0: The URL for the content of the attachment.
    Public Const PR_ATTACH_CONTENT_LOCATION_W_str As String = "0x3713001F"
    '   MAPI 1.0: The URL for the content of the attachment. 

    Public Const PR_ATTACH_FILENAME As String = "0x3704001F"
    ''' <summary>
    ''' These tags exist only as strings. A type suffix of 001F means Unicode, 001E means 8-bit and
    ''' 0102 means binary.
    ''' </summary>
    Public Const PR_ATTACH_LONGFILENAME As String = "0x3707001F"
    Public Const PR_SMTP_ADDRESS As String = "0x39FE001E"
    Public Const PR_SENTMAIL_ENTRYID As String = "0x0E0A0102"
    Public Const PR_SENT_REPRESENTING_EMAIL_ADDRESS As String = "0x0065001E"
    Public Const PR_READ_RECEIPT_REQUESTED As String = "0x0029000B"


End Class
