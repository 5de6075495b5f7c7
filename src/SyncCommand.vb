''' <summary>
''' The SyncCommand column of the "SyncContacts" IPC command: 1 syncs the pending contacts
''' (message 17 sends it), 2 sets up the first sync; any other value exports by rule.
''' </summary>
Public Enum SyncCommand
    Normal = 1
    InitSync = 2
End Enum
