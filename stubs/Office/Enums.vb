' Stands in for the enumerations of the Outlook object model (Microsoft.Office.Interop.Outlook) that
' the add-in uses.
Namespace Microsoft.Office.Interop.Outlook

    ''' <summary>
    ''' Only three item types are declared; Outlook's enumeration also has task, journal, note, post
    ''' and distribution list types, which code compiled against this stub cannot name.
    ''' </summary>
    Public Enum OlItemType
        olMailItem = 0
        olAppointmentItem = 1
        olContactItem = 2
    End Enum

    Public Enum OlDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderCalendar = 9
        olFolderContacts = 10
        olFolderDrafts = 16
    End Enum

    Public Enum OlObjectClass
        olFolder = 2
        olAppointment = 26
        olContact = 40
        olMail = 43
    End Enum

    Public Enum OlUserPropertyType
        olText = 1
        olNumber = 3
        olDateTime = 5
        olYesNo = 6
    End Enum

    Public Enum OlSaveAsType
        olTXT = 0
        olTemplate = 2
        olMSG = 3
        olMSGUnicode = 9
    End Enum

    Public Enum OlInspectorClose
        olSave = 0
        olDiscard = 1
        olPromptForSave = 2
    End Enum

    Public Enum OlBodyFormat
        olFormatUnspecified = 0
        olFormatPlain = 1
        olFormatHTML = 2
        olFormatRichText = 3
    End Enum

    Public Enum OlEditorType
        olEditorText = 1
        olEditorHTML = 2
        olEditorRTF = 3
        olEditorWord = 4
    End Enum

    Public Enum OlAttachmentType
        olByValue = 1
        olByReference = 4
        olEmbeddeditem = 5
    End Enum

    Public Enum OlMailRecipientType
        olOriginator = 0
        olTo = 1
        olCC = 2
        olBCC = 3
    End Enum

    Public Enum OlMailingAddress
        olNone = 0
        olHome = 1
        olBusiness = 2
        olOther = 3
    End Enum

    Public Enum OlSensitivity
        olNormal = 0
        olPersonal = 1
        olPrivate = 2
        olConfidential = 3
    End Enum

    Public Enum OlWindowState
        olMaximized = 0
        olMinimized = 1
        olNormalWindow = 2
    End Enum

    Public Enum OlExchangeConnectionMode
        olNoExchange = 0
        olOffline = 100
        olOnline = 800
    End Enum

End Namespace
