' Stands in for the framework's Outlook security manager (AddinExpress.Outlook.SecurityManager): the
' switch that turns off Outlook's object-model security prompts. The Outlook stand-in never prompts,
' so the switch only keeps its state, one state for the whole process as the add-in's callers expect.

Namespace AddinExpress.Outlook

    Public Class SecurityManager
        Inherits System.ComponentModel.Component

        Private Shared s_Disabled As Boolean

        Public Property DisableOOMWarnings As Boolean
            Get
                Return s_Disabled
            End Get
            Set(value As Boolean)
                s_Disabled = value
            End Set
        End Property

    End Class

End Namespace
