' Stands in for Outlook's AppointmentItem (Microsoft.Office.Interop.Outlook): start, end, location,
' attendees and the organizer.
Namespace Microsoft.Office.Interop.Outlook

    Public Class _AppointmentItem
        Inherits StoreItem

        Friend Overrides ReadOnly Property ItemType As OlItemType
            Get
                Return OlItemType.olAppointmentItem
            End Get
        End Property

        Friend Overrides ReadOnly Property KindCaption As String
            Get
                Return "Appointment"
            End Get
        End Property

        Friend Overrides ReadOnly Property HomeFolder As OlDefaultFolders
            Get
                Return OlDefaultFolders.olFolderCalendar
            End Get
        End Property

        Public ReadOnly Property [Class] As OlObjectClass
            Get
                Return OlObjectClass.olAppointment
            End Get
        End Property

        Public ReadOnly Property MessageClass As String
            Get
                Return "IPM.Appointment"
            End Get
        End Property

        Public ReadOnly Property Recipients As Recipients
            Get
                Return RecipientList
            End Get
        End Property

        Public Property Start As Date
            Get
                Return DateProp("Start")
            End Get
            Set(value As Date)
                Dim length = Duration
                SetProp("Start", value)
                SetProp("End", value.AddMinutes(length))
            End Set
        End Property

        Public Property [End] As Date
            Get
                Return DateProp("End")
            End Get
            Set(value As Date)
                SetProp("End", value)
            End Set
        End Property

        ''' <summary>Minutes from Start to End (30 for a new appointment).</summary>
        Public Property Duration As Integer
            Get
                If GetProp("Start") Is Nothing OrElse GetProp("End") Is Nothing Then Return 30
                Return CInt((DateProp("End") - DateProp("Start")).TotalMinutes)
            End Get
            Set(value As Integer)
                SetProp("End", Start.AddMinutes(value))
            End Set
        End Property

        Public Property Location As String
            Get
                Return Text("Location")
            End Get
            Set(value As String)
                SetProp("Location", value)
            End Set
        End Property

        Public Property AllDayEvent As Boolean
            Get
                Return Flag("AllDayEvent")
            End Get
            Set(value As Boolean)
                SetProp("AllDayEvent", value)
            End Set
        End Property

        Public ReadOnly Property IsRecurring As Boolean
            Get
                ' Always False in this stub, so no appointment ever reads as part of a series;
                ' Outlook returns True when the appointment has a recurrence pattern.
                Return False
            End Get
        End Property

        Public ReadOnly Property Organizer As String
            Get
                Return If(GetProp("Organizer"), Store.UserName).ToString()
            End Get
        End Property

        Public Property ReminderSet As Boolean
            Get
                Return Flag("ReminderSet")
            End Get
            Set(value As Boolean)
                SetProp("ReminderSet", value)
            End Set
        End Property

        Public Property ReminderMinutesBeforeStart As Integer
            Get
                Return CInt(If(GetProp("ReminderMinutesBeforeStart"), 15))
            End Get
            Set(value As Integer)
                SetProp("ReminderMinutesBeforeStart", value)
            End Set
        End Property

        Friend Overrides Function MappedName(key As String) As String
            Select Case key
                Case "id:{00062008-0000-0000-C000-000000000046}/8516", "id:{00062002-0000-0000-C000-000000000046}/820D", "tag:0060" : Return "Start"
                Case "id:{00062008-0000-0000-C000-000000000046}/8517", "id:{00062002-0000-0000-C000-000000000046}/820E", "tag:0061" : Return "End"
                Case "id:{00062002-0000-0000-C000-000000000046}/8208" : Return "Location"
                Case "tag:0042" : Return "Organizer"
                Case "tag:0065" : Return "OrganizerAddress"
            End Select
            Return MyBase.MappedName(key)
        End Function

        ''' <summary>The organizer's address (the current user's for an appointment made here).</summary>
        Friend ReadOnly Property OrganizerAddress As String
            Get
                Return If(GetProp("OrganizerAddress"), Store.UserAddress).ToString()
            End Get
        End Property
    End Class

    Public Class AppointmentItem
        Inherits _AppointmentItem
    End Class

End Namespace
