''' <summary>UserList.accesslevel of the users of a database: administrator or plain user.</summary>
Public Enum AccessLevelEnum
    user = 0
    admin = 1
End Enum
