''' <summary>
''' Lists log categories; Sync is the only member, with value zero.
''' </summary>
Public Enum LogType
    Sync

End Enum
